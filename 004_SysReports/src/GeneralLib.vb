Imports DataAcessLib
Imports C1.Win.C1FlexGrid

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Xml

Imports Microsoft.Win32

Module GeneralLib

#Region "Setting File functions"


    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Reads one key from an INI file through the Windows API into a 500-character buffer, so
    ''' longer values come back cut short. The API returns the number of characters copied, so a key
    ''' that exists with an empty value also yields defaultValue.
    ''' </summary>
    Public Function GetIniValue(ByVal section As String, ByVal key As String, ByVal filename As String, Optional ByVal defaultValue As String = "") As String
        Dim ret As New System.Text.StringBuilder(500)
        Dim size As Integer = GetPrivateProfileString(section, key, defaultValue, ret, ret.Capacity, filename)
        If size > 0 Then
            ' retrieves the value from the file  
            Return ret.ToString()
        End If
        ' returns default if value or section or key, or file not found  
        Return defaultValue
    End Function

#End Region

#Region "xml functions"

    ''' <summary>
    ''' Loads the whole file on each call and takes the first node matched by the XPath in xNode. A
    ''' missing node, a missing attribute, an unreadable file or a bad XPath all return
    ''' DefaultValue.
    ''' </summary>
    Public Function XmlGetAttValue(ByVal xDocFile As String, ByVal xNode As String, ByVal Att As String, Optional ByVal DefaultValue As String = "") As String
        Dim xmlDoc As XmlDocument = New XmlDocument()
        Dim xAtt As XmlAttribute
        Try
            xmlDoc.Load(xDocFile)
            Dim node As XmlNode = xmlDoc.SelectSingleNode(xNode)
            If node Is Nothing Then Return DefaultValue
            xAtt = node.Attributes(Att)
            If xAtt Is Nothing Then Return DefaultValue
            Return xAtt.Value
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function

    Public Sub XmlSetAttValue(xDocFile As String, xNode As String, ByVal Att As String, xValue As String)
        Dim xDoc As XmlDocument = New XmlDocument()
        Dim node As XmlNode
        Dim xAtt As XmlAttribute
        Dim nNodeName, nAttName As String
        Try
            xDoc.Load(xDocFile)
            node = xDoc.SelectSingleNode(xNode)
            ' An existing attribute is overwritten; a missing one is created on the node.
            If node IsNot Nothing Then
                xAtt = node.Attributes(Att)
                If xAtt IsNot Nothing Then xAtt.Value = xValue
                If xAtt Is Nothing Then
                    xAtt = xDoc.CreateAttribute(Att)
                    xAtt.Value = xValue
                    node.Attributes.Append(xAtt)
                End If
            ElseIf node Is Nothing Then
                ' xNode is expected in the form //Parent/Child. For "//Cfg/Db" this gives
                ' nNodeName "//Cfg" and nAttName "Db", an element name, not an attribute.
                nNodeName = xNode.Substring(0, xNode.LastIndexOf("/"))
                nAttName = xNode.Substring(xNode.LastIndexOf("/") + 1)
                If xDoc.SelectSingleNode(nNodeName) Is Nothing Then
                    ' Substring(2) strips the leading "//", so a missing parent is created as a
                    ' direct child of the root element.
                    InsertNodeElement(xDoc.DocumentElement, nNodeName.Substring(2), "")
                End If
                InsertNodeElement(xDoc.SelectSingleNode(nNodeName), nAttName, "")
                node = xDoc.SelectSingleNode(xNode)
                xAtt = xDoc.CreateAttribute(Att)
                xAtt.Value = xValue
                node.Attributes.Append(xAtt)
            End If
            ' The file is written only when no step threw, and any error is passed to the caller.
            xDoc.Save(xDocFile)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Atts holds pairs like "w,10;h,20": ";" separates the pairs and StrPart's default ","
    ''' separates name from value. Only attributes the node lacks are added, so existing values are
    ''' never changed.
    ''' </summary>
    Public Sub UpdateNodeAtt(ByVal xDoc As System.Xml.XmlDocument, ByRef xNode As System.Xml.XmlNode, ByVal Atts As String, Optional ByRef DocChanged As Boolean = False)
        If Atts = "" Then Exit Sub
        Dim ar = Atts.Split(";"c)
        Dim aName, aValue As String
        Dim xAtt As System.Xml.XmlAttribute
        For Each S As String In ar
            aName = StrPart(S, 1)
            aValue = StrPart(S, 2)
            If xNode.Attributes(aName) Is Nothing Then
                xAtt = xDoc.CreateAttribute(aName)
                xAtt.Value = aValue
                xNode.Attributes.Append(xAtt)
                ' Set only to True and never reset, so a caller can pass one flag through several
                ' calls and save once if anything was added.
                DocChanged = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads the settings file forward-only. The first element named Group anywhere in the file is
    ''' used, then Key1 inside it and, when given, Key2 inside Key1. A missing level at any step
    ''' returns DefaultValue.
    ''' </summary>
    Public Function GetSetting(Group As String, Key1 As String, Optional ByVal Key2 As String = "", Optional DefaultValue As String = "") As String

        Using doc As XmlReader = XmlReader.Create(MySysPaths.SysSettings)
            doc.ReadToFollowing(Group)
            If doc.EOF = True Then Return DefaultValue

            If Not doc.ReadToDescendant(Key1) Then Return DefaultValue
            If Key2 <> "" Then
                If Not doc.ReadToDescendant(Key2) Then Return DefaultValue
            End If
            ' Returns the text of the deepest element reached, which is Key1 when Key2 is empty.
            Return doc.ReadString
        End Using


    End Function
    ''' <summary>
    ''' Writes the Group/Key1[/Key2] layout that GetSetting reads, creating any missing level and
    ''' then saving the whole file. Existing elements get their text replaced.
    ''' </summary>
    Sub SaveSetting(Group As String, Key1 As String, Optional ByVal Key2 As String = "", Optional SetValue As String = "")
        Dim xDoc As XmlDocument = New XmlDocument()
        xDoc.Load(MySysPaths.SysSettings)
        Dim nParent As XmlNode = xDoc.SelectSingleNode("//" & Group)
        Dim nn As XmlNode
        Dim nChild As XmlElement
        If nParent Is Nothing Then
            ' The new group is built detached and attached to the root element only after its
            ' children are added.
            nParent = xDoc.CreateElement(Group)
            If Key2 = "" Then
                nChild = InsertNodeElement(nParent, Key1, SetValue)
            Else
                nn = InsertNodeElement(nParent, Key1, "")
                nChild = InsertNodeElement(nn, Key2, SetValue)
            End If
            xDoc.DocumentElement.AppendChild(nParent)
        Else
            ' Relative XPath, so only direct children of the group named Key1 are found.
            nn = nParent.SelectSingleNode(Key1)
            If nn Is Nothing Then
                If Key2 = "" Then
                    nChild = InsertNodeElement(nParent, Key1, SetValue)
                Else
                    nn = InsertNodeElement(nParent, Key1, "")
                    nChild = InsertNodeElement(nn, Key2, SetValue)
                End If
            Else
                If Key2 = "" Then
                    nn.InnerText = SetValue
                Else
                    Dim nnn As XmlNode = nn.SelectSingleNode(Key2)
                    If nnn Is Nothing Then
                        nChild = InsertNodeElement(nn, Key2, SetValue)
                    Else
                        nnn.InnerText = SetValue
                    End If
                End If

            End If
        End If
        xDoc.Save(MySysPaths.SysSettings)
    End Sub

    ''' <summary>
    ''' Adds a child element holding one text node and returns it. An empty nText still gives an
    ''' empty text node. This works on the detached group in SaveSetting, because CreateElement
    ''' already sets the owner document.
    ''' </summary>
    Function InsertNodeElement(nNode As XmlElement, nTag As String, nText As String) As XmlNode
        Dim nChild As XmlElement
        Dim doc As XmlDocument = nNode.OwnerDocument
        nChild = doc.CreateElement(nTag)
        nChild.AppendChild(doc.CreateTextNode(nText))
        nNode.AppendChild(nChild)
        Return nChild
    End Function

#End Region

#Region "String functions"


    ''' <summary>
    ''' Adds the Location of the control and of each parent up to the top-level one. For a button at
    ''' (10,20) in a panel at (5,5) on a form at (100,100), the result is (115,125) plus the shifts.
    ''' Only Location values are added.
    ''' </summary>
    Public Function ControlAbsLocation(ByVal c As Control, Optional ByVal Xshift As Integer = 0, Optional ByVal Yshift As Integer = 0) As System.Drawing.Point
        Dim pp As Control = c
        Dim x As Integer = c.Location.X
        Dim y As Integer = c.Location.Y
        While Not pp.Parent Is Nothing
            pp = pp.Parent
            x += pp.Location.X
            y += pp.Location.Y
        End While
        Return New System.Drawing.Point(x + Xshift, y + Yshift)
    End Function


    ''' <summary>
    ''' Returns the P-th field (1-based) of S, split on Sep, or "" when P is 0 or beyond the last
    ''' field. For "a,b,c" and P=2, the loop moves pos1 to 3 and the next separator at 4 ends the
    ''' field, giving "b". For P=3 there is no later separator, so pos2 becomes Len(S) and the
    ''' result is "c".
    ''' </summary>
    Public Function StrPart(ByVal S As String, ByVal P As Integer, Optional ByVal Sep As String = ",") As String
        Dim pos1, pos2 As Integer
        Dim i As Long
        If P = 0 Then Return ""
        pos1 = 1
        For i = 1 To P - 1
            pos1 = InStr(pos1, S, Sep)
            If pos1 Then pos1 = pos1 + 1 Else Return ""
        Next 'i
        pos2 = InStr(pos1, S, Sep)
        If pos2 Then pos2 -= 1 Else pos2 = Len(S)
        Return Mid$(S, pos1, pos2 - pos1 + 1)
    End Function

    ''' <summary>
    ''' Same result as StrPart for P from 1 up to the field count, taken through Split instead of
    ''' InStr.
    ''' </summary>
    Public Function StrPart2(ByVal S As String, ByVal P As Integer, Optional ByVal Sep As String = ",") As String
        Dim ar As System.Array = S.Split(Sep)
        If P <= ar.Length Then
            Return ar(P - 1)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' A loop is needed because one Replace pass leaves doubles behind. Three spaces become two
    ''' after the first pass and one after the second.
    ''' </summary>
    Function StrRemoveDblSpaces(S As String) As String
        While S.Contains("  ")
            S = S.Replace("  ", " ")
        End While
        Return S
    End Function

    ''' <summary>
    ''' Uses the first eight characters of the key as the DES key; they must encode to exactly eight
    ''' UTF-8 bytes, or creating the encryptor throws. The IV is the same as in Decrypt, so output
    ''' from here decrypts there with the same key, and the result is Base64 text.
    ''' </summary>
    Public Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String
        Dim byKey As Byte() = {}
        Dim IV As Byte() = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
        Try
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(strEncrKey, 8))
            Dim inputByteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(strText)
            Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New System.Security.Cryptography.CryptoStream(ms, des.CreateEncryptor(byKey, IV), System.Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray())
        Catch e As System.Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Reverses Encrypt. A wrong key, text that is not Base64, or bad padding makes it return
    ''' String.Empty instead of throwing.
    ''' </summary>
    Public Function Decrypt(ByVal strText As String, ByVal sDecrKey As String) As String
        Dim byKey As Byte() = {}
        Dim IV As Byte() = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}
        Dim inputByteArray As Byte() = New Byte(strText.Length) {}
        Try
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(sDecrKey, 8))
            Dim des As New System.Security.Cryptography.DESCryptoServiceProvider()
            inputByteArray = Convert.FromBase64String(strText)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New System.Security.Cryptography.CryptoStream(ms, des.CreateDecryptor(byKey, IV), System.Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
        Catch e As System.Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' DBNull gives NullValue, and every other value goes through Format with DtFormat.
    ''' </summary>
    Public Function SafeDate(ByVal Dt As Object, Optional ByVal NullValue As Object = "", Optional ByVal DtFormat As Object = "yyyy/MM/dd") As String
        If IsDBNull(Dt) Then
            Return NullValue
        Else
            Return Format(Dt, DtFormat)
        End If
    End Function

    ''' <summary>
    ''' Unlike SafeDate, values that are not dates also give "" instead of being formatted.
    ''' </summary>
    Public Function DateFormated(ByVal dt As Object) As String
        If IsDBNull(dt) Then
            Return ""
        ElseIf IsDate(dt) Then
            Return Format(dt, "yyyy/MM/dd")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Builds a date literal for SQL text. For SQL Server it uses convert with style 20
    ''' (year/month/day with time) or style 103 (day/month/year). For other database types it builds
    ''' a #month/day/year# literal. For day 5 of month 3, the 103 form reads '5/3/' followed by the
    ''' year.
    ''' </summary>
    Public Function DBDateFormat(ByVal dt As String, Optional ByVal AddTime As Boolean = False) As String
        If SysDbType = dbTypes.SqlServer Then
            If AddTime = True Then
                Return " convert(smalldatetime,'" & CDate(dt).Year & "/" & CDate(dt).Month & "/" & CDate(dt).Day & " " & CDate(dt).Hour & ":" & CDate(dt).Minute & ":" & CDate(dt).Second & "',20) "
            Else
                Return " convert(smalldatetime,'" & CDate(dt).Day & "/" & CDate(dt).Month & "/" & CDate(dt).Year & "',103) "
            End If
        Else
            If AddTime = True Then
                Return "#" & Str(CDate(dt).Month) & "/" & CDate(dt).Day & "/" & CDate(dt).Year & " " & CDate(dt).Hour & ":" & CDate(dt).Minute & ":" & CDate(dt).Second & "#"
            Else
                Return "#" & Str(CDate(dt).Month) & "/" & CDate(dt).Day & "/" & CDate(dt).Year & "#"
            End If
        End If

    End Function

    ''' <summary>
    ''' Increments the caller's counter and returns the new value, so x=0 returns 1 and leaves x at
    ''' 1.
    ''' </summary>
    Public Function NewIdx(ByRef x As Integer) As Integer
        x += 1
        Return x
    End Function


#End Region

#Region "Grid subs"
    ''' <summary>
    ''' Filters the grid by showing every data row and then hiding those whose cell in fgCol does
    ''' not contain the trimmed Item. Row 0 is skipped as the header. Redraw is turned off so the
    ''' grid repaints once rather than once per row.
    ''' </summary>
    Sub FindGridItem(fg As C1FlexGrid, fgCol As Integer, Item As String)

        fg.Redraw = False
        For i As Integer = 1 To fg.Rows.Count - 1
            fg.Rows(i).Visible = True
        Next
        Dim S As String = Trim(Item)
        For i As Integer = 1 To fg.Rows.Count - 1
            If InStr(fg(i, fgCol), S) = 0 Then
                fg.Rows(i).Visible = False
            End If
        Next
        fg.Redraw = True

    End Sub


    ''' <summary>
    ''' Errors are not raised; any error leaves its details in Err, and they are shown once at the
    ''' end.
    ''' </summary>
    Sub ExportGridToExcel(fg As C1FlexGrid)
        On Error Resume Next
        Dim sd As New Windows.Forms.SaveFileDialog
        sd.Title = Trans("تحديد ملف الحفظ")
        sd.FileName = ""
        sd.Filter = "Excel|*.xls"
        sd.ShowDialog()
        Dim targetFile As String = sd.FileName
        ' A cancelled dialog leaves FileName empty, so nothing is written.
        If targetFile = "" Then Exit Sub
        ' VisibleOnly means rows hidden by FindGridItem are left out of the sheet, while headers
        ' are kept.
        fg.SaveExcel(targetFile, "sheet1", FileFlags.IncludeFixedCells Or FileFlags.ExcludeEmptyRows Or FileFlags.VisibleOnly)
        If Information.Err.Number <> 0 Then MsgBox(Information.Err.Description)

    End Sub

#End Region

    ''' <summary>
    ''' Trims S, drops one trailing C and one leading "/" whatever C is, then trims again. For "
    ''' /a/b/ " with C "/", S becomes "a/b".
    ''' </summary>
    Sub FixStringEnds(ByRef S As String, C As String)
        S = S.Trim
        If S.EndsWith(C) Then S = S.Substring(0, S.Length - 1)
        If S.StartsWith("/") Then S = S.Substring(1, S.Length - 1)
        S = S.Trim
    End Sub

    ''' <summary>
    ''' Finds a labelled item in a list such as "w=10|h=20" with ItemSep "|" and LableSep "="; for
    ''' ItemName "h" it returns "20". When no label matches, the function ends without Return and
    ''' gives Nothing.
    ''' </summary>
    Function GetNamedItem(s As String, ItemName As String, ItemSep As String, LableSep As String) As String
        Dim ar = s.Split(ItemSep)
        For I As Integer = 0 To ar.Length - 1
            If StrPart(ar(I), 1, LableSep) = ItemName Then
                Return StrPart(ar(I), 2, LableSep)
            End If
        Next
    End Function

End Module

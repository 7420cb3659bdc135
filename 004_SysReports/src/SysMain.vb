Imports System.Data.SqlClient
Imports System.Collections.ObjectModel
Imports DataAcessLib
Imports System.Xml
Imports CrystalDecisions.CrystalReports.Engine
Imports SolneRia

Module SysMain

    ''' <summary>
    ''' Single-character separator that joins a combo item's visible text and its hidden key
    ''' (FillC1Combo, SetReportFormats). fgAddItem, fgAddItemR and SetReportFormula split on the
    ''' same character as a literal, so changing it here alone would break them.
    ''' </summary>
    Public Const sComa = "‚"
    Public Const sSep1 = "–"
    Public Const sSep2 = "…"
    ''' <summary>
    ''' AppEnd reads this to choose between restarting the application and ending the process.
    ''' </summary>
    Public RestartSysAfterExit As Boolean = False
    Public SysDbCurUpdate As String = "2021.3.31"
    ''' <summary>
    ''' Every database helper in this module opens a new SqlConnection from SysDbConnection, so Main
    ''' must assign it in both start-up branches before UpdateDbFields or any query runs.
    ''' </summary>
    Public SysDbConnection, SysDbSqlConnection As String
    ''' <summary>
    ''' Both start-up branches set this to SqlServer, and GetDataEngin builds the SQL Server engine
    ''' without reading it.
    ''' </summary>
    Public SysDbType As dbTypes
    Public SysDbShowInfo As String
    Public StatusBarMsgStartTime As Date
    ''' <summary>
    ''' Main checks this after the LogIn dialog closes, and any value other than 1357 ends the
    ''' application.
    ''' </summary>
    Public LogInSuccess As Integer
    Public SysTempAdminPass As String
    Public SysEncryptionKey As String = "<encryption-key>"
    Public ExitProcess As Boolean
    Public SqlVer As Integer

    ''' <summary>
    ''' The order matters. AppStart prepares the paths and settings files that LoadLanguageInfo
    ''' reads, the connection string must exist before UpdateDbFields, and the schema must be in
    ''' place before the messages, accounts and reports list use the database. When the modal
    ''' reports list closes, Main returns and the program ends.
    ''' </summary>
    Public Sub Main()

        AppStart()
        LoadLanguageInfo()


        ' A length of 1 means only the executable path is present, so the program was started
        ' without arguments and takes the interactive path through DataInfo.ini and the LogIn
        ' dialog.
        If Environment.GetCommandLineArgs().Length = 1 Then
            ' Val turns a missing or non-numeric DefaultData into 0 and the default "1" into 1.
            ' For example, DefaultData=2 selects the key DataName2 on the next line.
            Dim iniIndex As Integer = Val(GetIniValue("Database", "DefaultData", MySysPaths.AppPath & "\DataInfo.ini", "1"))
            Dim IniDbInfo As String = GetIniValue("Database", "DataName" & iniIndex, MySysPaths.AppPath & "\DataInfo.ini", "")
            ' An entry shaped "server,database;rest" gives the first comma field as the server,
            ' and the second comma field, cut at its first semicolon, as the database name.
            Dim str1 As String = StrPart(IniDbInfo, 1, ",")
            Dim str2 As String = StrPart(StrPart(IniDbInfo, 2, ","), 1, ";")

            SysDbConnection = "Server=" & str1 & ";Database=" & str2 & ";User Id=sa;Password=<db-password>;Encrypt=False;"
            SysDbType = dbTypes.SqlServer

            ' ShowDialog blocks until the dialog closes, so LogInSuccess has been set by the time
            ' it is tested.
            LogIn.ShowDialog()
            ' AppEnd either restarts the application or exits the process, so execution never goes
            ' past this point after a failed login.
            If LogInSuccess <> 1357 Then AppEnd()


        Else

            Dim s As String
            ' The argument path expects a command line containing "1357,DbName,connection
            ' string,userId/adminFlag". The regex keeps everything from the first "1357" to the
            ' end of that line of text.
            s = Environment.CommandLine
            s = Text.RegularExpressions.Regex.Match(s, "1357.+").Value
            Dim sCon As String
            Dim sServer As String
            Dim sDb As String
            Dim sUserData As String


            ' ".+" is greedy and runs to the last comma, so the match covers the whole tail. Field
            ' 3 is then taken as the connection string, which therefore must not contain commas.
            sCon = StrPart(System.Text.RegularExpressions.Regex.Match(s, "1357,.+,[^,]+").Value, 3, ",")


            Dim sUser As String
            Dim sPass As String

            ' Each Match.Value is an empty string when its key is absent, and the keys are matched
            ' case-sensitively. A missing key leaves an empty segment such as ";;" in the rebuilt
            ' string.
            sUser = System.Text.RegularExpressions.Regex.Match(sCon, "User ID=[^;]+").Value
            sPass = System.Text.RegularExpressions.Regex.Match(sCon, "Password=[^;]+").Value

            ' "Data Source" is renamed "Server" and "Initial Catalog" is renamed "Database". For
            ' example, "Data Source=S1;Initial Catalog=D1;User ID=u" yields
            ' "Server=S1;Database=D1;User ID=u;...;Encrypt=False;".
            sServer = System.Text.RegularExpressions.Regex.Match(sCon, "Data Source=[^;]+").Value.Replace("Data Source", "Server")
            sDb = System.Text.RegularExpressions.Regex.Match(sCon, "Initial Catalog=[^;]+").Value.Replace("Initial Catalog", "Database")

            SysDbConnection = sServer & ";" & sDb & ";" & sUser & ";" & sPass & ";Encrypt=False;"
            SysDbType = dbTypes.SqlServer


            Dim st As String = StrPart(s, 1, ",")
            Dim DbName As String = StrPart(s, 2, ",")

            ' Field 4 has the form "id/flag". For example, "5/1" gives UserID 5 and IsAdmin True,
            ' while "5/0" or "5" gives a non-admin user.
            sUserData = StrPart(s, 4, ",")

            MySysUser.UserID = Val(StrPart(sUserData, 1, "/"))
            ' This query runs against the SysDbConnection just built. GetDataS returns Nothing
            ' when no Users row has this ID.
            MySysUser.UserName = GetDataS("Select Name From Users Where ID=" & MySysUser.UserID)
            MySysUser.IsAdmin = Val(StrPart(sUserData, 2, "/")) <> 0
            MySysUser.UserType = CType(IIf(MySysUser.IsAdmin, MySysUser.SysUserType.Admin, MySysUser.SysUserType.User), Byte)
            ' The marker is checked only after the user lookups have already run. End stops the
            ' process at once, without going through AppEnd's settings save.
            If st <> "1357" Then End

        End If

        ' This creates the report tables and views before any form or helper queries them.
        UpdateDbFields()

        MyMsgs.Initialize()

        MySysAccounts.Initialize()


        SysAutoExec()
        MainReportsList.ShowDialog()

    End Sub

    Public Sub SysAutoExec()

    End Sub

    ''' <summary>
    ''' Each call returns a new engine over the current SysDbConnection. SaveReportPrev passes
    ''' UseTransaction=True and pairs it with CommitAndClose/RollbackAndClose, while the read
    ''' helpers pass ConBehavior.AutoClose.
    ''' </summary>
    Public Function GetDataEngin(Optional ByVal UseTransaction As Boolean = False, Optional ByVal ConBehavior As ConBehavior = ConBehavior.None) As IDataAccess
        GetDataEngin = New DataAccessSqlServer(SysDbConnection, UseTransaction, ConBehavior)
    End Function

    ''' <summary>
    ''' Inserts a block of option rows into E_Options: empty rows in group 1, and group-2 rows
    ''' including the named "DB Last Update" and "Temp Admin Pass" entries. DbGetOption and
    ''' DbSetOption then address these rows by ID.
    ''' </summary>
    Public Sub InitialUpdates()

        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand
        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()

            ' The insert runs only while the current date is before the fixed cutoff. In the SQL,
            ' an empty E_Options makes MAX(ID) NULL, the comparison is not true, and nothing is
            ' inserted.
            If Now.Date < #5/5/2015# Then
                Cmd.Connection = DC
                Cmd.CommandText = "IF (SELECT Max(ID) FROM E_Options) < 100 " & _
                    "    Insert Into E_Options (GroupNo, OptionName, [Value]) Values (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), (1,'',''), " & _
                    "                                                               (2,'DB Last Update',''), (2,'Temp Admin Pass',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), " & _
                    " 	    	    	    		    	    	    	    	                        	  (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'',''), (2,'','') "

                Cmd.ExecuteNonQuery()

            End If

            Cmd.Dispose()
            DC.Close()

        Catch ex As Exception
            SayErr(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' ExecuteScalar returns the first column of the first row, Nothing when there are no rows, or
    ''' DBNull for a NULL value. On any error the message is shown and the function returns Nothing.
    ''' </summary>
    Public Function DbGetData(ByVal S As String) As Object
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand

        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = S
            DbGetData = Cmd.ExecuteScalar()
            Cmd.Dispose()
            DC.Close()

        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' The option is looked up by numeric ID. If no row matches, the scalar is Nothing and Nothing
    ''' is returned. Errors are shown, not raised.
    ''' </summary>
    Public Function DbGetOption(ByVal OpID As Integer) As String
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand

        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = "SELECT [Value] FROM E_Options Where ID=" & OpID
            DbGetOption = Cmd.ExecuteScalar
            Cmd.Dispose()
            DC.Close()

        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The value goes in as a parameter, and Nothing is stored as an empty string. An ID with no
    ''' matching row updates nothing and raises no error.
    ''' </summary>
    Public Sub DbSetOption(ByVal OpID As Integer, ByVal OpValue As String)
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand

        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = "Update E_Options Set [Value]=@OpValue Where ID=" & OpID
            Cmd.Parameters.AddWithValue("@OpValue", If(OpValue, ""))
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            DC.Close()

        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' MsAccess is 0 and SqlServer is 1, stored as a Byte.
    ''' </summary>
    Public Enum dbTypes As Byte
        MsAccess
        SqlServer
    End Enum


    ''' <summary>
    ''' MySysPaths.Initialize must run before MySysOptions and CheckSettingsItems, because both read
    ''' files whose paths it supplies.
    ''' </summary>
    Public Sub AppStart()
        Application.EnableVisualStyles()
        MySysPaths.Initialize()
        MySysOptions.Initialize()
        CheckSettingsItems()
    End Sub

    ''' <summary>
    ''' My.Settings is saved before either branch. Application.Restart launches a new instance,
    ''' while Environment.Exit(0) ends the process at once.
    ''' </summary>
    Public Sub AppEnd()
        My.Settings.Save()
        If RestartSysAfterExit Then
            Application.Restart()
        Else
            Environment.Exit(0)
        End If
    End Sub

    ''' <summary>
    ''' Makes sure a child element named NodeName exists under the first node matched by the
    ''' ParentNodeName XPath. An existing element only gets its missing attributes, and the file is
    ''' saved only if something was added. A new element is always saved. A missing file or parent
    ''' node raises an exception here, which is shown as a message.
    ''' </summary>
    Public Sub CheckSettingItem(ByVal SettingFile As String, ByVal ParentNodeName As String, ByVal NodeName As String, ByVal Atts As String)
        Dim xDoc As New XmlDocument, xPar As XmlNode, xNode As XmlNode, DocChanged As Boolean = False
        Try
            xDoc.Load(SettingFile)
            xPar = xDoc.SelectSingleNode(ParentNodeName)
            ' Only the first child with a matching name is updated, even if several exist.
            For Each xNode In xPar.ChildNodes
                If xNode.Name = NodeName Then
                    UpdateNodeAtt(xDoc, xNode, Atts, DocChanged)
                    If DocChanged Then xDoc.Save(SettingFile)
                    Exit Sub
                End If
            Next
            '------ node not found -----------------
            Dim NewNode As XmlNode
            NewNode = xDoc.CreateElement(NodeName)
            xPar.AppendChild(NewNode)
            UpdateNodeAtt(xDoc, NewNode, Atts, DocChanged)
            xDoc.Save(SettingFile)
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Atts has the form "name,value;name,value". Attributes that already exist keep their current
    ''' values, and only absent ones are added. For example, "AccID,;BankRate,0" adds AccID="" and
    ''' BankRate="0" when missing. An empty Atts returns without touching DocChanged.
    ''' </summary>
    Public Sub UpdateNodeAtt(ByVal xDoc As XmlDocument, ByRef xNode As XmlNode, ByVal Atts As String, ByRef DocChanged As Boolean)
        If Atts = "" Then Exit Sub
        Dim AttName As String, AttValue As String, xAtt As XmlAttribute
        Dim ArrData() As String = Atts.Split(";"c)
        For Each f In ArrData
            AttName = StrPart(f, 1, ",")
            AttValue = StrPart(f, 2, ",")
            If xNode.Attributes(AttName) Is Nothing Then
                xAtt = xDoc.CreateAttribute(AttName)
                xAtt.Value = AttValue
                xNode.Attributes.Append(xAtt)
                DocChanged = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Besides the bank-account defaults, this makes sure the Splits section exists so that
    ''' LoadSplitDims and SaveSplitDims can find "//DimsInfo/Splits". The Forms, Grids and
    ''' InputGrids sections are not created here.
    ''' </summary>
    Public Sub CheckSettingsItems()
        CheckSettingItem(MySysPaths.SysSettings, "//DefAcc", "BankAcc", "AccID,")
        CheckSettingItem(MySysPaths.SysSettings, "//DefAcc", "BankComAcc", "AccID,;BankRate,0")

        CheckSettingItem(MySysPaths.DimsInfo, "//DimsInfo", "Splits", "")
    End Sub

    ''' <summary>
    ''' Reads the language file path from SysSettings and loads the language name, direction and
    ''' normal font from it. An empty path, or any failure such as a missing node or attribute,
    ''' leaves File and Name empty and Direction set to Right.
    ''' </summary>
    Public Sub LoadLanguageInfo()
        Dim xDoc As New XmlDocument
        Try
            xDoc.Load(MySysPaths.SysSettings)
            MySysLanguage.File = xDoc.SelectSingleNode("//General/SysLanguage").Attributes("LangFile").Value
            '--- check valid lang file
            If MySysLanguage.File <> "" Then
                xDoc.Load(MySysLanguage.File)

                Dim xLangAtt As XmlNode
                xLangAtt = xDoc.SelectSingleNode("//Info/LangAtt")
                MySysLanguage.Name = xLangAtt.Attributes("Name").Value
                ' "L" maps to Left, and any other value, including lowercase "l", maps to Right.
                MySysLanguage.Direction = CType(IIf(xLangAtt.Attributes("Direction").Value = "L", MySysLanguage.LangDir.Left, MySysLanguage.LangDir.Right), Byte)

                Dim xNode As XmlNode
                xNode = xDoc.SelectSingleNode("//Info/NormalFont")
                Dim FN As String = xNode.Attributes("Name").Value
                ' Val parses with '.' as the decimal point, so Size "10.5" gives 10.5. A Bold
                ' value of "0" or a non-numeric value gives Regular, and any other number gives
                ' Bold.
                Dim FS As Single = Val(xNode.Attributes("Size").Value)
                Dim FY As FontStyle = CType(IIf(Val(xNode.Attributes("Bold").Value) = 0, FontStyle.Regular, FontStyle.Bold), FontStyle)
                MySysLanguage.NormalFont = New Font(FN, FS, FY)

            Else
                MySysLanguage.File = ""
                MySysLanguage.Name = ""
                MySysLanguage.Direction = MySysLanguage.LangDir.Right
            End If
        Catch ex As Exception
            SayErr(Trans("تعذر تحميل بيانات اللغة، وسيتم العمل بالافتراضي") & vbCrLf & vbCrLf & ex.Message)
            MySysLanguage.File = ""
            MySysLanguage.Name = ""
            MySysLanguage.Direction = MySysLanguage.LangDir.Right
        End Try
    End Sub

    Private Sub GetDatabaseConnection()

    End Sub

    ''' <summary>
    ''' Returns the Name attribute of Info/LangAtt from the given file. Both catch branches behave
    ''' the same: they show the message and return "".
    ''' </summary>
    Public Function LangName(ByVal fiName As String) As String
        Try
            Dim xDoc As New XmlDocument
            xDoc.Load(fiName)
            Return xDoc.SelectSingleNode("//Info/LangAtt").Attributes("Name").Value
        Catch ex As XmlException
            SayErr(ex.Message)
            Return ""
        Catch ex As Exception
            SayErr(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' A Direction of 0 adds MessageBoxOptions.RightAlign. Any other value uses the default layout.
    ''' The caption is always MyMsgs.SysName.
    ''' </summary>
    Public Function SayMsg(ByVal text As String, ByVal icon As MessageBoxIcon, ByVal buttons As MessageBoxButtons, ByVal defaultButton As MessageBoxDefaultButton) As DialogResult
        If MySysLanguage.Direction = 0 Then
            Return MessageBox.Show(text, MyMsgs.SysName, buttons, icon, defaultButton, MessageBoxOptions.RightAlign)
        Else
            Return MessageBox.Show(text, MyMsgs.SysName, buttons, icon, defaultButton)
        End If
    End Function

    ''' <summary>
    ''' This is the same direction rule as the overload above, with a fixed OK button and
    ''' Information icon.
    ''' </summary>
    Public Function SayMsg(ByVal text As String) As DialogResult
        If MySysLanguage.Direction = 0 Then
            Return MessageBox.Show(text, MyMsgs.SysName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.RightAlign)
        Else
            Return MessageBox.Show(text, MyMsgs.SysName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Function

    ''' <summary>
    ''' This is the same direction rule, with an OK button and the Error icon. Every helper in this
    ''' module reports its failures through this function.
    ''' </summary>
    Public Function SayErr(ByVal text As String) As DialogResult
        If MySysLanguage.Direction = 0 Then
            Return MessageBox.Show(text, MyMsgs.SysName, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.RightAlign)
        Else
            Return MessageBox.Show(text, MyMsgs.SysName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Function

    ''' <summary>
    ''' The query must return columns named fID and fName, which become the column's DataMap with a
    ''' Long data type. A connection passed in Dc is used and left open. Otherwise a private one is
    ''' opened and closed. The open happens before the Try, so a failure to connect reaches the
    ''' caller.
    ''' </summary>
    Public Sub SetFgComboListDB(ByRef fgCol As C1.Win.C1FlexGrid.Column, ByVal SqlStr As String, Optional ByRef Dc As SqlConnection = Nothing, Optional ByVal EmptyKey As Integer = -999)
        Dim Con As SqlConnection = New SqlConnection, Cmd As New SqlCommand, R As SqlDataReader, D As New Specialized.ListDictionary
        If Dc Is Nothing Then
            Con.ConnectionString = SysDbConnection
            Con.Open()
        Else
            Con = Dc
        End If
        Try
            Cmd.Connection = Con
            Cmd.CommandText = SqlStr
            R = Cmd.ExecuteReader()
            ' -999 means "no empty entry". Any other EmptyKey adds a blank-text entry first, so
            ' EmptyKey 0 maps 0 to "".
            If EmptyKey <> -999 Then D.Add(CLng(EmptyKey), "")
            Do While R.Read()
                ' A duplicate fID makes ListDictionary.Add throw. The catch then shows the error
                ' and leaves DataType and DataMap unchanged.
                D.Add(R("fID"), R("fName"))
            Loop
            R.Close()
            Cmd.Dispose()
            If Dc Is Nothing Then Con.Close()
            fgCol.DataType = GetType(Long)
            fgCol.DataMap = D
        Catch ex As Exception
            If R IsNot Nothing Then R.Close()
            If Dc Is Nothing Then Con.Close()
            SayErr(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' This builds the DataMap from the list in list order. A duplicate ItemID throws from Add, and
    ''' with no Try here the exception reaches the caller.
    ''' </summary>
    Public Sub SetFgComboList(ByRef fgCol As C1.Win.C1FlexGrid.Column, ByVal ItemsList As List(Of SysItem), Optional ByVal EmptyKey As Integer = -999)
        Dim D As New Specialized.ListDictionary
        If EmptyKey <> -999 Then D.Add(EmptyKey, "")
        For Each I In ItemsList
            D.Add(I.ItemID, I.ItemName)
        Next
        fgCol.DataType = GetType(Integer)
        fgCol.DataMap = D
    End Sub

    ''' <summary>
    ''' Each item has the form "column‚value". The part before the separator selects the cell column
    ''' in the new last row, and the part after it is written there. Tag is "Process" while cells
    ''' are written and is cleared to "" afterwards.
    ''' </summary>
    Public Sub fgAddItem(ByVal fg As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ParamArray RowItems() As String)
        fg.Tag = "Process"
        fg.AddItem("")
        Dim rr As Integer = fg.Rows.Count - 1
        For Each ri In RowItems
            fg(rr, StrPart(ri, 1, "‚")) = StrPart(ri, 2, "‚")
        Next
        fg.Tag = ""
    End Sub

    ''' <summary>
    ''' Inserts the empty row at index r and fills it the same way as fgAddItem, but leaves Tag
    ''' untouched.
    ''' </summary>
    Public Sub fgAddItemR(ByVal fg As C1.Win.C1FlexGrid.C1FlexGrid, ByVal r As Integer, ByVal ParamArray RowItems() As String)
        fg.AddItem("", r)
        For Each ri In RowItems
            fg(r, StrPart(ri, 1, "‚")) = StrPart(ri, 2, "‚")
        Next
    End Sub

    ''' <summary>
    ''' CChar keeps only the first character of AddItemSeparator, so an empty string fails here.
    ''' Existing items are not cleared.
    ''' </summary>
    Public Sub PrepareC1Combo(ByVal c As C1.Win.C1List.C1Combo, ByVal AddItemSeparator As String, ByVal ColumnHeaders As Boolean, ByVal DataMode As C1.Win.C1List.DataModeEnum)
        c.AddItemSeparator = CChar(AddItemSeparator)
        c.ColumnHeaders = ColumnHeaders
        c.DataMode = DataMode
        c.ExtendRightColumn = True
        c.ComboStyle = C1.Win.C1List.ComboStyleEnum.DropdownList
    End Sub

    ''' <summary>
    ''' Selects the first row whose trimmed text in column col equals s. s itself is not trimmed. If
    ''' nothing matches, the current row is unchanged.
    ''' </summary>
    Public Sub SetComboItem(ByVal c As C1.Win.C1List.C1Combo, ByVal s As String, ByVal col As Integer)
        Dim i As Integer
        For i = 0 To c.ListCount - 1
            c.Columns(col).CellText(i)
            If Trim(c.Columns(col).CellText(i)) = s Then
                ' When the current row is 0 or less, the row is moved to the last item and back to
                ' 0 first. This makes the final assignment a real row change.
                If c.Row <= 0 Then
                    c.Row = c.ListCount - 1
                    c.Row = 0
                End If
                c.Row = i
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The query must return columns fList and fID. Each item is stored as "text‚id", and the id
    ''' column is hidden afterwards. The list is cleared first, so repeated calls replace the items
    ''' rather than adding to them.
    ''' </summary>
    Public Sub FillC1Combo(ByVal c As C1.Win.C1List.C1Combo, ByVal FillDataSql As String, Optional ByVal EmptyID As Integer = -9999)
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand
        c.AddItemSeparator = CChar(sComa)
        c.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        c.ColumnHeaders = False
        c.ExtendRightColumn = True
        c.ComboStyle = C1.Win.C1List.ComboStyleEnum.DropdownList

        c.SuspendBinding()
        c.ClearItems()
        ' -9999 means "no empty entry". For example, EmptyID 0 adds "‚0", an item with blank text
        ' and key 0.
        If EmptyID <> -9999 Then c.AddItem(sComa & EmptyID)

        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = FillDataSql
            Dim r As SqlDataReader = Cmd.ExecuteReader()
            While r.Read()
                c.AddItem(r("fList") & sComa & r("fID"))
            End While
            r.Close()
            Cmd.Dispose()
            DC.Close()
            c.ResumeBinding()
        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try
        If c.Splits(0).DisplayColumns.Count > 1 Then
            c.Splits(0).DisplayColumns(1).Visible = False
        End If
        c.ResumeBinding()
    End Sub

    ''' <summary>
    ''' Finds the form entry in "//DimsInfo/Forms" whose name and job match, and applies it. With ws
    ''' 0, top and left are applied when 0 or more, and height and width only when positive. A ws of
    ''' 1 or 2 sets WindowState, for example 2 maximizes, and the stored bounds are ignored.
    ''' </summary>
    Public Sub LoadFormDims(ByVal f As Form, Optional ByVal job As String = "")
        Dim xDoc As New XmlDocument, xPar As XmlNode, xItem As XmlNode
        Dim FT As Long, FL As Long, FH As Long, FW As Long, WS As Integer
        Try
            xDoc.Load(MySysPaths.DimsInfo)
            xPar = xDoc.SelectSingleNode("//DimsInfo/Forms")
            For Each xItem In xPar.ChildNodes
                If xItem.Attributes("name").Value = f.Name AndAlso xItem.Attributes("job").Value = job Then
                    FT = Val(xItem.Attributes("t").Value)
                    FL = Val(xItem.Attributes("l").Value)
                    FH = Val(xItem.Attributes("h").Value)
                    FW = Val(xItem.Attributes("w").Value)
                    WS = Val(xItem.Attributes("ws").Value)

                    If WS = 0 Then
                        If FT >= 0 Then f.Top = FT
                        If FL >= 0 Then f.Left = FL
                        If FH > 0 Then f.Height = FH
                        If FW > 0 Then f.Width = FW
                    ElseIf WS = 2 OrElse WS = 1 Then
                        f.WindowState = WS
                    End If


                    Exit For
                End If
            Next

        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the first matching form entry, or appends a new one by rebuilding the parent's
    ''' InnerXml. WindowState is written as its number, which LoadFormDims reads back with Val.
    ''' </summary>
    Public Sub SaveFormDims(ByVal f As Form, Optional ByVal job As String = "")
        Dim xDoc As New XmlDocument, xPar As XmlNode, xItem As XmlNode
        Try
            xDoc.Load(MySysPaths.DimsInfo)
            xPar = xDoc.SelectSingleNode("//DimsInfo/Forms")
            For Each xItem In xPar.ChildNodes
                If xItem.Attributes("name").Value = f.Name AndAlso xItem.Attributes("job").Value = job Then
                    xItem.Attributes("ws").Value = f.WindowState
                    xItem.Attributes("t").Value = f.Top
                    xItem.Attributes("l").Value = f.Left
                    xItem.Attributes("h").Value = f.Height
                    xItem.Attributes("w").Value = f.Width
                    xDoc.Save(MySysPaths.DimsInfo)
                    Exit Sub
                End If
            Next
            xPar.InnerXml = xPar.InnerXml & vbCrLf & "    <form name='" & f.Name & "' job='" & job & "' t='" & f.Top & "' l='" & f.Left & "' h='" & f.Height & "' w='" & f.Width & "' ws='" & f.WindowState & "' />" & vbCrLf & "  "
            xDoc.Save(MySysPaths.DimsInfo)

        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The cols attribute uses the format written by SaveGridDims, "name;width;index,...". For
    ''' example, "Qty;60;3" sets Qty to width 60 and moves it to column 3. Each column is applied in
    ''' its own Try, so a column that no longer exists is skipped silently.
    ''' </summary>
    Public Sub LoadGridDims(ByVal fg As C1.Win.C1FlexGrid.C1FlexGrid, ByVal fName As String, Optional ByVal fJob As String = "")
        Dim xDoc As New XmlDocument, xPar As XmlNode, xItem As XmlNode, arrCols As Array
        Try
            xDoc.Load(MySysPaths.DimsInfo)
            xPar = xDoc.SelectSingleNode("//DimsInfo/Grids")
            For Each xItem In xPar.ChildNodes
                If xItem.Attributes("fname").Value = fName AndAlso xItem.Attributes("fjob").Value = fJob AndAlso xItem.Attributes("gname").Value = fg.Name Then
                    arrCols = xItem.Attributes("cols").Value.Split(","c)
                    If arrCols.Length > 0 Then
                        For c = 0 To arrCols.GetUpperBound(0)
                            Try
                                fg.Cols(StrPart(arrCols(c), 1, ";")).Width = Val(StrPart(arrCols(c), 2, ";"))
                                fg.Cols(StrPart(arrCols(c), 1, ";")).Move(Val(StrPart(arrCols(c), 3, ";")))
                            Catch ex As Exception
                            End Try
                        Next
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only columns from 0 to RightCol are saved. Unnamed columns and columns whose Format is
    ''' "SysHide" are skipped. For example, Name at index 1 with width 120 and Qty at index 2 with
    ''' width 60 give "Name;120;1,Qty;60;2" once the trailing comma is removed.
    ''' </summary>
    Public Sub SaveGridDims(ByVal fg As C1.Win.C1FlexGrid.C1FlexGrid, ByVal fName As String, Optional ByVal fJob As String = "")
        Dim xDoc As New XmlDocument, xPar As XmlNode, xItem As XmlNode, Dims As String = ""
        For i = 0 To fg.RightCol
            If fg.Cols(i).Name <> "" AndAlso fg.Cols(i).Format <> "SysHide" Then
                Dims &= fg.Cols(i).Name & ";" & fg.Cols(i).Width & ";" & i & ","
            End If
        Next
        If Dims.EndsWith(",") Then Dims = Dims.Substring(0, Dims.Length - 1)
        Try
            xDoc.Load(MySysPaths.DimsInfo)
            xPar = xDoc.SelectSingleNode("//DimsInfo/Grids")
            For Each xItem In xPar.ChildNodes
                If xItem.Attributes("fname").Value = fName AndAlso xItem.Attributes("fjob").Value = fJob AndAlso xItem.Attributes("gname").Value = fg.Name Then
                    xItem.Attributes("cols").Value = Dims
                    xDoc.Save(MySysPaths.DimsInfo)
                    Exit Sub
                End If
            Next
            xPar.InnerXml = xPar.InnerXml & vbCrLf & "    <grid fname='" & fName & "' fjob='" & fJob & "' gname='" & fg.Name & "' cols='" & Dims & "' />" & vbCrLf & "  "
            xDoc.Save(MySysPaths.DimsInfo)
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This has no Exit For, so every matching entry is passed to SetUsedRows in document order,
    ''' and the last one applied wins.
    ''' </summary>
    Public Sub LoadIgDims(ByVal ig As InputGrid, ByVal fName As String, Optional ByVal fJob As String = "")
        Dim xDoc As New XmlDocument, xPar As XmlNode, xItem As XmlNode, Items As String
        Try
            xDoc.Load(MySysPaths.DimsInfo)
            xPar = xDoc.SelectSingleNode("//DimsInfo/InputGrids")
            For Each xItem In xPar.ChildNodes
                If xItem.Attributes("fname").Value = fName AndAlso xItem.Attributes("fjob").Value = fJob AndAlso xItem.Attributes("gname").Value = ig.Name Then
                    Items = xItem.Attributes("items").Value
                    ig.SetUsedRows(Items)
                End If
            Next
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the string from ig.GetUsedRows in the matching entry's items attribute, or appends a
    ''' new ig entry when none matches.
    ''' </summary>
    Public Sub SaveIgDims(ByVal ig As InputGrid, ByVal fName As String, Optional ByVal fJob As String = "")
        Dim xDoc As New XmlDocument, xPar As XmlNode, xItem As XmlNode
        Try
            xDoc.Load(MySysPaths.DimsInfo)
            xPar = xDoc.SelectSingleNode("//DimsInfo/InputGrids")
            For Each xItem In xPar.ChildNodes
                If xItem.Attributes("fname").Value = fName AndAlso xItem.Attributes("fjob").Value = fJob AndAlso xItem.Attributes("gname").Value = ig.Name Then
                    xItem.Attributes("items").Value = ig.GetUsedRows()
                    xDoc.Save(MySysPaths.DimsInfo)
                    Exit Sub
                End If
            Next
            xPar.InnerXml = xPar.InnerXml & vbCrLf & "    <ig fname='" & fName & "' fjob='" & fJob & "' gname='" & ig.Name & "' items='" & ig.GetUsedRows & "' />" & vbCrLf & "  "
            xDoc.Save(MySysPaths.DimsInfo)
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The panels attribute has the format "name;width;height,...". Each stored panel is matched by
    ''' name, and names with no matching panel are ignored. Unlike LoadGridDims, there is no
    ''' per-item Try, so one bad entry stops the rest.
    ''' </summary>
    Public Sub LoadSplitDims(ByVal splt As C1.Win.C1SplitContainer.C1SplitContainer, ByVal fName As String, Optional ByVal fJob As String = "")
        Dim xDoc As New XmlDocument, xPar As XmlNode, xItem As XmlNode, arrCols As Array
        Try
            xDoc.Load(MySysPaths.DimsInfo)
            xPar = xDoc.SelectSingleNode("//DimsInfo/Splits")
            Dim PName As String, PW As Integer, PH As Integer
            For Each xItem In xPar.ChildNodes
                If xItem.Attributes("fname").Value = fName AndAlso xItem.Attributes("fjob").Value = fJob AndAlso xItem.Attributes("sname").Value = splt.Name Then
                    arrCols = xItem.Attributes("panels").Value.Split(","c)
                    If arrCols.Length > 0 Then
                        For c = 0 To arrCols.GetUpperBound(0)
                            PName = StrPart(arrCols(c), 1, ";")
                            PW = Val(StrPart(arrCols(c), 2, ";"))
                            PH = Val(StrPart(arrCols(c), 3, ";"))
                            For i = 0 To splt.Panels.Count - 1
                                If splt.Panels(i).Name = PName Then
                                    splt.Panels(i).Width = PW
                                    splt.Panels(i).Height = PH
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Every panel is saved, for example "P1;200;300,P2;150;300", in the format LoadSplitDims
    ''' reads.
    ''' </summary>
    Public Sub SaveSplitDims(ByVal splt As C1.Win.C1SplitContainer.C1SplitContainer, ByVal fName As String, Optional ByVal fJob As String = "")
        Dim xDoc As New XmlDocument, xPar As XmlNode, xItem As XmlNode, Dims As String = ""
        For i = 0 To splt.Panels.Count - 1
            Dims &= splt.Panels(i).Name & ";" & splt.Panels(i).Width & ";" & splt.Panels(i).Height & ","
        Next
        If Dims.EndsWith(",") Then Dims = Dims.Substring(0, Dims.Length - 1)
        Try
            xDoc.Load(MySysPaths.DimsInfo)
            xPar = xDoc.SelectSingleNode("//DimsInfo/Splits")
            For Each xItem In xPar.ChildNodes
                If xItem.Attributes("fname").Value = fName AndAlso xItem.Attributes("fjob").Value = fJob AndAlso xItem.Attributes("sname").Value = splt.Name Then
                    xItem.Attributes("panels").Value = Dims
                    xDoc.Save(MySysPaths.DimsInfo)
                    Exit Sub
                End If
            Next
            xPar.InnerXml = xPar.InnerXml & vbCrLf & "    <split fname='" & fName & "' fjob='" & fJob & "' sname='" & splt.Name & "' panels='" & Dims & "' />" & vbCrLf & "  "
            xDoc.Save(MySysPaths.DimsInfo)
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Brings S_Prev in line with MySysUser.UserPrevs in three passes: refresh TreeIndex or mark a
    ''' row "Deleted", add rows for missing names, then delete the marked rows. SqlCommandBuilder
    ''' generates the commands that DA.Update sends, so S_Prev needs a primary key for the update
    ''' and delete commands.
    ''' </summary>
    Public Sub SyncPrevTable()
        Dim DC As SqlConnection = New SqlConnection, DA As New SqlDataAdapter, DS As New DataSet, Cmd As New SqlCommand
        Dim PrevN As String, Exist As Boolean = False
        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC

            Cmd = New SqlCommand("SELECT * FROM S_Prev", DC)
            DA = New SqlDataAdapter(Cmd)
            Dim CB As SqlCommandBuilder = New SqlCommandBuilder(DA)
            DA.Fill(DS, "S_Prev")

            Dim dr As DataRow

            '------------ Edit sysPrev sub prevs -----------------------------------
            For i = 0 To DS.Tables("S_Prev").Rows.Count - 1
                PrevN = DS.Tables("S_Prev").Rows(i).Item("PrevN")
                For p = 0 To MySysUser.UserPrevs.Count - 1
                    If MySysUser.UserPrevs(p).Name = PrevN Then
                        DS.Tables("S_Prev").Rows(i).Item("TreeIndex") = MySysUser.UserPrevs(p).TreeIndex
                        Exist = True
                        Exit For
                    End If
                Next
                ' The marker text is compared by the third pass. Exist must be reset for every
                ' row, or one match would protect all the rows after it.
                If Not Exist Then DS.Tables("S_Prev").Rows(i).Item("PrevN") = "Deleted"
                Exist = False ' reset varible
            Next
            '------------------------------------------------------------------------
            Exist = False ' reset varible

            '------------ Add prevs not exis in sysPrev sub prevs ------------------
            For u = 0 To MySysUser.UserPrevs.Count - 1
                PrevN = MySysUser.UserPrevs(u).Name
                For i = 0 To DS.Tables("S_Prev").Rows.Count - 1
                    If DS.Tables("S_Prev").Rows(i).Item("PrevN") = PrevN Then
                        Exist = True
                        Exit For
                    End If
                Next
                If Not Exist Then
                    dr = DS.Tables("S_Prev").NewRow()
                    dr.Item("PrevN") = PrevN
                    dr.Item("PrevL") = ""
                    dr.Item("TreeIndex") = MySysUser.UserPrevs(u).TreeIndex
                    dr.Item("TreeLevel") = MySysUser.UserPrevs(u).TreeLevel
                    ' A new privilege starts with a string of 100 "0" characters in UsersPrev and
                    ' with Mask 1.
                    dr.Item("UsersPrev") = StrDup(100, "0")
                    dr.Item("Mask") = 1
                    DS.Tables("S_Prev").Rows.Add(dr)
                End If
                Exist = False ' reset varible
            Next
            '------------------------------------------------------------------------
            Exist = False ' reset varible

            '------------ check for deleted prevs and delete them ------------------
            For i = 0 To DS.Tables("S_Prev").Rows.Count - 1
                ' Delete only marks fetched rows for deletion, so Rows.Count stays stable while
                ' this loop runs.
                If DS.Tables("S_Prev").Rows(i).Item("PrevN") = "Deleted" Then _
                    DS.Tables("S_Prev").Rows(i).Delete()
            Next
            '------------------------------------------------------------------------

            DA.Update(DS.Tables("S_Prev"))
            CB.Dispose()

            DS.Dispose()
            DA.Dispose()
            DC.Close()
        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the Reports and UsersReportsPrev tables and five views when they are missing, so it
    ''' can run safely on every start. The steps run in sequence on one connection, and an error in
    ''' one step skips all the later ones.
    ''' </summary>
    Public Sub UpdateDbFields()
        Dim DC As New SqlConnection, Cmd As New SqlCommand

        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC

            Dim SQLstr As String

            ' The table check looks in INFORMATION_SCHEMA.COLUMNS for any column of a table with
            ' this name. The Prev column defaults to 200 "0" characters.
            SQLstr = "IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Reports') " & _
             "  Begin " & _
             "     SET ANSI_NULLS ON     SET QUOTED_IDENTIFIER ON     SET ANSI_PADDING ON     CREATE TABLE [dbo].[Reports] (        [ID] [bigint] IDENTITY(1,1) NOT NULL,        [RepName] [nvarchar](150) NOT NULL,        [RepCat] [nvarchar](100) NOT NULL,        [CrData] [nvarchar](max) NOT NULL,        [QrData] [nvarchar](max) NOT NULL,        [TreeLevel] [bigint] NOT NULL ,        [Prev] [nvarchar](250) NOT NULL,     CONSTRAINT [PK_Reports] PRIMARY KEY CLUSTERED     (        [ID] ASC    ) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY]     SET ANSI_PADDING OFF     ALTER TABLE [dbo].[Reports] ADD  CONSTRAINT [DF_Reports_RepName]  DEFAULT ('') FOR [RepName]     ALTER TABLE [dbo].[Reports] ADD  CONSTRAINT [DF_Reports_RepCat]  DEFAULT ('') FOR [RepCat]     ALTER TABLE [dbo].[Reports] ADD  CONSTRAINT [DF_Reports_CrData]  DEFAULT ('') FOR [CrData]     ALTER TABLE [dbo].[Reports] ADD  CONSTRAINT [DF_Reports_QrData]  DEFAULT ('') FOR [QrData]     ALTER TABLE [dbo].[Reports] ADD  CONSTRAINT [DF_Reports_TreeLevel]  DEFAULT (0) FOR [TreeLevel]     ALTER TABLE [dbo].[Reports] ADD  CONSTRAINT [DF_Reports_Prev]  DEFAULT ('" & StrDup(200, "0") & "') FOR [Prev]  " & _
                            " End "
            Cmd.CommandText = SQLstr
            Cmd.ExecuteNonQuery()

            SQLstr = "IF NOT EXISTS(SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'UsersReportsPrev') " & _
             "  Begin     SET ANSI_NULLS ON     SET QUOTED_IDENTIFIER ON     SET ANSI_PADDING ON     CREATE TABLE [dbo].[UsersReportsPrev](        [UserID] [bigint] NOT NULL,        [ReportID] [bigint] NOT NULL,        [Prev] [int] NOT NULL) ON [PRIMARY]     SET ANSI_PADDING OFF     ALTER TABLE [dbo].[UsersReportsPrev] ADD  CONSTRAINT [DF_UsersReportsPrev_UserID]  DEFAULT ((0)) FOR [UserID]     ALTER TABLE [dbo].[UsersReportsPrev] ADD  CONSTRAINT [DF_UsersReportsPrev_ReportID]  DEFAULT ((0)) FOR [ReportID]     ALTER TABLE [dbo].[UsersReportsPrev] ADD  CONSTRAINT [DF_UsersReportsPrev_Prev]  DEFAULT ((0)) FOR [Prev]  " & _
                     " End "
            Cmd.CommandText = SQLstr
            Cmd.ExecuteNonQuery()

            Cmd.CommandText = "Select OBJECT_ID ('StMovesSumType', 'V')"
            ' OBJECT_ID returns NULL for a missing view. ExecuteScalar gives DBNull, IsNumeric
            ' rejects it, and SafeN returns 0, so the view is created.
            If SafeN(Cmd.ExecuteScalar()) = 0 Then
                SQLstr = "CREATE VIEW [dbo].[StMovesSumType] AS SELECT InvType, SumSign FROM dbo.FixedGroupsItems WHERE (GroupID = 101) "
                Cmd.CommandText = SQLstr
                Cmd.ExecuteNonQuery()
            End If

            Cmd.CommandText = "Select OBJECT_ID ('ItemsGroups', 'V')"
            If SafeN(Cmd.ExecuteScalar()) = 0 Then
                SQLstr = "CREATE VIEW [dbo].[ItemsGroups] AS SELECT FixedGroupsItems.ID, FixedGroupsItems.GroupID, FixedGroupsItems.Name FROM FixedGroupsItems Left Join FixedGroups ON FixedGroups.ID=FixedGroupsItems.GroupID Where FixedGroups.GroupType=3 "
                Cmd.CommandText = SQLstr
                Cmd.ExecuteNonQuery()
            End If

            Cmd.CommandText = "Select OBJECT_ID ('CustsGroups', 'V')"
            If SafeN(Cmd.ExecuteScalar()) = 0 Then
                SQLstr = "CREATE VIEW [dbo].[CustsGroups] AS SELECT FixedGroupsItems.ID, FixedGroupsItems.GroupID, FixedGroupsItems.Name FROM FixedGroupsItems Left Join FixedGroups ON FixedGroups.ID=FixedGroupsItems.GroupID Where FixedGroups.GroupType=1 "
                Cmd.CommandText = SQLstr
                Cmd.ExecuteNonQuery()
            End If

            Cmd.CommandText = "Select OBJECT_ID ('VendsGroups', 'V')"
            If SafeN(Cmd.ExecuteScalar()) = 0 Then
                SQLstr = "CREATE VIEW [dbo].[VendsGroups] AS SELECT FixedGroupsItems.ID, FixedGroupsItems.GroupID, FixedGroupsItems.Name FROM FixedGroupsItems Left Join FixedGroups ON FixedGroups.ID=FixedGroupsItems.GroupID Where FixedGroups.GroupType=2 "
                Cmd.CommandText = SQLstr
                Cmd.ExecuteNonQuery()
            End If

            Cmd.CommandText = "Select OBJECT_ID ('PriceLists', 'V')"
            If SafeN(Cmd.ExecuteScalar()) = 0 Then
                SQLstr = "CREATE VIEW [dbo].[PriceLists] AS SELECT ID, Name, Cur, PriceListType, PriceListPercent FROM FixedGroups Where FixedGroups.GroupType=5 "
                Cmd.CommandText = SQLstr
                Cmd.ExecuteNonQuery()
            End If

            DC.Close()
            Cmd.Dispose()

        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads only the column schema by selecting with (1=0). If fld already exists, it returns
    ''' without changes. Otherwise it adds the column and sets every row to InitValue, which is
    ''' inserted as raw SQL text, for example "0" or "''".
    ''' </summary>
    Private Sub AddField(ByVal TB As String, ByVal fld As String, ByVal Ftype As String, ByVal InitValue As String)
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand
        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = "SELECT * FROM " & TB & " Where (1=0) "
            Dim R As SqlDataReader = Cmd.ExecuteReader()
            For i = 0 To R.FieldCount - 1
                If R.GetName(i) = fld Then
                    R.Close()
                    Cmd.Dispose()
                    DC.Close()
                    Exit Sub
                End If
            Next
            R.Close()
            Cmd.CommandText = "Alter Table " & TB & " ADD " & fld & " " & Ftype
            Cmd.ExecuteNonQuery()
            Cmd.CommandText = "Update " & TB & " Set " & fld & "=" & InitValue
            Cmd.ExecuteNonQuery()
            R.Close()
            Cmd.Dispose()
            DC.Close()

        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The input is first passed through SafeN. Zero returns ZeroValue, which is "" by default.
    ''' Otherwise Str adds a leading space for non-negative numbers: 5 gives " 5" and -5 gives "-5".
    ''' </summary>
    Public Function FormatN(ByVal x As Object, Optional ByVal ZeroValue As Object = "") As String
        x = SafeN(x)
        If x = 0 Then
            Return ZeroValue
        Else
            Return Str(x)
        End If
    End Function

    ''' <summary>
    ''' IsNumeric guards Val, so Nothing, DBNull and non-numeric text all give 0, while "12.5" gives
    ''' 12.5.
    ''' </summary>
    Public Function SafeN(ByVal X As Object) As Double
        If IsNumeric(X) Then
            Return Val(X)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' DBNull and Nothing both become "". Any other value is converted to String implicitly, so 5
    ''' gives "5".
    ''' </summary>
    Public Function SafeS(ByVal s As Object) As String
        If IsDBNull(s) Then
            Return ""
        ElseIf s Is Nothing Then
            Return ""
        Else
            Return s
        End If
    End Function

    '-------------------------------------------------------------------------------------- DB OTHER FUNCs ----------------------------------------------------------------------------------------------------
    Public Sub ExecSql(ByVal Qstr As String)
        ' Errors are shown to the user and not raised, so callers cannot tell whether the
        ' statement ran.
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand
        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC

            Cmd.CommandText = Qstr
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            DC.Close()
        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, converted to the declared return type. On error,
    ''' the message is shown and the default value, 0, is returned.
    ''' </summary>
    Public Function GetData(ByVal Qstr As String) As VariantType
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand
        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = Qstr
            GetData = Cmd.ExecuteScalar()
            Cmd.Dispose()
            DC.Close()
        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a reader and returns column 0 of the first row, or Nothing when there are no rows. A
    ''' NULL column comes back as DBNull.
    ''' </summary>
    Public Function GetDataS(ByVal Qstr As String) As Object
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand
        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = Qstr
            Dim rd As SqlDataReader = Cmd.ExecuteReader()
            If rd.Read Then
                GetDataS = rd(0)
            Else
                GetDataS = Nothing
            End If
            rd.Close()
            Cmd.Dispose()
            DC.Close()
        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The array has one slot per column. When there is no row, every slot stays Nothing. On error,
    ''' the function returns Nothing.
    ''' </summary>
    Public Function GetData2(ByVal Qstr As String) As Array
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand
        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = Qstr
            Dim rd As SqlDataReader = Cmd.ExecuteReader()
            Dim A(rd.FieldCount - 1) As Object
            If rd.Read Then rd.GetValues(A)
            GetData2 = A
            rd.Close()
            Cmd.Dispose()
            DC.Close()
        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns one Object array per row, or Nothing when there are no rows or an error occurs,
    ''' never an empty array.
    ''' </summary>
    Public Function GetData3(ByVal Qstr As String) As Array
        Dim DC As SqlConnection = New SqlConnection, Cmd As New SqlCommand, rd As SqlDataReader
        Dim A As New List(Of Object)
        Try
            DC.ConnectionString = SysDbConnection
            DC.Open()
            Cmd.Connection = DC
            Cmd.CommandText = Qstr
            rd = Cmd.ExecuteReader()
            Dim Rr(rd.FieldCount - 1) As Object
            While rd.Read()
                rd.GetValues(Rr)
                ' The Rr buffer is reused for every row. Without Clone, every list entry would be
                ' the same array holding the last row's values.
                A.Add(Rr.Clone())
            End While
            If A.Count > 0 Then GetData3 = A.ToArray()
            rd.Close()
            Cmd.Dispose()
            DC.Close()
        Catch ex As Exception
            DC.Close()
            SayErr(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' String values are written as quoted formula literals with embedded quotes doubled. A value
    ''' containing the separator becomes a concatenation of its non-blank pieces, each followed by
    ''' ChrW(13). For example, "A‚B" gives "'' + 'A' + ChrW(13)  + 'B' + ChrW(13) ". Non-string
    ''' values are assigned as raw formula text.
    ''' </summary>
    Public Sub SetReportFormula(ByVal Cr As ReportDocument, ByVal FormulaName As String, ByVal FormulaValue As Object, Optional ByVal FormulaIsString As Boolean = True)
        If FormulaIsString Then
            If FormulaValue.ToString.Contains("‚") Then
                Dim s As String = "''"
                Dim arr() As String = FormulaValue.ToString.Split("‚"c)
                For j = 0 To arr.Count - 1
                    If arr(j).Trim <> "" Then
                        s &= " + '" & arr(j).Replace("'", "''") & "' + ChrW(13) "
                    End If
                Next
                Cr.DataDefinition.FormulaFields(FormulaName).Text = s
            Else
                Cr.DataDefinition.FormulaFields(FormulaName).Text = "'" & FormulaValue.ToString.Replace("'", "''") & "'"
            End If
        Else
            Cr.DataDefinition.FormulaFields(FormulaName).Text = FormulaValue
        End If
    End Sub

    ''' <summary>
    ''' Lists every .rpt file under ReportsPath, including subfolders, whose file name before its
    ''' first dot equals ReportCat, so "Sales.Monthly.rpt" matches "Sales". Each item has the form
    ''' "report title‚full path", with the path in a hidden second column.
    ''' </summary>
    Public Sub SetReportFormats(ByVal comReportForm As C1.Win.C1List.C1Combo, ByVal ReportCat As String, Optional ByVal RepsAllowed As List(Of String) = Nothing)
        Dim CR As New CrystalDecisions.CrystalReports.Engine.ReportDocument, Res As ReadOnlyCollection(Of String)
        Res = My.Computer.FileSystem.GetFiles(MySysPaths.ReportsPath, FileIO.SearchOption.SearchAllSubDirectories, "*.rpt")
        Dim FileSuffix As String

        Dim CheckAllowed As Boolean = Not IsNothing(RepsAllowed)

        PrepareC1Combo(comReportForm, "‚", False, C1.Win.C1List.DataModeEnum.AddItem)
        For Each r In Res
            If StrPart(My.Computer.FileSystem.GetFileInfo(r).Name, 1, ".") = ReportCat Then
                ' This is the path relative to ReportsPath, with the separator after the root
                ' dropped. RepsAllowed entries must use this same relative form.
                FileSuffix = r.Substring(MySysPaths.ReportsPath.Length + 1)
                If CheckAllowed Then
                    If Not RepsAllowed.Contains(FileSuffix) Then Continue For
                End If
                CR.Load(r)
                comReportForm.AddItem(CR.SummaryInfo.ReportTitle & sComa & r)
                CR.Close()
            End If
        Next
        CR.Dispose()
        If comReportForm.ListCount > 0 Then
            comReportForm.Splits(0).DisplayColumns(1).Visible = False
            ' The temporary extra row makes Bookmark 1 valid even when only one report was found,
            ' so moving from 1 to 0 is a real row change that selects the first report. The row is
            ' removed right after.
            comReportForm.AddItem(sComa & 99)
            comReportForm.Bookmark = 1
            comReportForm.Bookmark = 0
            comReportForm.RemoveItem(comReportForm.ListCount - 1)
        End If
    End Sub

    ''' <summary>
    ''' Expects at least ten codes. Positive codes add " And CodeN=value". The first non-positive
    ''' code adds " And CodeN&gt;0", and later non-positive codes add nothing. For example,
    ''' {3,7,0,...} gives " And Code1=3 And Code2=7 And Code3&gt;0". The result starts with " And",
    ''' so it is appended after an existing condition.
    ''' </summary>
    Public Function AccCodeFilter(ByVal CodesArr() As Object) As String
        Dim s As String = "", GreaterThanZero As Boolean = True
        For i = 0 To 9
            If CodesArr(i) > 0 Then
                s &= " And Code" & i + 1 & "=" & CodesArr(i)
            ElseIf GreaterThanZero Then
                s &= " And Code" & i + 1 & ">0"
                GreaterThanZero = False

            End If
        Next
        Return s
    End Function

    ''' <summary>
    ''' Counts the leading non-zero codes. {4,2,0,...} gives 2, and ten non-zero codes give 10.
    ''' </summary>
    Public Function RowLevel(ByVal Codes() As Integer) As Integer
        Dim i As Integer = 0
        For c = 0 To 9
            If Codes(c) = 0 Then Return i
            i += 1
        Next
        Return i
    End Function

    Public Sub TestCall()
        MsgBox("Ok")
    End Sub

    ''' <summary>
    ''' Lists groups of GroupType 1 in ID order, then pads the list to 20 entries with blank names
    ''' and IDs 1000 plus the index. For example, 3 groups add IDs 1003 to 1019. A failed query
    ''' leaves 1000 to 1019, and a list longer than 20 is not trimmed.
    ''' </summary>
    Public Function GetCustGroups() As List(Of SysItem)
        Dim DE1 As IDataAccess = GetDataEngin(, ConBehavior.AutoClose), RS1 As ResultSet
        Dim BL As New List(Of SysItem)
        Try
            RS1 = DE1.GetData("SELECT ID, [Name] As GrName FROM FixedGroups Where GroupType=1 Order By ID", True)
            For i = 0 To RS1.Count - 1
                BL.Add(New SysItem(RS1.ValueInt32("ID", i), RS1.ValueString("GrName", i, "")))
            Next
        Catch ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & ex.Message)
        End Try


        If BL.Count < 20 Then
            For i = BL.Count To 19
                BL.Add(New SysItem(1000 + i, ""))
            Next
        End If

        Return BL
    End Function

    ''' <summary>
    ''' This is the same as GetCustGroups for GroupType 2, padded to 10 entries with IDs from 1000
    ''' plus the current count.
    ''' </summary>
    Public Function GetVendGroups() As List(Of SysItem)
        Dim DE1 As IDataAccess = GetDataEngin(, ConBehavior.AutoClose), RS1 As ResultSet
        Dim BL As New List(Of SysItem)
        Try
            RS1 = DE1.GetData("SELECT ID, [Name] As GrName FROM FixedGroups Where GroupType=2 Order By ID", True)
            For i = 0 To RS1.Count - 1
                BL.Add(New SysItem(RS1.ValueInt32("ID", i), RS1.ValueString("GrName", i, "")))
            Next
        Catch ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & ex.Message)
        End Try


        If BL.Count < 10 Then
            For i = BL.Count To 9
                BL.Add(New SysItem(1000 + i, ""))
            Next
        End If

        Return BL
    End Function


    ''' <summary>
    ''' This is the same pattern for GroupType 16, padded to 10 entries.
    ''' </summary>
    Public Function GetOtherInfoInv() As List(Of SysItem)
        Dim DE1 As IDataAccess = GetDataEngin(, ConBehavior.AutoClose), RS1 As ResultSet
        Dim BL As New List(Of SysItem)
        Try
            RS1 = DE1.GetData("SELECT ID, [Name] As GrName FROM FixedGroups Where GroupType=16 Order By ID", True)
            For i = 0 To RS1.Count - 1
                BL.Add(New SysItem(RS1.ValueInt32("ID", i), RS1.ValueString("GrName", i, "")))
            Next
        Catch ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & ex.Message)
        End Try


        If BL.Count < 10 Then
            For i = BL.Count To 9
                BL.Add(New SysItem(1000 + i, ""))
            Next
        End If

        Return BL
    End Function

    ''' <summary>
    ''' This is the same pattern for GroupType 17, padded to 10 entries.
    ''' </summary>
    Public Function GetOtherInfoInvPur() As List(Of SysItem)
        Dim DE1 As IDataAccess = GetDataEngin(, ConBehavior.AutoClose), RS1 As ResultSet
        Dim BL As New List(Of SysItem)
        Try
            RS1 = DE1.GetData("SELECT ID, [Name] As GrName FROM FixedGroups Where GroupType=17 Order By ID", True)
            For i = 0 To RS1.Count - 1
                BL.Add(New SysItem(RS1.ValueInt32("ID", i), RS1.ValueString("GrName", i, "")))
            Next
        Catch ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & ex.Message)
        End Try


        If BL.Count < 10 Then
            For i = BL.Count To 9
                BL.Add(New SysItem(1000 + i, ""))
            Next
        End If

        Return BL
    End Function

    ''' <summary>
    ''' Replaces a report's user list inside one transaction: all rows for ReportID are deleted,
    ''' then one row with Prev 1 is inserted per user. Any failure rolls back, so the earlier rows
    ''' remain. An empty list leaves the report with no users, and repeated user IDs produce
    ''' repeated rows.
    ''' </summary>
    Public Sub SaveReportPrev(ByVal AllowedUsers As List(Of Integer), ByVal ReportID As Integer)
        Dim DE As IDataAccess = GetDataEngin(True)

        Try
            DE.ExecuteData(String.Format("Delete From UsersReportsPrev Where ReportID={0}", ReportID), , True)
            For i = 0 To AllowedUsers.Count - 1
                DE.ExecuteData(String.Format("Insert Into UsersReportsPrev (UserID, ReportID, Prev) Values ({0}, {1}, 1)", AllowedUsers(i), ReportID), , True)
            Next
            DE.CommitAndClose()
        Catch ex As Exception
            DE.RollbackAndClose()
            SayErr(Trans("Data not saved") & vbCrLf & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' On error, it shows the message and returns whatever IDs were collected before the failure,
    ''' possibly none.
    ''' </summary>
    Public Function GetReportPrev(ByVal ReportID As Integer) As List(Of Integer)
        Dim DE1 As IDataAccess = GetDataEngin(, ConBehavior.AutoClose), RS1 As ResultSet
        Dim RL As New List(Of Integer)
        Try
            RS1 = DE1.GetData(String.Format("Select UserID From UsersReportsPrev Where ReportID={0}", ReportID), True)
            For i = 0 To RS1.Count - 1
                RL.Add(RS1.ValueInt32("UserID", i))
            Next
            Return RL
        Catch ex As Exception
            SayErr(ex.Message)
            Return RL
        End Try
    End Function

    ''' <summary>
    ''' Opens the form without blocking, so several account-movement windows can be open at once.
    ''' </summary>
    Public Sub OpenAccMoves(ByVal AccID As Integer)
        Dim AC As New AccMoves
        AC.MyAccID = AccID
        AC.Show()
    End Sub

    ''' <summary>
    ''' Opens the voucher without blocking, in read-only mode, showing the record with the given ID.
    ''' </summary>
    Public Sub OpenVoucher(ByVal ID As Integer)
        Dim frm As New GeneralVoucher
        frm.MyID = ID
        frm.IsReadOnly = True
        frm.Show()
    End Sub
End Module

' Hosts a C1FlexGrid parameter panel in which each row is one report input, found by its key and
' kept in the columns key, group, type, value, input, label1, label2, show and filter. AddRow
' builds the rows. For a type that Init registered, AddRow also attaches a cell style whose
' DataMap turns stored IDs into names, loaded from SQL or from a static "id;text" list. An edit
' passes through fg_ValidateEdit, which checks the editor text against the row's
' semicolon-separated type string and normalizes it. It then reaches fg_AfterEdit and UpdateRow,
' which copy input into value, push values into related rows, narrow dependent lists through
' ApplyFilter and RefreshRow, and raise AfterEdit. Multi-item strings throughout are joined by the
' "‚" character, which is not an ASCII comma.
Imports C1.Win.C1FlexGrid

Public Class InputGrid
    ''' <summary>
    ''' Describes one selectable list. ValueType is matched against a row's type. ListInfo is either
    ''' a query (it starts with "select", ignoring case and surrounding spaces) or a static list of
    ''' "id;text" pairs. HasEmptyRow puts an entry with key 0 and empty text first.
    ''' </summary>
    Public Class IgItem
        Public ValueType As String
        Public ListInfo As String
        Public HasEmptyRow As Boolean
        ''' <summary>
        ''' DefLabel supplies the labels when AddRow gets none. Text holding "‚" is split into
        ''' label1 and label2; otherwise the same text fills both.
        ''' </summary>
        Public DefLabel As String
        Public Sub New(fValueType As String, fListInfo As String, fHasEmptyRow As Boolean, fDefLabel As String)
            ValueType = fValueType
            ListInfo = fListInfo
            HasEmptyRow = fHasEmptyRow
            DefLabel = fDefLabel
        End Sub
        ''' <summary>
        ''' Returns ValueType, so an item shows by its key when listed or inspected.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ValueType
        End Function
    End Class
    ''' <summary>
    ''' Describes a lookup dialog opened with F10. Sql is the row source with an "&amp;FilterStr"
    ''' placeholder. ListInfo is handed to ReportFilterHelp as its column spec, RetFlds maps
    ''' returned values onto grid rows, and DefCol names the default column.
    ''' </summary>
    Public Class IgHelpItem
        Public ValueType As String
        Public Sql As String
        Public ListInfo As String
        ''' <summary>
        ''' RetFlds holds entries joined by "=", each "source,targetRowKey,update". An empty target
        ''' means the row the help was opened from. A non-zero update flag makes FireHelp run
        ''' UpdateRow on the target again, so "FaSign,,1" writes the first returned value to the
        ''' current row and propagates it.
        ''' </summary>
        Public RetFlds As String
        Public DefCol As String
        Public Sub New(fValueType As String, fSql As String, fListInfo As String, fRetFlds As String, fDefCol As String)
            ValueType = fValueType
            Sql = fSql
            ListInfo = fListInfo
            RetFlds = fRetFlds
            DefCol = fDefCol
        End Sub
    End Class

    ''' <summary>
    ''' AfterEdit fires at the end of UpdateRow with the row key and stored value. ValidateRow fires
    ''' from fg_ValidateEdit after the built-in checks, so a handler can still set e.Cancel.
    ''' ExternalInput fires when the ellipsis button of an "ext_input" row is clicked and passes the
    ''' second part of that row's type string.
    ''' </summary>
    Public Event AfterEdit(ByRef RowKey As String, ByRef RowValue As String)
    Public Event ValidateRow(ByRef RowKey As String, ByRef RowValue As String, e As ValidateEditEventArgs)
    Public Event ExternalInput(ByRef RowKey As String, ByRef InputType As String)
    ''' <summary>
    ''' Must be set before the control loads and before rows are added. Load sets up the tree column
    ''' only when this is True, and only then does AddRow make rows tree nodes: level 0 for "node"
    ''' rows, level 1 for the rest.
    ''' </summary>
    Public TreeFlag As Boolean
    ''' <summary>
    ''' These colours are copied into RowStyle1 and RowStyle2 when the control loads. Changing
    ''' GridBackColor1 or GridBackColor2 afterwards does not recolour those styles.
    ''' </summary>
    Private MyGridBackGround1 As Color = SystemColors.Control
    Private MyGridBackGround2 As Color = SystemColors.ControlLight
    ''' <summary>
    ''' Set at the end of Init. AddRow calls Init while this is False, and fg_AfterRowColChange
    ''' ignores cell moves until it is True.
    ''' </summary>
    Private ControlInitialized As Boolean = False
    ''' <summary>
    ''' Both registries are searched by linear scan on ValueType, and the first match wins.
    ''' </summary>
    Private AvailableLists As New List(Of IgItem)
    Private AvailableHelps As New List(Of IgHelpItem)

    ''' <summary>
    ''' Fills the list and help registries. Init has no guard of its own, so a second call appends a
    ''' second copy of every entry; AddRow only calls it while ControlInitialized is False.
    ''' </summary>
    Public Sub Init()
        AvailableLists.Add(New IgItem("book", "Select ID As fID, [Name] As fName From Book Order By ID", True, TranslationLib.Trans("الدفتر")))
        AvailableLists.Add(New IgItem("acc", "SELECT ID as fID, [Name] As fName FROM Accounts Order By Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10", True, TranslationLib.Trans("الحساب")))
        AvailableLists.Add(New IgItem("acccom", "Select ID As fID, [Name] As fName From Accounts Where Code1=3 Order By Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10", True, TranslationLib.Trans("العملة")))
        AvailableLists.Add(New IgItem("curency", "Select ID As fID, [Name] As fName From Curency Order By ID", True, TranslationLib.Trans("")))
        ' A static list of "id;text" pairs joined by "‚". It supplies its own 0 entry because
        ' HasEmptyRow is honoured only for query lists.
        AvailableLists.Add(New IgItem("batch state", "0;" + TranslationLib.Trans("") + "‚1;" + TranslationLib.Trans("مرحل") + "‚2;" + TranslationLib.Trans("غير مرحل"), True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("batch source", "0;" + TranslationLib.Trans("") + "‚1;" + TranslationLib.Trans("القيود") + "‚2;" + TranslationLib.Trans("الفواتير") + "‚3;" + TranslationLib.Trans("الاوراق التجارية"), True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("user", "Select ID As fID, [Name] As fName From Users Order By ID", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("cc group", "Select ID As fID, [Name] As fName From FixedGroupsItems Where GroupID=27 Order By [Name]", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("cc", "Select ID As fID, [Name] As fName From CostCenter Order By [Name]", True, TranslationLib.Trans("")))
        ' AddNeededStyle replaces "&FilterStr" with the caller's text exactly as given, while
        ' RefreshRow replaces it with " And <filter> ". The "(1=1)" condition gives either form a
        ' condition to follow.
        AvailableLists.Add(New IgItem("customer", "Select ID As fID, [Name] As fName  From Customers Where (1=1) &FilterStr Order By [Name] ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("vendor", "Select ID As fID, [Name] As fName From Vendors Where (1=1) &FilterStr Order By [Name] ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("sales person group", "Select ID As fID, [Name] As fName From FixedGroupsItems Where GroupID=46 Order By [Name] ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("sales person", "Select ID As fID, [Name] As fName From SalesPersons Order By [Name] ", True, TranslationLib.Trans("")))
        ' The name is indented by two spaces per five characters of TreeIndex, plus one. A
        ' ten-character TreeIndex gives five leading spaces, so the flat list reads as a tree.
        AvailableLists.Add(New IgItem("item class", "Select ID As fID, (REPLICATE('  ', Len([TreeIndex])/5) + ' ' + [Name]) As fName From ItemsClass Order By TreeIndex ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("item", "Select ID As fID, [Name] As fName From Items Where (Used<>0) &FilterStr Order By [Name] ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("store group", "Select ID As fID, Name As fName From FixedGroupsItems Where GroupID=26 Order By [Name] ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("store", "Select ID As fID, [Name] As fName From Stores Where (1=1) &FilterStr Order By [Name] ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("month", "1;" + TranslationLib.Trans("يناير") + "‚2;" + TranslationLib.Trans("فبراير") + "‚3;" + TranslationLib.Trans("مارس") + "‚4;" + TranslationLib.Trans("ابريل") + "‚5;" + TranslationLib.Trans("مايو") + "‚6;" + TranslationLib.Trans("يونية") + "‚7;" + TranslationLib.Trans("يوليو") + "‚8;" + TranslationLib.Trans("أغسطس") + "‚9;" + TranslationLib.Trans("سبتمبر") + "‚10;" + TranslationLib.Trans("أكتوبر") + "‚11;" + TranslationLib.Trans("نوفمبر") + "‚12;" + TranslationLib.Trans("ديسمبر"), True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("month_week", "1;" + TranslationLib.Trans("الأول") + "‚2;" + TranslationLib.Trans("الثاني") + "‚3;" + TranslationLib.Trans("الثالث") + "‚4;" + TranslationLib.Trans("الرابع"), True, TranslationLib.Trans("")))
        ' With FirstDayOfWeek.Saturday the numbering starts at Saturday, so key 1 is Saturday and
        ' key 7 is Friday, named in the current culture's language.
        AvailableLists.Add(New IgItem("day", "1;" + WeekdayName(1, False, FirstDayOfWeek.Saturday) + "‚2;" + WeekdayName(2, False, FirstDayOfWeek.Saturday) + "‚3;" + WeekdayName(3, False, FirstDayOfWeek.Saturday) + "‚4;" + WeekdayName(4, False, FirstDayOfWeek.Saturday) + "‚5;" + WeekdayName(5, False, FirstDayOfWeek.Saturday) + "‚6;" + WeekdayName(6, False, FirstDayOfWeek.Saturday) + "‚7;" + WeekdayName(7, False, FirstDayOfWeek.Saturday), True, TranslationLib.Trans("")))

        AvailableLists.Add(New IgItem("asset name", "Select ID As fID, [Describtion] As fName From FixedAssets Order By ID ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("asset type", "Select ID As fID, [Name] As fName From FixedGroupsItems Where GroupID=21 ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("asset place", "Select ID As fID, [Name] As fName From FixedGroupsItems Where GroupID=22 ", True, TranslationLib.Trans("")))
        AvailableLists.Add(New IgItem("asset state", "1;" + TranslationLib.Trans("تحت الاستخدام") + "‚2;" + TranslationLib.Trans("تم الاهلاك") + "‚3;" + TranslationLib.Trans("غير متابع") + "‚4;" + TranslationLib.Trans("تم البيع"), True, TranslationLib.Trans("")))

        ' The loops below index these sources from 0, so they must hold at least 20, 10, 10 and 10
        ' entries. Each group with a non-blank ItemName becomes a list keyed like "cust other info
        ' N" that reads FixedGroupsItems rows whose GroupID is that group's ItemID. Blank groups
        ' register nothing, and AddRow relies on that to skip them.
        Dim oCustGroups = SysMain.GetCustGroups
        Dim oVendGroups = SysMain.GetVendGroups
        Dim oInvGroups = SysMain.GetOtherInfoInv
        Dim oInvPurGroups = SysMain.GetOtherInfoInvPur

        For i = 1 To 20
            If Not String.IsNullOrWhiteSpace(oCustGroups(i - 1).ItemName) Then
                ' DefLabel here joins a fixed first label and the group's name with "‚", so the
                ' row shows both.
                AvailableLists.Add(New IgItem(String.Format("cust other info {0}", i), String.Format("SELECT ID As fID, [Name] As fName FROM FixedGroupsItems Where GroupID={0}", oCustGroups(i - 1).ItemID), True, "بيانات العميل‚" + oCustGroups(i - 1).ItemName))
            End If
        Next
        For i = 1 To 10
            If Not String.IsNullOrWhiteSpace(oVendGroups(i - 1).ItemName) Then
                AvailableLists.Add(New IgItem(String.Format("vend other info {0}", i), String.Format("SELECT ID As fID, [Name] As fName FROM FixedGroupsItems Where GroupID={0}", oVendGroups(i - 1).ItemID), True, "بيانات المورد‚" + oVendGroups(i - 1).ItemName))
            End If
        Next
        For i = 1 To 10
            If Not String.IsNullOrWhiteSpace(oInvGroups(i - 1).ItemName) Then
                AvailableLists.Add(New IgItem(String.Format("inv other info {0}", i), String.Format("SELECT ID As fID, [Name] As fName FROM FixedGroupsItems Where GroupID={0}", oInvGroups(i - 1).ItemID), True, "بيانات الفاتورة‚" + oInvGroups(i - 1).ItemName))
            End If
        Next
        For i = 1 To 10
            If Not String.IsNullOrWhiteSpace(oInvPurGroups(i - 1).ItemName) Then
                AvailableLists.Add(New IgItem(String.Format("pur inv other info {0}", i), String.Format("SELECT ID As fID, [Name] As fName FROM FixedGroupsItems Where GroupID={0}", oInvPurGroups(i - 1).ItemID), True, "بيانات فاتورة م‚" + oInvPurGroups(i - 1).ItemName))
            End If
        Next

        ' For each help entry, the third argument is the dialog's column spec, the fourth maps
        ' returned values back to rows, and the fifth is the default column.
        AvailableHelps.Add(New IgHelpItem("asset sign", "SELECT ID, FaSign, Describtion " +
                                                        "    FROM FixedAssets " +
                                                        "    Where (1=1) &FilterStr " +
                                                        "    Order By ID ",
                                                        "ID,الكود,,n = FaSign,الرمز,,s = Describtion,الاصل",
                                                        "FaSign,,1",
                                                        "Describtion"))
        AvailableHelps.Add(New IgHelpItem("cust id", "SELECT ID, Name " +
                                                     "    FROM Customers " +
                                                     "    Where (1=1) &FilterStr " +
                                                     "    Order By ID ",
                                                     "ID,الكود,,n = Name,الاسم,,s",
                                                     "ID,,1",
                                                     "Name"))
        AvailableHelps.Add(New IgHelpItem("vend id", "SELECT ID, Name " +
                                                     "    FROM Vendors " +
                                                     "    Where (1=1) &FilterStr " +
                                                     "    Order By ID ",
                                                     "ID,الكود,,n = Name,الاسم,,s",
                                                     "ID,,1",
                                                     "Name"))
        AvailableHelps.Add(New IgHelpItem("acc sign", "SELECT ID, Sign, Name " +
                                                      "    FROM Accounts " +
                                                      "    Where (1=1) &FilterStr " +
                                                      "    Order By Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10  ",
                                                      "ID,الكود,,n = Sign,الرمز,,s = Name,الاسم,,s",
                                                      "Sign,,1",
                                                      "Name"))
        AvailableHelps.Add(New IgHelpItem("item sign", "SELECT ID, Sign, Name " +
                                                      "    FROM Items " +
                                                      "    Where (1=1) &FilterStr " +
                                                      "    Order By Name  ",
                                                      "ID,الكود,,n = Sign,الرمز,,s = Name,الاسم,,s",
                                                      "Sign,,1",
                                                      "Name"))
        ' Set only after every list and help entry is registered.
        ControlInitialized = True
    End Sub
    ''' <summary>
    ''' Forwards to the grid. fg_KeyDown also reads this and ignores every shortcut key while
    ''' editing is off.
    ''' </summary>
    Public Property AllowEditing As Boolean
        Get
            Return fg.AllowEditing
        End Get
        Set(value As Boolean)
            fg.AllowEditing = value
        End Set
    End Property
    ''' <summary>
    ''' SideColWidth1 and SideColWidth2 read and write the widths of the label1 and label2 columns
    ''' directly.
    ''' </summary>
    Public Property SideColWidth1 As Integer
        Get
            Return fg.Cols("label1").Width
        End Get
        Set(value As Integer)
            fg.Cols("label1").Width = value
        End Set
    End Property
    Public Property SideColWidth2 As Integer
        Get
            Return fg.Cols("label2").Width
        End Get
        Set(value As Integer)
            fg.Cols("label2").Width = value
        End Set
    End Property
    Public Property GridBackColor1 As Color
        Get
            Return MyGridBackGround1
        End Get
        Set(value As Color)
            MyGridBackGround1 = value
        End Set
    End Property
    Public Property GridBackColor2 As Color
        Get
            Return MyGridBackGround2
        End Get
        Set(value As Color)
            MyGridBackGround2 = value
        End Set
    End Property
    ''' <summary>
    ''' The control's default property, so ig("key") = False disables editing of that row. The
    ''' getter returns True when no row has that key, and the setter then changes nothing.
    ''' </summary>
    Default Public Property RowEnabled(RowKey As String) As Boolean
        Get
            For RowIndex = 0 To fg.Rows.Count - 1
                If fg(RowIndex, "key") = RowKey Then
                    Return fg.Rows(RowIndex).AllowEditing
                End If
            Next
            Return True
        End Get
        Set(value As Boolean)
            For RowIndex = 0 To fg.Rows.Count - 1
                If fg(RowIndex, "key") = RowKey Then
                    fg.Rows(RowIndex).AllowEditing = value
                    Exit For
                End If
            Next
        End Set
    End Property
    ''' <summary>
    ''' Toggles each node on its own. A mix of expanded and collapsed nodes therefore stays mixed
    ''' with every state inverted, rather than all nodes collapsing or expanding together.
    ''' </summary>
    Public Sub fgTreeExpColAll()
        Dim nRowObj As C1.Win.C1FlexGrid.Row

        For RowIndex As Long = 0 To fg.Rows.Count - 1
            nRowObj = fg.Rows(CInt(RowIndex))
            If nRowObj.IsNode Then
                nRowObj.Node.Collapsed = Not nRowObj.Node.Collapsed
            End If
        Next RowIndex
    End Sub
    ''' <summary>
    ''' Returns the stored value column, not the displayed text, so for list rows it gives the ID
    ''' rather than the name. An empty value gives "", and a key with no row gives Nothing because
    ''' the loop falls through.
    ''' </summary>
    Public Function GetRowValue(RowKey As String) As String
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                If fg(RowIndex, "value") = Nothing Then
                    Return ""
                Else
                    Return fg(RowIndex, "value").ToString.Trim()
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' GetDataDisplay applies the cell's DataMap, so for list rows this returns the shown name
    ''' rather than the ID. A key with no row gives Nothing.
    ''' </summary>
    Public Function GetRowText(RowKey As String) As String
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                Return fg.GetDataDisplay(RowIndex, "input").ToString.Trim
            End If
        Next
    End Function
    ''' <summary>
    ''' When both labels match, only one is returned; AddRow copies label1 into an empty label2, so
    ''' this avoids text like "Account Account".
    ''' </summary>
    Public Function GetRowLabel(RowKey As String) As String
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                Dim Label1 As String = fg.GetDataDisplay(RowIndex, "label1").ToString.Trim
                Dim Label2 As String = fg.GetDataDisplay(RowIndex, "label2").ToString.Trim
                If Label1 = Label2 Then
                    Return Label1
                Else
                    Return Label1 + " " + Label2
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' With no match the function falls through and returns 0, which is also the first row's index.
    ''' </summary>
    Private Function GetRowIndex(RowKey As String) As Integer
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                Return RowIndex
            End If
        Next
    End Function
    ''' <summary>
    ''' Builds a readable summary of every row whose displayed input is non-empty, hidden rows
    ''' included. Each item is "label : text" followed by "‚". A boolean row is listed only when
    ''' checked, shown as the translated "Yes". For example, a "Store" row showing "Main" and a
    ''' checked "Posted" row give "Store : Main‚Posted : Yes‚".
    ''' </summary>
    Public Function GetFilterText() As String
        Dim ReturnStr As String = ""
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg.GetDataDisplay(RowIndex, "input").ToString.Trim <> "" Then
                If fg(RowIndex, "type") = "b" Then
                    If CBool(fg.GetDataDisplay(RowIndex, "input").ToString.Trim) = True Then
                        If fg.GetDataDisplay(RowIndex, "label1").ToString.Trim = fg.GetDataDisplay(RowIndex, "label2").ToString.Trim Then
                            ReturnStr = ReturnStr + fg.GetDataDisplay(RowIndex, "label1").ToString.Trim + " : " + TranslationLib.Trans("Yes") + "‚"
                        Else
                            ReturnStr = ReturnStr + fg.GetDataDisplay(RowIndex, "label1").ToString.Trim + " " + fg.GetDataDisplay(RowIndex, "label2").ToString.Trim + " : " + TranslationLib.Trans("Yes") + "‚"
                        End If
                    End If
                Else
                    If fg.GetDataDisplay(RowIndex, "label1").ToString.Trim = fg.GetDataDisplay(RowIndex, "label2").ToString.Trim Then
                        ReturnStr = ReturnStr + fg.GetDataDisplay(RowIndex, "label1").ToString.Trim + " : " + fg.GetDataDisplay(RowIndex, "input").ToString.Trim + "‚"
                    Else
                        ReturnStr = ReturnStr + fg.GetDataDisplay(RowIndex, "label1").ToString.Trim + " " + fg.GetDataDisplay(RowIndex, "label2").ToString.Trim + " : " + fg.GetDataDisplay(RowIndex, "input").ToString.Trim + "‚"
                    End If
                End If
            End If
        Next
        Return ReturnStr
    End Function
    ''' <summary>
    ''' Returns the full type string with its parameters, such as "n;2;0;100", or Nothing when no
    ''' row matches.
    ''' </summary>
    Public Function GetRowType(RowKey As String) As String
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                Return fg(RowIndex, "type").ToString().Trim()
            End If
        Next
    End Function
    ''' <summary>
    ''' Writes a value from code. The first part of the row's type string decides how the value and
    ''' the displayed input are set. With ApplyUpdate True it then runs UpdateRow, which updates
    ''' related rows, filters dependent lists and raises AfterEdit. Internal callers pass False to
    ''' avoid starting a second cascade while one is already running.
    ''' </summary>
    Public Sub SetRowValue(RowKey As String, RowValue As String, Optional ApplyUpdate As Boolean = True)
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                Dim CurrType As String = fg(RowIndex, "type")
                Select Case GeneralLib.StrPart(CurrType, 1, ";")
                    Case "d"
                        If IsDBNull(RowValue) Then
                            RowValue = ""
                        End If
                        ' Any text IsDate accepts is normalized to dd/MM/yyyy in both columns;
                        ' anything else clears the row.
                        If IsDate(RowValue) Then
                            fg(RowIndex, "value") = Format(CDate(RowValue), "dd/MM/yyyy")
                            fg(RowIndex, "input") = Format(CDate(RowValue), "dd/MM/yyyy")
                        Else
                            fg(RowIndex, "value") = ""
                            fg(RowIndex, "input") = ""
                        End If
                    Case "n"
                        fg(RowIndex, "value") = RowValue
                        ' Zero is kept as the value but displayed as a blank cell.
                        fg(RowIndex, "input") = IIf(RowValue = "0", "", RowValue)
                    Case "p"
                        fg(RowIndex, "value") = RowValue
                        ' Only the mask is displayed; the given text stays in the value column.
                        fg(RowIndex, "input") = IIf(RowValue = "", "", "*****")
                    Case Else
                        ' For list rows, the value is kept only if it is a key of the style's
                        ' DataMap. An unknown ID is replaced by 0, the empty entry when the list
                        ' has one, and UpdateRow's "@" check relies on this to spot invalid IDs.
                        If RowIsList(RowKey) Then
                            Dim ListDic As Specialized.ListDictionary
                            Dim blnFound As Boolean = False
                            ' A list row's style is named after its type, so its DataMap holds
                            ' exactly the IDs the row may take.
                            ListDic = CType(fg.Styles(CurrType).DataMap, Specialized.ListDictionary)
                            For i = 0 To ListDic.Count - 1
                                If ListDic.Keys(i) = RowValue Then
                                    fg(RowIndex, "value") = RowValue
                                    fg(RowIndex, "input") = RowValue
                                    blnFound = True
                                    Exit For
                                End If
                            Next
                            If Not blnFound Then
                                fg(RowIndex, "value") = 0
                                fg(RowIndex, "input") = 0
                            End If
                        Else
                            fg(RowIndex, "value") = RowValue
                            fg(RowIndex, "input") = RowValue
                        End If
                End Select
                If ApplyUpdate Then
                    UpdateRow(RowIndex)
                End If
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Hides only the grid row. The show flag that GetUsedRows reports is left as it is, and the
    ''' same holds for ShowRowValue.
    ''' </summary>
    Public Sub HideRowValue(RowKey As String)
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                fg.Rows(RowIndex).Visible = False
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' ReadOnlyState is inverted onto the row's AllowEditing, the same flag that the RowEnabled
    ''' setter writes.
    ''' </summary>
    Public Sub SetRowReadOnly(RowKey As String, ReadOnlyState As Boolean)
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                fg.Rows(RowIndex).AllowEditing = Not ReadOnlyState
                Exit For
            End If
        Next
    End Sub
    Public Sub ShowRowValue(RowKey As String)
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                fg.Rows(RowIndex).Visible = True
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Joins the keys of rows whose show box is ticked with "‚" and drops the trailing separator,
    ''' giving e.g. "store‚item". SetUsedRows takes the same format back.
    ''' </summary>
    Public Function GetUsedRows() As String
        Dim Ret As String = ""
        For RowIndex = 0 To fg.Rows.Count - 1
            If CBool(fg(RowIndex, "show")) Then
                Ret = Ret + fg(RowIndex, "key").ToString().Trim() + "‚"
            End If
        Next
        If Ret.EndsWith("‚") Then
            Ret = Mid$(Ret, 1, Ret.Length - 1)
        End If
        Return Ret
    End Function
    ''' <summary>
    ''' Every row is first hidden and unticked, then each row whose key appears in the list is
    ''' ticked and shown again. Unknown keys are ignored, and an empty string matches no keyed row.
    ''' Keys are compared with the lowercased form that AddRow stored.
    ''' </summary>
    Public Sub SetUsedRows(RowsListStr As String)
        Dim RowsList() As String
        ' The split is on "‚", the same character GetUsedRows joins with, not on an ASCII comma.
        RowsList = RowsListStr.Split("‚")
        For RowIndex = 0 To fg.Rows.Count - 1
            fg(RowIndex, "show") = False
            fg.Rows(RowIndex).Visible = False
            For HR = 0 To RowsList.Length - 1
                If fg(RowIndex, "key") = RowsList(HR) Then
                    fg(RowIndex, "show") = True
                    fg.Rows(RowIndex).Visible = True
                End If
            Next
        Next
        SetRowsBackground()
    End Sub
    ''' <summary>
    ''' Show-all mode: the show column becomes visible for ticking and every row is shown whatever
    ''' its tick. Banding is then recomputed for the new set of visible rows.
    ''' </summary>
    Public Sub ShowSelectionCol()
        fg.Cols("show").Visible = True
        For DR = 0 To fg.Rows.Count - 1
            fg.Rows(DR).Visible = True
        Next
        SetRowsBackground()
    End Sub
    ''' <summary>
    ''' Leaves only ticked rows visible and recomputes banding for them.
    ''' </summary>
    Public Sub HideSelectionCol()
        fg.Cols("show").Visible = False
        For DR = 0 To fg.Rows.Count - 1
            fg.Rows(DR).Visible = fg(DR, "show")
        Next
        SetRowsBackground()
    End Sub
    ''' <summary>
    ''' Gives each run of visible rows in one group the same band style and alternates styles
    ''' between groups. A row whose group differs from the last visible row's group flips the style;
    ''' a row in the same group keeps it. Groups a,a,b,c,c give RowStyle1,1,2,1,1. The initial "‚"
    ''' makes the first visible row count as a new group, so it starts with RowStyle1, and hidden
    ''' rows are skipped.
    ''' </summary>
    Private Sub SetRowsBackground()
        Dim st As Integer = 2
        Dim currGroup As String = "‚"
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg.Rows(RowIndex).Visible Then
                If fg(RowIndex, "group") <> currGroup Then
                    If st = 2 Then
                        fg.Rows(RowIndex).Style = fg.Styles("RowStyle1")
                        st = 1
                        currGroup = fg(RowIndex, "group")
                    Else
                        fg.Rows(RowIndex).Style = fg.Styles("RowStyle2")
                        st = 2
                        currGroup = fg(RowIndex, "group")
                    End If
                Else
                    If st = 2 Then
                        fg.Rows(RowIndex).Style = fg.Styles("RowStyle2")
                        st = 2
                        currGroup = fg(RowIndex, "group")
                    Else
                        fg.Rows(RowIndex).Style = fg.Styles("RowStyle1")
                        st = 1
                        currGroup = fg(RowIndex, "group")
                    End If
                End If
            End If
        Next
        fg.Cols("label1").AllowMerging = True
    End Sub
    ''' <summary>
    ''' Ticking the show box is not a value edit, so it must not trigger UpdateRow's propagation or
    ''' the AfterEdit event.
    ''' </summary>
    Private Sub fg_AfterEdit(sender As Object, e As RowColEventArgs) Handles fg.AfterEdit
        If e.Col = fg.Cols("show").Index Then
            Exit Sub
        End If
        UpdateRow(e.Row)
    End Sub
    ''' <summary>
    ''' The central post-edit step, reached from cell edits, from SetRowValue with ApplyUpdate, from
    ''' ResetRowValue and from help returns. It first copies input into value according to the row
    ''' type. It then applies the related and filtered specs that AddRow stored in the key cell's
    ''' UserData as "related|filtered|help", and finally raises AfterEdit.
    ''' </summary>
    Private Sub UpdateRow(Row As Integer)

        Select Case GeneralLib.StrPart(fg(Row, "type"), 1, ";")
            Case "n"
                ' Val yields 0 for blank or non-numeric text, so a cleared numeric cell stores 0.
                fg(Row, "value") = Val(fg(Row, "input"))
            Case "b"
                ' Boolean rows always hold the string "True" or "False" in their value column.
                fg(Row, "value") = IIf(fg(Row, "input") = "True", "True", "False")
            Case "p"
                fg(Row, "value") = fg(Row, "input")
                ' The typed text becomes the value before the cell is overwritten with the mask.
                fg(Row, "input") = IIf(String.IsNullOrEmpty(fg(Row, "input")), "", "*****")
            Case Else
                fg(Row, "value") = fg(Row, "input")
        End Select

        ' Related-row entries are separated by "-", so neither a target key nor any part of a
        ' lookup spec can contain "-".
        Dim RowKeysArray() As String = GeneralLib.StrPart(SysMain.SafeS(fg.GetUserData(Row, "key")).Trim, 1, "|").Split("-")
        For I = 0 To RowKeysArray.Length - 1
            If RowKeysArray(I) <> "" Then
                ' "@key" copies this row's value into the row named key through SetRowValue,
                ' without cascading. If a non-zero value reads back as 0 there, the target is a
                ' list that lacks that ID. The error then names the target, and this row is reset
                ' to 0. For example, value 15 copied into a list without ID 15 reports "(15)" and
                ' clears this row.
                If RowKeysArray(I).StartsWith("@") Then
                    Dim CurrValue As String = fg(Row, "value")
                    Dim TargetRowKey As String = RowKeysArray(I).Substring(1)
                    SetRowValue(TargetRowKey, CurrValue, False)
                    ' GetRowValue reads back what SetRowValue kept, so a list target that rejected
                    ' the ID now holds 0.
                    If Val(CurrValue) <> 0 AndAlso Val(GetRowValue(TargetRowKey)) = 0 Then
                        SysMain.SayErr("Invalid Value " + GetRowLabel(TargetRowKey) + String.Format(" ({0})", Val(CurrValue)))
                        SetRowValue(fg(Row, "key"), 0, False)
                    End If
                Else
                    ' Any other entry is "table;whereField;selectExpr;targetKey". It reads one
                    ' value with "Select selectExpr From table Where whereField=value" and writes
                    ' it to the target row without cascading. A where field starting with "*"
                    ' compares this row's value as a quoted string with its quotes doubled.
                    ' Otherwise Val of the value is formatted with the invariant culture, so
                    ' decimals keep a dot.
                    Dim fTable As String
                    Dim fWhere As String
                    Dim fSelect As String
                    Dim fFinalField As String

                    fTable = GeneralLib.StrPart(RowKeysArray(I), 1, ";")
                    fWhere = GeneralLib.StrPart(RowKeysArray(I), 2, ";")
                    fSelect = GeneralLib.StrPart(RowKeysArray(I), 3, ";")
                    fFinalField = GeneralLib.StrPart(RowKeysArray(I), 4, ";")
                    Dim tVal
                    If fWhere.StartsWith("*") Then
                        tVal = SysMain.GetDataS("Select " + fSelect + " From " + fTable + " Where " + fWhere.Substring(1) + "='" & Replace(CStr(fg(Row, "value")), "'", "''") & "'")
                    Else
                        tVal = SysMain.GetDataS("Select " + fSelect + " From " + fTable + " Where " + fWhere + "=" & Val(fg(Row, "value")).ToString(Globalization.CultureInfo.InvariantCulture))
                    End If
                    SetRowValue(fFinalField, tVal, False)
                End If
            End If
        Next
        ' The second UserData part lists dependent rows as "targetKey-fieldName" pairs joined by
        ' ",". Each target list is narrowed to fieldName equal to this row's numeric value, and
        ' the target is reset to 0 because its old choice may have left the narrowed list.
        Dim CurrFilter As String = SysMain.SafeS(fg.GetUserData(Row, "key")).Trim
        CurrFilter = GeneralLib.StrPart(CurrFilter, 2, "|").Trim
        If CurrFilter <> "" Then
            Dim FilterArray() As String = CurrFilter.Split(",")
            For I = 0 To FilterArray.Count - 1
                Dim targetRowKey As String = GeneralLib.StrPart(FilterArray(I), 1, "-")
                Dim targetFilterFld As String = GeneralLib.StrPart(FilterArray(I), 2, "-")
                ' Val turns the value into a number, giving a condition like "CustID=5". A cleared
                ' source gives "CustID=0", which ApplyFilter treats as removing that condition.
                ApplyFilter(targetRowKey, String.Format("{0}={1}", targetFilterFld, Val(fg(Row, "value"))))
                SetRowValue(targetRowKey, 0, False)
            Next
        End If
        RaiseEvent AfterEdit(fg(Row, "key"), fg(Row, "value"))
    End Sub
    ''' <summary>
    ''' Rows whose type is exactly "*" display one asterisk per character, while the cell still
    ''' holds the real text.
    ''' </summary>
    Private Sub fg_OwnerDrawCell(sender As Object, e As OwnerDrawCellEventArgs) Handles fg.OwnerDrawCell
        If (e.Row >= fg.Rows.Fixed And fg.Cols(e.Col).Name = "input" And fg(e.Row, "type") = "*") Then
            e.Text = New String("*"c, e.Text.Length)
        End If
    End Sub
    ''' <summary>
    ''' Runs before an input edit is committed. It checks and normalizes the editor text against the
    ''' row's type string; on failure it shows an error and sets e.Cancel, which keeps the editor
    ''' open. Boolean rows and blank text skip every check and also skip the ValidateRow event.
    ''' </summary>
    Private Sub fg_ValidateEdit(sender As Object, e As ValidateEditEventArgs) Handles fg.ValidateEdit
        If fg.Cols(e.Col).Name = "input" Then
            Dim fType As String = GeneralLib.StrPart(fg(e.Row, "type"), 1, ";")
            If fType = "b" Then
                Exit Sub
            End If
            Dim RowText As String = fg.Editor.Text.Trim
            If RowText = "" Then
                Exit Sub
            End If
            Dim fMin As String
            Dim fMax As String
            Dim fPrec As String
            Dim fFormat As String
            Dim fMsgMin As String = TranslationLib.Trans("Entered value less than min.")
            Dim fMsgMax As String = TranslationLib.Trans("Entered value greater than max.")
            Dim fMsgNumberFormat As String = TranslationLib.Trans("Invalid value. Numeric value only allowed.")
            Dim fMsgDateFormat As String = TranslationLib.Trans("Invalid Date.")
            Dim fMsgTimeFormat As String = TranslationLib.Trans("Invalid Time.")
            Dim fMsgDateTimeFormat As String = TranslationLib.Trans("Invalid datetime")

            Select Case fType
                Case "s", "p"
                    ' For "s" and "p" rows, the second and third parts are the minimum and maximum
                    ' length in characters, so "s;3;10" rejects "ab". A non-numeric or empty part
                    ' disables that bound.
                    fMin = GeneralLib.StrPart(fg(e.Row, "type"), 2, ";")
                    fMax = GeneralLib.StrPart(fg(e.Row, "type"), 3, ";")
                    If IsNumeric(fMin) Then
                        If RowText.Length < Val(fMin) Then
                            SysMain.SayErr(fMsgMin & " : " & Val(fMin) & " Char")
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    If IsNumeric(fMax) Then
                        If RowText.Length > Val(fMax) Then
                            SysMain.SayErr(fMsgMax & " : " & Val(fMax) & " Char")
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                Case "n"
                    ' The numeric type is "n;precision;min;max". With "n;2;0;100" the text is
                    ' rounded to two places and must then lie between 0 and 100.
                    fPrec = GeneralLib.StrPart(fg(e.Row, "type"), 2, ";")
                    fMin = GeneralLib.StrPart(fg(e.Row, "type"), 3, ";")
                    fMax = GeneralLib.StrPart(fg(e.Row, "type"), 4, ";")
                    If Not IsNumeric(RowText) Then
                        SysMain.SayErr(fMsgNumberFormat)
                        e.Cancel = True
                        Exit Sub
                    End If

                    ' Math.Round sends ties to the even digit, so with precision 0 an entry of 2.5
                    ' becomes 2 and 3.5 becomes 4. The rounded text is what gets range-checked and
                    ' written back to the editor.
                    If fPrec <> "" Then
                        RowText = Math.Round(Val(RowText), CInt(fPrec))
                    End If

                    If IsNumeric(fMin) Then
                        If Val(RowText) < Val(fMin) Then
                            SysMain.SayErr(fMsgMin & " : " & Val(fMin))
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If

                    If IsNumeric(fMax) Then
                        If Val(RowText) > Val(fMax) Then
                            SysMain.SayErr(fMsgMax & " : " & Val(fMax))
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    fg.Editor.Text = RowText
                Case "d"
                    ' The date type is "d;min;max;format". "*", "-" and "+" are accepted as
                    ' separators and turned into "/", so "5-3" reads as "5/3".
                    fMin = GeneralLib.StrPart(fg(e.Row, "type"), 2, ";")
                    fMax = GeneralLib.StrPart(fg(e.Row, "type"), 3, ";")
                    fFormat = GeneralLib.StrPart(fg(e.Row, "type"), 4, ";").Trim
                    RowText = RowText.Replace("*", "/").Replace("-", "/").Replace("+", "/")
                    If Not IsDate(RowText) Then
                        SysMain.SayErr(fMsgDateFormat)
                        e.Cancel = True
                        Exit Sub
                    End If
                    ' After the IsDate check, the parts are read by position as day/month/year,
                    ' whatever the culture. A missing year reads as 0 and is replaced by the
                    ' current year, so "5/3" becomes day 5 of month 3 this year. The rebuilt
                    ' string is checked again, which rejects impossible combinations such as day
                    ' 31 of month 2.
                    Dim mYear As Integer = Val(GeneralLib.StrPart(RowText, 3, "/"))
                    Dim mMonth As Integer = Val(GeneralLib.StrPart(RowText, 2, "/"))
                    Dim mDay As Integer = Val(GeneralLib.StrPart(RowText, 1, "/"))
                    If mYear = 0 Then
                        mYear = Now.Year
                    End If
                    If Not IsDate(mYear & "/" & mMonth & "/" & mDay) Then
                        SysMain.SayErr(fMsgDateFormat)
                        e.Cancel = True
                        Exit Sub
                    Else
                        RowText = mDay & "/" & mMonth & "/" & mYear
                    End If
                    ' Min and max may be any text IsDate accepts and are compared as dates. The
                    ' editor always receives the dd/MM/yyyy form that SetRowValue also writes.
                    Dim mDateValue As Date = DateSerial(mYear, mMonth, mDay)
                    If IsDate(fMin) Then
                        If mDateValue < CDate(fMin) Then
                            SysMain.SayErr(fMsgMin + " : " + CStr(fMin))
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    If IsDate(fMax) Then
                        If mDateValue > CDate(fMax) Then
                            SysMain.SayErr(fMsgMax + " : " + CStr(fMax))
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    If fFormat = "" Then
                        fFormat = "dd/MM/yyyy"
                    End If
                    fg.Editor.Text = Format(mDateValue, "dd/MM/yyyy")
                Case "t"
                    ' The time type is "t;min;max;format;minuteRound". "/", "*", "-" and "+"
                    ' become ":" and missing parts read as 0, so "9-30" gives 09:30:00.
                    fMin = GeneralLib.StrPart(fg(e.Row, "type"), 2, ";")
                    fMax = GeneralLib.StrPart(fg(e.Row, "type"), 3, ";")
                    fFormat = GeneralLib.StrPart(fg(e.Row, "type"), 4, ";").Trim
                    Dim fMinuteRound As String = GeneralLib.StrPart(fg(e.Row, "type"), 5, ";").Trim
                    RowText = RowText.Replace("/", ":").Replace("*", ":").Replace("-", ":").Replace("+", ":")
                    Dim Hour As Integer = Val(GeneralLib.StrPart(RowText, 1, ":"))
                    Dim Minutes As Integer = Val(GeneralLib.StrPart(RowText, 2, ":"))
                    Dim Seconds As Integer = Val(GeneralLib.StrPart(RowText, 3, ":"))
                    ' Out-of-range parts are rejected before any rounding. Seconds are only
                    ' range-checked, and rounding leaves them as they are.
                    If Hour > 23 Or Hour < 0 Or Minutes > 59 Or Minutes < 0 Or Seconds > 59 Or Seconds < 0 Then
                        SysMain.SayErr(fMsgTimeFormat)
                        e.Cancel = True
                        Exit Sub
                    End If
                    ' Rounds up to the next multiple of minuteRound counted from midnight. With
                    ' 15, 10:07 is 607 minutes, which gives 40*15 = 600 plus 15 for the remainder
                    ' of 7, so 615 minutes or 10:15; an exact 10:15 stays. Hours wrap modulo 24,
                    ' so 23:55 becomes 00:00.
                    If fMinuteRound <> "" Then
                        Dim tMinutes As Integer = Int((Hour * 60 + Minutes) / Val(fMinuteRound)) * Val(fMinuteRound) + IIf(Int((Hour * 60 + Minutes) Mod Val(fMinuteRound)) > 0, Val(fMinuteRound), 0)
                        Hour = Int(tMinutes / 60) Mod 24
                        Minutes = tMinutes Mod 60
                    End If
                    ' The HH:mm:ss text is compared with min and max as times, then written in the
                    ' given format, or HH:mm:ss when none is given.
                    RowText = Format(Hour, "00") + ":" + Format(Minutes, "00") + ":" + Format(Seconds, "00")
                    If IsDate(fMin) Then
                        If CDate(RowText) < CDate(fMin) Then
                            SysMain.SayErr(fMsgMin + " : " + CStr(fMin))
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    If IsDate(fMax) Then
                        If CDate(RowText) > CDate(fMax) Then
                            SysMain.SayErr(fMsgMax + " : " + CStr(fMax))
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    If fFormat = "" Then
                        fFormat = "HH:mm:ss"
                    End If
                    fg.Editor.Text = Format(CDate(RowText), fFormat)
                Case "dt"
                    ' The datetime type is "dt;min;max;format". The text is split on spaces into a
                    ' date part and a time part, each gets its own separator replacement, and the
                    ' rejoined text must pass IsDate. With no format, the editor receives
                    ' "HH:mm:ss yyyy/MM/dd".
                    fMin = GeneralLib.StrPart(fg(e.Row, "type"), 2, ";")
                    fMax = GeneralLib.StrPart(fg(e.Row, "type"), 3, ";")
                    fFormat = GeneralLib.StrPart(fg(e.Row, "type"), 4, ";").Trim
                    Dim DatePart As String
                    Dim TimePart As String

                    DatePart = GeneralLib.StrPart(RowText, 1, " ")
                    TimePart = GeneralLib.StrPart(RowText, 2, " ")

                    DatePart = DatePart.Replace("*", "/").Replace("-", "/").Replace("+", "/")
                    TimePart = TimePart.Replace("/", ":").Replace("*", ":").Replace("-", ":").Replace("+", ":")

                    RowText = DatePart + " " + TimePart

                    If Not IsDate(RowText) Then
                        SysMain.SayErr(fMsgDateTimeFormat)
                        e.Cancel = True
                        Exit Sub
                    End If

                    If IsDate(fMin) Then
                        If CDate(RowText) < CDate(fMin) Then
                            SysMain.SayErr(fMsgMin + " : " + CStr(fMin))
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    If IsDate(fMax) Then
                        If CDate(RowText) > CDate(fMax) Then
                            SysMain.SayErr(fMsgMax + " : " + CStr(fMax))
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If

                    If fFormat = "" Then
                        fFormat = "HH:mm:ss yyyy/MM/dd"
                    End If

                    fg.Editor.Text = Format(CDate(RowText), fFormat)
                ' Other types, including list rows, get no built-in checks and go straight to
                ' ValidateRow.
                Case Else

            End Select
            'Raise Event
            RaiseEvent ValidateRow(fg(e.Row, "key"), fg.Editor.Text, e)
        End If
    End Sub
    ''' <summary>
    ''' Sets up the grid once the control loads: the two word-wrapping band styles and the Bool
    ''' style. Owner drawing is switched on so fg_OwnerDrawCell can mask "*" rows.
    ''' </summary>
    Private Sub UserControl_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Any rows already in the grid are dropped, so rows come only from AddRow.
        fg.Rows.Count = 0
        fg.Styles.Normal.BackColor = MyGridBackGround1

        Dim NewStyle As CellStyle = fg.Styles.Add("RowStyle1")
        NewStyle.BackColor = MyGridBackGround1
        NewStyle.WordWrap = True

        NewStyle = fg.Styles.Add("RowStyle2")
        NewStyle.BackColor = MyGridBackGround2
        NewStyle.WordWrap = True

        ' The Boolean data type makes cells with this style render as centred checkboxes; AddRow
        ' gives it to the input cell of "b" rows.
        NewStyle = fg.Styles.Add("Bool")
        NewStyle.DataType = Type.GetType("System.Boolean")
        NewStyle.ImageAlign = ImageAlignEnum.CenterCenter

        fg.DrawMode = DrawModeEnum.OwnerDraw
        ' Right-aligned images keep the help and date icons, set by AddRow and
        ' fg_AfterRowColChange, at the edge of the input cell.
        fg.Cols(fg.Cols("input").Index).ImageAlign = ImageAlignEnum.RightCenter
        ' Tree lines and buttons are drawn in the label1 column, and AddRow then makes each row a
        ' node.
        If TreeFlag Then
            fg.Tree.Column = fg.Cols("label1").Index
            fg.Tree.Style = TreeStyleFlags.Complete Or TreeStyleFlags.ButtonBar
            fg.Tree.LineColor = Color.DarkBlue
        End If

    End Sub
    Private Sub mShowAll_Click(sender As Object, e As EventArgs) Handles mShowAll.Click
        ShowSelectionCol()
    End Sub
    Private Sub mShowSelected_Click(sender As Object, e As EventArgs) Handles mShowSelected.Click
        HideSelectionCol()
    End Sub
    ''' <summary>
    ''' Clears one row and cascades. List rows get input 0, so the map shows the empty entry; other
    ''' rows get "". UpdateRow then recomputes the value from that input, updates related and
    ''' filtered rows and raises AfterEdit. An unknown key changes nothing.
    ''' </summary>
    Public Sub ResetRowValue(RowKey As String)
        Dim DefValue As Object = ""
        Dim CurrRow As Integer = -1
        If RowIsList(RowKey) Then
            DefValue = 0
        End If
        For RowIndex = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                fg(RowIndex, "value") = ""
                fg(RowIndex, "input") = DefValue
                CurrRow = RowIndex
                Exit For
            End If
        Next
        If CurrRow > -1 Then
            UpdateRow(CurrRow)
        End If
    End Sub
    ''' <summary>
    ''' Clears every row without running UpdateRow. No AfterEdit is raised, related rows are not
    ''' recomputed, and list filters set by earlier edits stay in their filter cells.
    ''' </summary>
    Public Sub ResetAll()
        Dim Key As String
        Dim DefValue As String

        For RowIndex = 0 To fg.Rows.Count - 1
            Key = fg(RowIndex, "key")
            If RowIsList(Key) Then
                DefValue = 0
            Else
                DefValue = ""
            End If
            fg(RowIndex, "value") = ""
            fg(RowIndex, "input") = DefValue
        Next
    End Sub
    ''' <summary>
    ''' The same clearing as ResetRowValue, but for the current row only and without UpdateRow or
    ''' AfterEdit.
    ''' </summary>
    Private Sub mClearRow_Click(sender As Object, e As EventArgs) Handles mClearRow.Click
        If fg.Row >= 0 Then
            If RowIsList(fg(fg.Row, "key")) Then
                fg(fg.Row, "value") = ""
                fg(fg.Row, "input") = 0
            Else
                fg(fg.Row, "value") = ""
                fg(fg.Row, "input") = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' The menu counterpart of ResetAll, with the same effects and no cascade.
    ''' </summary>
    Private Sub mClearAll_Click(sender As Object, e As EventArgs) Handles mClearAll.Click
        Dim Key As String
        Dim DefValue As Object = ""

        For RowIndex = 0 To fg.Rows.Count - 1
            Key = fg(RowIndex, "key")
            If RowIsList(Key) Then
                DefValue = 0
            Else
                DefValue = ""
            End If
            fg(RowIndex, "value") = ""
            fg(RowIndex, "input") = DefValue
        Next
    End Sub
    ''' <summary>
    ''' "x" and "node" rows never open an editor on the input column. For "ext_input" rows the input
    ''' column's ComboList becomes "...", which makes the grid show an ellipsis button. ComboList
    ''' applies to the whole column, so it is reset for every other row.
    ''' </summary>
    Private Sub fg_BeforeEdit(sender As Object, e As RowColEventArgs) Handles fg.BeforeEdit
        If fg.Cols(e.Col).Name = "input" And (fg(e.Row, "type") = "x" Or fg(e.Row, "type") = "node") Then
            e.Cancel = True
        End If
        If fg.Cols(e.Col).Name = "input" And GeneralLib.StrPart(fg(e.Row, "type"), 1, ";") = "ext_input" Then
            fg.Cols("input").ComboList = "..."
        Else
            fg.Cols("input").ComboList = ""
        End If
    End Sub
    ''' <summary>
    ''' Passes the second part of the type string, e.g. "file" from "ext_input;file", as InputType
    ''' to the handler.
    ''' </summary>
    Private Sub fg_CellButtonClick(sender As Object, e As RowColEventArgs) Handles fg.CellButtonClick
        If GeneralLib.StrPart(fg(e.Row, "type"), 1, ";") = "ext_input" Then
            RaiseEvent ExternalInput(fg(e.Row, "key"), GeneralLib.StrPart(fg(e.Row, "type"), 2, ";"))
        End If
    End Sub
    ''' <summary>
    ''' Adds one parameter row. An empty Label1 means the labels come from the DefLabel of the list
    ''' registered for ValueType; with no such list the call returns and adds nothing. RelatedRows,
    ''' FilteredRows and RowHelpType are stored together in the key cell's UserData for UpdateRow
    ''' and FireHelp. Only RowType "New" creates a grid row.
    ''' </summary>
    Public Sub AddRow(RowKey As String, RowGroup As String, ValueType As String, Label1 As String, Optional Label2 As String = "", Optional FilterStr As String = "",
                      Optional RowType As String = "New", Optional RelatedRows As String = "", Optional FilteredRows As String = "", Optional RowHelpType As String = "")
        Dim NewItemIndex As Integer
        Dim NewReadOnlyCellStyle As CellStyle = fg.Styles.Add("ReadOnly")
        Dim NewNodeCellStyle As CellStyle = fg.Styles.Add("Node")
        Dim NewCellStyle As CellStyle = fg.Styles.Add("MyStyle")

        ' Init runs lazily, on the first AddRow call.
        If Not ControlInitialized Then
            Init()
        End If

        ' The key "cust other info" expands into twenty calls with keys "cust other info 1" to
        ' "cust other info 20" and empty labels. Groups that Init did not register hit the
        ' missing-list exit below, so only configured groups become rows.
        If RowKey = "cust other info" Then
            Dim tKey As String
            For I = 1 To 20
                tKey = String.Format("cust other info {0}", I)
                AddRow(tKey, "", tKey, "", "")
            Next
            Exit Sub
        End If

        ' Without labels, the row exists only if ValueType names a registered list.
        If Label1 = "" Then
            Dim ListFound As Boolean = False
            For Each CurrItem In AvailableLists
                If CurrItem.ValueType = ValueType Then
                    ListFound = True
                    If CurrItem.DefLabel.Contains("‚") Then
                        Label1 = GeneralLib.StrPart(CurrItem.DefLabel, 1, "‚")
                        Label2 = GeneralLib.StrPart(CurrItem.DefLabel, 2, "‚")
                        Exit For
                    Else
                        Label1 = CurrItem.DefLabel
                        Label2 = CurrItem.DefLabel
                        Exit For
                    End If
                End If
            Next
            If Not ListFound Then
                Exit Sub
            End If
        End If

        Dim RowNode As C1.Win.C1FlexGrid.Node

        If RowType = "New" Then
            fg.AddItem("")
            NewItemIndex = fg.Rows.Count - 1
            If TreeFlag Then
                With fg.Rows(NewItemIndex)
                    .IsNode = True
                    RowNode = .Node
                    If ValueType = "node" Then
                        RowNode.Level = 0
                    Else
                        RowNode.Level = 1
                    End If
                End With
            End If
            ' The key and an explicit group are stored lowercased, and every lookup compares with
            ' that stored form. An empty group falls back to the key as passed, so the row forms a
            ' band of its own.
            fg(NewItemIndex, "key") = LCase(RowKey)
            fg(NewItemIndex, "group") = IIf(RowGroup = "", RowKey, LCase(RowGroup))
            fg(NewItemIndex, "type") = ValueType
            fg(NewItemIndex, "label1") = Label1
            fg(NewItemIndex, "label2") = IIf(Label2 = "", Label1, Label2)
            ' Stored as "related|filtered|help": UpdateRow reads the first two parts and FireHelp
            ' the third.
            fg.SetUserData(NewItemIndex, "key", RelatedRows + "|" + FilteredRows + "|" + RowHelpType)
            fg(NewItemIndex, "show") = True
            fg.Rows(NewItemIndex).AllowMerging = True

            ' Boolean rows get the checkbox style on the input cell and start with value "False",
            ' the same strings UpdateRow writes.
            If ValueType = "b" Then
                Dim CurrentCellRange As CellRange = fg.GetCellRange(NewItemIndex, fg.Cols("input").Index)
                CurrentCellRange.Style = fg.Styles("Bool")
                fg(NewItemIndex, fg.Cols("value").Index) = "False"
            End If

            NewReadOnlyCellStyle.ForeColor = Color.Gray
            If ValueType = "x" Then
                fg.SetCellStyle(NewItemIndex, fg.Cols("input").Index, NewReadOnlyCellStyle)
            End If

            NewNodeCellStyle.ForeColor = Color.White
            NewNodeCellStyle.BackColor = Color.DarkGray
            ' Node rows are header bands. Label1 is copied into label2 and input so the row merges
            ' into one grey cell, and fg_BeforeEdit blocks editing it.
            If ValueType = "node" Then
                Dim CurrentCellRange As CellRange = fg.GetCellRange(NewItemIndex, fg.Cols("label1").Index, NewItemIndex, fg.Cols("input").Index)
                CurrentCellRange.Style = NewNodeCellStyle
                fg(NewItemIndex, fg.Cols("label2").Index) = fg(NewItemIndex, fg.Cols("label1").Index)
                fg(NewItemIndex, fg.Cols("input").Index) = fg(NewItemIndex, fg.Cols("label1").Index)
                fg.Rows(NewItemIndex).AllowMerging = True
            End If
        End If

        ' For list types, the lookup style named after ValueType is built and assigned to the
        ' input cell, so the cell shows names while it stores IDs. Styles are shared by name, so
        ' all rows of one list type share one DataMap.
        For Each CurrItem In AvailableLists
            If CurrItem.ValueType = ValueType Then
                AddNeededStyle(ValueType, FilterStr)
                Dim CurrentCellRange As CellRange = fg.GetCellRange(NewItemIndex, fg.Cols("input").Index)
                CurrentCellRange.Style = fg.Styles(ValueType)
                Exit For
            End If
        Next
        SetRowsBackground()
        fg.Cols("label1").AllowMerging = True
        ' A help icon marks rows for which F10 opens a lookup.
        If RowHelpType <> "" Then
            fg.SetCellImage(NewItemIndex, fg.Cols("input").Index, My.Resources.CellHelpImage)
        End If
    End Sub
    ''' <summary>
    ''' Builds the DataMap style named St from the registered list. Query lists replace
    ''' "&amp;FilterStr" with FilterStr exactly as given, so FilterStr must carry its own leading "
    ''' And ". Static lists are split on "‚" into "id;text" pairs with Long keys, so "1;A‚2;B" gives
    ''' 1→A and 2→B. Query errors, including a duplicate key rejected by ListDictionary.Add, go to
    ''' SayErr, and the style keeps whatever entries were read.
    ''' </summary>
    Private Sub AddNeededStyle(St As String, Optional FilterStr As String = "")
        For Each CurrStyle As CellStyle In fg.Styles
            If CurrStyle.Name.ToLower = St.ToLower Then
                Exit For
            End If
        Next

        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim tDic As New Specialized.ListDictionary

        For Each CurrItem In AvailableLists
            If CurrItem.ValueType = St Then
                If CurrItem.ListInfo.ToLower.Trim().StartsWith("select") Then
                    Try
                        cn.ConnectionString = SysMain.SysDbConnection
                        cn.Open()
                        cmd.Connection = cn
                        cmd.CommandText = CurrItem.ListInfo.Replace("&FilterStr", FilterStr)
                        dr = cmd.ExecuteReader
                        ' The empty entry, key 0, is added before the query rows, so a query row
                        ' with ID 0 would be a duplicate key.
                        If CurrItem.HasEmptyRow Then tDic.Add(CLng(0), "")
                        While dr.Read
                            tDic.Add(dr.Item("fID"), dr.Item("fName"))
                        End While
                        dr.Close()
                        cmd.Dispose()
                        cn.Close()
                    Catch ex As Exception
                        SysMain.SayErr(ex.Message)
                    Finally
                        cmd.Dispose()
                        cn.Close()
                        cn.Dispose()
                    End Try

                Else
                    ' Static lists never get an automatic empty entry; a 0 entry must be written
                    ' into ListInfo.
                    Dim ValuesList() = CurrItem.ListInfo.Split("‚")
                    For I As Integer = 0 To ValuesList.Length - 1
                        tDic.Add(CLng(GeneralLib.StrPart(ValuesList(I), 1, ";")), GeneralLib.StrPart(ValuesList(I), 2, ";"))
                    Next
                End If
                Dim NewCellStyle As CellStyle = fg.Styles.Add(St)
                NewCellStyle.DataType = GetType(Long)
                NewCellStyle.DataMap = tDic
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' True when the row's type names a registered list. An unknown key leaves the type empty,
    ''' which matches no list, so the function falls through and returns False.
    ''' </summary>
    Private Function RowIsList(RowKey As String) As Boolean
        Dim RowType As String = ""
        For RowIndex As Short = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                RowType = fg(RowIndex, "type")
                Exit For
            End If
        Next
        For Each CurrItem In AvailableLists
            If CurrItem.ValueType = RowType Then
                Return True
            End If
        Next
    End Function
    ''' <summary>
    ''' List rows report "n" because they store numeric IDs. Other rows return their full type
    ''' string, and an unknown key gives Nothing.
    ''' </summary>
    Private Function RowValueType(RowKey As String) As String
        If RowIsList(RowKey) Then
            Return "n"
        End If
        For RowIndex As Int16 = 0 To fg.Rows.Count - 1
            If fg(RowIndex, "key") = RowKey Then
                Return fg(RowIndex, "type")
            End If
        Next
    End Function
    ''' <summary>
    ''' Maintains the row's filter column, a "‚"-joined list of "field=value" conditions, and
    ''' reloads the row's list after a change. A request whose value is 0 removes that field's
    ''' condition. A non-zero request replaces that field's value, or is appended when the field is
    ''' new. For example, "CustID=5" plus a request "StoreID=2" gives "CustID=5‚StoreID=2", and a
    ''' later "CustID=0" leaves "StoreID=2".
    ''' </summary>
    Private Sub ApplyFilter(RowKey As String, ReqFilter As String)
        Dim currFilter As String
        Dim filterArray As New List(Of String)
        Dim blnDone As Boolean = False
        Dim newFilterStr As String = ""
        For RowIndex = 0 To fg.Rows.Count - 1
            If RowKey = fg(RowIndex, "key") Then
                currFilter = SysMain.SafeS(fg(RowIndex, "filter"))
                ' An empty filter takes a non-zero request as it is.
                If currFilter = "" Then
                    ' Val of the text after "=" decides between setting and removing, so
                    ' "CustID=0" on an empty filter is ignored.
                    If Val(GeneralLib.StrPart(ReqFilter, 2, "=")) <> 0 Then
                        fg(RowIndex, "filter") = ReqFilter
                        RefreshRow(fg(RowIndex, "type"))
                    End If
                Else
                    filterArray = currFilter.Split("‚").ToList
                    For I = 0 To filterArray.Count - 1
                        If GeneralLib.StrPart(filterArray(I), 1, "=") = GeneralLib.StrPart(ReqFilter, 1, "=") Then
                            If Val(GeneralLib.StrPart(ReqFilter, 2, "=")) = 0 Then
                                filterArray.RemoveAt(I)
                                RefreshRow(fg(RowIndex, "type"))
                            Else
                                filterArray(I) = GeneralLib.StrPart(filterArray(I), 1, "=") + "=" + GeneralLib.StrPart(ReqFilter, 2, "=")
                            End If
                            blnDone = True
                            Exit For
                        End If
                    Next
                    ' A zero request for a field that is not in the filter changes nothing, so the
                    ' loop is left before the filter is rewritten.
                    If Not blnDone Then
                        If Val(GeneralLib.StrPart(ReqFilter, 2, "=")) = 0 Then
                            Exit For
                        Else
                            filterArray.Add(ReqFilter)
                        End If
                    End If
                    For I = 0 To filterArray.Count - 1
                        newFilterStr = newFilterStr + filterArray(I) + "‚"
                    Next
                    GeneralLib.FixStringEnds(newFilterStr, "‚")
                    fg(RowIndex, "filter") = newFilterStr
                    RefreshRow(fg(RowIndex, "type"))
                End If
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reloads the DataMap of the style named RowValueType. With no FilterStr, it takes the filter
    ''' column of the last row of that type and turns its "‚" separators into " And ". So
    ''' "CustID=5‚StoreID=2" becomes " And CustID=5 And StoreID=2 " in place of "&amp;FilterStr".
    ''' Unlike in AddNeededStyle, FilterStr here comes without a leading And. Stored row values are
    ''' not touched, which is why UpdateRow resets filtered targets to 0.
    ''' </summary>
    Public Sub RefreshRow(RowValueType As String, Optional FilterStr As String = "")
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim tDic As New Specialized.ListDictionary
        If FilterStr = "" Then
            For RowIndex = 0 To fg.Rows.Count - 1
                If RowValueType = fg(RowIndex, "type") Then
                    FilterStr = SysMain.SafeS(fg(RowIndex, "filter")).Replace("‚", " And ")
                End If
            Next
        End If

        For Each CurrItem In AvailableLists
            If CurrItem.ValueType = RowValueType Then
                tDic.Clear()
                If CurrItem.ListInfo.ToLower.Trim().StartsWith("select") Then
                    Try
                        cn.ConnectionString = SysMain.SysDbConnection
                        cn.Open()
                        cmd.Connection = cn
                        ' An empty or blank filter replaces the placeholder with nothing, so the
                        ' list loads unfiltered.
                        cmd.CommandText = CurrItem.ListInfo.Replace("&FilterStr", IIf(FilterStr.Trim() <> "", String.Format(" And {0} ", FilterStr), ""))
                        dr = cmd.ExecuteReader
                        If CurrItem.HasEmptyRow Then tDic.Add(CLng(0), "")
                        While dr.Read
                            tDic.Add(dr.Item("fID"), dr.Item("fName"))
                        End While
                        dr.Close()
                        cmd.Dispose()
                        cn.Close()
                    Catch ex As Exception
                        SysMain.SayErr(ex.Message)
                    Finally
                        cmd.Dispose()
                        cn.Close()
                        cn.Dispose()
                    End Try
                Else
                    Dim ValuesList() = CurrItem.ListInfo.Split("‚")
                    For I As Integer = 0 To ValuesList.Length - 1
                        tDic.Add(CLng(GeneralLib.StrPart(ValuesList(I), 1, ";")), GeneralLib.StrPart(ValuesList(I), 2, ";"))
                    Next
                End If
                ' Replacing the map on the shared style updates every row of this type at once.
                fg.Styles(RowValueType).DataMap = tDic
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Shortcut keys work only while editing is allowed. F10 opens the lookup help, and Delete
    ''' resets the current row with a cascade. On date rows, F5 to F8 fill in today, the same day a
    ''' month ago, the first of this month and the first of this year. These date keys call
    ''' SetRowValue without update, so related rows stay as they are and AfterEdit is not raised.
    ''' </summary>
    Private Sub fg_KeyDown(sender As Object, e As KeyEventArgs) Handles fg.KeyDown
        If Not AllowEditing Then
            Exit Sub
        End If

        Select Case e.KeyCode
            ' F9 is caught but does nothing.
            Case Keys.F9
            Case Keys.F10
                FireHelp()
            Case Keys.Delete
                If fg.Row >= 0 Then ResetRowValue(fg(fg.Row, "key"))
            Case Keys.F5
                If fg.Row >= 0 AndAlso GeneralLib.StrPart(fg(fg.Row, "type"), 1, ";") = "d" Then
                    SetRowValue(fg(fg.Row, "key"), GeneralLib.SafeDate(Now.Date, "", "yyyy/MM/dd"), False)
                End If
            Case Keys.F6
                If fg.Row >= 0 AndAlso GeneralLib.StrPart(fg(fg.Row, "type"), 1, ";") = "d" Then
                    SetRowValue(fg(fg.Row, "key"), GeneralLib.SafeDate(Now.Date.AddMonths(-1), "", "yyyy/MM/dd"), False)
                End If
            Case Keys.F7
                If fg.Row >= 0 AndAlso GeneralLib.StrPart(fg(fg.Row, "type"), 1, ";") = "d" Then
                    SetRowValue(fg(fg.Row, "key"), GeneralLib.SafeDate(New DateTime(Now.Date.Year, Now.Date.Month, 1), "", "yyyy/MM/dd"), False)
                End If
            Case Keys.F8
                If fg.Row >= 0 AndAlso GeneralLib.StrPart(fg(fg.Row, "type"), 1, ";") = "d" Then
                    SetRowValue(fg(fg.Row, "key"), GeneralLib.SafeDate(New DateTime(Now.Date.Year, 1, 1), "", "yyyy/MM/dd"), False)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Opens the lookup dialog for the current row. The third UserData part is
    ''' "helpName*filterSpec": helpName picks the IgHelpItem, and filterSpec, "rowKey-field" pairs
    ''' joined by ",", turns other rows' values into extra conditions for "&amp;FilterStr". Each
    ''' returned value is written with SetRowValue and update to the row named by the RetFlds entry
    ''' at the same position.
    ''' </summary>
    Private Sub FireHelp()
        Dim FieldName As String
        Dim FilterStr As String
        If fg.Row < 0 Then
            Exit Sub
        End If
        Dim helpInfo As String = GeneralLib.StrPart(SysMain.SafeS(fg.GetUserData(fg.Row, "key")).Trim, 3, "|").Trim
        FieldName = GeneralLib.StrPart(helpInfo, 1, "*").Trim
        FilterStr = GeneralLib.StrPart(helpInfo, 2, "*").Trim
        ' Rows without a help name ignore F10.
        If FieldName = "" Then Exit Sub
        Dim RetArray As List(Of String) = New List(Of String)
        For Each CurrItem In AvailableHelps
            If CurrItem.ValueType = FieldName Then
                Dim HSQL As String = CurrItem.Sql
                HSQL = Replace(HSQL, "&FilterStr", GetAffectedFilter(FilterStr))
                ' Disposed once its values are read, which frees its handle; destroying the handle inside the dialog
                ' left it the modal window under Mono.
                Using frmHelp As New ReportFilterHelp With {.MyJob = FieldName, .MySQL = HSQL, .MyListInfo = CurrItem.ListInfo, .MyRetFlds = CurrItem.RetFlds, .MyDefaultCol = CurrItem.DefCol}
                frmHelp.ShowDialog()
                ' Cancelling, or a selection that returns no values, leaves the grid unchanged.
                If frmHelp.MyExitType = "Cancel" Then
                    Exit Sub
                Else
                    If frmHelp.MyRetValues.Count = 0 Then
                        Exit Sub
                    End If
                    Dim retValue As String
                    Dim targetField As String

                    ' RetFlds entries are separated by "=", and the I-th returned value goes to
                    ' the I-th entry, so the dialog must return no more values than there are
                    ' entries.
                    RetArray = CurrItem.RetFlds.Split("=").ToList

                    For I = 0 To frmHelp.MyRetValues.Count - 1
                        retValue = frmHelp.MyRetValues(I)
                        targetField = GeneralLib.StrPart(RetArray(I), 2, ",").Trim
                        targetField = IIf(targetField = "", fg(fg.Row, "key"), targetField)
                        ' The third comma-separated part of the entry is the update flag; any
                        ' non-zero number enables it.
                        Dim TakeUpdate As Boolean = Val(GeneralLib.StrPart(RetArray(I), 3, ",").Trim) <> 0
                        SetRowValue(targetField, retValue, True)
                        If TakeUpdate Then
                            UpdateRow(GetRowIndex(targetField))
                        End If
                    Next
                End If
                End Using
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds extra SQL conditions from other rows' values. "s" rows add " And field='text' " with
    ''' quotes doubled, but only when non-empty. Numeric and list rows add " And field=n " only when
    ''' the value is above 0, and date and time rows add nothing. For example, "cust-CustID" with
    ''' row cust holding 12 gives " And CustID=12 ".
    ''' </summary>
    Private Function GetAffectedFilter(_AffectedItems As String) As String
        If String.IsNullOrEmpty(_AffectedItems) Then
            Return ""
        Else
            Dim rtValue As String = ""
            Dim affectedList As List(Of String) = _AffectedItems.Split(",").ToList

            Dim fieldKey As String
            Dim fieldName As String
            Dim fieldValue As String
            For I = 0 To affectedList.Count - 1
                fieldName = GeneralLib.StrPart(affectedList(I), 2, "-")
                fieldKey = GeneralLib.StrPart(affectedList(I), 1, "-")
                fieldValue = GetRowValue(fieldKey)

                ' RowValueType maps list rows to "n", so their IDs filter as numbers.
                Select Case GeneralLib.StrPart(SysMain.SafeS(RowValueType(fieldKey)), 1, ";")
                    Case "s"
                        If Not String.IsNullOrEmpty(fieldValue) Then
                            rtValue = rtValue + String.Format(" And {0}='{1}' ", fieldName, fieldValue.Replace("'", "''"))
                        End If
                    Case "n"
                        If Val(fieldValue) > 0 Then
                            rtValue = rtValue + String.Format(" And {0}={1} ", fieldName, Val(fieldValue))
                        End If
                    Case "d", "t", "dt"

                    Case Else

                End Select
            Next
            Return rtValue
        End If
    End Function
    ''' <summary>
    ''' Shows the date icon on the input cell of a date row when that row becomes current, and
    ''' removes it from the date row just left. The removal is skipped when only the column changed
    ''' within the same row.
    ''' </summary>
    Private Sub fg_AfterRowColChange(sender As Object, e As RangeEventArgs) Handles fg.AfterRowColChange
        If ControlInitialized Then
            If e.NewRange.r1 >= 0 AndAlso GeneralLib.StrPart(fg(e.NewRange.r1, "type"), 1, ";") = "d" Then
                fg.SetCellImage(e.NewRange.r1, fg.Cols("input").Index, My.Resources.CellHelpImage_Date)
            End If
            If e.OldRange.r1 >= 0 AndAlso e.OldRange.r1 <> e.NewRange.r1 AndAlso GeneralLib.StrPart(fg(e.OldRange.r1, "type"), 1, ";") = "d" Then
                fg.SetCellImage(e.OldRange.r1, fg.Cols("input").Index, Nothing)
            End If
        End If
    End Sub
End Class

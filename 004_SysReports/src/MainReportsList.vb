' Runs a reports tree: it loads the Reports table into fgReports as a C1FlexGrid tree whose row 0
' is a fixed root, trims that tree for non-admin users to the reports they hold permission for,
' and runs the selected row through FinalReports or ReportFilter. Group rows carry the text "node"
' in RepCat. Every other row carries a category, a report-form list (RepCrData) and a query-field
' list (RepQrData), each stored as a flag followed by names joined by "‚". A design panel,
' unlocked with Ctrl+D and a password, edits these lists: ShowReportInfo copies a row into the
' panel, SetReportInfo copies the panel back, and RepDataIsLoading stops the two from feeding each
' other. Saving rewrites the whole table in one transaction and moves the UsersReportsPrev rows to
' the new IDs, while export and import use a text file with one report per line.
Imports System.ComponentModel
Imports System.IO
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1List
Imports SolneRia
Imports DataAcessLib

Public Class MainReportsList
    ''' <summary>
    ''' Set while ShowReportInfo fills the design panel, so the change events it raises do not call
    ''' SetReportInfo and write half-loaded values back into the row.
    ''' </summary>
    Dim RepDataIsLoading As Boolean
    ''' <summary>
    ''' Mirrors panDesign.Visible; SetReportInfo does nothing while it is False, so the hidden panel
    ''' cannot change rows.
    ''' </summary>
    Dim InDesignMode As Boolean = False

    ''' <summary>
    ''' Grid row marked by cmdCopy as the source for cmdPast, or -1 when no row is marked; the
    ''' marked row is painted with CopyStyle.
    ''' </summary>
    Dim RowToCopy As Integer = -1

    ''' <summary>
    ''' Category list built once by LoadReportsCats; index 0 is a blank entry, which is why
    ''' LoadRepsData starts its search at 1.
    ''' </summary>
    Dim SysRepCats As New List(Of RepCatInfo)
    ''' <summary>
    ''' Keeps LoadReportsCats, which scans every report file once per category, from running again
    ''' on later design clicks.
    ''' </summary>
    Dim RepDesignInfoLoaded As Boolean = False
    ''' <summary>
    ''' Categories that cmdRun sends to FinalReports instead of ReportFilter; for these no form or
    ''' field lists are loaded and tabMain is hidden.
    ''' </summary>
    Dim SpecRepCats As New List(Of String) From {"Gain", "TrialBalance", "Balance"}

    ''' <summary>
    ''' Permission list read from one report by the CopyPrev menu item and written to other reports
    ''' by PastPrev.
    ''' </summary>
    Dim PrevClipboard As New List(Of Integer)

    ''' <summary>
    ''' Win32 SendMessage, called only once, on the sub progress bar, when the form loads.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer


    ''' <summary>
    ''' Loads category design data on first use, then toggles the design panel and refreshes it from
    ''' the current row; the categories must exist before ShowReportInfo selects one in comRepCats.
    ''' </summary>
    Private Sub cmdDesign_Click(sender As Object, e As EventArgs) Handles cmdDesign.Click
        If Not RepDesignInfoLoaded Then
            LoadReportsCats()
        End If

        panDesign.Visible = Not panDesign.Visible
        InDesignMode = panDesign.Visible
        LoadRepInfo()
    End Sub

    ''' <summary>
    ''' Adds the grid styles before LoadReportsTree runs, because that method assigns MainStyle and
    ''' GroupStyle to rows by name.
    ''' </summary>
    Private Sub MainReportsList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim CopyStyle As CellStyle
        Dim MainStyle As CellStyle
        Dim GroupStyle As CellStyle
        Dim Styl1 As CellStyle
        Dim Col As RowCol

        '-Initialize styles 
        CopyStyle = fgReports.Styles.Add("CopyStyle")
        ' CopyStyle marks the row picked by cmdCopy and is replaced by Normal when the mark is
        ' cleared.
        CopyStyle.BackColor = Color.Gold

        MainStyle = fgReports.Styles.Add("MainStyle")
        MainStyle.ForeColor = Color.DarkRed

        GroupStyle = fgReports.Styles.Add("GroupStyle")
        GroupStyle.ForeColor = Color.Blue

        '-set form icon and text
        Icon = My.Resources.Reports
        Text = Trans("تقارير النظام")

        lSysBuild.Text = SysDbCurUpdate

        LoadFormDims(Me, "")

        LoadReportsTree()
        ColExpTree("col")
        ' ColExpTree collapses everything first, then LoadTreeState sets each row's collapsed flag
        ' from the string kept in the settings.
        LoadTreeState()

        initContextMenu()

        '-Init tabMain (sort of)
        fgReportForms.Rows.Count = 0
        ' Both design lists stay empty until a category is picked in comRepCats.
        fgQueryFields.Rows.Count = 0

        '-no need to show later
        Col = fgReports.Cols("RepCat")
        ' The five hidden columns hold the category, form list, field list, permission text and
        ' database ID that the rest of the form reads; only the name column stays visible.
        Col.Visible = False

        Col = fgReports.Cols("RepCrData")
        Col.Visible = False

        Col = fgReports.Cols("RepQrData")
        Col.Visible = False

        Col = fgReports.Cols("RepPrev")
        Col.Visible = False

        Col = fgReports.Cols("RepID")
        Col.Visible = False

        '-Set Prev Button visibility
        cmdPrev.Visible = MySysUser.IsAdmin

        SendMessage(CInt(pbLoadingSub.Handle), &H410, 3, 0)

        Styl1 = fgReports.Cols("RepPrev").StyleNew
        Styl1.Font = New System.Drawing.Font("Arial", 9)
    End Sub

    ''' <summary>
    ''' Builds SysRepCats: a blank entry first, then each category with its translated label, plus
    ''' the report forms and query fields found by LoadRepDesignInfo for every category except the
    ''' three in SpecRepCats. It then fills comRepCats with one row per entry and hides the column
    ''' holding the category name. Application.DoEvents after each step keeps the loading panel
    ''' painting while the report files are read.
    ''' </summary>
    Private Sub LoadReportsCats()
        ' Index of the entry just added, used to hand its CrList and QrList to LoadRepDesignInfo.
        Dim iCat As Integer = -1
        Dim RepCats As New List(Of String)

        ShowPanLoading()
        pbLoadingMain.Maximum = 3

        '-Empty not Valid Item
        iCat += 1
        ' Blank entry at index 0; it is also listed first in comRepCats, while LoadRepsData skips
        ' it.
        SysRepCats.Add(New RepCatInfo("", "", False, False))
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        '-Accounting ==============================================================================
        'AccMove
        iCat += 1
        SysRepCats.Add(New RepCatInfo("AccMove", Trans("حركة حساب"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'AccTotals
        iCat += 1
        SysRepCats.Add(New RepCatInfo("AccTotals", Trans("إجماليات الحسابات"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        '-Itemss ==================================================================================
        'ItemMove
        iCat += 1
        SysRepCats.Add(New RepCatInfo("ItemMove", Trans("حركة صنف"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'Inv_Acc
        iCat += 1
        SysRepCats.Add(New RepCatInfo("Inv_Acc", Trans("قيود المخازن - الفواتير"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'Gard
        iCat += 1
        SysRepCats.Add(New RepCatInfo("Gard", Trans("جرد الاصناف"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'B_Items
        iCat += 1
        SysRepCats.Add(New RepCatInfo("B_Items", Trans("بيانات الاصناف"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'B_Customers
        iCat += 1
        SysRepCats.Add(New RepCatInfo("B_Customers", Trans("بيانات العملاء"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'B_Vendors
        iCat += 1
        SysRepCats.Add(New RepCatInfo("B_Vendors", Trans("بيانات الموردين"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'B_Accounts
        iCat += 1
        SysRepCats.Add(New RepCatInfo("B_Accounts", Trans("بيانات الحسابات"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'FixedAssets
        iCat += 1
        SysRepCats.Add(New RepCatInfo("FixedAssets", Trans("الاصول الثابتة"), True, True))
        LoadRepDesignInfo(SysRepCats(iCat).CatName, SysRepCats(iCat).CrList, SysRepCats(iCat).QrList)
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'Gain
        iCat += 1
        ' The three SpecRepCats categories get no LoadRepDesignInfo call, so their CrList and
        ' QrList stay as RepCatInfo creates them; comRepCats_RowChange never reads them.
        SysRepCats.Add(New RepCatInfo("Gain", Trans("الارباح والخسائر"), True, True))
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'TrialBalance
        iCat += 1
        SysRepCats.Add(New RepCatInfo("TrialBalance", Trans("ميزان المراجعة"), True, True))
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        'Balance
        iCat += 1
        SysRepCats.Add(New RepCatInfo("Balance", Trans("الميزانية"), True, True))
        pbLoadingMain.Increment(1)
        System.Windows.Forms.Application.DoEvents()

        ' The "‚" given here is the separator used in each AddItem string, splitting it into the
        ' visible label and the category name in column 1, which is then hidden and read back
        ' through Columns(1).Value.
        PrepareC1Combo(comRepCats, "‚", False, DataModeEnum.AddItem)
        For i = 0 To SysRepCats.Count - 1
            comRepCats.AddItem(SysRepCats(i).CatName & " - " & SysRepCats(i).CatLabel & "‚" & SysRepCats(i).CatName)
        Next
        comRepCats.Splits(0).DisplayColumns(1).Visible = False

        HidePanLoading()
        RepDesignInfoLoaded = True
    End Sub

    Private Sub HidePanLoading()
        panLoading.Visible = False
    End Sub

    Private Sub ShowPanLoading()
        panLoading.Visible = True
        pbLoadingMain.Value = 0
        ' Width is 80% of the client width held between 200 and 500; e.g. a 400-pixel client gives
        ' 320 and a 900-pixel client gives 500.
        panLoading.Width = Math.Min(Math.Max(ClientSize.Width * 0.8, 200), 500)
        panLoading.Height = 90
        panLoading.Location = New Point(ClientSize.Width / 2 - panLoading.Size.Width / 2, ClientSize.Height / 2 - panLoading.Size.Height / 2)
    End Sub

    ''' <summary>
    ''' Collects the report files and filter fields for one category. Every .rpt under ReportsPath
    ''' and its subfolders is scanned. A file counts when the first "."-separated part of its file
    ''' name equals CatName, so "AccMove.Daily.rpt" belongs to AccMove but "AccMoveX.rpt" does not.
    ''' Each match is loaded with the Crystal Reports engine to read its title. Both result lists
    ''' replace the caller's lists through ByRef.
    ''' </summary>
    Private Sub LoadRepDesignInfo(CatName As String, ByRef RepForms As List(Of String), ByRef RepFields As List(Of String))
        Dim Forms As New List(Of String)
        Dim Fields As New List(Of String)
        Dim Rep As New CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim RepName As String

        Dim ColFilterFields As New List(Of MySysReportField)


        '-Load Forms ==================
        Dim arr = My.Computer.FileSystem.GetFiles(ReportsPath, FileIO.SearchOption.SearchAllSubDirectories, "*.rpt")
        pbLoadingSub.Value = 0
        ' One tick per file, plus one for the field step at the end.
        pbLoadingSub.Maximum = arr.Count + 1

        For Each Rep_FULLNAME As String In arr
            ' Path relative to ReportsPath; the +1 drops the separator after it, so
            ' "<ReportsPath>\Acc\AccMove.rpt" gives "Acc\AccMove.rpt". This relative name is what
            ' RepCrData stores and what ShowReportInfo matches against.
            RepName = Rep_FULLNAME.Substring(ReportsPath.Length + 1)
            If StrPart(My.Computer.FileSystem.GetFileInfo(Rep_FULLNAME).Name, 1, ".") = CatName Then
                Rep.Load(Rep_FULLNAME)
                ' Stored as report title, "‚", relative path; LoadRepsData splits it back into the
                ' label and name columns.
                Forms.Add(Rep.SummaryInfo.ReportTitle & "‚" & RepName)
            End If
            pbLoadingSub.Increment(1)
            System.Windows.Forms.Application.DoEvents()
        Next
        RepForms = Forms

        '-Load Fields ==================
        ColFilterFields = My.Forms.ReportFilter.Get_Q_fieldsList(CatName)

        ' Each entry is label1, then " - label2" only when label2 is not empty, then "‚" and the
        ' column name; e.g. labels "Date" and "" with name "TrDate" give "Date‚TrDate".
        For i = 0 To ColFilterFields.Count - 1
            Fields.Add(ColFilterFields(i).ColLabel1 & IIf(ColFilterFields(i).ColLabel2 = "", "", " - " & ColFilterFields(i).ColLabel2) & "‚" & ColFilterFields(i).ColName)
        Next
        RepFields = Fields

        pbLoadingSub.Increment(1)
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Refills both design grids from the SysRepCats entry whose name matches, splitting each
    ''' "label‚name" string into two columns; an unknown name leaves both grids empty. The rows are
    ''' cleared first, so any checks set earlier on these grids are gone afterwards.
    ''' </summary>
    Private Sub LoadRepsData(CatName As String)
        Dim i, j As Integer

        fgReportForms.Rows.Count = 0
        fgQueryFields.Rows.Count = 0
        For i = 1 To SysRepCats.Count - 1
            If SysRepCats(i).CatName = CatName Then
                For Each S As String In SysRepCats(i).CrList
                    fgAddItem(fgReportForms, New String() {"RepLabel‚" & GeneralLib.StrPart(S, 1, "‚"), "RepName‚" & GeneralLib.StrPart(S, 2, "‚")})
                Next

                For Each S As String In SysRepCats(i).QrList
                    fgAddItem(fgQueryFields, New String() {"FieldLabel‚" & GeneralLib.StrPart(S, 1, "‚"), "FieldName‚" & GeneralLib.StrPart(S, 2, "‚")})
                Next
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes the design panel back into the hidden columns of the selected row. RepCrData becomes
    ''' the chCrOk flag followed by the RepName of each checked form, joined by "‚"; with chCrOk on
    ''' and forms A and C checked, the loop yields "1‚A‚C‚", which is then passed to FixStringEnds
    ''' with the same separator. RepQrData is built the same way from chQrOk and the checked fields.
    ''' Nothing is written while loading, outside design mode, with no row selected, or on a group
    ''' row.
    ''' </summary>
    Private Sub SetReportInfo()
        Dim R As Integer
        Dim S As String


        '-Move Data from Panal to fgReports
        If RepDataIsLoading Or Not (InDesignMode) Then Exit Sub

        R = fgReports.Row

        If R < 0 Then Exit Sub
        If fgReports(R, "RepCat") = "node" Then Exit Sub

        ' Column 1 of comRepCats is the hidden category name, not the display text.
        fgReports(R, "RepCat") = comRepCats.Columns(1).Value

        S = IIf(chCrOk.Checked, 1, 0) & "‚"

        For i = 0 To fgReportForms.Rows.Count - 1
            If fgReportForms.GetCellCheck(i, 0) = CheckEnum.Checked Then
                S &= fgReportForms(i, "RepName") & "‚"
            End If
        Next
        FixStringEnds(S, "‚")
        fgReports(R, "RepCrData") = S

        S = IIf(chQrOk.Checked, 1, 0) & "‚"
        For i = 0 To fgQueryFields.Rows.Count - 1
            If fgQueryFields.GetCellCheck(i, 0) = CheckEnum.Checked Then
                S &= fgQueryFields(i, "FieldName") & "‚"
            End If
        Next
        FixStringEnds(S, "‚")
        fgReports(R, "RepQrData") = S
    End Sub

    ''' <summary>
    ''' Fills the design panel from the selected row: the name box, the category combo, and the
    ''' checks on both grids. Each stored string is split on "‚"; element 0 is the enabled flag, and
    ''' each later element is matched to a grid row by name, so names that are no longer in the grid
    ''' are ignored. Example: RepCrData "1‚B" turns chCrOk on and checks only the form whose RepName
    ''' is B. Group rows hide the category box and stop after the name.
    ''' </summary>
    Private Sub ShowReportInfo()
        Dim R As Integer
        Dim S As String
        Dim SL() As String

        R = fgReports.Row

        If R < 0 Then Exit Sub
        ' Setting the text raises txtRepName_TextChanged, which writes the same name back into the
        ' row.
        txtRepName.Text = fgReports(R, "RepName")
        If fgReports(R, "RepCat") = "node" Then
            gbRepCat.Visible = False
            Exit Sub
        End If

        gbRepCat.Visible = True
        SetComboItem(comRepCats, fgReports(R, "RepCat"), 1)

        ' The checkbox and every grid check are cleared before parsing, so a row with empty data
        ' shows nothing selected.
        chCrOk.Checked = False

        For i = 0 To fgReportForms.Rows.Count - 1
            fgReportForms.SetCellCheck(i, 0, CheckEnum.Unchecked)
        Next

        S = SafeS(fgReports(R, "RepCrData")).Trim
        If S <> "" Then
            SL = S.Split("‚"c)
            chCrOk.Checked = Val(SL(0)) <> 0
            For i = 1 To SL.Length - 1
                For j = 0 To fgReportForms.Rows.Count - 1
                    If fgReportForms(j, "RepName") = SL(i) Then
                        fgReportForms.SetCellCheck(j, 0, CheckEnum.Checked)
                        Exit For
                    End If
                Next
            Next

        End If

        chQrOk.Checked = False
        For i = 0 To fgQueryFields.Rows.Count - 1
            fgQueryFields.SetCellCheck(i, 0, CheckEnum.Unchecked)
        Next

        S = SafeS(fgReports(R, "RepQrData")).Trim
        If S <> "" Then
            SL = S.Split("‚"c)
            chQrOk.Checked = Val(SL(0)) <> 0
            For i = 1 To SL.Length - 1
                For j = 0 To fgQueryFields.Rows.Count - 1
                    If fgQueryFields(j, "FieldName") = SL(i) Then
                        fgQueryFields.SetCellCheck(j, 0, CheckEnum.Checked)
                        Exit For
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Inserts a group row under the current row, one level deeper than it; the tab-separated
    ''' "node" marks it as a group in the same way as the root row.
    ''' </summary>
    Private Sub cmdNewGroup_Click(sender As Object, e As EventArgs) Handles cmdNewGroup.Click
        fgReports.AddItem(Trans("مجموعة جديدة") & vbTab & "node", fgReports.Row + 1)
        fgReports.Rows(fgReports.Row + 1).IsNode = True
        fgReports.Rows(fgReports.Row + 1).Node.Level = fgReports.Rows(fgReports.Row).Node.Level + 1
    End Sub

    ''' <summary>
    ''' Adds a report row right under the current row: inside it when the current row is a group,
    ''' otherwise beside it at the same level. Its RepCat starts empty, which keeps cmdRun disabled
    ''' until a category is set.
    ''' </summary>
    Private Sub cmdNewReport_Click(sender As Object, e As EventArgs) Handles cmdNewReport.Click
        Dim R As Integer

        R = fgReports.Row
        fgReports.AddItem(Trans("تقرير جديد"), fgReports.Row + 1)
        fgReports.Rows(fgReports.Row + 1).IsNode = True
        If fgReports(R, "RepCat") = "node" Then

            fgReports.Rows(fgReports.Row + 1).Node.Level = fgReports.Rows(R).Node.Level + 1
        Else
            fgReports.Rows(fgReports.Row + 1).Node.Level = fgReports.Rows(R).Node.Level
        End If


    End Sub

    ''' <summary>
    ''' Deletes the selected row. Row 0, the root, cannot be deleted, and a group must have no
    ''' children before it can go.
    ''' </summary>
    Private Sub cmdDel_Click(sender As Object, e As EventArgs) Handles cmdDel.Click
        Dim R As Integer

        R = fgReports.Row
        If R < 1 Then Exit Sub

        If fgReports(R, "RepCat") = "node" Then

            If fgReports.Rows(R).Node.Children > 0 Then
                SayErr(Trans("يجب حذف السجلات الفرعية أولا"))
                Exit Sub
            End If

            fgReports.RemoveItem(R)
        Else
            fgReports.RemoveItem(R)
        End If
    End Sub

    ''' <summary>
    ''' One handler for the four move buttons; it moves the selected node in the direction of the
    ''' button that raised the event, then scrolls it into view and returns focus to the grid.
    ''' </summary>
    Private Sub cmdMove_Click(sender As Object, e As EventArgs) Handles cmdMoveUp.Click, cmdMoveDown.Click, cmdMoveFirst.Click, cmdMoveLast.Click
        Dim Node As Node

        Node = fgReports.Rows(fgReports.Row).Node

        If sender Is cmdMoveUp Then
            Node.Move(NodeMoveEnum.MoveUp)
        ElseIf sender Is cmdMoveDown Then
            Node.Move(NodeMoveEnum.MoveDown)
        ElseIf sender Is cmdMoveFirst Then
            Node.Move(NodeMoveEnum.MoveFirst)
        ElseIf sender Is cmdMoveLast Then
            Node.Move(NodeMoveEnum.MoveLast)
        End If

        Node.EnsureVisible()
        fgReports.Focus()
    End Sub

    ''' <summary>
    ''' Rebuilds fgReports from the Reports table: a fixed root row at level 0, then one row per
    ''' record in the order the reader returns them, each made a node at its stored TreeLevel. The
    ''' tree shape comes only from row order plus level, so each child must come directly after its
    ''' parent in the table. For non-admin users ApplyUserPrev then cuts the tree down.
    ''' </summary>
    Private Sub LoadReportsTree()
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Rdr As SqlDataReader

        fgReports.Rows.Count = 0
        ' Six columns: the visible name plus the five hidden data columns.
        fgReports.Cols.Count = 6

        fgReports.Tree.Column = 0
        fgReports.Tree.Style = TreeStyleFlags.Symbols Or
                               TreeStyleFlags.Lines Or
                               TreeStyleFlags.Leaf Or
                               TreeStyleFlags.ButtonBar
        '-Main Node
        fgReports.AddItem("التقارير" & vbTab & "node")

        ' The root is marked "node" so the rest of the form treats it as a group; its index 0 is
        ' why most handlers skip rows below 1.
        fgReports.Rows(0).IsNode = True
        fgReports.Rows(0).Node.Level = 0
        fgReports.Rows(0).Style = fgReports.Styles("MainStyle")

        '-
        DbConn.ConnectionString = SysDbConnection
        DbConn.Open()

        Try

            With DbCmd
                .Connection = DbConn
                .CommandText = "Select * From Reports"
                Rdr = .ExecuteReader

                Dim R As Integer

                Do While Rdr.Read
                    fgReports.AddItem(SafeS(Rdr("RepName")))
                    R = fgReports.Rows.Count - 1
                    fgReports(R, "RepID") = Rdr("ID")
                    fgReports(R, "RepCat") = SafeS(Rdr("RepCat"))
                    fgReports(R, "RepCrData") = SafeS(Rdr("CrData"))
                    fgReports(R, "RepQrData") = SafeS(Rdr("QrData"))
                    fgReports(R, "RepPrev") = SafeS(Rdr("Prev"))

                    fgReports.Rows(R).IsNode = True
                    ' Levels count from the root, so a report saved directly under the root has
                    ' TreeLevel 1.
                    fgReports.Rows(R).Node.Level = CInt(SafeN(Rdr("TreeLevel")))
                    If fgReports(R, "RepCat") = "node" Then
                        fgReports.Rows(R).Style = fgReports.Styles("GroupStyle")
                    End If

                Loop
                Rdr.Close()

                If Not MySysUser.IsAdmin Then

                    ApplyUserPrev()

                End If

            End With
        Catch ex As Exception
            SayErr(ex.Message)
        Finally
            DbConn.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Removes from the tree every row for which the current user has no UsersReportsPrev record
    ''' with Prev=1, and together with each such group every row nested under it. Rows are first
    ''' marked by setting RepID to -1 and then deleted in a second pass, so the nesting test still
    ''' sees the full tree.
    ''' </summary>
    Private Sub ApplyUserPrev()
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Rdr As SqlDataReader

        Dim ColReports As New List(Of Integer)


        '-Hide all reports becuse we will show user reports only
        fgReports.Enabled = False

        '-Prepare Reports list
        Try

            DbConn.ConnectionString = SysDbConnection
            DbConn.Open()

            With DbCmd
                .Connection = DbConn
                .CommandText = "Select ReportID From UsersReportsPrev Where Prev=1 And UserID=@UserID"
                .Parameters.AddWithValue("@UserID", MySysUser.UserID)
                Rdr = .ExecuteReader

                Do While Rdr.Read

                    ColReports.Add(Rdr("ReportID"))

                Loop
                Rdr.Close()
                .Dispose()
            End With

            DbConn.Close()

        Catch ex As Exception
            SayErr(ex.Message)
            Exit Sub
        Finally
            DbConn.Close()
        End Try
        '-
        Dim iID As Integer

        For i = 1 To fgReports.Rows.Count - 1
            iID = Val(fgReports(i, "RepID"))

            ' Find returns the matching ID, or 0 when none matches, so a result of 0 or less means
            ' no permission; rows already at -1 were marked under an earlier group and are
            ' skipped.
            If ColReports.Find(Function(id) id = iID) <= 0 And fgReports(i, "RepID") <> -1 Then

                fgReports(i, "RepID") = -1

                If fgReports(i, "RepCat") = "node" Then
                    ' The deeper rows that follow this group, up to the next row at its level or above,
                    ' are marked as well, so the group's contents disappear with it.
                    For j = i + 1 To fgReports.Rows.Count - 1
                        If (fgReports.Rows(j).Node.Level > fgReports.Rows(i).Node.Level) Then
                            fgReports(j, "RepID") = -1
                        Else
                            Exit For
                        End If
                    Next
                End If

            End If
        Next

        '-Delete the ID=-1
        Dim x As Integer = 0
        ' Walks by index and steps back after each removal, because Remove shifts the rows below
        ' it up; e.g. with rows 3 and 4 both marked, removing 3 moves the old row 4 into slot 3,
        ' and x goes back so that slot 3 is checked again.
        Do
            x += 1
            If x > fgReports.Rows.Count - 1 Then Exit Do

            If fgReports(x, "RepID") = -1 Then
                fgReports.Rows.Remove(x)
                x -= 1
            End If
        Loop

        fgReports.Enabled = True


    End Sub

    ''' <summary>
    ''' Replaces the Reports table with the grid rows in display order, saving each row's node level
    ''' as TreeLevel so LoadReportsTree can rebuild the same tree. Because the table is emptied,
    ''' each report gets a new identity. The UsersReportsPrev rows are moved from each old RepID to
    ''' the new one, and the new IDs are written back into the grid.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand

        Try

            DbConn.ConnectionString = SysDbConnection
            DbConn.Open()

            With DbCmd
                .Connection = DbConn
                ' One transaction, so a failure leaves the stored list as it was.
                .Transaction = DbConn.BeginTransaction()
                .CommandText = "Truncate Table Reports "
                .ExecuteNonQuery()

                Dim iRepID As Integer
                Dim NewIDs As New List(Of Integer)

                ' Row 0 is the root and is not stored.
                For i = 1 To fgReports.Rows.Count - 1
                    .CommandText = "Insert Into Reports (RepName, RepCat, CrData, QrData, Prev, TreeLevel) " _
                                & " Values(@RepName, @RepCat, @CrData, @QrData, @Prev, @TreeLevel) "
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@RepName", fgReports(i, "RepName") & "")
                    .Parameters.AddWithValue("@RepCat", fgReports(i, "RepCat") & "")
                    .Parameters.AddWithValue("@CrData", fgReports(i, "RepCrData") & "")
                    .Parameters.AddWithValue("@QrData", fgReports(i, "RepQrData") & "")
                    .Parameters.AddWithValue("@Prev", fgReports(i, "RepPrev") & "")
                    .Parameters.AddWithValue("@TreeLevel", fgReports.Rows(i).Node.Level)
                    .ExecuteNonQuery()

                    ' Read right after each insert, so NewIDs(i - 1) pairs with grid row i.
                    .CommandText = "Select @@Identity"
                    iRepID = .ExecuteScalar
                    NewIDs.Add(iRepID)

                    ' The report's permission rows follow it to its new ID, marked negative until
                    ' every report is renumbered.
                    .CommandText = "Update UsersReportsPrev Set ReportID=-@NewID Where ReportID=@OldID"
                    ' Example: a record with ReportID 7 becomes -3 when report 7 is stored again
                    ' as 3; the minus sign keeps it from matching a later @OldID of 3.
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@NewID", iRepID)
                    .Parameters.AddWithValue("@OldID", Val(fgReports(i, "RepID")))
                    .ExecuteNonQuery()
                Next

                ' Rows of deleted reports are dropped, so no new report takes them over.
                .CommandText = "Delete From UsersReportsPrev Where ReportID>0"
                .ExecuteNonQuery()
                ' Turns the remaining negative IDs back to positive, which completes the move to
                ' the new numbers.
                .CommandText = "Update UsersReportsPrev Set ReportID=-ReportID"
                .ExecuteNonQuery()
                .Transaction.Commit()

                ' The grid takes the new IDs only after Commit, so it keeps the old ones if any
                ' statement fails.
                For i = 1 To fgReports.Rows.Count - 1
                    fgReports(i, "RepID") = NewIDs(i - 1)
                Next

                .Dispose()
            End With

            DbConn.Close()

        Catch ex As Exception
            SayErr(ex.Message)
        Finally
            DbConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the window size and the tree state before closing, so the next load restores both.
    ''' </summary>
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        SaveFormDims(Me, "")
        SaveTreeState()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stores one character per grid row, root included: "1" for expanded and "0" for collapsed.
    ''' For example, an expanded root with two collapsed groups gives "100". The state follows row
    ''' position, not report identity.
    ''' </summary>
    Private Sub SaveTreeState()
        Dim strExps As String = ""
        Dim i As Integer

        For i = 0 To fgReports.Rows.Count - 1
            strExps = strExps & IIf(fgReports.Rows(i).Node.Collapsed, "0", "1")
        Next

        My.Settings.ReportsTreeState = strExps
        My.Settings.Save()
    End Sub

    Private Sub LoadTreeState()
        ' Pads the saved string with one "0" per row, so rows beyond its length load collapsed;
        ' e.g. saved "10" with 4 rows reads "100000", leaving the root expanded and rows 1 to 3
        ' collapsed.
        Dim strExps As String = My.Settings.ReportsTreeState & StrDup(fgReports.Rows.Count, "0")

        For i = 0 To fgReports.Rows.Count - 1
            If strExps(i) = "1" Then
                fgReports.Rows(i).Node.Collapsed = False
            Else
                fgReports.Rows(i).Node.Collapsed = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only column 0, the checkbox, can be edited in either design grid; the label and name cells
    ''' stay read-only.
    ''' </summary>
    Private Sub fgReportForms_BeforeEdit(sender As Object, e As RowColEventArgs) Handles fgReportForms.BeforeEdit, fgQueryFields.BeforeEdit
        If e.Col <> 0 Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' When the combo picks a category, refills the form and field grids for it, or hides them for
    ''' the SpecRepCats categories, which have no such lists.
    ''' </summary>
    Private Sub comRepCats_RowChange(sender As Object, e As EventArgs) Handles comRepCats.RowChange
        Dim CatName As String

        If comRepCats.SelectedIndex < 0 Then Exit Sub

        CatName = comRepCats.Columns(1).Value

        If SpecRepCats.FindIndex(Function(x) x = CatName) = -1 Then
            tabMain.Visible = True
            LoadRepsData(CatName)
        Else
            tabMain.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Any change to the two enable boxes or to the category combo writes the panel back into the
    ''' current row through SetReportInfo, which ignores changes raised while ShowReportInfo is
    ''' loading.
    ''' </summary>
    Private Sub chCrOk_CheckedChanged(sender As Object, e As EventArgs) Handles chCrOk.CheckedChanged, chQrOk.CheckedChanged, comRepCats.RowChange
        SetReportInfo()
    End Sub

    ''' <summary>
    ''' Checking or unchecking a form or field row saves the panel to the grid row at once.
    ''' </summary>
    Private Sub fgReportForms_AfterEdit(sender As Object, e As RowColEventArgs) Handles fgReportForms.AfterEdit, fgQueryFields.AfterEdit
        SetReportInfo()
    End Sub


    ''' <summary>
    ''' Writes each Reports record as one line: name, category, form data, query data and tree level
    ''' joined by "–". CR-LF pairs are removed so that a record cannot span lines. cmdImport reads
    ''' this same layout back; the ID and Prev columns are not written.
    ''' </summary>
    Private Sub cmdExport_Click(sender As Object, e As EventArgs) Handles cmdExport.Click
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        Dim Rdr As SqlDataReader
        Dim FILE_NAME As String
        Dim objWriter As StreamWriter
        Dim S As String


        sfdGetFileToSave.AddExtension = True
        sfdGetFileToSave.DefaultExt = "txt"
        sfdGetFileToSave.Filter = "Text File (*.txt)|*.txt"
        sfdGetFileToSave.Title = Trans("Select file to save")

        If sfdGetFileToSave.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub

        FILE_NAME = sfdGetFileToSave.FileName

        Try
            ' Opened with append False, so an existing file is overwritten.
            objWriter = My.Computer.FileSystem.OpenTextFileWriter(FILE_NAME, False)
            DbConn.ConnectionString = SysDbConnection
            DbConn.Open()

            With DbCmd
                .Connection = DbConn
                .CommandText = "Select * From Reports"
                Rdr = .ExecuteReader

                Do While Rdr.Read
                    S = SafeS(Rdr("RepName")) & "–" _
                      & SafeS(Rdr("RepCat")) & "–" _
                      & SafeS(Rdr("CrData")) & "–" _
                      & SafeS(Rdr("QrData")) & "–" _
                      & SafeN(Rdr("TreeLevel"))

                    objWriter.WriteLine(S.Replace(vbCrLf, ""))
                Loop
                Rdr.Close()
            End With

            objWriter.Close()

        Catch ex As Exception
            SayErr(ex.Message)
        Finally
            DbConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the Reports table with the records in a text file laid out as cmdExport writes it.
    ''' Each line is split on "–" into name, category, form data, query data and tree level, and the
    ''' tree is then reloaded. A fifth part that is not a number gets TreeLevel 0 from Val.
    ''' </summary>
    Private Sub cmdImport_Click(sender As Object, e As EventArgs) Handles cmdImport.Click
        Dim DbConn As New SqlConnection
        Dim dbcmd As New SqlCommand
        Dim FileName As String
        Dim objReader As StreamReader
        Dim RepName, RepCat, RepCrData, RepQrData As String
        Dim TreeLevel As Integer


        ofdGetFileToLoad.AddExtension = True
        ofdGetFileToLoad.DefaultExt = "txt"
        ofdGetFileToLoad.Filter = "Text File (*.txt)|*.txt|All Files (*.*)|*.*"
        ofdGetFileToLoad.Title = Trans("Select file to load")

        ofdGetFileToLoad.FileName = ""
        If ofdGetFileToLoad.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        FileName = ofdGetFileToLoad.FileName
        Try

            objReader = My.Computer.FileSystem.OpenTextFileReader(FileName)

            '-Check the existence of file
            If Not File.Exists(FileName) Then
                MessageBox.Show(Trans("File Does Not Exist"))
            End If

            DbConn.ConnectionString = SysDbConnection
            DbConn.Open()

            With dbcmd
                .Connection = DbConn

                ' Keeps only the root row while the table is emptied and refilled.
                fgReports.Rows.Count = 1
                .CommandText = "Truncate Table Reports"
                .ExecuteNonQuery()

                ' Peek returns -1 at end of file, so the loop reads through the last line.
                Do While objReader.Peek() <> -1
                    Dim L As String

                    L = objReader.ReadLine()
                    RepName = StrPart(L, 1, "–")
                    RepCat = StrPart(L, 2, "–")
                    RepCrData = StrPart(L, 3, "–")
                    RepQrData = StrPart(L, 4, "–")
                    TreeLevel = Val(StrPart(L, 5, "–"))

                    .CommandText = "Insert Into Reports (RepName, RepCat, CrData, QrData, TreeLevel) " _
                                 & "Values(@RepName, @RepCat, @CrData, @QrData, @TreeLevel)"
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@RepName", RepName & "")
                    .Parameters.AddWithValue("@RepCat", RepCat & "")
                    .Parameters.AddWithValue("@CrData", RepCrData & "")
                    .Parameters.AddWithValue("@QrData", RepQrData & "")
                    .Parameters.AddWithValue("@TreeLevel", TreeLevel)
                    .ExecuteNonQuery()

                Loop
            End With

            DbConn.Close()

            ' Reloading from the table gives the rows their new IDs and applies ApplyUserPrev
            ' again for non-admins.
            LoadReportsTree()

        Catch ex As Exception
            SayErr(ex.Message)
        Finally
            DbConn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Each change of selection refreshes the design panel from the new row and resets which
    ''' buttons apply to it.
    ''' </summary>
    Private Sub fgReports_AfterRowColChange(sender As Object, e As RangeEventArgs) Handles fgReports.AfterRowColChange
        LoadRepInfo()

        SetActionsState()
    End Sub

    ''' <summary>
    ''' Wraps ShowReportInfo in RepDataIsLoading so the control changes it makes are not written
    ''' back by SetReportInfo; the name box is disabled on the root row.
    ''' </summary>
    Private Sub LoadRepInfo()
        RepDataIsLoading = True
        ShowReportInfo()
        RepDataIsLoading = False

        txtRepName.Enabled = fgReports.Row <> 0
    End Sub

    ''' <summary>
    ''' Enables everything, then narrows by row type. No row or the root disables all row actions. A
    ''' group disallows run, copy and paste, and allows delete only when it has no children. A
    ''' report disallows a new group, hides tabMain for SpecRepCats categories, and disallows run
    ''' while its category is empty.
    ''' </summary>
    Private Sub SetActionsState()

        gbRepCat.Visible = True

        cmdRun.Enabled = True
        cmdPrev.Enabled = True
        cmdCopy.Enabled = True
        cmdPast.Enabled = True
        cmdNewGroup.Enabled = True
        cmdDel.Enabled = True
        cmdMoveUp.Enabled = True
        cmdMoveDown.Enabled = True
        cmdMoveFirst.Enabled = True
        cmdMoveLast.Enabled = True

        If fgReports.Row < 1 Then
            tabMain.Visible = False
            gbRepCat.Visible = False
            cmdRun.Enabled = False
            cmdPrev.Enabled = False
            cmdCopy.Enabled = False
            cmdPast.Enabled = False
            cmdDel.Enabled = False
            cmdMoveUp.Enabled = False
            cmdMoveDown.Enabled = False
            cmdMoveFirst.Enabled = False
            cmdMoveLast.Enabled = False
            Exit Sub
        End If

        If fgReports(fgReports.Row, "RepCat") = "" Then cmdRun.Enabled = False

        If fgReports(fgReports.Row, "RepCat") = "node" Then
            tabMain.Visible = False
            gbRepCat.Visible = False
            cmdRun.Enabled = False
            cmdCopy.Enabled = False
            cmdPast.Enabled = False
            cmdDel.Enabled = fgReports.Rows(fgReports.Row).Node.Children = 0
            Exit Sub

        End If

        cmdNewGroup.Enabled = False
        tabMain.Visible = SpecRepCats.FindIndex(Function(x) x = fgReports(fgReports.Row, "RepCat")) = -1

        If fgReports(fgReports.Row, "RepCat") = "" Then cmdRun.Enabled = False
    End Sub

    ''' <summary>
    ''' Toggles the copy mark: pressing it again on the marked row clears the mark, while on another
    ''' report row the mark moves there; groups and the root cannot be marked.
    ''' </summary>
    Private Sub cmdCopy_Click(sender As Object, e As EventArgs) Handles cmdCopy.Click
        If RowToCopy <> -1 Then
            fgReports.Rows(RowToCopy).Style = fgReports.Styles("Normal")
            If fgReports.Row = RowToCopy Then

                RowToCopy = -1
                Exit Sub
            Else
                RowToCopy = -1
            End If
        End If
        If fgReports.Row < 1 Then Exit Sub
        If fgReports(fgReports.Row, "RepCat") = "node" Then Exit Sub

        fgReports.Rows(fgReports.Row).Style = fgReports.Styles("CopyStyle")
        RowToCopy = fgReports.Row

    End Sub

    ''' <summary>
    ''' Copies the category, form data and query data of the marked row into the selected report
    ''' row, leaving its name, ID and permission text, then clears the mark and refreshes the panel.
    ''' </summary>
    Private Sub cmdPast_Click(sender As Object, e As EventArgs) Handles cmdPast.Click
        If RowToCopy < 1 Then Exit Sub
        If fgReports(fgReports.Row, "RepCat") = "node" Then Exit Sub


        fgReports(fgReports.Row, "RepCat") = fgReports(RowToCopy, "RepCat")
        fgReports(fgReports.Row, "RepCrData") = fgReports(RowToCopy, "RepCrData")
        fgReports(fgReports.Row, "RepQrData") = fgReports(RowToCopy, "RepQrData")

        fgReports.Rows(RowToCopy).Style = fgReports.Styles("Normal")
        RowToCopy = -1
        LoadRepInfo()


    End Sub

    ''' <summary>
    ''' Opens the selected report: the three SpecRepCats categories open FinalReports with that
    ''' type, and any other category opens ReportFilter with the row's category and its form and
    ''' query data strings.
    ''' </summary>
    Private Sub cmdRun_Click(sender As Object, e As EventArgs) Handles cmdRun.Click
        Select Case fgReports(fgReports.Row, "RepCat")
            Case "Gain"
                Dim MyRep As New FinalReports
                MyRep.ReportType = "Gain"
                MyRep.Show()
            Case "TrialBalance"
                Dim MyRep As New FinalReports
                MyRep.ReportType = "TrialBalance"
                MyRep.Show()
            Case "Balance"
                Dim MyRep As New FinalReports
                MyRep.ReportType = "Balance"
                MyRep.Show()
            Case Else
                Dim I As New ReportFilter
                I.MyJob = fgReports(fgReports.Row, "RepCat")
                I.MyCrData = fgReports(fgReports.Row, "RepCrData")
                I.MyQrData = fgReports(fgReports.Row, "RepQrData")
                I.Show()
        End Select
    End Sub


    ''' <summary>
    ''' Keeps the grid name cell in step with the name box; row 0 is skipped, so the root name
    ''' cannot change from here.
    ''' </summary>
    Private Sub txtRepName_TextChanged(sender As Object, e As EventArgs) Handles txtRepName.TextChanged
        Dim R As Integer

        R = fgReports.Row
        If R <= 0 Then Exit Sub

        fgReports(R, "RepName") = txtRepName.Text
    End Sub

    ''' <summary>
    ''' Hands the row's ID and permission text to the ReportPrev default instance, shows it modally,
    ''' and keeps the text it returns unless that text is empty.
    ''' </summary>
    Private Sub cmdPrev_Click(sender As Object, e As EventArgs) Handles cmdPrev.Click
        ReportPrev.MyReportID = fgReports(fgReports.Row, "RepID")
        ReportPrev.MyReportPrev = fgReports(fgReports.Row, "RepPrev")
        My.Forms.ReportPrev.ShowDialog()
        If ReportPrev.MyReportPrev <> "" Then
            fgReports(fgReports.Row, "RepPrev") = ReportPrev.MyReportPrev
        End If
    End Sub

    ''' <summary>
    ''' After a name is typed directly into the grid, the name box is updated to match.
    ''' </summary>
    Private Sub fgReports_AfterEdit(sender As Object, e As RowColEventArgs) Handles fgReports.AfterEdit
        txtRepName.Text = fgReports(e.Row, "RepName")

    End Sub

    Private Sub fgReports_BeforeEdit(sender As Object, e As RowColEventArgs) Handles fgReports.BeforeEdit
        ' The root row cannot be edited.
        If e.Row = 0 Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Shared handler that tells the two buttons apart by control name.
    ''' </summary>
    Private Sub cmdCollapseExpand_Click(sender As Object, e As EventArgs) Handles cmdExpand.Click, cmdCollapse.Click
        If sender.Name = "cmdCollapse" Then
            ColExpTree("col")
        Else
            ColExpTree("exp")
        End If
    End Sub

    ''' <summary>
    ''' Sets every row except the root to collapsed for "col" and to expanded for any other value;
    ''' the root keeps its own state.
    ''' </summary>
    Private Sub ColExpTree(job As String)
        Dim Collapsed As Boolean
        Dim i As Integer

        If job = "col" Then
            Collapsed = True
        Else
            Collapsed = False
        End If

        For i = 1 To fgReports.Rows.Count - 1
            fgReports.Rows(i).Node.Collapsed = Collapsed
        Next
    End Sub


    Private Sub fgReports_Click(sender As Object, e As EventArgs) Handles fgReports.Click

    End Sub


    ''' <summary>
    ''' Ctrl+D pressed by an admin toggles the design tools. When they are showing, they are hidden
    ''' and grid editing is switched off. Otherwise a password is taken from GetPass, and on a match
    ''' editing and the save, design, export and import buttons are turned on. The design panel
    ''' itself opens only through cmdDesign.
    ''' </summary>
    Private Sub MainReportsList_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If Convert.ToChar(e.KeyCode) = "D" AndAlso e.Control And MySysUser.IsAdmin Then
            If cmdDesign.Visible Then
                fgReports.AllowEditing = False
                cmdSave.Visible = False
                cmdDesign.Visible = False
                cmdExport.Visible = False
                cmdImport.Visible = False
                panDesign.Visible = False

                Exit Sub
            End If

            Dim STR As String
            My.Forms.GetPass.ShowDialog()
            STR = GetPass.MyPass

            ' Passes when the text after the first three characters equals a fixed key followed by
            ' the current minute plus two, or when the whole text equals a fixed code; at minute
            ' 58 the suffix is "60".
            If (Len(STR) >= 3 AndAlso STR.Substring(3) = "DESIGN_KEY_PLACEHOLDER" & (Now.Minute + 2).ToString) _
                   Or
               STR = "DESIGN_PIN_PLACEHOLDER" Then

                fgReports.AllowEditing = True
                cmdSave.Visible = True
                cmdDesign.Visible = True
                cmdExport.Visible = True
                cmdImport.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter runs the selected report and Escape closes the form, both through the buttons' own
    ''' handlers.
    ''' </summary>
    Private Sub fgReports_KeyDown(sender As Object, e As KeyEventArgs) Handles fgReports.KeyDown

        If e.KeyCode = Keys.Enter Then
            cmdRun.PerformClick()
        End If
        If e.KeyCode = Keys.Escape Then
            cmdExit.PerformClick()
        End If
    End Sub

    Private Sub fgReports_DoubleClick(sender As Object, e As EventArgs) Handles fgReports.DoubleClick
        ' Double-click runs the report only while editing is off, so in design mode it stays free
        ' for editing cell text.
        If Not fgReports.AllowEditing Then
            cmdRun.PerformClick()
        End If

    End Sub

    Private Sub cmsAction_Opening(sender As Object, e As CancelEventArgs) Handles cmsAction.Opening
        ' Opens only for an admin clicking on the selected non-root row; MouseRow must equal Row,
        ' so a right-click on another row does not open the menu.
        e.Cancel = Not (MySysUser.IsAdmin And
                        fgReports.Row > 0 And
                        fgReports.MouseRow = fgReports.Row)
    End Sub

    ''' <summary>
    ''' Adds three permission actions to cmsAction: copy the selected report's permissions, paste
    ''' them onto the selected report, and apply them to the selected group's child nodes.
    ''' </summary>
    Private Sub initContextMenu()
        Dim Item As System.Windows.Forms.ToolStripMenuItem
        Item = New System.Windows.Forms.ToolStripMenuItem With {
            .Text = "نسخ الصلاحيات",
            .Name = "CopyPrev"
        }
        AddHandler Item.Click, AddressOf cmsAction_CopyPrev
        cmsAction.Items.Add(Item)

        Item = New System.Windows.Forms.ToolStripMenuItem With {
            .Text = "تطبيق الصلاحيات",
            .Name = "PastPrev"
        }
        AddHandler Item.Click, AddressOf cmsAction_PastPrev
        cmsAction.Items.Add(Item)

        Item = New System.Windows.Forms.ToolStripMenuItem With {
            .Text = "تطبيق الصلاحيات لكل التقارير التابعة",
            .Name = "ApplyPrevToChildren"
        }
        AddHandler Item.Click, AddressOf cmsAction_ApplyPrevToChildren

        cmsAction.Items.Add(Item)
    End Sub

    Private Sub cmsAction_CopyPrev(sender As Object, e As EventArgs)
        Dim Row As Integer = fgReports.Row
        If Row < 1 Then Exit Sub

        ' Reads the permission list of the selected row by its RepID into PrevClipboard.
        PrevClipboard = GetReportPrev(Val(fgReports(Row, "RepID")))
    End Sub
    Private Sub cmsAction_PastPrev(sender As Object, e As EventArgs)
        Dim Row As Integer = fgReports.Row
        If Row < 1 Then Exit Sub

        ' Writes PrevClipboard as the permission list of the selected row; it is an empty list
        ' until CopyPrev has run.
        SaveReportPrev(PrevClipboard, Val(fgReports(Row, "RepID")))
    End Sub

    ''' <summary>
    ''' Copies the permission list of the selected row onto each node in its Nodes collection; a row
    ''' with no child nodes does nothing.
    ''' </summary>
    Private Sub cmsAction_ApplyPrevToChildren(sender As Object, e As EventArgs)
        Dim Row As Integer = fgReports.Row

        If Row < 1 Then Exit Sub
        If fgReports.Rows(Row).Node.Nodes.Count = 0 Then Exit Sub

        Dim PrevArray As List(Of Integer) = GetReportPrev(Val(fgReports(Row, "RepID")))
        Dim P_level = fgReports.Rows(Row).Node.Level

        For Each r2 In fgReports.Rows(Row).Node.Nodes
            ' r2.Row.Index maps each child node back to its grid row so that its RepID can be
            ' read.
            SaveReportPrev(PrevArray, Val(fgReports(r2.Row.Index, "RepID")))
        Next

    End Sub
End Class

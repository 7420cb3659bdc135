Imports CrystalDecisions.CrystalReports.Engine

' The printed report of each category: reports list, a row of the category, Run, filter, Print;
' ReportShow's viewer gets the report's title, the filter text formula and the rows the Grid button gives.
<Collection("Db")>
Public Class PrintReportsTests
    Inherits SysTest

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
        ' The reports folder of this test, named as MySysPaths.Initialize names it: a copy of the shipped one, so a
        ' test may add files to it.
        MySysPaths.ReportsPath = AppDir & "\Reports"
        Directory.CreateDirectory(MySysPaths.ReportsPath)
        For Each F In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Reports"))
            File.Copy(F, Path.Combine(MySysPaths.ReportsPath, Path.GetFileName(F)))
        Next
        UpdateDbFields()
        Exec("Insert Into Users (ID, Name, Password, UserIsSupervisor) Values (1, 'admin', '1', 1)")
        MySysUser.UserID = "1" : MySysUser.UserName = "admin" : MySysUser.IsAdmin = True
    End Sub

#Region "Helpers"
    ''' <summary>A Reports row of the category, the reports list, the row chosen, Run: the filter screen it opens.</summary>
    Private Function Run(ByVal Cat As String, ByVal Qr As String, Optional ByVal Cr As String = "1") As ReportFilter
        Exec("Insert Into Reports (RepName, RepCat, CrData, QrData, TreeLevel) Values ('R', @p0, @p1, @p2, 1)", Cat, Cr, "1‚" & Qr)
        Dim L As New MainReportsList
        L.Show()
        For i = 0 To L.fgReports.Rows.Count - 1
            If L.fgReports(i, "RepCat") = Cat Then L.fgReports.Row = i
        Next
        L.cmdRun.PerformClick()
        Return Application.OpenForms.OfType(Of ReportFilter).Last()
    End Function

    ''' <summary>Types Text into the filter row's input cell as a user does (editor open, text, Enter).</summary>
    Private Shared Sub Type(ByVal F As ReportFilter, ByVal Key As String, ByVal Text As String)
        Dim G = F.igMainFilter.fg
        For R = 0 To G.Rows.Count - 1
            If G(R, "key") = Key Then
                G.Select(R, G.Cols("input").Index)
                Assert.True(G.StartEditing(R, G.Cols("input").Index))
                G.Editor.Text = Text
                Assert.True(G.FinishEditing())
                Return
            End If
        Next
        Throw New ArgumentException("no filter row " & Key)
    End Sub

    ''' <summary>The titles in the filter screen's report list.</summary>
    Private Shared Function Listed(ByVal F As ReportFilter) As String
        Return String.Join("|", Enumerable.Range(0, F.comReportForm.ListCount).Select(Function(i) F.comReportForm.Columns(0).CellText(i)))
    End Function

    ''' <summary>Grid, then Print: the key column of the grid's rows and of the viewer's rows, each joined by "|".</summary>
    Private Function GridAndPrint(ByVal F As ReportFilter, ByVal Key As String) As String()
        F.cmdGridRep.PerformClick()
        Dim G = Application.OpenForms.OfType(Of ReportGrid).Last()
        Dim FromGrid = String.Join("|", Enumerable.Range(G.fgReport.Rows.Fixed, G.fgReport.Rows.Count - G.fgReport.Rows.Fixed).Select(Function(r) CStr(G.fgReport(r, Key))))
        F.cmdPrint.PerformClick()
        Return {FromGrid, Shown(Key)}
    End Function

    ''' <summary>The open ReportShow (the default instance).</summary>
    Private Shared Function Viewer() As ReportShow
        Return Application.OpenForms.OfType(Of ReportShow).Single()
    End Function

    ''' <summary>A column of the rows the viewer shows, joined by "|".</summary>
    Private Shared Function Shown(ByVal Key As String) As String
        Dim V = Viewer().CRV, C = CType(V.ReportSource, ReportDocument).DataSource.Columns.IndexOf(Key)
        Return String.Join("|", V.ShownRows.Select(Function(r) r(C)))
    End Function

    Private Shared Function Formula(ByVal Name As String) As String
        Return Viewer().CRV.ShownFormulas.Single(Function(x) x.StartsWith(Name & ": ")).Substring(Name.Length + 2)
    End Function

    Private Shared Function D(ByVal Text As String) As DateTime
        Return DateTime.ParseExact(Text, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    ' Accounts Cash (1) with Bank (3) under it, Sales (2). Batches 01/02/2025 Cash 100 / Sales 100,
    ' 10/02/2025 Cash 50 / Sales 50, 20/03/2025 Bank 30 / Cash 30.
    Private Sub AccData()
        Exec("Insert Into Accounts (ID, Name, Sign, Code1, Code2, AccType, FinalAcc) Values (1, 'Cash', 'CA', 1, 0, 2, 3), (2, 'Sales', 'SA', 2, 0, 1, 2), (3, 'Bank', 'BA', 1, 1, 0, 0)")
        Dim B = {New Object() {1, "01/02/2025", 1, 100, 2}, New Object() {2, "10/02/2025", 1, 50, 2}, New Object() {3, "20/03/2025", 3, 30, 1}}
        For Each x In B
            Exec("Insert Into AccMoveBatch (ID, BatchNo, [Date], State, Note) Values (@p0, @p0, @p1, 0, 'b')", x(0), D(x(1)))
            Exec("Insert Into AccMoveInfo (ID, BatchID, MoveDate) Values (@p0, @p0, @p1)", x(0), D(x(1)))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Debit, Note) Values (@p0 * 10, @p0, @p1, @p2, 'd')", x(0), x(2), x(3))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Credit, Note) Values (@p0 * 10 + 1, @p0, @p1, @p2, 'c')", x(0), x(4), x(3))
        Next
    End Sub

    ' Items Pen (P1), Ink (P2), Cap (P3) in store 1; invoices 1 purchase 01/02/2025 (Pen 10, Ink 5), 2 sale 10/03/2025
    ' (Pen 3), 3 sales return 15/03/2025 (Cap 1).
    Private Sub StockData()
        Exec("Insert Into Items (ID, Name, Sign) Values (1, 'Pen', 'P1'), (2, 'Ink', 'P2'), (3, 'Cap', 'P3')")
        Exec("Insert Into Stores (ID, Name) Values (1, 'Main')")
        Exec("Insert Into Customers (ID, Name) Values (1, 'Ali')")
        Exec("Insert Into Vendors (ID, Name) Values (1, 'Omar')")
        Exec("Insert Into InvMaster (ID, InvType, ClientVendorID, InvDate) Values (1, 1, 1, @p0), (2, 2, 1, @p1), (3, 4, 1, @p2)", D("01/02/2025"), D("10/03/2025"), D("15/03/2025"))
        Exec("Insert Into InvDetail (ID, InvID, StoreID, ItemID, Qty, Price) Values (1, 1, 1, 1, 10, 2), (2, 1, 1, 2, 5, 3), (3, 2, 1, 1, 3, 4), (4, 3, 1, 3, 1, 4)")
    End Sub
#End Region

#Region "print of each category"
    ' AccMove from 05/02/2025: the opening rows (MasterID 0) and the moves after it, in the grid's order.
    <Fact>
    Public Sub AccMove()
        AccData()
        Dim F = Run("AccMove", "MasterID‚AccName")
        Type(F, "move date f", "05/02/2025")
        Dim R = GridAndPrint(F, "MasterID")
        Assert.Equal("0|0|20|21|30|31", R(0))
        Assert.Equal(R(0), R(1))
        Assert.Equal("حركة حساب", Viewer().CRV.ShownTitle)
        Assert.Equal("ت القيد من : 05/02/2025", Formula("RepFilterText"))
    End Sub

    <Fact>
    Public Sub AccTotals()
        AccData()
        Dim F = Run("AccTotals", "AccID‚Debit")
        Type(F, "move date f", "05/02/2025")
        Dim R = GridAndPrint(F, "AccID")
        Assert.Equal("1|3|2", R(0))
        Assert.Equal(R(0), R(1))
        Assert.Equal("اجماليات الحسابات", Viewer().CRV.ShownTitle)
        Assert.Equal("ت القيد من : 05/02/2025", Formula("RepFilterText"))
    End Sub

    ' ItemMove, Inv_Acc and Gard from 01/03/2025: the lines of invoices 2 and 3 (Gard: the items they move).
    <Theory>
    <InlineData("ItemMove", "InvID", "2|3", "حركة صنف")>
    <InlineData("Inv_Acc", "InvID", "2|3", "قيود المخازن - الفواتير")>
    <InlineData("Gard", "ItemID", "1|3", "جرد")>
    Public Sub Stock(ByVal Cat As String, ByVal Key As String, ByVal Rows As String, ByVal Title As String)
        StockData()
        Dim F = Run(Cat, Key)
        Type(F, "move date f", "01/03/2025")
        Dim R = GridAndPrint(F, Key)
        Assert.Equal(Rows, R(0))
        Assert.Equal(R(0), R(1))
        Assert.Equal(Title, Viewer().CRV.ShownTitle)
        Assert.Equal("ت الحركة من : 01/03/2025", Formula("RepFilterText"))
    End Sub

    <Fact>
    Public Sub B_Items()
        StockData()
        Dim F = Run("B_Items", "ItemID")
        Type(F, "item sign", "P2")
        Dim R = GridAndPrint(F, "ItemID")
        Assert.Equal("2", R(0))
        Assert.Equal(R(0), R(1))
        Assert.Equal("بيانات الأصناف", Viewer().CRV.ShownTitle)
        Assert.Equal("الصنف الرمز : P2 | الصنف الاسم : Ink", Formula("RepFilterText"))
    End Sub

    ' B_Customers reads no filter row (all customers) and heads the OtherInfo columns with the GroupType 15 names.
    <Fact>
    Public Sub B_Customers()
        Exec("Insert Into Customers (ID, Name, OtherInfo) Values (1, 'Ali', 'red‚tall'), (2, 'Sara', '')")
        Exec("Update FixedGroups Set Name = 'Colour' Where ID = 15001")
        Dim F = Run("B_Customers", "CustID")
        Type(F, "customer id", "2")
        Dim R = GridAndPrint(F, "CustID")
        Assert.Equal("1|2", R(0))
        Assert.Equal(R(0), R(1))
        Assert.Equal("red|", Shown("OtherInfo1"))
        Assert.Equal("بيانات العملاء", Viewer().CRV.ShownTitle)
        Assert.Equal("Colour", Formula("OtherInfoHead1"))
        Assert.Equal("", Formula("OtherInfoHead2"))
    End Sub

    <Fact>
    Public Sub FixedAssets()
        Exec("Insert Into FixedAssets (ID, FaSign, Describtion, AssetState) Values (1, 'FA1', 'Car', 1), (2, 'FA2', 'Desk', 4), (3, 'FA3', 'Van', 1)")
        Dim F = Run("FixedAssets", "FaSign")
        Type(F, "asset sign", "FA3")
        Dim R = GridAndPrint(F, "FaSign")
        Assert.Equal("FA3", R(0))
        Assert.Equal(R(0), R(1))
        Assert.Equal("الاصول الثابتة", Viewer().CRV.ShownTitle)
    End Sub
#End Region

#Region "Rules"
    ' ReportShow heads the report with Settings.xml's ReportsHeader (read at the start), apostrophes kept. A second
    ' Print while it is open hands the default instance the new document, but its Load does not run again: the viewer
    ' keeps the first report. Closing releases the document it holds; the next Print opens anew.
    <Fact>
    Public Sub HeadersSecondPrintAndClose()
        Dim X As New XmlDocument
        X.Load(MySysPaths.SysSettings)
        X.SelectSingleNode("//Reports/ReportsHeader").Attributes("Header1").Value = "Acme"
        X.SelectSingleNode("//Reports/ReportsHeader").Attributes("Header2").Value = "Ali's Store"
        X.Save(MySysPaths.SysSettings)
        MySysOptions.Initialize()
        AccData()
        Dim F = Run("AccMove", "MasterID")
        Type(F, "move date f", "05/02/2025")
        F.cmdPrint.PerformClick()
        Dim V = Viewer(), First = V.MyRepDoc
        Assert.Equal("0|0|20|21|30|31", Shown("MasterID"))
        Assert.Equal({"RepFilterText: ت القيد من : 05/02/2025", "RepHead1: Acme", "RepHead2: Ali's Store"}, V.CRV.ShownFormulas)
        Type(F, "move date f", "01/03/2025")
        F.cmdPrint.PerformClick()
        Assert.Same(V, Viewer())
        Assert.NotSame(First, V.MyRepDoc)
        Assert.Equal(4, V.MyRepDoc.DataSource.Rows.Count)
        Assert.Equal("0|0|20|21|30|31", Shown("MasterID"))
        Dim Second = V.MyRepDoc
        V.Close()
        Assert.False(Second.IsLoaded)
        Assert.True(First.IsLoaded)
        F.cmdPrint.PerformClick()
        Assert.NotSame(V, Viewer())
        Assert.Equal("0|0|30|31", Shown("MasterID"))
    End Sub

    ' The list holds the category's files (name up to the first dot, subfolders too) by their titles; CrData's names
    ' restrict it, except for AccTotals; a CrData flag of 0 hides the list and Print.
    <Fact>
    Public Sub ReportList_FilesAndCrData()
        Dim Add = Sub(Name As String, Title As String)
                      Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(MySysPaths.ReportsPath, Name)))
                      File.WriteAllText(Path.Combine(MySysPaths.ReportsPath, Name), Title & vbCrLf & "SqlCat:AccMove")
                  End Sub
        Add("AccMove.Wide.rpt", "Wide") : Add("Old/AccMove.Old.rpt", "Old") : Add("AccMoveX.rpt", "X") : Add("AccTotals.Wide.rpt", "TWide")
        Dim Sorted = Function(F As ReportFilter) String.Join("|", Listed(F).Split("|"c).OrderBy(Function(x) x, StringComparer.Ordinal))
        Assert.Equal("Old|Wide|حركة حساب", Sorted(Run("AccMove", "MasterID", "1")))
        Dim Cr = "1‚AccMove.Wide.rpt‚AccTotals.Wide.rpt"
        Dim F1 = Run("AccMove", "MasterID", Cr)
        Assert.Equal("Wide", Listed(F1))
        Assert.Equal("TWide|اجماليات الحسابات", Sorted(Run("AccTotals", "AccID", Cr)))
        Assert.True(F1.cmdPrint.Visible And F1.panRepForm.Visible)
        Dim F0 = Run("Gard", "ItemID", "0")
        Assert.False(F0.cmdPrint.Visible Or F0.panRepForm.Visible)
        ' The chosen item is the one printed.
        AccData()
        F1.cmdPrint.PerformClick()
        Assert.Equal("Wide", Viewer().CRV.ShownTitle)
    End Sub

    ' ItemMove and Inv_Acc: with a subset of move types ticked, the rows keep those types and the filter text ends
    ' with their names.
    <Theory>
    <InlineData("ItemMove")>
    <InlineData("Inv_Acc")>
    Public Sub FilterText_MoveTypes(ByVal Cat As String)
        StockData()
        Dim F = Run(Cat, "InvID")
        Type(F, "move date f", "01/03/2025")
        F.fgMoveTypes.SetCellCheck(3, 0, C1.Win.C1FlexGrid.CheckEnum.Unchecked)
        Dim R = GridAndPrint(F, "InvID")
        Assert.Equal("2", R(0))
        Assert.Equal(R(0), R(1))
        Assert.Equal("ت الحركة من : 01/03/2025 | انواع الفواتير : مشتريات - مبيعات - مرتجع مشتريات", Formula("RepFilterText"))
    End Sub
#End Region

End Class

Imports CrystalDecisions.CrystalReports.Engine

' Issue 9: the printed report of each category (J17): reports list, a row of the category, Run, filter, Print;
' ReportShow's viewer gets the report's title, the filter text formula and the rows the Grid button gives.
<Collection("Db")>
Public Class PrintReportsTests
    Inherits SysTest

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
        ' The reports folder of this test: a copy of the shipped one, so a test may add files to it.
        MySysPaths.ReportsPath = Path.Combine(AppDir, "Reports")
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
            Exec("Insert Into AccMoveBatch (ID, BatchNo, [Date], State, Note) Values (@p0, @p0, @p1, 1, 'b')", x(0), D(x(1)))
            Exec("Insert Into AccMoveInfo (ID, BatchID, MoveDate) Values (@p0, @p0, @p1)", x(0), D(x(1)))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Debit, Note) Values (@p0 * 10, @p0, @p1, @p2, 'd')", x(0), x(2), x(3))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Credit, Note) Values (@p0 * 10 + 1, @p0, @p1, @p2, 'c')", x(0), x(4), x(3))
        Next
    End Sub
#End Region

    ' AccMove from 05/02/2025: the opening row (MasterID 0) and the moves after it, in the grid's order.
    <Fact>
    Public Sub J17_AccMove()
        AccData()
        Dim F = Run("AccMove", "MasterID‚AccName")
        Assert.Equal("حركة حساب", Listed(F))
        Type(F, "move date f", "05/02/2025")
        Dim R = GridAndPrint(F, "MasterID")
        Assert.Equal("0|0|20|21|30|31", R(0))
        Assert.Equal(R(0), R(1))
        Assert.Equal("حركة حساب", Viewer().CRV.ShownTitle)
        Assert.Equal("ت القيد من : 05/02/2025", Formula("RepFilterText"))
    End Sub

End Class

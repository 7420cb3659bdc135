Imports C1.Win.C1FlexGrid

' Issue 8 items 1-3: the filter screen (J14), the F10 lookup (J15) and the grid report of each category (J16),
' each reached as a user reaches it: reports list, a row of the category, Run.
<Collection("Db")>
Public Class FilterReportsTests
    Inherits SysTest

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
        UpdateDbFields()
        Exec("Insert Into Users (ID, Name, Password, UserIsSupervisor) Values (1, 'admin', '1', 1)")
        MySysUser.UserID = "1" : MySysUser.UserName = "admin" : MySysUser.IsAdmin = True
    End Sub

#Region "Helpers"
    ''' <summary>A Reports row of the category, the reports list, the row chosen, Run: the filter screen it opens.</summary>
    Private Function Run(ByVal Cat As String, ByVal Qr As String, Optional ByVal Cr As String = "0") As ReportFilter
        Exec("Insert Into Reports (RepName, RepCat, CrData, QrData, TreeLevel) Values ('R', @p0, @p1, @p2, 1)", Cat, Cr, Qr)
        Dim L As New MainReportsList
        L.Show()
        For i = 0 To L.fgReports.Rows.Count - 1
            If L.fgReports(i, "RepCat") = Cat Then L.fgReports.Row = i
        Next
        L.cmdRun.PerformClick()
        Return Application.OpenForms.OfType(Of ReportFilter).Last()
    End Function

    Private Shared Function RowOf(ByVal F As ReportFilter, ByVal Key As String) As Integer
        Dim G = F.igMainFilter.fg
        For i = 0 To G.Rows.Count - 1
            If G(i, "key") = Key Then Return i
        Next
        Throw New ArgumentException("no filter row " & Key)
    End Function

    ''' <summary>Types Text into the row's input cell as a user does (editor open, text, Enter).</summary>
    Private Shared Sub Type(ByVal F As ReportFilter, ByVal Key As String, ByVal Text As String)
        Dim G = F.igMainFilter.fg
        Dim R = RowOf(F, Key)
        G.Select(R, G.Cols("input").Index)
        Assert.True(G.StartEditing(R, G.Cols("input").Index))
        G.Editor.Text = Text
        Assert.True(G.FinishEditing())
    End Sub

    ''' <summary>A key pressed on the filter grid's current row.</summary>
    Private Shared Sub Press(ByVal F As ReportFilter, ByVal Key As String, ByVal K As Keys)
        Dim G = F.igMainFilter.fg
        G.Select(RowOf(F, Key), G.Cols("input").Index)
        PressOn(G, K)
    End Sub

    Private Shared Sub PressOn(ByVal C As Control, ByVal K As Keys)
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(C, {New KeyEventArgs(K)})
    End Sub

    Private Shared Function Shown(ByVal F As ReportFilter, ByVal Key As String) As String
        Dim G = F.igMainFilter.fg
        Return G.GetDataDisplay(RowOf(F, Key), "input") & "=" & F.igMainFilter.GetRowValue(Key)
    End Function

    ''' <summary>The Grid button: the ReportGrid it opens.</summary>
    Private Shared Function Grid(ByVal F As ReportFilter) As ReportGrid
        F.cmdGridRep.PerformClick()
        Return Application.OpenForms.OfType(Of ReportGrid).Last()
    End Function

    ''' <summary>The data rows of the result grid, cells as shown joined by "|", rows by " / ".</summary>
    Private Shared Function Cells(ByVal G As ReportGrid) As String
        Dim Rows As New List(Of String)
        For r = G.fgReport.Rows.Fixed To G.fgReport.Rows.Count - 1
            Dim Row As New List(Of String)
            For c = 1 To G.fgReport.Cols.Count - 1
                Row.Add(G.fgReport.GetDataDisplay(r, c))
            Next
            Rows.Add(String.Join("|", Row))
        Next
        Return String.Join(" / ", Rows)
    End Function

    ''' <summary>The two header rows: "name:label1/label2" per column.</summary>
    Private Shared Function Heads(ByVal G As ReportGrid) As String
        Dim L As New List(Of String)
        For c = 1 To G.fgReport.Cols.Count - 1
            L.Add(G.fgReport.Cols(c).Name & ":" & G.fgReport(0, c) & "/" & G.fgReport(1, c))
        Next
        Return String.Join(" ", L)
    End Function

    Private Shared Function Qr(ParamArray Fields() As String) As String
        Return "1‚" & String.Join("‚", Fields)
    End Function

    Private Shared Function D(ByVal Text As String) As DateTime
        Return DateTime.ParseExact(Text, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    ' Accounts: Cash (1, debit nature) with Bank (3) under it, Sales (2, credit nature). Three batches, one move each:
    ' 01/02/2025 Cash 100 / Sales 100 (posted), 10/02/2025 Cash 50 / Sales 50 (not posted), 20/03/2025 Bank 30 / Cash 30.
    Private Sub AccData()
        Exec("Insert Into Accounts (ID, Name, Sign, Code1, Code2, AccType, FinalAcc) Values (1, 'Cash', 'CA', 1, 0, 2, 3), (2, 'Sales', 'SA', 2, 0, 1, 2), (3, 'Bank', 'BA', 1, 1, 0, 0)")
        Dim B = {New Object() {1, "01/02/2025", 1, 1, 100, 2}, New Object() {2, "10/02/2025", 0, 1, 50, 2}, New Object() {3, "20/03/2025", 1, 3, 30, 1}}
        For Each x In B
            Exec("Insert Into AccMoveBatch (ID, BatchNo, [Date], State, Note) Values (@p0, @p0, @p1, @p2, 'b')", x(0), D(x(1)), x(2))
            Exec("Insert Into AccMoveInfo (ID, BatchID, MoveDate) Values (@p0, @p0, @p1)", x(0), D(x(1)))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Debit, Note) Values (@p0 * 10, @p0, @p1, @p2, 'd')", x(0), x(3), x(4))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Credit, Note) Values (@p0 * 10 + 1, @p0, @p1, @p2, 'c')", x(0), x(5), x(4))
        Next
    End Sub
    Private Shared Sub Dump(ByVal S As String)
        File.AppendAllText("/tmp/fr.txt", S & vbLf)
    End Sub
#End Region

#Region "J16 grid reports"
    ' AccMove: the account chosen by its sign (the name row follows), moves from 05/02/2025: one opening row with
    ' the balance before that date, dated the day before, then the moves, debit first for a debit-nature account.
    <Fact>
    Public Sub J16_AccMove()
        AccData()
        Dim F = Run("AccMove", Qr("MoveDate", "AccName", "MasterNote", "OtherSideAccName", "Debit", "Credit"))
        Type(F, "acc sign", "CA")
        Type(F, "move date f", "05/02/2025")
        Dim G = Grid(F)
        Dump(Heads(G)) : Dump(Cells(G)) : Dump(String.Join(";", Boxes))
    End Sub
#End Region

End Class

Imports C1.Win.C1FlexGrid

' J18, J20, J21: the final accounts opened from the reports list, the account movements and the voucher.
' Accounts: 1 Assets (debit, balance) > 11 Cash > 111 Cash box, 112 Bank; 12 Customers. 2 Liabilities (credit, balance) >
' 21 Capital, 22 Suppliers (no moves). 3 Expenses (debit, P&L) > 31 Salaries, 32 Rent. 4 Revenues (credit, P&L) > 41 Sales,
' 42 Services (no moves). Cost centers 1 North (group 271), 2 South (group 272).
' Batches: 1 10/01/2024 Cash box D1000 / Capital C1000; 2 15/01 Customers D500 / Sales C500, both cc1=1;
' 3 20/02 Salaries D200 (cc1=1) / Cash box C200; 4 25/02 Rent D100 / Cash box C100; 5 05/03 Bank D300 / Sales C300 (cc1=2);
' 6 12/03 Sales D50 (a return) / Cash box C50.
' By hand: Cash box 650, Bank 300, Cash 950, Customers 500, Assets 1450; Capital 1000; Salaries 200, Rent 100, Expenses 300;
' Sales 750, Revenues 750; profit 1450 - 1000 = 750 - 300 = 450. All debits 2150.
<Collection("Db")>
Public Class FinalReportsTests
    Inherits SysTest

    Private MoveID As Integer

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
        CheckSettingsItems()
        UpdateDbFields()
        Acc(1, "Assets", 2, 3, 1) : Acc(11, "Cash", 0, 0, 1, 1) : Acc(111, "Cash box", 0, 0, 1, 1, 1) : Acc(112, "Bank", 0, 0, 1, 1, 2)
        Acc(12, "Customers", 0, 0, 1, 2)
        Acc(2, "Liabilities", 1, 3, 2) : Acc(21, "Capital", 0, 0, 2, 1) : Acc(22, "Suppliers", 0, 0, 2, 2)
        Acc(3, "Expenses", 2, 2, 3) : Acc(31, "Salaries", 0, 0, 3, 1) : Acc(32, "Rent", 0, 0, 3, 2)
        Acc(4, "Revenues", 1, 2, 4) : Acc(41, "Sales", 0, 0, 4, 1) : Acc(42, "Services", 0, 0, 4, 2)
        Exec("Insert Into FixedGroupsItems (ID, GroupID, Name) Values (271, 27, 'Group N'), (272, 27, 'Group S')")
        Exec("Insert Into CostCenter (ID, Name, GroupID) Values (1, 'North', 271), (2, 'South', 272)")
        Batch(1, "2024-01-10", {111, 1000, 0, 0}, {21, 0, 1000, 0})
        Batch(2, "2024-01-15", {12, 500, 0, 1}, {41, 0, 500, 1})
        Batch(3, "2024-02-20", {31, 200, 0, 1}, {111, 0, 200, 0})
        Batch(4, "2024-02-25", {32, 100, 0, 0}, {111, 0, 100, 0})
        Batch(5, "2024-03-05", {112, 300, 0, 0}, {41, 0, 300, 2})
        Batch(6, "2024-03-12", {41, 50, 0, 0}, {111, 0, 50, 0})
        MySysAccounts.Initialize()
    End Sub

    Private Sub Acc(ByVal ID As Integer, ByVal Name As String, ByVal AccType As Integer, ByVal FinalAcc As Integer, ParamArray Codes() As Integer)
        Dim C(9) As Integer
        Codes.CopyTo(C, 0)
        Exec("Insert Into Accounts (ID, Name, Sign, AccType, FinalAcc, Code1, Code2, Code3) Values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
             ID, Name, "S" & ID, AccType, FinalAcc, C(0), C(1), C(2))
    End Sub

    ' Lines are {AccID, Debit, Credit, Cc1}.
    Private Sub Batch(ByVal ID As Integer, ByVal Day As String, ParamArray Lines()() As Integer)
        Exec("Insert Into AccMoveBatch (ID, BatchNo, [Date], Note) Values (@p0, @p1, @p2, @p3)", ID, ID * 10, Date.Parse(Day), "Batch " & ID)
        Exec("Insert Into AccMoveInfo (ID, BatchID, MoveDate) Values (@p0, @p0, @p1)", ID, Date.Parse(Day))
        For Each L In Lines
            MoveID += 1
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Debit, Credit, Cc1, Note) Values (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                 MoveID, ID, L(0), L(1), L(2), L(3), "Line " & MoveID)
        Next
    End Sub

    ' The reports list with one row of the category, Run on it.
    Private Function Run(ByVal Cat As String) As FinalReports
        Exec("Insert Into Reports (RepName, RepCat, CrData, QrData, TreeLevel) Values (@p0, @p0, '', '', 1)", Cat)
        MySysUser.IsAdmin = True
        Dim L As New MainReportsList
        L.Show()
        L.fgReports.Row = 1
        L.cmdRun.PerformClick()
        Return Application.OpenForms.OfType(Of FinalReports).Last()
    End Function

    ' Shown rows as "level:name=value".
    Private Shared Function Tree(ByVal fg As C1FlexGrid, Optional ByVal Col As String = "Value") As String
        Dim L As New List(Of String)
        For I = fg.Rows.Fixed To fg.Rows.Count - 1
            If fg.Rows(I).Visible Then L.Add(fg.Rows(I).Node.Level & ":" & fg(I, "Tree") & "=" & Val(fg(I, Col)))
        Next
        Return String.Join(" ", L)
    End Function

    <Fact>
    Public Sub J18_Gain()
        Dim F = Run("Gain")
        Assert.Equal("", Tree(F.fgLTree))
        Assert.Equal("", Tree(F.fgRTree))
        Assert.Empty(Boxes)
    End Sub
End Class

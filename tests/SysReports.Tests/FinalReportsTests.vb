Imports C1.Win.C1FlexGrid

' The final accounts opened from the reports list, the account movements and the voucher.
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

    ' I-tree rows as "name=ValueDb/ValueCr[/BalDb/BalCr]".
    Private Shared Function ITree(ByVal F As FinalReports, ByVal WithBal As Boolean) As String
        Dim fg = F.fgITree, L As New List(Of String)
        For I = fg.Rows.Fixed To fg.Rows.Count - 1
            L.Add(fg(I, "Tree") & "=" & Val(fg(I, "ValueDb")) & "/" & Val(fg(I, "ValueCr")) & If(WithBal, "/" & Val(fg(I, "BalDb")) & "/" & Val(fg(I, "BalCr")), ""))
        Next
        Return String.Join(" ", L)
    End Function

    Private Shared Function Collapsed(ByVal fg As C1FlexGrid) As String
        Return String.Concat(Enumerable.Range(fg.Rows.Fixed, fg.Rows.Count - fg.Rows.Fixed).Select(Function(r) If(fg.Rows(r).Node.Collapsed, "1", "0")))
    End Function

    Private Shared Function RowOf(ByVal fg As C1FlexGrid, ByVal Col As String, ByVal Text As String) As Integer
        For I = fg.Rows.Fixed To fg.Rows.Count - 1
            If CStr(fg(I, Col)) = Text Then Return I
        Next
        Return -1
    End Function

    ' A double-click on a grid row, as the mouse gives it.
    Private Shared Sub DoubleClickRow(ByVal fg As C1FlexGrid, ByVal Row As Integer)
        fg.Row = Row
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fg, {EventArgs.Empty})
    End Sub

    ' Answers the next Save dialog with FileName: Mono's dialog form keeps its FileDialog in "owner".
    Private Shared Sub SaveAs(ByVal FileName As String)
        Dim T As New Windows.Forms.Timer With {.Interval = 50}
        Dim Priv = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        AddHandler T.Tick, Sub()
                               For Each Fm In Application.OpenForms.Cast(Of Form).ToList()
                                   Dim D = TryCast(Fm.GetType().GetField("owner", Priv)?.GetValue(Fm), FileDialog)
                                   If D Is Nothing Then Continue For
                                   T.Stop()
                                   CType(GetType(FileDialog).GetField("fileNameComboBox", Priv).GetValue(D), ComboBox).Text = FileName
                                   CType(GetType(FileDialog).GetField("openSaveButton", Priv).GetValue(D), Button).PerformClick()
                               Next
                           End Sub
        T.Start()
    End Sub

    ' Gain: revenues left, expenses right, the net profit label; cost center 1 leaves the customer line on the balance
    ' side (profit 500) against sales 500 and salaries 200, so a gross profit row of 200 + 500 - 500 balances the left.
    <Fact>
    Public Sub Gain()
        Dim F = Run("Gain")
        Assert.Equal("الأرباح والخسائر|الإيرادات|المصروفات", F.Text & "|" & F.lLHeader.Text & "|" & F.lRHeader.Text)
        Assert.Equal("0:Revenues=750 1:Sales=750", Tree(F.fgLTree))
        Assert.Equal("0:Expenses=300 1:Salaries=200 1:Rent=100", Tree(F.fgRTree))
        Assert.Equal("750.00", F.lLTotal.Text)
        Assert.Equal("750.00", F.lRTotal.Text)
        Assert.True(F.lRNet.Visible)
        Assert.False(F.lLNet.Visible)
        Assert.Equal("صافي الربح : 450.00", F.lRNet.Text)

        F.igFilter.SetRowValue("cc1", "1")
        F.cmdShow.PerformClick()
        Assert.Equal("0:Revenues=500 1:Sales=500 0:مجمل الربح=200", Tree(F.fgLTree))
        Assert.Equal("0:Expenses=200 1:Salaries=200", Tree(F.fgRTree))
        Assert.Equal("صافي الربح : 500.00", F.lRNet.Text)
        Assert.Empty(Boxes)
    End Sub

    ' Balance: liabilities left, assets right (the tree rolled up by codes), the profit beside the liabilities.
    <Fact>
    Public Sub Balance()
        Dim F = Run("Balance")
        Assert.Equal("الميزانية|الخصوم|الاصول", F.Text & "|" & F.lLHeader.Text & "|" & F.lRHeader.Text)
        Assert.Equal("0:Liabilities=1000 1:Capital=1000", Tree(F.fgLTree))
        Assert.Equal("0:Assets=1450 1:Cash=950 2:Cash box=650 2:Bank=300 1:Customers=500", Tree(F.fgRTree))
        Assert.Equal("صافي الربح : 450.00", F.lLNet.Text)
        Assert.True(F.lLNet.Visible)
        Assert.Equal("1,450.00", F.lLTotal.Text)
        Assert.Equal("1,450.00", F.lRTotal.Text)
        ' 20/02-25/02: only cash paid out, a loss of 300 beside the assets
        F.igFilter.SetRowValue("date_f", "20/02/2024")
        F.igFilter.SetRowValue("date_t", "25/02/2024")
        F.cmdShow.PerformClick()
        Assert.Equal("", Tree(F.fgLTree))
        Assert.Equal("0:Assets=-300 1:Cash=-300 2:Cash box=-300", Tree(F.fgRTree))
        Assert.True(F.lRNet.Visible)
        Assert.False(F.lLNet.Visible)
        Assert.Equal("صافي الخسارة : 300.00", F.lRNet.Text)
        Assert.Equal("0.00", F.lRTotal.Text)
        Assert.Empty(Boxes)
    End Sub

    ' Trial balance: credit accounts left, debit right; the I tab's gross debit/credit, net columns and the totals row.
    <Fact>
    Public Sub TrialBalance()
        Dim F = Run("TrialBalance")
        Assert.Equal("ميزان المراجعة|دائن|مدين", F.Text & "|" & F.lLHeader.Text & "|" & F.lRHeader.Text)
        Assert.Equal("0:Liabilities=1000 1:Capital=1000 0:Revenues=750 1:Sales=750", Tree(F.fgLTree))
        Assert.Equal("0:Assets=1450 1:Cash=950 2:Cash box=650 2:Bank=300 1:Customers=500 0:Expenses=300 1:Salaries=200 1:Rent=100", Tree(F.fgRTree))
        Assert.Equal("1,750.00", F.lLTotal.Text)
        Assert.Equal("1,750.00", F.lRTotal.Text)
        F.tbData.SelectedTab = F.C1DockingTabPage2
        Assert.Equal(" I ", F.tbData.SelectedTab.Text)
        Assert.True(F.fgITree.Cols("BalDb").Visible)
        Assert.Equal("Assets=1800/350/1450/0 Cash=1300/350/950/0 Cash box=1000/350/650/0 Bank=300/0/300/0 Customers=500/0/500/0 " &
                     "Liabilities=0/1000/0/1000 Capital=0/1000/0/1000 Suppliers=0/0/0/0 Expenses=300/0/300/0 Salaries=200/0/200/0 Rent=100/0/100/0 " &
                     "Revenues=50/800/0/750 Sales=50/800/0/750 Services=0/0/0/0 اجماليات=2150/2150/1750/1750", ITree(F, True))
        Assert.Empty(Boxes)
    End Sub

    ' Filters and Show, show zeros at once, collapse depth, export, print preview, window dims kept.
    <Fact>
    Public Sub FiltersExportPrintDims()
        Dim F = Run("Gain")
        F.igFilter.SetRowValue("date_f", "20/02/2024")
        F.igFilter.SetRowValue("date_t", "25/02/2024")
        F.cmdShow.PerformClick()
        Assert.Equal("", Tree(F.fgLTree))
        Assert.Equal("0:Expenses=300 1:Salaries=200 1:Rent=100", Tree(F.fgRTree))
        Assert.Equal("صافي الخسارة : 300.00", F.lLNet.Text)
        Assert.True(F.lLNet.Visible)
        Assert.Equal("300.00", F.lLTotal.Text)
        F.igFilter.SetRowValue("show_zeros", "True")
        Assert.Equal("0:Revenues=0 1:Sales=0 1:Services=0", Tree(F.fgLTree))
        F.igFilter.SetRowValue("show_zeros", "False")
        F.igFilter.SetRowValue("date_f", "")
        F.igFilter.SetRowValue("date_t", "")
        F.igFilter.SetRowValue("cc1g", "272")
        F.cmdShow.PerformClick()
        Assert.Equal("0:Revenues=300 1:Sales=300", Tree(F.fgLTree))
        Assert.Equal("0:مجمل الخسارة=-300", Tree(F.fgRTree))

        ' collapse depth: each click shows one level more (all collapsed after a load), the other trees keep theirs
        Dim Others = Collapsed(F.fgRTree) & Collapsed(F.fgITree)
        Assert.Equal("111", Collapsed(F.fgLTree))
        F.cmdLCollapse.PerformClick()
        Assert.Equal("011", Collapsed(F.fgLTree))
        Assert.Equal(Others, Collapsed(F.fgRTree) & Collapsed(F.fgITree))
        F.tbData.SelectedTab = F.C1DockingTabPage2
        F.C1Button1.PerformClick()
        F.tbData.SelectedTab = F.C1DockingTabPage1
        Assert.Equal("0110", Collapsed(F.fgITree).Substring(0, 4))

        Dim Xls = Path.Combine(AppDir, "left.xls")
        SaveAs(Xls)
        F.cmdExportLfg.PerformClick()
        Dim Doc As New XmlDocument
        Doc.Load(Xls)
        Assert.Contains("Revenues", Doc.InnerText)
        Assert.Contains("300", Doc.InnerText)

        F.cmdPrintLfg.PerformClick()
        Dim Pv = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Name = "PrintPreview")
        Assert.NotEmpty(CType(Pv.Tag, Array))
        Pv.Close()

        F.WindowState = FormWindowState.Normal
        F.Size = New Drawing.Size(900, 650)
        F.fgLTree.Cols("Tree").Width = 234
        F.panRight.Width = 321
        F.Close()
        Assert.Contains("cc2", SettingAtt(MySysPaths.DimsInfo, "//InputGrids/ig[@fname='FinalReports']", "items"))
        Dim F2 = Run("Gain")
        Assert.Equal(New Drawing.Size(900, 650), F2.Size)
        Assert.Equal(234, F2.fgLTree.Cols("Tree").Width)
        Assert.Equal(321, F2.panRight.Width)
        Assert.Empty(Boxes)
    End Sub

    ' AccMoves: the account's movements with a running balance (debit nature: debit - credit), a voucher from a movement, export.
    <Fact>
    Public Sub AccMovesAndVoucher()
        Dim F = Run("Balance")
        DoubleClickRow(F.fgRTree, RowOf(F.fgRTree, "Tree", "Cash box"))
        Dim M = Application.OpenForms.OfType(Of AccMoves).Single()
        Assert.Equal(111, M.MyAccID)
        Assert.Equal("2024/01/10:1000:0:1000 2024/02/20:0:200:800 2024/02/25:0:100:700 2024/03/12:0:50:650", Moves(M))

        M.fgMain.Row = 2
        M.cmdOpen.PerformClick()
        Dim V = Application.OpenForms.OfType(Of GeneralVoucher).Single()
        Assert.Equal(3, V.MyID)
        Assert.Equal("20/02/2024", V.igFilter.GetRowValue("date"))
        Assert.Equal("Batch 3", V.igFilter.GetRowValue("desc"))
        Assert.Equal("S31:200:0 S111:0:200", Lines(V))
        Assert.Equal("2:200:200", V.fgInfo(0, 1) & ":" & V.fgInfo(1, 1) & ":" & V.fgInfo(2, 1))
        V.Close()
        DoubleClickRow(M.fgMain, 1)
        Assert.Equal(1, Application.OpenForms.OfType(Of GeneralVoucher).Single().MyID)

        Dim Xls = Path.Combine(AppDir, "moves.xls")
        SaveAs(Xls)
        M.cmdExport.PerformClick()
        Dim Doc As New XmlDocument
        Doc.Load(Xls)
        Assert.Contains("2024/02/25", Doc.InnerText)
        Assert.Empty(Boxes)
    End Sub

    ' Rules: each side's sign (a debit on a revenue account lowers it, a credit-nature account's movements run credit - debit,
    ' credits first on a day), both date bounds kept, rows without an account open nothing, and the I tab of the profit and
    ' loss (expenses, the net profit, revenues netted to one side) keeps each account at its level.
    <Fact>
    Public Sub Rules_SignsDatesLevels()
        Dim F = Run("Gain")
        Assert.Equal("Expenses=300/0 Salaries=200/0 Rent=100/0 صافي الربح=450/0 Revenues=750/0 Sales=750/0 Services=0/0", ITree(F, False))
        Assert.Equal("0110011", Levels(F.fgITree))
        DoubleClickRow(F.fgLTree, RowOf(F.fgLTree, "Tree", "Sales"))
        Dim M = Application.OpenForms.OfType(Of AccMoves).Single()
        Assert.Equal("2024/01/15:0:500:500 2024/03/05:0:300:800 2024/03/12:50:0:750", Moves(M))
        M.Close()

        F.igFilter.SetRowValue("date_f", "21/02/2024")
        F.igFilter.SetRowValue("date_t", "25/02/2024")
        F.cmdShow.PerformClick()
        Assert.Equal("0:Expenses=100 1:Rent=100", Tree(F.fgRTree))
        F.igFilter.SetRowValue("date_f", "20/02/2024")
        F.igFilter.SetRowValue("date_t", "24/02/2024")
        F.cmdShow.PerformClick()
        Assert.Equal("0:Expenses=200 1:Salaries=200", Tree(F.fgRTree))

        F.igFilter.SetRowValue("date_f", "")
        F.igFilter.SetRowValue("date_t", "")
        F.igFilter.SetRowValue("cc1", "1")
        F.cmdShow.PerformClick()
        DoubleClickRow(F.fgLTree, RowOf(F.fgLTree, "Tree", "مجمل الربح"))
        Assert.Empty(Application.OpenForms.OfType(Of AccMoves))
        Assert.Empty(Boxes)
    End Sub

    Private Shared Function Levels(ByVal fg As C1FlexGrid) As String
        Return String.Concat(Enumerable.Range(fg.Rows.Fixed, fg.Rows.Count - fg.Rows.Fixed).Select(Function(r) fg.Rows(r).Node.Level))
    End Function

    Private Shared Function Moves(ByVal M As AccMoves) As String
        Dim L As New List(Of String)
        For I = 1 To M.fgMain.Rows.Count - 1
            L.Add(M.fgMain(I, "Date") & ":" & Val(M.fgMain(I, "Debit")) & ":" & Val(M.fgMain(I, "Credit")) & ":" & Val(M.fgMain(I, "Balance")))
        Next
        Return String.Join(" ", L)
    End Function

    Private Shared Function Lines(ByVal V As GeneralVoucher) As String
        Dim L As New List(Of String)
        For I = 1 To V.fgMain.Rows.Count - 1
            L.Add(V.fgMain(I, "AccSign") & ":" & Val(V.fgMain(I, "Debit")) & ":" & Val(V.fgMain(I, "Credit")))
        Next
        Return String.Join(" ", L)
    End Function
End Class

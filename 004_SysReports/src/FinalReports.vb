' Builds three accounting reports on one form, picked by ReportType: a gain report, a balance
' report, and by default a trial balance. Each report queries per-account sums of posted moves,
' narrowed by the igFilter dates and cost centres through ShowFilter, into a list of AccInfo. That
' list fills two side trees (fgLTree, fgRTree) with one value per account and a combined tree
' (fgITree) with debit and credit columns. Parent totals are worked out in the grid itself by
' rolling each depth into the row above, which relies on the queries ordering accounts by Code1 to
' Code10. Layout is loaded on open and saved on close under the ReportType key, and the collapse
' buttons cycle each tree through expansion depths.
Imports C1.Win.C1FlexGrid
Imports DataAcessLib

Public Class FinalReports
    ''' <summary>
    ''' Must be set before the form loads: "Gain" and "Balance" select those reports, any other
    ''' value gives the trial balance, and the same string keys the saved form, grid and splitter
    ''' layout.
    ''' </summary>
    Public ReportType As String
    Private ttpMain As New ToolTip
    ''' <summary>
    ''' Header and total label colours; which side gets green and which gets red is decided
    ''' separately in ShowGainData, ShowBalanceData and ShowTrialBalanceData.
    ''' </summary>
    Private FormGreen As Color = Color.FromArgb(234, 254, 228)
    Private FormRed As Color = Color.MistyRose
    ''' <summary>
    ''' Layout is stored per ReportType so each report keeps its own column widths and splitter
    ''' positions, while the filter grid is saved under an empty key and is shared by all three
    ''' reports.
    ''' </summary>
    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveFormDims(Me, ReportType)
        SaveGridDims(fgLTree, Name, ReportType)
        SaveGridDims(fgRTree, Name, ReportType)
        SaveGridDims(fgITree, Name, ReportType)
        SaveSplitDims(spltMain, Name, ReportType)
        SaveSplitDims(spltT, Name, ReportType)
        SaveIgDims(igFilter, Name, "")
    End Sub
    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExit.Click
        Close()
    End Sub
    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' IIf evaluates all of its arguments, so Trans runs for all three titles before one of
        ' them is picked.
        Text = IIf(ReportType = "Gain", Trans("الأرباح والخسائر"), IIf(ReportType = "Balance", Trans("الميزانية"), Trans("ميزان المراجعة")))
        ' ID and Code stay as hidden columns: the double-click handlers read ID to open an
        ' account, and the roll-ups skip any row whose ID is 0.
        fgLTree.Cols("ID").Visible = False
        fgLTree.Cols("Code").Visible = False
        fgLTree.Cols(0).Visible = False
        fgRTree.Cols("ID").Visible = False
        fgRTree.Cols("Code").Visible = False
        fgRTree.Cols(0).Visible = False
        fgITree.Cols("ID").Visible = False
        fgITree.Cols("Code").Visible = False
        fgITree.Cols(0).Visible = False
        ' tree
        With fgLTree
            ' The tree lines and expand buttons are drawn in the Tree column, which holds the
            ' account name.
            .Tree.Column = .Cols("Tree").Index ' set tree column
            .Tree.LineStyle = Drawing2D.DashStyle.Dot
            .Tree.Style = TreeStyleFlags.CompleteLeaf Or TreeStyleFlags.ButtonBar
            ' The side grids get a 5-pixel header row; their headings are shown through lLHeader
            ' and lRHeader instead.
            .Rows(0).Height = 5
        End With
        With fgRTree
            .Tree.Column = .Cols("Tree").Index ' set tree column
            .Tree.LineStyle = Drawing2D.DashStyle.Dot
            .Tree.Style = TreeStyleFlags.CompleteLeaf Or TreeStyleFlags.ButtonBar
            .Rows(0).Height = 5
        End With
        With fgITree
            .Tree.Column = .Cols("Tree").Index ' set tree column
            .Tree.LineStyle = Drawing2D.DashStyle.Dot
            .Tree.Style = TreeStyleFlags.CompleteLeaf Or TreeStyleFlags.ButtonBar
            ' Only the combined grid gets column captions here; FixHeader later copies them into a
            ' second fixed row.
            .Item(0, "Tree") = Trans("الحساب")
            .Item(0, "ValueDb") = Trans("مدين")
            .Item(0, "ValueCr") = Trans("دائن")
            .Item(0, "BalDb") = Trans("رصيد مدين")
            .Item(0, "BalCr") = Trans("رصيد دائن")
            ' BalDb and BalCr are hidden by default and made visible only by ShowTrialBalanceData,
            ' the one report that fills them.
            .Cols("BalDb").Visible = False
            .Cols("BalCr").Visible = False
        End With
        fgRTree.Styles.Alternate.BackColor = Color.White
        fgLTree.Styles.Alternate.BackColor = Color.White
        fgITree.Styles.Alternate.BackColor = Color.White

        igFilter.SideColWidth1 = 120
        igFilter.SideColWidth2 = 60
        ' The row keys added here (date_f, date_t, show_zeros, cc1g, cc1, cc2g, cc2) are the keys
        ' ShowFilter and UpdateZeroState read back, so renaming one here means changing it there
        ' too.
        igFilter.AddRow("date_f", "v_date", "d", Trans("التاريخ"), Trans("من"), "", "New", "", "", "")
        igFilter.AddRow("date_t", "v_date", "d", Trans("التاريخ"), Trans("الى"), "", "New", "", "", "")
        igFilter.AddRow("show_zeros", "", "b", Trans("القيم الصفرية"), "", "", "New", "", "", "")

        igFilter.AddRow("cc1g", "", "cc group", Trans("مجموعة مركز تكلفة 1"), "", "", "New", "", "", "")
        igFilter.AddRow("cc1", "", "cc", Trans("مركز تكلفة 1"), "", "", "New", "", "", "")
        igFilter.AddRow("cc2g", "", "cc group", Trans("مجموعة مركز تكلفة 2"), "", "", "New", "", "", "")
        igFilter.AddRow("cc2", "", "cc", Trans("مركز تكلفة 2"), "", "", "New", "", "", "")

        ' Saved sizes are applied after the filter rows exist, so LoadIgDims runs against the full
        ' filter grid, and the report is built straight away with the filter values as they stand.
        LoadFormDims(Me, ReportType)
        LoadGridDims(fgLTree, Name, ReportType)
        LoadGridDims(fgRTree, Name, ReportType)
        LoadGridDims(fgITree, Name, ReportType)
        LoadSplitDims(spltMain, Name, ReportType)
        LoadSplitDims(spltT, Name, ReportType)
        LoadIgDims(igFilter, Name, "")
        ShowData()
        ttpMain.SetToolTip(cmdExit, _Exit)
    End Sub
    ''' <summary>
    ''' Rebuilds the chosen report from the database on load and on cmdShow. Zero-value rows are
    ''' then hidden only in the two side grids, which carry the Value column that UpdateZeroState
    ''' tests.
    ''' </summary>
    Private Sub ShowData()
        If ReportType = "Gain" Then
            ShowGainData()
        ElseIf ReportType = "Balance" Then
            ShowBalanceData()
        Else
            ShowTrialBalanceData()
        End If
        UpdateZeroState(fgLTree)
        UpdateZeroState(fgRTree)
    End Sub
    ''' <summary>
    ''' Returns a SQL fragment of " And (...)" conditions meant to follow an existing Where clause;
    ''' it is a single space when no filter is set. The conditions name AccMoveInfo, CostCenter1 and
    ''' CostCenter2, so every query that appends it must join those tables under those aliases.
    ''' Example: cc1g = 3 and cc2 = 7 with no dates gives "  And (CostCenter1.GroupID=3)  And
    ''' (AccMoveMaster.Cc2=7) ".
    ''' </summary>
    Public Function ShowFilter() As String
        Dim ShowText As String = " "
        Dim xDateF, xDateT As String
        Dim xCc1G, xCc1, xCc2G, xCc2 As Int64

        xDateF = igFilter.GetRowValue("date_f")
        xDateT = igFilter.GetRowValue("date_t")
        ' Val turns an empty or non-numeric entry into 0, and only values above 0 add a condition,
        ' so 0 means no cost-centre filter.
        xCc1G = Val(igFilter.GetRowValue("cc1g"))
        xCc1 = Val(igFilter.GetRowValue("cc1"))
        xCc2G = Val(igFilter.GetRowValue("cc2g"))
        xCc2 = Val(igFilter.GetRowValue("cc2"))

        ' Dates go to SQL Server as text under style 103, which reads day/month/year; single
        ' quotes are doubled so the value stays inside its literal.
        If Not String.IsNullOrEmpty(xDateF) Then
            ShowText &= String.Format(" And (AccMoveInfo.MoveDate>=Convert(SmallDateTime,'{0}',103)", xDateF.Replace("'", "''")) & ") "
        End If
        If Not String.IsNullOrEmpty(xDateT) Then
            ShowText &= String.Format(" And (AccMoveInfo.MoveDate<=Convert(SmallDateTime,'{0}',103)", xDateT.Replace("'", "''")) & ") "
        End If
        If xCc1G > 0 Then
            ShowText &= String.Format(" And (CostCenter1.GroupID={0}) ", xCc1G)
        End If
        If xCc1 > 0 Then
            ShowText &= String.Format(" And (AccMoveMaster.Cc1={0}) ", xCc1)
        End If
        If xCc2G > 0 Then
            ShowText &= String.Format(" And (CostCenter2.GroupID={0}) ", xCc2G)
        End If
        If xCc2 > 0 Then
            ShowText &= String.Format(" And (AccMoveMaster.Cc2={0}) ", xCc2)
        End If
        Return ShowText
    End Function
    ''' <summary>
    ''' Returns the filtered sum of (Debit-Credit)*CurRate over every account whose Code1 is in
    ''' BalanceMainCodes, rounded to 2 places; the gain and balance reports use it as net profit,
    ''' with a positive value meaning profit. It opens its own SqlConnection rather than using the
    ''' data engine, and on any error reports through SayErr and returns 0.
    ''' </summary>
    Private Function ProfitValue() As Double
        Dim r As Double
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim CurBal As Double
        Dim Sql As String

        ' Clears the left tree to its header row; FillGainT and FillBalanceT, which run after
        ' this, refill it.
        fgLTree.Rows.Count = 1
        Try
            cn.ConnectionString = sysDbConnection
            cn.Open()
            cmd.Connection = cn
            ' The joins to AccMoveInfo and the two CostCenter aliases are there for ShowFilter's
            ' conditions; the sum has no grouping, so one scalar comes back, or NULL when no move
            ' matches.
            Sql = "SELECT Sum((Debit-Credit)*CurRate) As AccBal " &
                    "    FROM AccMoveMaster " &
                    "         Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID " &
                    "         Left Join Accounts ON AccMoveMaster.AccID=Accounts.ID " &
                    "         Left Join CostCenter As CostCenter1 ON AccMoveMaster.Cc1=CostCenter1.ID " &
                    "         Left Join CostCenter As CostCenter2 ON AccMoveMaster.Cc2=CostCenter2.ID " &
                     String.Format("    Where Accounts.Code1 In({0}) {1} ", BalanceMainCodes, ShowFilter)
            cmd.CommandText = Sql
            CurBal = SafeN(cmd.ExecuteScalar)
            cmd.Dispose()
            ' Close runs again in Finally; closing an already closed SqlConnection is allowed, so
            ' the connection is released on both the success and the error path.
            cn.Close()
            r = Math.Round(CurBal, 2)
        Catch ex As Exception
            SayErr(ex.Message)
            r = 0.0
        Finally
            cn.Close()
        End Try

        Return r
    End Function
    ''' <summary>
    ''' Loads the gain report in two passes. Accounts in both GainMainCodes and DebitMainCodes are
    ''' tagged "exp" with balance Debit-Credit, and accounts in GainMainCodes and CreditMainCodes
    ''' are tagged "rev" with Credit-Debit, so each side's usual balance comes out positive.
    ''' Example: an expense with 100 debit and 20 credit gives 80; a revenue with 500 credit and 50
    ''' debit gives 450. The list ends up with expenses first and revenues after, each block in code
    ''' order, and FillGainI keeps that order.
    ''' </summary>
    Private Sub ShowGainData()
        lLHeader.Text = "الإيرادات"
        lLTotal.BackColor = FormGreen
        lLHeader.BackColor = FormGreen

        lRHeader.Text = "المصروفات"
        lRTotal.BackColor = FormRed
        lRHeader.BackColor = FormRed

        Dim DTA As IDataAccess = GetDataEngin(False, ConBehavior.None)
        Dim Rs As ResultSet
        Dim AccList As New List(Of AccInfo)
        Dim Sql As String
        Dim NetProfit As Double

        Try
            ' Inner query: per-account totals of the filtered moves, with CurRate applied to each
            ' line before it is summed.
            Sql = "SELECT AccMoveMaster.AccID, Sum((Debit-Credit)*CurRate) As AccBal, Sum(Debit*CurRate) As AccBalDb, Sum(Credit*CurRate) As AccBalCr " &
                  "    FROM AccMoveMaster " &
                  "         Left Join Accounts ON AccMoveMaster.AccID=Accounts.ID " &
                  "         Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID " &
                  "         Left Join AccMoveBatch ON AccMoveInfo.BatchID=AccMoveBatch.ID " &
                  "         Left Join CostCenter As CostCenter1 ON AccMoveMaster.Cc1=CostCenter1.ID " &
                  "         Left Join CostCenter As CostCenter2 ON AccMoveMaster.Cc2=CostCenter2.ID " &
                   String.Format("    Where Accounts.Code1 In({0}) And Accounts.Code1 In({1}) {2} Group By AccMoveMaster.AccID", GainMainCodes, DebitMainCodes, ShowFilter)
            ' Outer query: every account of the group, left-joined to the totals so an account
            ' with no matching moves still appears, with zeros from IsNull. Ordering by Code1 to
            ' Code10 is what the roll-ups rely on to find a parent in the row just above its
            ' children.
            Sql = "Select ID As AccID, Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10, [Name] As AccName, IsNull(Q.AccBal,0) As AccBal, IsNull(Q.AccBalDb,0) As AccBalDb, IsNull(Q.AccBalCr,0) As AccBalCr " &
                  "    From Accounts " &
                   String.Format("         Left Join ({0}) As Q ON Accounts.ID=Q.AccID ", Sql) &
                   String.Format("    Where Code1 In({0}) And Code1 In({1}) ", GainMainCodes, DebitMainCodes) &
                  "    Order By Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10 "
            Rs = DTA.GetData(Sql, True)
            For I As Integer = 0 To Rs.Count - 1
                AccList.Add(New AccInfo("exp", Rs.ValueInt32("AccID", I), Rs.ValueString("AccName", I, ""), Rs.ValueDouble("AccBal", I), Rs.ValueDouble("AccBalDb", I), Rs.ValueDouble("AccBalCr", I), Rs.ValueInt32("Code1", I), Rs.ValueInt32("Code2", I), Rs.ValueInt32("Code3", I), Rs.ValueInt32("Code4", I), Rs.ValueInt32("Code5", I), Rs.ValueInt32("Code6", I), Rs.ValueInt32("Code7", I), Rs.ValueInt32("Code8", I), Rs.ValueInt32("Code9", I), Rs.ValueInt32("Code10", I)))
            Next
            Sql = "SELECT AccMoveMaster.AccID, Sum((Credit-Debit)*CurRate) As AccBal, Sum(Debit*CurRate) As AccBalDb, Sum(Credit*CurRate) As AccBalCr " &
                  "    FROM AccMoveMaster " &
                  "         Left Join Accounts ON AccMoveMaster.AccID=Accounts.ID " &
                  "         Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID " &
                  "         Left Join AccMoveBatch ON AccMoveInfo.BatchID=AccMoveBatch.ID " &
                  "         Left Join CostCenter As CostCenter1 ON AccMoveMaster.Cc1=CostCenter1.ID " &
                  "         Left Join CostCenter As CostCenter2 ON AccMoveMaster.Cc2=CostCenter2.ID " &
                   String.Format("    Where Accounts.Code1 In({0}) And Accounts.Code1 In({1})  {2} Group By AccMoveMaster.AccID", GainMainCodes, CreditMainCodes, ShowFilter)
            Sql = "Select ID As AccID, Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10, [Name] As AccName, IsNull(Q.AccBal,0) As AccBal, IsNull(Q.AccBalDb,0) As AccBalDb, IsNull(Q.AccBalCr,0) As AccBalCr " &
                  "    From Accounts " &
                   String.Format("         Left Join ({0}) As Q ON Accounts.ID=Q.AccID ", Sql) &
                   String.Format("    Where Code1 In({0}) And Code1 In({1}) ", GainMainCodes, CreditMainCodes) &
                  "    Order By Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10 "
            Rs = DTA.GetData(Sql, True)
            For I As Integer = 0 To Rs.Count - 1
                AccList.Add(New AccInfo("rev", Rs.ValueInt32("AccID", I), Rs.ValueString("AccName", I, ""), Rs.ValueDouble("AccBal", I), Rs.ValueDouble("AccBalDb", I), Rs.ValueDouble("AccBalCr", I), Rs.ValueInt32("Code1", I), Rs.ValueInt32("Code2", I), Rs.ValueInt32("Code3", I), Rs.ValueInt32("Code4", I), Rs.ValueInt32("Code5", I), Rs.ValueInt32("Code6", I), Rs.ValueInt32("Code7", I), Rs.ValueInt32("Code8", I), Rs.ValueInt32("Code9", I), Rs.ValueInt32("Code10", I)))
            Next
            ' The data engine is closed before ProfitValue, which opens a separate connection.
            DTA.Close()
            NetProfit = ProfitValue()
            FillGainT(AccList, NetProfit)
            FillGainI(AccList, NetProfit)
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the left tree with "rev" accounts and the right with "exp" accounts, then adds one
    ''' balancing row and sets the net labels. Each side total is summed from the raw per-account
    ''' balances before CalcTreeTotals rolls children into parents; summing afterwards would count
    ''' nested amounts more than once.
    ''' </summary>
    Private Sub FillGainT(ByVal AccList As List(Of AccInfo), ByVal NetProfit As Double)
        Dim RevVal As Double = 0.0
        Dim ExpVal As Double = 0.0
        Dim IRow As Int32

        fgLTree.Rows.Count = 1
        fgLTree.BeginUpdate()
        For I As Integer = 0 To AccList.Count - 1
            If AccList(I).AccType = "rev" Then
                fgAddItem(fgLTree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName, "Value‚" & AccList(I).Bal})
                fgLTree.Rows(fgLTree.Rows.Count - 1).IsNode = True
                ' AccInfo.Level minus one is the node depth, so an account with Level 1 becomes a
                ' top node at depth 0.
                fgLTree.Rows(fgLTree.Rows.Count - 1).Node.Level = AccList(I).Level - 1
                RevVal += AccList(I).Bal
            End If
        Next
        fgLTree.EndUpdate()
        RevVal = Math.Round(RevVal, 2)
        ' Tag keeps the rounded number and Text the formatted one; the net-label code at the end
        ' may replace Text but leaves Tag alone.
        lLTotal.Tag = RevVal
        lLTotal.Text = FormatNumber(RevVal, 2, , , TriState.True)
        CalcTreeTotals(fgLTree)
        FormatTree(fgLTree)
        ' Passing True reapplies the left tree's current collapse depth instead of advancing it.
        LCollapse(True)

        fgRTree.Rows.Count = 1
        fgRTree.BeginUpdate()
        For I As Integer = 0 To AccList.Count - 1
            If AccList(I).AccType = "exp" Then
                fgAddItem(fgRTree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName, "Value‚" & AccList(I).Bal})
                fgRTree.Rows(fgRTree.Rows.Count - 1).IsNode = True
                fgRTree.Rows(fgRTree.Rows.Count - 1).Node.Level = AccList(I).Level - 1
                ExpVal += AccList(I).Bal
            End If
        Next
        fgRTree.EndUpdate()
        ExpVal = Math.Round(ExpVal, 2)
        lRTotal.Tag = ExpVal
        lRTotal.Text = FormatNumber(ExpVal, 2, , , TriState.True)
        CalcTreeTotals(fgRTree)
        FormatTree(fgRTree)
        RCollapse(True)

        ' Balancing figure between the sides. Example: revenue 1000, expenses 700 and net profit
        ' 400 give 100, added on the left; with net profit 250 it gives -50, added on the right;
        ' exactly 0 adds no row.
        Dim GainVal As Double = ExpVal + NetProfit - RevVal
        If GainVal > 0 Then ' gain
            ' The row is added after CalcTreeTotals, FormatTree and LCollapse have run, and its ID
            ' is 0, so it takes no part in the roll-up and its visibility and colour are set here.
            fgAddItem(fgLTree, {"ID‚0", "Code‚gain"})
            IRow = fgLTree.Rows.Count - 1
            fgLTree(IRow, "Tree") = "مجمل الربح"
            fgLTree(IRow, "Value") = GainVal
            fgLTree.Rows(IRow).IsNode = True
            fgLTree.Rows(IRow).Node.Level = 0
            fgLTree.Rows(IRow).Visible = True
            fgLTree.Rows(IRow).StyleNew.ForeColor = Color.Green
        ElseIf GainVal < 0 Then ' loses
            fgAddItem(fgRTree, {"ID‚0", "Code‚gain"})
            IRow = fgRTree.Rows.Count - 1
            fgRTree(IRow, "Tree") = "مجمل الخسارة"
            ' FormatTree has already run on this grid, so this row's colour is set directly.
            fgRTree(IRow, "Value") = GainVal
            fgRTree.Rows(IRow).IsNode = True
            fgRTree.Rows(IRow).Node.Level = 0
            fgRTree.Rows(IRow).Visible = True
            fgRTree.Rows(IRow).StyleNew.ForeColor = Color.DarkRed
        End If
        ' On a profit, the right total text is replaced by the revenue total and the right net
        ' label shows the profit; a loss mirrors this on the left with the expense total; zero
        ' hides both labels.
        If NetProfit > 0 Then
            lRNet.Visible = True
            lLNet.Visible = False
            lRNet.Text = $"صافي الربح : {FormatNumber(NetProfit, 2, , , TriState.True)}"
            lRTotal.Text = FormatNumber(RevVal, 2, , , TriState.True)
            lRNet.ForeColor = Color.Green
        ElseIf NetProfit < 0 Then
            lLNet.Visible = True
            lRNet.Visible = False
            lLNet.Text = $"صافي الخسارة : {FormatNumber(Math.Abs(NetProfit), 2, , , TriState.True)}"
            lLTotal.Text = FormatNumber(ExpVal, 2, , , TriState.True)
            lLNet.ForeColor = Color.DarkRed
        Else
            lRNet.Visible = False
            lLNet.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Builds the combined tree from the whole list in its order, expenses then revenues, putting
    ''' each account's net movement into one column: for "exp" rows the larger side keeps its own
    ''' column, for "rev" rows the columns are swapped. Example: an expense with debit 100 and
    ''' credit 20 puts 80 in ValueDb; a revenue with debit 50 and credit 500 puts 450 in ValueDb as
    ''' well. Gain and net rows are then placed at the end or in front of the first revenue row
    ''' before the roll-up.
    ''' </summary>
    Private Sub FillGainI(ByVal AccList As List(Of AccInfo), ByVal NetProfit As Double)
        Dim RevVal As Double = 0.0
        Dim ExpVal As Double = 0.0
        Dim IRow, FirstRevRow As Int32

        fgITree.Rows.Count = 1
        fgITree.BeginUpdate()
        For I As Integer = 0 To AccList.Count - 1
            fgAddItem(fgITree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName})
            IRow = fgITree.Rows.Count - 1
            If AccList(I).AccType = "rev" Then
                ' FirstRevRow stays 0 until a revenue row is added; data rows start at 1, so 0
                ' means none has been seen yet.
                If FirstRevRow = 0 Then FirstRevRow = IRow
                If AccList(I).BalDb > AccList(I).BalCr Then
                    fgITree(IRow, "ValueCr") = AccList(I).BalDb - AccList(I).BalCr
                Else
                    fgITree(IRow, "ValueDb") = AccList(I).BalCr - AccList(I).BalDb
                End If
                RevVal += AccList(I).Bal
            Else
                If AccList(I).BalDb > AccList(I).BalCr Then
                    fgITree(IRow, "ValueDb") = AccList(I).BalDb - AccList(I).BalCr
                Else
                    fgITree(IRow, "ValueCr") = AccList(I).BalCr - AccList(I).BalDb
                End If
                ExpVal += AccList(I).Bal
            End If
            fgITree.Rows(IRow).IsNode = True
            fgITree.Rows(IRow).Node.Level = AccList(I).Level - 1
        Next
        fgITree.EndUpdate()

        Dim GainVal As Double = ExpVal + NetProfit - RevVal
        If GainVal > 0 Then ' gain
            fgAddItem(fgITree, {"ID‚0", "Code‚gain"})
            IRow = fgITree.Rows.Count - 1
            fgITree(IRow, "Tree") = "مجمل الربح"
            fgITree(IRow, "ValueDb") = GainVal
            fgITree.Rows(IRow).StyleNew.ForeColor = Color.Green
        ElseIf GainVal < 0 Then ' loses
            ' A loss row is inserted in front of the first revenue row; that pushes the revenue
            ' block down one row while FirstRevRow now names the inserted row.
            IRow = FirstRevRow
            fgITree.AddItem("", IRow)
            fgITree(IRow, "ID") = "0"
            fgITree(IRow, "Code") = "gain"
            fgITree(IRow, "Tree") = "مجمل الخسارة"
            fgITree(IRow, "ValueDb") = Math.Abs(GainVal)
            fgITree.Rows(IRow).StyleNew.ForeColor = Color.DarkRed
        End If
        ' IRow names whichever row the branch above just appended or inserted, and is only touched
        ' when such a row was created.
        If GainVal <> 0 Then
            fgITree.Rows(IRow).IsNode = True
            fgITree.Rows(IRow).Node.Level = 0
            fgITree.Rows(IRow).Visible = True
        End If

        If NetProfit > 0 Then
            ' Inserting at the same index again puts the net profit row above any gross loss row
            ' inserted just before.
            IRow = FirstRevRow
            fgITree.AddItem("", IRow)
            fgITree(IRow, "ID") = "0"
            fgITree(IRow, "Code") = "gain"
            fgITree(IRow, "Tree") = "صافي الربح"
            fgITree(IRow, "ValueDb") = NetProfit
            fgITree.Rows(IRow).StyleNew.ForeColor = Color.Green
        ElseIf NetProfit < 0 Then
            fgAddItem(fgITree, {"ID‚0", "Code‚gain"})
            IRow = fgITree.Rows.Count - 1
            fgITree(IRow, "Tree") = "صافي الخسارة"
            fgITree(IRow, "ValueDb") = Math.Abs(NetProfit)
            fgITree.Rows(IRow).StyleNew.ForeColor = Color.DarkRed
        End If
        If NetProfit <> 0 Then
            fgITree.Rows(IRow).IsNode = True
            fgITree.Rows(IRow).Node.Level = 0
            fgITree.Rows(IRow).Visible = True
        End If
        ' The roll-up runs after the extra rows are placed; their ID of 0 keeps them out of every
        ' sum.
        CalcITreeTotalsGain()
        ICollapse(True)
    End Sub
    ''' <summary>
    ''' Rolls ValueDb and ValueCr up the tree from depth 9 to depth 0, then nets each row to a
    ''' single side, then moves the captions into a second fixed row. Within one depth, rows are
    ''' scanned bottom-up and their values accumulate until the row above is one level shallower;
    ''' that row is taken as the parent and receives the sum. Deeper rows are passed over during the
    ''' scan, so siblings separated by a child's rows still add to the same parent.
    ''' </summary>
    Private Sub CalcITreeTotalsGain()
        Dim RTot As Double
        Dim CurLevel As Integer = 9

        Do
            RTot = 0.0
            For I As Integer = fgITree.Rows.Count - 1 To 1 Step -1
                If fgITree.Rows(I).Node.Level = CurLevel And fgITree(I, "ID") <> 0 Then
                    ' Worked example: rows A (depth 0), B (depth 1, 10), B1 (depth 2, 4), C (depth
                    ' 1, 5). The depth 2 pass adds 4 to B, giving 14; the depth 1 pass takes C as
                    ' 5, passes over B1, adds B to reach 19, then finds A above and adds 19 to it.
                    RTot += Math.Round(Val(fgITree(I, "ValueDb")), 3)
                    ' The I > 1 test stops the scan from treating header row 0 as a parent.
                    If I > 1 Then
                        If fgITree.Rows(I - 1).Node.Level = CurLevel - 1 Then
                            fgITree(I - 1, "ValueDb") += Math.Round(RTot, 3)
                            RTot = 0.0
                        End If
                    End If
                End If
            Next
            RTot = 0.0
            For I As Integer = fgITree.Rows.Count - 1 To 1 Step -1
                If fgITree.Rows(I).Node.Level = CurLevel And fgITree(I, "ID") <> 0 Then
                    RTot += Math.Round(Val(fgITree(I, "ValueCr")), 3)
                    If I > 1 Then
                        If fgITree.Rows(I - 1).Node.Level = CurLevel - 1 Then
                            fgITree(I - 1, "ValueCr") += Math.Round(RTot, 3)
                            RTot = 0.0
                        End If
                    End If
                End If
            Next

            CurLevel -= 1
        Loop While CurLevel >= 0

        ' Only the excess stays: debit 80 and credit 30 become debit 50 and credit 0, and equal
        ' sides both become 0.
        For I As Integer = 1 To fgITree.Rows.Count - 1
            If fgITree(I, "ValueDb") > fgITree(I, "ValueCr") Then
                fgITree(I, "ValueDb") -= fgITree(I, "ValueCr")
                fgITree(I, "ValueCr") = 0
            Else
                fgITree(I, "ValueCr") -= fgITree(I, "ValueDb")
                fgITree(I, "ValueDb") = 0
            End If
        Next

        ' Must run after the roll-up: it inserts a row at index 1, while the loops above assume
        ' data starts at row 1.
        FixHeader(fgITree)
    End Sub
    ''' <summary>
    ''' Same two-pass load as ShowGainData, over BalanceMainCodes: debit-group accounts are tagged
    ''' "as" with Debit-Credit and credit-group accounts "li" with Credit-Debit. FillBalanceT then
    ''' sends "li" rows to the left tree and "as" rows to the right.
    ''' </summary>
    Private Sub ShowBalanceData()
        lLHeader.Text = "الخصوم"
        lLTotal.BackColor = FormRed
        lLHeader.BackColor = FormRed

        lRHeader.Text = "الاصول"
        lRTotal.BackColor = FormGreen
        lRHeader.BackColor = FormGreen

        Dim DTA As IDataAccess = GetDataEngin(False, ConBehavior.None)
        Dim Rs As ResultSet
        Dim AccList As New List(Of AccInfo)
        Dim Sql As String
        Dim NetProfit As Double

        Try
            Sql = "SELECT AccMoveMaster.AccID, Sum((Debit-Credit)*CurRate) As AccBal, Sum(Debit*CurRate) As AccBalDb, Sum(Credit*CurRate) As AccBalCr " &
                  "    FROM AccMoveMaster " &
                  "         Left Join Accounts ON AccMoveMaster.AccID=Accounts.ID " &
                  "         Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID " &
                  "         Left Join AccMoveBatch ON AccMoveInfo.BatchID=AccMoveBatch.ID " &
                  "         Left Join CostCenter As CostCenter1 ON AccMoveMaster.Cc1=CostCenter1.ID " &
                  "         Left Join CostCenter As CostCenter2 ON AccMoveMaster.Cc2=CostCenter2.ID " &
                   String.Format("    Where Accounts.Code1 In({0}) And Accounts.Code1 In({1}) {2} Group By AccMoveMaster.AccID ", BalanceMainCodes, DebitMainCodes, ShowFilter)
            ' As in the gain report, every account of the group is listed whether or not any move
            ' matched the filter.
            Sql = "Select ID As AccID, Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10, [Name] As AccName, IsNull(Q.AccBal,0) As AccBal, IsNull(Q.AccBalDb,0) As AccBalDb, IsNull(Q.AccBalCr,0) As AccBalCr " &
                  "    From Accounts " &
                   String.Format("         Left Join ({0}) As Q ON Accounts.ID=Q.AccID ", Sql) &
                   String.Format("    Where Code1 In({0}) And Code1 In({1}) ", BalanceMainCodes, DebitMainCodes) &
                  "    Order By Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10 "
            Rs = DTA.GetData(Sql, True)
            For I As Integer = 0 To Rs.Count - 1
                AccList.Add(New AccInfo("as", Rs.ValueInt32("AccID", I), Rs.ValueString("AccName", I, ""), Rs.ValueDouble("AccBal", I), Rs.ValueDouble("AccBalDb", I), Rs.ValueDouble("AccBalCr", I), Rs.ValueInt32("Code1", I), Rs.ValueInt32("Code2", I), Rs.ValueInt32("Code3", I), Rs.ValueInt32("Code4", I), Rs.ValueInt32("Code5", I), Rs.ValueInt32("Code6", I), Rs.ValueInt32("Code7", I), Rs.ValueInt32("Code8", I), Rs.ValueInt32("Code9", I), Rs.ValueInt32("Code10", I)))
            Next
            Sql = "SELECT AccMoveMaster.AccID, Sum((Credit-Debit)*CurRate) As AccBal, Sum(Debit*CurRate) As AccBalDb, Sum(Credit*CurRate) As AccBalCr " &
                  "    FROM AccMoveMaster " &
                  "         Left Join Accounts ON AccMoveMaster.AccID=Accounts.ID " &
                  "         Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID " &
                  "         Left Join AccMoveBatch ON AccMoveInfo.BatchID=AccMoveBatch.ID " &
                  "         Left Join CostCenter As CostCenter1 ON AccMoveMaster.Cc1=CostCenter1.ID " &
                  "         Left Join CostCenter As CostCenter2 ON AccMoveMaster.Cc2=CostCenter2.ID " &
                   String.Format("    Where Accounts.Code1 In({0}) And Accounts.Code1 In({1}) {2} Group By AccMoveMaster.AccID", BalanceMainCodes, CreditMainCodes, ShowFilter)
            Sql = "Select ID As AccID, Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10, [Name] As AccName, IsNull(Q.AccBal,0) As AccBal, IsNull(Q.AccBalDb,0) As AccBalDb, IsNull(Q.AccBalCr,0) As AccBalCr " &
                  "    From Accounts " &
                   String.Format("         Left Join ({0}) As Q ON Accounts.ID=Q.AccID ", Sql) &
                   String.Format("    Where Code1 In({0}) And Code1 In({1}) ", BalanceMainCodes, CreditMainCodes) &
                  "    Order By Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10 "
            Rs = DTA.GetData(Sql, True)
            For I As Integer = 0 To Rs.Count - 1
                AccList.Add(New AccInfo("li", Rs.ValueInt32("AccID", I), Rs.ValueString("AccName", I, ""), Rs.ValueDouble("AccBal", I), Rs.ValueDouble("AccBalDb", I), Rs.ValueDouble("AccBalCr", I), Rs.ValueInt32("Code1", I), Rs.ValueInt32("Code2", I), Rs.ValueInt32("Code3", I), Rs.ValueInt32("Code4", I), Rs.ValueInt32("Code5", I), Rs.ValueInt32("Code6", I), Rs.ValueInt32("Code7", I), Rs.ValueInt32("Code8", I), Rs.ValueInt32("Code9", I), Rs.ValueInt32("Code10", I)))
            Next
            DTA.Close()
            ' The same ProfitValue call as the gain report, with the same filter, so both reports
            ' show the same net figure for one filter.
            NetProfit = ProfitValue()
            FillBalanceT(AccList, NetProfit)
            FillBalanceI(AccList, NetProfit)
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Left tree gets "li" accounts and right tree "as" accounts, with totals summed before the
    ''' roll-up as in FillGainT. Unlike FillGainT no balancing row is added to the side trees; the
    ''' result appears only in the net labels.
    ''' </summary>
    Private Sub FillBalanceT(ByVal AccList As List(Of AccInfo), ByVal Profit As Double)
        Dim AsVal As Double = 0.0
        Dim LiVal As Double = 0.0

        fgLTree.Rows.Count = 1
        fgLTree.BeginUpdate()
        For I As Integer = 0 To AccList.Count - 1
            If AccList(I).AccType = "li" Then
                fgAddItem(fgLTree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName, "Value‚" & AccList(I).Bal})
                fgLTree.Rows(fgLTree.Rows.Count - 1).IsNode = True
                fgLTree.Rows(fgLTree.Rows.Count - 1).Node.Level = AccList(I).Level - 1
                LiVal += AccList(I).Bal
            End If
        Next
        fgLTree.EndUpdate()
        LiVal = Math.Round(LiVal, 2)
        lLTotal.Tag = LiVal
        lLTotal.Text = FormatNumber(LiVal, 2, , , TriState.True)
        CalcTreeTotals(fgLTree)
        FormatTree(fgLTree)
        LCollapse(True)

        fgRTree.Rows.Count = 1
        fgRTree.BeginUpdate()
        For I As Integer = 0 To AccList.Count - 1
            If AccList(I).AccType = "as" Then
                fgAddItem(fgRTree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName, "Value‚" & AccList(I).Bal})
                fgRTree.Rows(fgRTree.Rows.Count - 1).IsNode = True
                fgRTree.Rows(fgRTree.Rows.Count - 1).Node.Level = AccList(I).Level - 1
                AsVal += AccList(I).Bal
            End If
        Next
        fgRTree.EndUpdate()
        AsVal = Math.Round(AsVal, 2)
        lRTotal.Tag = AsVal
        lRTotal.Text = FormatNumber(AsVal, 2, , , TriState.True)
        CalcTreeTotals(fgRTree)
        FormatTree(fgRTree)
        RCollapse(True)

        ' A zero Profit takes the Else branch, so the right-hand loss label is shown with 0.00; a
        ' profit shows on the left instead, and the left total text becomes the asset total.
        If Profit > 0 Then
            lLNet.Visible = True
            lRNet.Visible = False
            lLNet.Text = $"صافي الربح : {FormatNumber(Profit, 2, , , TriState.True)}"
            lLTotal.Text = FormatNumber(AsVal, 2, , , TriState.True)
            lLNet.ForeColor = Color.Green
        Else
            lRNet.Visible = True
            lLNet.Visible = False
            lRNet.Text = $"صافي الخسارة : {FormatNumber(Math.Abs(Profit), 2, , , TriState.True)}"
            lRTotal.Text = FormatNumber(LiVal, 2, , , TriState.True)
            lRNet.ForeColor = Color.DarkRed
        End If
    End Sub
    ''' <summary>
    ''' Builds the combined tree like FillGainI: "li" rows have their columns swapped and "as" rows
    ''' keep theirs. One net row is then added, a profit at the end in ValueDb, otherwise in front
    ''' of the first "li" row in ValueCr; since one branch always runs, IRow always names a new row
    ''' when its depth is set to 0.
    ''' </summary>
    Private Sub FillBalanceI(ByVal AccList As List(Of AccInfo), ByVal Profit As Double)
        Dim FirstLiRow As Int32

        fgITree.Rows.Count = 1
        fgITree.BeginUpdate()
        Dim IRow As Int32
        For I As Integer = 0 To AccList.Count - 1
            fgAddItem(fgITree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName})
            IRow = fgITree.Rows.Count - 1
            If AccList(I).AccType = "li" Then
                If FirstLiRow = 0 Then FirstLiRow = IRow
                If AccList(I).BalDb > AccList(I).BalCr Then
                    fgITree(IRow, "ValueCr") = AccList(I).BalDb - AccList(I).BalCr
                Else
                    fgITree(IRow, "ValueDb") = AccList(I).BalCr - AccList(I).BalDb
                End If
            ElseIf AccList(I).BalDb > AccList(I).BalCr Then
                fgITree(IRow, "ValueDb") = AccList(I).BalDb - AccList(I).BalCr
            Else
                fgITree(IRow, "ValueCr") = AccList(I).BalCr - AccList(I).BalDb
            End If
            fgITree.Rows(IRow).IsNode = True
            fgITree.Rows(IRow).Node.Level = AccList(I).Level - 1
        Next
        fgITree.EndUpdate()

        If Profit > 0 Then
            fgAddItem(fgITree, {"ID‚0", "Code‚gain"})
            IRow = fgITree.Rows.Count - 1
            fgITree(IRow, "Tree") = "صافي الربح"
            fgITree(IRow, "ValueDb") = Profit
            fgITree.Rows(IRow).StyleNew.ForeColor = Color.Green
        Else
            IRow = FirstLiRow
            fgITree.AddItem("", IRow)
            fgITree(IRow, "ID") = "0"
            fgITree(IRow, "Code") = "gain"
            fgITree(IRow, "Tree") = "صافي الخسارة"
            fgITree(IRow, "ValueCr") = Profit
            fgITree.Rows(IRow).StyleNew.ForeColor = Color.DarkRed
        End If
        fgITree.Rows(IRow).IsNode = True
        fgITree.Rows(IRow).Node.Level = 0
        fgITree.Rows(IRow).Visible = True

        CalcITreeTotalsBalance()
        ICollapse(True)
    End Sub
    ''' <summary>
    ''' Same roll-up, netting and header step as CalcITreeTotalsGain, applied to the balance
    ''' report's combined tree; the two are separate copies, so a change to one does not reach the
    ''' other.
    ''' </summary>
    Private Sub CalcITreeTotalsBalance()
        Dim RTot As Double
        Dim CurLevel As Integer = 9

        Do
            RTot = 0.0
            For I As Integer = fgITree.Rows.Count - 1 To 1 Step -1
                ' Rows with ID 0, such as the net row, are left out of the sums.
                If fgITree.Rows(I).Node.Level = CurLevel And fgITree(I, "ID") <> 0 Then
                    RTot += Math.Round(Val(fgITree(I, "ValueDb")), 3)
                    If I > 1 Then
                        If fgITree.Rows(I - 1).Node.Level = CurLevel - 1 Then
                            fgITree(I - 1, "ValueDb") += Math.Round(RTot, 3)
                            RTot = 0.0
                        End If
                    End If
                End If
            Next
            RTot = 0.0
            For I As Integer = fgITree.Rows.Count - 1 To 1 Step -1
                If fgITree.Rows(I).Node.Level = CurLevel And fgITree(I, "ID") <> 0 Then
                    RTot += Math.Round(Val(fgITree(I, "ValueCr")), 3)
                    If I > 1 Then
                        If fgITree.Rows(I - 1).Node.Level = CurLevel - 1 Then
                            fgITree(I - 1, "ValueCr") += Math.Round(RTot, 3)
                            RTot = 0.0
                        End If
                    End If
                End If
            Next

            CurLevel -= 1
        Loop While CurLevel >= 0

        ' Netting example: ValueDb 120 and ValueCr 300 become ValueDb 0 and ValueCr 180.
        For I As Integer = 1 To fgITree.Rows.Count - 1
            If fgITree(I, "ValueDb") > fgITree(I, "ValueCr") Then
                fgITree(I, "ValueDb") -= fgITree(I, "ValueCr")
                fgITree(I, "ValueCr") = 0
            Else
                fgITree(I, "ValueCr") -= fgITree(I, "ValueDb")
                fgITree(I, "ValueDb") = 0
            End If
        Next

        FixHeader(fgITree)
    End Sub
    ''' <summary>
    ''' Loads every account of DebitMainCodes with Debit-Credit and every account of CreditMainCodes
    ''' with Credit-Debit, with no gain or balance restriction. The debit group is tagged "cr" and
    ''' the credit group "db"; FillTrialBalanceT sends "db" rows to the left tree and "cr" rows to
    ''' the right, under the headers set here. No net profit is computed, so both net labels are
    ''' hidden.
    ''' </summary>
    Private Sub ShowTrialBalanceData()

        lRHeader.Text = "مدين"
        lRTotal.BackColor = FormGreen
        lRHeader.BackColor = FormGreen
        lLNet.Visible = False

        lLHeader.Text = "دائن"
        lLTotal.BackColor = FormRed
        lLHeader.BackColor = FormRed
        lRNet.Visible = False

        ' Only this report fills BalDb and BalCr, so only it shows them.
        fgITree.Cols("BalDb").Visible = True
        fgITree.Cols("BalCr").Visible = True

        Dim DTA As IDataAccess = GetDataEngin(False, ConBehavior.None)
        Dim Rs As ResultSet
        Dim AccList As New List(Of AccInfo)
        Dim Sql As String

        Try
            Sql = "SELECT AccMoveMaster.AccID, Sum((Debit-Credit)*CurRate) As AccBal, Sum(Debit*CurRate) As AccBalDb, Sum(Credit*CurRate) As AccBalCr " &
                  "    FROM AccMoveMaster " &
                  "         Left Join Accounts ON AccMoveMaster.AccID=Accounts.ID " &
                  "         Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID " &
                  "         Left Join AccMoveBatch ON AccMoveInfo.BatchID=AccMoveBatch.ID " &
                  "         Left Join CostCenter As CostCenter1 ON AccMoveMaster.Cc1=CostCenter1.ID " &
                  "         Left Join CostCenter As CostCenter2 ON AccMoveMaster.Cc2=CostCenter2.ID " &
                   String.Format("    Where Accounts.Code1 In({0}) {1} Group By AccMoveMaster.AccID", DebitMainCodes, ShowFilter)
            Sql = "Select ID As AccID, Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10, [Name] As AccName, IsNull(Q.AccBal,0) As AccBal, IsNull(Q.AccBalDb,0) As AccBalDb, IsNull(Q.AccBalCr,0) As AccBalCr " &
                  "    From Accounts " &
                   String.Format("         Left Join ({0}) As Q ON Accounts.ID=Q.AccID ", Sql) &
                   String.Format("    Where Code1 In({0}) ", DebitMainCodes) &
                  "    Order By Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10 "
            Rs = DTA.GetData(Sql, True)
            For I As Integer = 0 To Rs.Count - 1
                AccList.Add(New AccInfo("cr", Rs.ValueInt32("AccID", I), Rs.ValueString("AccName", I, ""), Rs.ValueDouble("AccBal", I), Rs.ValueDouble("AccBalDb", I), Rs.ValueDouble("AccBalCr", I), Rs.ValueInt32("Code1", I), Rs.ValueInt32("Code2", I), Rs.ValueInt32("Code3", I), Rs.ValueInt32("Code4", I), Rs.ValueInt32("Code5", I), Rs.ValueInt32("Code6", I), Rs.ValueInt32("Code7", I), Rs.ValueInt32("Code8", I), Rs.ValueInt32("Code9", I), Rs.ValueInt32("Code10", I)))
            Next
            Sql = "SELECT AccMoveMaster.AccID, Sum((Credit-Debit)*CurRate) As AccBal, Sum(Debit*CurRate) As AccBalDb, Sum(Credit*CurRate) As AccBalCr " &
                  "    FROM AccMoveMaster " &
                  "         Left Join Accounts ON AccMoveMaster.AccID=Accounts.ID " &
                  "         Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID " &
                  "         Left Join AccMoveBatch ON AccMoveInfo.BatchID=AccMoveBatch.ID " &
                  "         Left Join CostCenter As CostCenter1 ON AccMoveMaster.Cc1=CostCenter1.ID " &
                  "         Left Join CostCenter As CostCenter2 ON AccMoveMaster.Cc2=CostCenter2.ID " &
                   String.Format("    Where Accounts.Code1 In({0}) {1} Group By AccMoveMaster.AccID", CreditMainCodes, ShowFilter)
            Sql = "Select ID As AccID, Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10, [Name] As AccName, IsNull(Q.AccBal,0) As AccBal, IsNull(Q.AccBalDb,0) As AccBalDb, IsNull(Q.AccBalCr,0) As AccBalCr " &
                  "    From Accounts " &
                   String.Format("         Left Join ({0}) As Q ON Accounts.ID=Q.AccID ", Sql) &
                   String.Format("    Where Code1 In({0}) ", CreditMainCodes) &
                  "    Order By Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10 "
            Rs = DTA.GetData(Sql, True)
            For I As Integer = 0 To Rs.Count - 1
                AccList.Add(New AccInfo("db", Rs.ValueInt32("AccID", I), Rs.ValueString("AccName", I, ""), Rs.ValueDouble("AccBal", I), Rs.ValueDouble("AccBalDb", I), Rs.ValueDouble("AccBalCr", I), Rs.ValueInt32("Code1", I), Rs.ValueInt32("Code2", I), Rs.ValueInt32("Code3", I), Rs.ValueInt32("Code4", I), Rs.ValueInt32("Code5", I), Rs.ValueInt32("Code6", I), Rs.ValueInt32("Code7", I), Rs.ValueInt32("Code8", I), Rs.ValueInt32("Code9", I), Rs.ValueInt32("Code10", I)))
            Next
            DTA.Close()
            FillTrialBalanceT(AccList)
            FillTrialBalanceI(AccList)

        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Fills the two side trees from one list: "db" rows on the left with their total in lLTotal,
    ''' "cr" rows on the right with theirs in lRTotal, each summed before CalcTreeTotals. There is
    ''' no balancing row and no net label here.
    ''' </summary>
    Private Sub FillTrialBalanceT(ByVal AccList As List(Of AccInfo))
        Dim AsVal As Double = 0.0
        Dim LiVal As Double = 0.0

        fgLTree.Rows.Count = 1
        fgLTree.BeginUpdate()
        For I As Integer = 0 To AccList.Count - 1
            If AccList(I).AccType = "db" Then
                fgAddItem(fgLTree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName, "Value‚" & AccList(I).Bal})
                fgLTree.Rows(fgLTree.Rows.Count - 1).IsNode = True
                fgLTree.Rows(fgLTree.Rows.Count - 1).Node.Level = AccList(I).Level - 1
                AsVal += AccList(I).Bal
            End If
        Next
        fgLTree.EndUpdate()
        AsVal = Math.Round(AsVal, 2)
        lLTotal.Tag = AsVal
        lLTotal.Text = FormatNumber(AsVal, 2, , , TriState.True)
        CalcTreeTotals(fgLTree)
        FormatTree(fgLTree)
        LCollapse(True)

        fgRTree.Rows.Count = 1
        fgRTree.BeginUpdate()
        For I As Integer = 0 To AccList.Count - 1
            If AccList(I).AccType = "cr" Then
                fgAddItem(fgRTree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName, "Value‚" & AccList(I).Bal})
                fgRTree.Rows(fgRTree.Rows.Count - 1).IsNode = True
                fgRTree.Rows(fgRTree.Rows.Count - 1).Node.Level = AccList(I).Level - 1
                LiVal += AccList(I).Bal
            End If
        Next
        fgRTree.EndUpdate()
        LiVal = Math.Round(LiVal, 2)
        lRTotal.Tag = LiVal
        lRTotal.Text = FormatNumber(LiVal, 2, , , TriState.True)
        CalcTreeTotals(fgRTree)
        FormatTree(fgRTree)
        RCollapse(True)
    End Sub
    ''' <summary>
    ''' Sorts the caller's list in place by Code1 to Code10 so the two groups interleave in one
    ''' chart order, which the roll-up needs in order to find parents. FillTrialBalanceT has already
    ''' used the list and filters by tag, so the reorder does not affect it. Each row receives gross
    ''' debit and credit sums rather than a net figure; netting into BalDb and BalCr happens in the
    ''' roll-up.
    ''' </summary>
    Private Sub FillTrialBalanceI(ByVal AccList As List(Of AccInfo))

        ' Sort by code
        AccList.Sort(Function(x, y) If(x.Code1 <> y.Code1, x.Code1.CompareTo(y.Code1), If(x.Code2 <> y.Code2, x.Code2.CompareTo(y.Code2), If(x.Code3 <> y.Code3, x.Code3.CompareTo(y.Code3), If(x.Code4 <> y.Code4, x.Code4.CompareTo(y.Code4), If(x.Code5 <> y.Code5, x.Code5.CompareTo(y.Code5), If(x.Code6 <> y.Code6, x.Code6.CompareTo(y.Code6), If(x.Code7 <> y.Code7, x.Code7.CompareTo(y.Code7), If(x.Code8 <> y.Code8, x.Code8.CompareTo(y.Code8), If(x.Code9 <> y.Code9, x.Code9.CompareTo(y.Code9), x.Code10.CompareTo(y.Code10)))))))))))

        fgITree.Rows.Count = 1
        fgITree.BeginUpdate()
        Dim IRow As Int32
        For I As Integer = 0 To AccList.Count - 1
            fgAddItem(fgITree, {"ID‚" & AccList(I).AccID, "Code‚" & AccList(I).BarCode, "Tree‚" & AccList(I).AccName})
            IRow = fgITree.Rows.Count - 1
            ' Gross amounts: an account with 500 debit and 200 credit shows 500 and 200 here, and
            ' 300 in BalDb after CalcITreeTotalsTrialBalance.
            fgITree(IRow, "ValueDb") = AccList(I).BalDb
            fgITree(IRow, "ValueCr") = AccList(I).BalCr
            fgITree.Rows(IRow).IsNode = True
            fgITree.Rows(IRow).Node.Level = AccList(I).Level - 1
            ' Rows are coloured by Code1 alone: 1 or 2 green, 3 or 4 dark red, any other value
            ' dark blue.
            If AccList(I).Code1 = 1 Or AccList(I).Code1 = 2 Then
                fgITree.Rows(IRow).StyleNew.ForeColor = Color.Green
            ElseIf AccList(I).Code1 = 3 Or AccList(I).Code1 = 4 Then
                fgITree.Rows(IRow).StyleNew.ForeColor = Color.DarkRed
            Else
                fgITree.Rows(IRow).StyleNew.ForeColor = Color.DarkBlue
            End If
        Next
        fgITree.EndUpdate()
        ' Totals are computed before FixHeader adds its row at index 1, because the roll-up
        ' assumes data starts at row 1; the collapse state is applied in between and starts from
        ' the first non-fixed row.
        CalcITreeTotalsTrialBalance()
        ICollapse(True)

        FixHeader(fgITree)
    End Sub
    ''' <summary>
    ''' Rolls gross ValueDb and ValueCr up the tree as the other combined-tree roll-ups do, then
    ''' writes each row's net into BalDb or BalCr without changing the gross columns, and appends a
    ''' totals row. The totals add only depth-0 rows, because after the roll-up each top row already
    ''' contains everything beneath it; adding deeper rows would count them twice.
    ''' </summary>
    Private Sub CalcITreeTotalsTrialBalance()
        Dim RTot As Double
        Dim BalDbT, BalCrT As Double
        Dim BalDb, BalCr As Double
        Dim IRow As Int32
        Dim CurLevel As Integer = 9

        Do
            RTot = 0.0
            For I As Integer = fgITree.Rows.Count - 1 To 1 Step -1
                If fgITree.Rows(I).Node.Level = CurLevel And fgITree(I, "ID") <> 0 Then
                    RTot += Math.Round(Val(fgITree(I, "ValueDb")), 3)
                    If I > 1 Then
                        If fgITree.Rows(I - 1).Node.Level = CurLevel - 1 Then
                            fgITree(I - 1, "ValueDb") += Math.Round(RTot, 3)
                            RTot = 0.0
                        End If
                    End If
                End If
            Next
            RTot = 0.0
            For I As Integer = fgITree.Rows.Count - 1 To 1 Step -1
                If fgITree.Rows(I).Node.Level = CurLevel And fgITree(I, "ID") <> 0 Then
                    RTot += Math.Round(Val(fgITree(I, "ValueCr")), 3)
                    If I > 1 Then
                        If fgITree.Rows(I - 1).Node.Level = CurLevel - 1 Then
                            fgITree(I - 1, "ValueCr") += Math.Round(RTot, 3)
                            RTot = 0.0
                        End If
                    End If
                End If
            Next

            CurLevel -= 1
        Loop While CurLevel >= 0

        For I As Integer = 1 To fgITree.Rows.Count - 1
            If fgITree(I, "ValueDb") > fgITree(I, "ValueCr") Then
                fgITree(I, "BalDb") = fgITree(I, "ValueDb") - fgITree(I, "ValueCr")
                fgITree(I, "BalCr") = 0
            Else
                fgITree(I, "BalCr") = fgITree(I, "ValueCr") - fgITree(I, "ValueDb")
                fgITree(I, "BalDb") = 0
            End If
            ' Example: top rows with debit 900/credit 400 and debit 100/credit 600 give totals of
            ' 1000 and 1000, with BalDb 500 and BalCr 500.
            If fgITree.Rows(I).Node.Level = 0 Then
                BalDbT += Val(fgITree(I, "ValueDb"))
                BalCrT += Val(fgITree(I, "ValueCr"))
                BalDb += Val(fgITree(I, "BalDb"))
                BalCr += Val(fgITree(I, "BalCr"))
            End If
        Next
        ' The totals row is appended after the loop, so it is not counted in its own sums.
        fgITree.AddItem("")
        IRow = fgITree.Rows.Count - 1
        fgITree(IRow, "Tree") = "اجماليات"
        fgITree(IRow, "ValueDb") = BalDbT
        fgITree(IRow, "ValueCr") = BalCrT
        fgITree(IRow, "BalDb") = BalDb
        fgITree(IRow, "BalCr") = BalCr
        fgITree.Rows(IRow).StyleNew.ForeColor = Color.White
        fgITree.Rows(IRow).StyleNew.BackColor = Color.Black
        fgITree.Rows(IRow).StyleNew.Font = New Font(fgITree.Font.Name, 13)
        fgITree.Rows(IRow).IsNode = True
        fgITree.Rows(IRow).Node.Level = 0
        fgITree.Rows(IRow).Visible = True
    End Sub
    ''' <summary>
    ''' Inserts a copy of the header captions at row 1, makes two rows fixed and hides row 0, so the
    ''' visible header is row 1 while row 0 keeps its captions. Callers run it only after totals are
    ''' computed, because it shifts every data row down by one.
    ''' </summary>
    Private Sub FixHeader(ByVal fg As C1.Win.C1FlexGrid.C1FlexGrid)
        fg.AddItem("", 1)
        fg.Rows.Fixed = 2
        For I As Integer = 0 To fg.Cols.Count - 1
            fg(1, I) = fg(0, I)
        Next
        fg.Rows(0).Visible = False
    End Sub
    ''' <summary>
    ''' Single-column form of the roll-up, used by the side trees: from depth 9 to 0, each depth's
    ''' Value cells are summed bottom-up until a row one level shallower is found above, and that
    ''' row receives the sum, rounded to 3 places. Rows deeper than depth 9 are never rolled, and
    ''' rows with ID 0 are left out.
    ''' </summary>
    Private Sub CalcTreeTotals(ByVal fg As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim RTot As Double
        Dim CurLevel As Integer = 9

        Do
            RTot = 0.0
            For I As Integer = fg.Rows.Count - 1 To 1 Step -1
                ' Val reads the cell as a number, so an empty cell counts as 0.
                If fg.Rows(I).Node.Level = CurLevel And fg(I, "ID") <> 0 Then
                    RTot += Math.Round(Val(fg(I, "Value")), 3)
                    If I > 1 Then
                        If fg.Rows(I - 1).Node.Level = CurLevel - 1 Then
                            fg(I - 1, "Value") += Math.Round(RTot, 3)
                            RTot = 0.0
                        End If
                    End If
                End If
            Next
            CurLevel -= 1
        Loop While CurLevel >= 0
    End Sub
    ''' <summary>
    ''' Colours rows with a negative Value red in the side grids and shrinks fonts by depth: depth 2
    ''' bold and 2 points smaller, depth 3 and deeper 2 points smaller, depths 0 and 1 unchanged. It
    ''' runs before any balancing row is appended, so that row keeps the colour set for it.
    ''' </summary>
    Private Sub FormatTree(ByVal fg As C1.Win.C1FlexGrid.C1FlexGrid)
        For Row As Int32 = 1 To fg.Rows.Count - 1
            If fg.Name = fgRTree.Name Or fg.Name = fgLTree.Name Then
                If Val(fg(Row, "Value")) < 0.0 Then fg.Rows(Row).StyleNew.ForeColor = Color.Red
            End If
            If fg.Rows(Row).Node.Level = 2 Then
                fg.Rows(Row).StyleNew.Font = New Font(fg.Font.Name, fg.Font.Size - 2, FontStyle.Bold)
            ElseIf fg.Rows(Row).Node.Level = 3 Then
                fg.Rows(Row).StyleNew.Font = New Font(fg.Font.Name, fg.Font.Size - 2)
            ElseIf fg.Rows(Row).Node.Level > 3 Then
                fg.Rows(Row).StyleNew.Font = New Font(fg.Font.Name, fg.Font.Size - 2)
            End If
        Next
    End Sub
#Region "Collapse"
    Private Sub cmdLCollapse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdLCollapse.Click
        LCollapse(False)
    End Sub
    ''' <summary>
    ''' Cycles the left tree's expansion depth through 0, 1, 2, 3, 4 and back to 0 on each press. At
    ''' a depth c below 4, every node at level c or deeper is collapsed and shallower levels stay
    ''' open: 0 shows only top nodes, 2 shows levels 0 to 2, and 4 expands everything. The Static
    ''' counter belongs to this form instance and survives refills, which pass True to reapply it
    ''' unchanged.
    ''' </summary>
    Private Sub LCollapse(Optional ByVal UseLastCollapse As Boolean = False)
        Static Collapse As Byte = 0

        If Not UseLastCollapse Then
            Collapse += 1
            If Collapse > 4 Then Collapse = 0
        End If
        For Row As Int32 = fgLTree.Rows.Fixed To fgLTree.Rows.Count - 1
            fgLTree.Rows(Row).Node.Collapsed = IIf(Collapse = 4, False, fgLTree.Rows(Row).Node.Level >= Collapse)
        Next
    End Sub
    Private Sub cmdRCollapse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRCollapse.Click
        RCollapse(False)
    End Sub
    ''' <summary>
    ''' Same cycle for the right tree with its own counter, so the two sides can show different
    ''' depths.
    ''' </summary>
    Private Sub RCollapse(Optional ByVal UseLastCollapse As Boolean = False)
        Static Collapse As Byte = 0

        If Not UseLastCollapse Then
            Collapse += 1
            If Collapse > 4 Then Collapse = 0
        End If
        For Row As Int32 = fgRTree.Rows.Fixed To fgRTree.Rows.Count - 1
            fgRTree.Rows(Row).Node.Collapsed = IIf(Collapse = 4, False, fgRTree.Rows(Row).Node.Level >= Collapse)
        Next
    End Sub
    Private Sub cmdICollapse_Click(ByVal sender As Object, ByVal e As EventArgs)
        ICollapse(False)
    End Sub
    ''' <summary>
    ''' Same cycle for the combined tree; it starts from Rows.Fixed, so once FixHeader has run both
    ''' header rows are skipped.
    ''' </summary>
    Private Sub ICollapse(Optional ByVal UseLastCollapse As Boolean = False)
        Static Collapse As Byte = 0

        If Not UseLastCollapse Then
            Collapse += 1
            If Collapse > 4 Then Collapse = 0
        End If
        For Row As Int32 = fgITree.Rows.Fixed To fgITree.Rows.Count - 1
            fgITree.Rows(Row).Node.Collapsed = IIf(Collapse = 4, False, fgITree.Rows(Row).Node.Level >= Collapse)
        Next
    End Sub
#End Region
#Region "Filter"

    ''' <summary>
    ''' Only show_zeros acts at once, by hiding or showing zero rows in the side trees; date and
    ''' cost-centre changes take effect when cmdShow rebuilds the report.
    ''' </summary>
    Private Sub igFilter_AfterEdit(ByRef RowKey As String, ByRef RowValue As String) Handles igFilter.AfterEdit
        If RowKey = "show_zeros" Then
            UpdateZeroState(fgLTree)
            UpdateZeroState(fgRTree)
        End If
    End Sub
    ''' <summary>
    ''' Sets visibility only on rows whose Value reads as 0 and leaves the other rows as they are,
    ''' so switching show_zeros off and on again brings the zero rows back. The filter value is
    ''' converted to Boolean by the assignment.
    ''' </summary>
    Private Sub UpdateZeroState(ByVal fg As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim ShowZeros As Boolean = igFilter.GetRowValue("show_zeros")

        For I As Int32 = fg.Rows.Fixed To fg.Rows.Count - 1
            If Val(fg(I, "Value")) = 0 Then
                fg.Rows(I).Visible = ShowZeros
            End If
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the whole report with the current filter; each fill method first resets its grids
    ''' to the header row.
    ''' </summary>
    Private Sub cmdShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdShow.Click
        ShowData()
    End Sub
#End Region
#Region "Navigation"
    Private Sub fgLTree_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles fgLTree.DoubleClick
        ' Row 0 and rows whose ID reads as 0, such as the balancing row, are ignored; AndAlso
        ' tests Val's result as nonzero.
        If fgLTree.Row > 0 AndAlso Val(fgLTree(fgLTree.Row, "ID")) Then
            OpenAccMoves(Val(fgLTree(fgLTree.Row, "ID")))
        End If
    End Sub
    Private Sub fgRTree_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles fgRTree.DoubleClick
        If fgRTree.Row > 0 AndAlso Val(fgRTree(fgRTree.Row, "ID")) Then
            OpenAccMoves(Val(fgRTree(fgRTree.Row, "ID")))
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Advances the combined tree's expansion depth.
    ''' </summary>
    Private Sub C1Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles C1Button1.Click
        ICollapse(False)
    End Sub
    ''' <summary>
    ''' Each export button passes one of the three grids to ExportGridToExcel.
    ''' </summary>
    Private Sub cmdExportRfg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExportRfg.Click
        ExportGridToExcel(fgRTree)
    End Sub
    Private Sub cmdExportIfg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExportIfg.Click
        ExportGridToExcel(fgITree)
    End Sub
    Private Sub cmdExportLfg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExportLfg.Click
        ExportGridToExcel(fgLTree)
    End Sub
    Private Sub cmdPrintRfg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrintRfg.Click
        ' Prints the right tree fitted to page width with preview, page setup and print dialogs;
        ' the page header carries the form title, the side heading and the current time, and {0}
        ' and {1} in the footer are filled in by PrintGrid.
        fgRTree.PrintGrid("AccGrid", C1.Win.C1FlexGrid.PrintGridFlags.FitToPageWidth Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPageSetupDialog Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog Or CType(64, C1.Win.C1FlexGrid.PrintGridFlags),
                            $"{Text} - {lRHeader.Text} " & vbTab & vbTab & String.Format(Date.Now.ToString(), "d"), vbTab & vbTab & "Page {0} of {1}")
    End Sub
    Private Sub cmdPrintLfg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrintLfg.Click
        ' Same print setup for the left tree, headed with the left side heading.
        fgLTree.PrintGrid("AccGrid", C1.Win.C1FlexGrid.PrintGridFlags.FitToPageWidth Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPageSetupDialog Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog Or CType(64, C1.Win.C1FlexGrid.PrintGridFlags),
                            $"{Text} - {lLHeader.Text} " & vbTab & vbTab & String.Format(Date.Now.ToString(), "d"), vbTab & vbTab & "Page {0} of {1}")
    End Sub
    Private Sub cmdPrintIfg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPrintIfg.Click
        ' Same print setup for the combined tree, whose header has no side heading.
        fgITree.PrintGrid("AccGrid", C1.Win.C1FlexGrid.PrintGridFlags.FitToPageWidth Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPreviewDialog Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPageSetupDialog Or C1.Win.C1FlexGrid.PrintGridFlags.ShowPrintDialog Or CType(64, C1.Win.C1FlexGrid.PrintGridFlags),
                            $"{Text} " & vbTab & vbTab & String.Format(Date.Now.ToString(), "d"), vbTab & vbTab & "Page {0} of {1}")
    End Sub
    ''' <summary>
    ''' One account row from the report queries: its tag, id, name, signed balance Bal and gross
    ''' debit and credit sums. BarCode joins the ten codes with commas and goes into the hidden Code
    ''' column; Level comes from RowLevel over the same ten codes and becomes the tree depth after
    ''' subtracting one.
    ''' </summary>
    Public Class AccInfo
        ''' <summary>
        ''' Set by the loader to "exp"/"rev", "as"/"li" or "cr"/"db", and read by the fill methods
        ''' to pick a grid side or column treatment.
        ''' </summary>
        Public AccType As String
        Public AccID As Int32
        Public AccName As String
        ''' <summary>
        ''' Signed as the query computed it, Debit-Credit or Credit-Debit depending on the account
        ''' group.
        ''' </summary>
        Public Bal As Double
        Public BalDb As Double
        Public BalCr As Double
        ''' <summary>
        ''' Used to order the trial balance list and, through Code1, to colour its rows.
        ''' </summary>
        Public Code1, Code2, Code3, Code4, Code5, Code6, Code7, Code8, Code9, Code10 As Int32
        Public BarCode As String
        Public Level As Int16
        Public Sub New(_AccType As String, _AccID As Int32, _AccName As String, _Bal As Double, _BalDb As Double, _BalCr As Double, _Code1 As Int32, _Code2 As Int32, _Code3 As Int32, _Code4 As Int32, _Code5 As Int32, _Code6 As Int32, _Code7 As Int32, _Code8 As Int32, _Code9 As Int32, _Code10 As Int32)
            AccType = _AccType
            AccID = _AccID
            AccName = _AccName
            Bal = _Bal
            BalDb = _BalDb
            BalCr = _BalCr
            Code1 = _Code1
            Code2 = _Code2
            Code3 = _Code3
            Code4 = _Code4
            Code5 = _Code5
            Code6 = _Code6
            Code7 = _Code7
            Code8 = _Code8
            Code9 = _Code9
            Code10 = _Code10
            BarCode = $"{_Code1},{_Code2},{_Code3},{_Code4},{_Code5},{_Code6},{_Code7},{_Code8},{_Code9},{_Code10}"
            Level = RowLevel({_Code1, _Code2, _Code3, _Code4, _Code5, _Code6, _Code7, _Code8, _Code9, _Code10})
        End Sub
    End Class

End Class

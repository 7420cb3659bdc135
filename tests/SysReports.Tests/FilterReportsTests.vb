Imports C1.Win.C1FlexGrid

' The filter screen, the F10 lookup and the grid report of each category, each
' reached as a user reaches it: a Reports row of the category, the reports list, Run; then the rules they rest on.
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
        Assert.True(G.StartEditing(R, G.Cols("input").Index))
        G.Editor.Text = Text
        KeyTo(G.Editor, Keys.Enter)
    End Sub

    ''' <summary>Picks Name from a list row's drop-down, as a user does.</summary>
    Private Shared Sub Pick(ByVal F As ReportFilter, ByVal Key As String, ByVal Name As String)
        Dim G = F.igMainFilter.fg
        Assert.True(G.StartEditing(RowOf(F, Key), G.Cols("input").Index))
        Dim Cb = CType(G.Editor, ComboBox)
        Cb.SelectedIndex = Cb.Items.Cast(Of String).ToList.FindIndex(Function(x) x.Trim = Name)
        KeyTo(G.Editor, Keys.Enter)
    End Sub

    ''' <summary>A key pressed on a filter row.</summary>
    Private Shared Sub Press(ByVal F As ReportFilter, ByVal Key As String, ByVal K As Keys)
        Dim G = F.igMainFilter.fg
        G.Select(RowOf(F, Key), G.Cols("input").Index)
        KeyTo(G, K)
    End Sub

    ''' <summary>A key as the window system hands it to the focused control (WM_KEYDOWN through WndProc, so a form's
    ''' KeyPreview applies).</summary>
    Private Shared Sub KeyTo(ByVal C As Control, ByVal K As Keys)
        Dim M = Message.Create(C.Handle, &H100, New IntPtr(CInt(K)), IntPtr.Zero)
        GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(C, {M})
    End Sub

    ''' <summary>What the row shows and what it holds.</summary>
    Private Shared Function Shown(ByVal F As ReportFilter, ByVal Key As String) As String
        Return F.igMainFilter.fg.GetDataDisplay(RowOf(F, Key), "input") & "=" & F.igMainFilter.GetRowValue(Key)
    End Function

    ''' <summary>F10 on the row; Act runs on the lookup dialog once shown (it is modal: a timer acts inside its loop).
    ''' Returns the dialog's rows (cells joined by ":", rows by spaces) as first shown.</summary>
    Private Shared Function Lookup(ByVal F As ReportFilter, ByVal Key As String, ByVal Act As Action(Of ReportFilterHelp)) As String
        Dim Seen As String = Nothing, Ticks = 0
        Dim T As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler T.Tick, Sub()
                               Dim H = Application.OpenForms.OfType(Of ReportFilterHelp).FirstOrDefault()
                               If H Is Nothing OrElse Not H.Visible Then Exit Sub
                               Ticks += 1
                               If Ticks = 1 Then
                                   Dim L As New List(Of String)
                                   For r = 1 To H.fgMain.Rows.Count - 1
                                       L.Add(String.Join(":", Enumerable.Range(0, H.fgMain.Cols.Count).Select(Function(c) H.fgMain(r, c))))
                                   Next
                                   Seen = String.Join(" ", L)
                                   Act(H)
                               ElseIf Ticks > 20 Then
                                   ' Still open a second after the keys: closed here so that the test fails instead of waiting.
                                   Seen &= " (left open)"
                                   H.Close()
                               End If
                           End Sub
        T.Start()
        Press(F, Key, Keys.F10)
        T.Dispose()
        Return Seen
    End Function

    ''' <summary>The Grid button: the ReportGrid it opens.</summary>
    Private Shared Function Grid(ByVal F As ReportFilter) As ReportGrid
        F.cmdGridRep.PerformClick()
        Return Application.OpenForms.OfType(Of ReportGrid).Last()
    End Function

    ''' <summary>The data rows of the result grid, cells as shown joined by "|", rows by " ; ".</summary>
    Private Shared Function Cells(ByVal G As ReportGrid) As String
        Dim Rows As New List(Of String)
        For r = G.fgReport.Rows.Fixed To G.fgReport.Rows.Count - 1
            Dim Row As New List(Of String)
            For c = 1 To G.fgReport.Cols.Count - 1
                Row.Add(G.fgReport.GetDataDisplay(r, c))
            Next
            Rows.Add(String.Join("|", Row))
        Next
        Return String.Join(" ; ", Rows)
    End Function

    ''' <summary>The columns and their two header rows: "name:top/bottom" each.</summary>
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

    ' Accounts Cash (1, debit nature) with Bank (3) under it, Sales (2, credit nature). Three batches of one move:
    ' 01/02/2025 Cash 100 / Sales 100 (posted), 10/02/2025 Cash 50 / Sales 50 (not posted, user 1, book 1),
    ' 20/03/2025 Bank 30 / Cash 30 (posted). Line IDs: batch * 10 (debit), + 1 (credit).
    Private Sub AccData()
        Exec("Insert Into Accounts (ID, Name, Sign, Code1, Code2, AccType, FinalAcc) Values (1, 'Cash', 'CA', 1, 0, 2, 3), (2, 'Sales', 'SA', 2, 0, 1, 2), (3, 'Bank', 'BA', 1, 1, 0, 0)")
        Exec("Insert Into Book (ID, Name) Values (1, 'Daily')")
        For Each x In {New Object() {1, "01/02/2025", 1, 1, 100, 2, 0}, New Object() {2, "10/02/2025", 0, 1, 50, 2, 1}, New Object() {3, "20/03/2025", 1, 3, 30, 1, 0}}
            Exec("Insert Into AccMoveBatch (ID, BatchNo, [Date], State, Note, UserID, BookID) Values (@p0, @p0, @p1, @p2, 'b', @p3, @p3)", x(0), D(x(1)), x(2), x(6))
            Exec("Insert Into AccMoveInfo (ID, BatchID, MoveDate) Values (@p0, @p0, @p1)", x(0), D(x(1)))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Debit, Note) Values (@p0 * 10, @p0, @p1, @p2, 'd')", x(0), x(3), x(4))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Credit, Note) Values (@p0 * 10 + 1, @p0, @p1, @p2, 'c')", x(0), x(5), x(4))
        Next
    End Sub

    ' Items Apple (class Fruit under Food; box of 12 bags of 10 pieces) and Bread (class Food; packs of 1), stores
    ' Main (1) and Side (2), customers Ali (1) and Omar (2), vendor Vend (1). Invoices: 1 purchase from Vend 01/02/2025
    ' (Apple 5, Bread 20 in Main), 2 sale to Ali 10/02/2025 (Apple 2.55 in Main), 3 sale to Omar 20/03/2025 (Bread 3
    ' in Side).
    Private Sub StockData()
        Exec("Insert Into ItemsClass (ID, Name, TreeIndex) Values (1, 'Food', '00001'), (2, 'Fruit', '0000100001')")
        Exec("Insert Into Items (ID, Name, Sign, ItemClassID, MainUnit, SubUnit, SmallUnit, MainUnitPack, SubUnitPack) Values (1, 'Apple', 'AP', 2, 'Box', 'Bag', 'Pc', 12, 10), (2, 'Bread', 'BR', 1, 'Pack', '', '', 1, 1)")
        Exec("Insert Into Stores (ID, Name) Values (1, 'Main'), (2, 'Side')")
        Exec("Insert Into Customers (ID, Name, OtherInfo) Values (1, 'Ali', 'a1‚a2'), (2, 'Omar', 'o1')")
        Exec("Insert Into Vendors (ID, Name) Values (1, 'Vend')")
        For Each x In {New Object() {1, 1, 1, "01/02/2025", "P1"}, New Object() {2, 2, 1, "10/02/2025", "S1"}, New Object() {3, 2, 2, "20/03/2025", "S2"}}
            Exec("Insert Into InvMaster (ID, InvType, ClientVendorID, InvDate, DocNo) Values (@p0, @p1, @p2, @p3, @p4)", x(0), x(1), x(2), D(x(3)), x(4))
        Next
        For Each x In {New Object() {1, 1, 1, 1, 5, 10}, New Object() {2, 1, 1, 2, 20, 1}, New Object() {3, 2, 1, 1, 2.55, 12}, New Object() {4, 3, 2, 2, 3, 2}}
            Exec("Insert Into InvDetail (ID, InvID, StoreID, ItemID, Qty, Price) Values (@p0, @p1, @p2, @p3, @p4, @p5)", x)
        Next
    End Sub
#End Region

#Region "filter screen, lookup"
    ' Each job's screen as Form_Load builds it: the title, the tabs shown, the filter rows in order.
    <Theory>
    <InlineData("AccMove", "حركة حساب", "100", "batch date f,batch date t,move date f,move date t,book,acc sign,acc,curency,batch state,batch source,user,cc1 group,cc1 sign,cc1,cc2 group,cc2 sign,cc2,cc def sign,cc def,inv id,pur inv id,shift,acc br code,acc br")>
    <InlineData("AccTotals", "اجماليات الحسابات", "100", "batch date f,batch date t,move date f,move date t,book,acc sign,acc,curency,batch state,batch source,user,cc1 group,cc1 sign,cc1,cc2 group,cc2 sign,cc2,cc def sign,cc def,inv id,pur inv id,shift,acc br code,acc br")>
    <InlineData("ItemMove", "حركة صنف", "110", "move date f,move date t,customer id,customer name,vendor id,vendor name,sales person group id,sales person group name,sales person id,sales person name,item class,item sign,item name,store group,store id,store name,inv id,inv doc,inv ezn,po id,po sign,pur move date f,pur move date t,pur inv id,pur inv doc,pur inv ezn,pur customer id,pur customer name")>
    <InlineData("Inv_Acc", "قيود المخازن - الفواتير", "110", "move date f,move date t,customer id,customer name,vendor id,vendor name,sales person group id,sales person group name,sales person id,sales person name,store group,store id,store name,inv id,inv doc,inv ezn")>
    <InlineData("Gard", "جرد", "100", "move date f,move date t,item class,item sign,item name,store group,store id,store name")>
    <InlineData("B_Items", "بيانات الأصناف", "100", "item class,item sign,item name")>
    <InlineData("B_Customers", "معاملات التصفية", "100", "customer id,customer name")>
    <InlineData("B_Vendors", "معاملات التصفية", "111", "vendor id,vendor name")>
    <InlineData("B_Accounts", "معاملات التصفية", "111", "acc sign,acc,acc br code,acc br")>
    <InlineData("FixedAssets", "الاصول الثابتة", "100", "asset sign,asset name,asset type,asset place,asset state,date f,date t")>
    Public Sub FilterScreens(ByVal Cat As String, ByVal Title As String, ByVal Tabs As String, ByVal Keys As String)
        Dim F = Run(Cat, Qr("X"))
        Dim G = F.igMainFilter.fg
        Assert.Equal(Title, F.Text)
        Assert.Equal(Tabs, String.Concat(F.tabMain.TabPages.Cast(Of C1.Win.C1Command.C1DockingTabPage).Select(Function(p) If(p.TabVisible, "1", "0"))))
        Assert.Equal(Keys, String.Join(",", Enumerable.Range(0, G.Rows.Count).Select(Function(r) G(r, "key"))))
        Assert.Empty(Boxes)
    End Sub

    ' AccMove's screen: the account sign and name rows fill each other; the branch code finds its
    ' account; F5-F8 dates; Delete, the context menu and the Clear button.
    <Fact>
    Public Sub AccMoveFilter()
        AccData()
        Dim F = Run("AccMove", Qr("AccName"))
        Dim G = F.igMainFilter.fg
        Type(F, "acc sign", "SA")
        Assert.Equal("Sales=2", Shown(F, "acc"))
        Pick(F, "acc", "Cash")
        Assert.Equal("CA=CA", Shown(F, "acc sign"))
        Type(F, "acc br code", "1")
        Assert.Equal("Cash=1", Shown(F, "acc br"))

        Press(F, "move date f", Keys.F5)
        Assert.Equal(Now.ToString("dd/MM/yyyy"), F.igMainFilter.GetRowValue("move date f"))
        Press(F, "move date f", Keys.F6)
        Assert.Equal(Now.AddMonths(-1).ToString("dd/MM/yyyy"), F.igMainFilter.GetRowValue("move date f"))
        Press(F, "move date t", Keys.F7)
        Assert.Equal(Now.ToString("01/MM/yyyy"), F.igMainFilter.GetRowValue("move date t"))
        Press(F, "batch date f", Keys.F8)
        Assert.Equal(Now.ToString("01/01/yyyy"), F.igMainFilter.GetRowValue("batch date f"))
        Press(F, "acc", Keys.F5)
        Assert.Equal("Cash=1", Shown(F, "acc"))

        Press(F, "acc sign", Keys.Delete)
        Assert.Equal("==", Shown(F, "acc sign") & Shown(F, "acc"))
        G.Select(RowOf(F, "move date t"), G.Cols("input").Index)
        F.igMainFilter.mClearRow.PerformClick()
        Assert.Equal("=", Shown(F, "move date t"))
        Assert.Equal(Now.AddMonths(-1).ToString("dd/MM/yyyy"), F.igMainFilter.GetRowValue("move date f"))
        F.igMainFilter.mClearAll.PerformClick()
        Assert.Equal("=", Shown(F, "move date f") & Shown(F, "batch date f").Replace("=", "") & Shown(F, "acc br code").Replace("=", ""))
        Type(F, "shift", "4")
        F.cmdClearFilter.PerformClick()
        Assert.Equal("=", Shown(F, "shift"))

        ' Show all rows with their ticks, untick one, show the ticked only: that row is hidden.
        Assert.False(G.Cols("show").Visible)
        F.igMainFilter.mShowAll.PerformClick()
        Assert.True(G.Cols("show").Visible)
        G(RowOf(F, "shift"), "show") = False
        F.igMainFilter.mShowSelected.PerformClick()
        Assert.False(G.Cols("show").Visible)
        Assert.False(G.Rows(RowOf(F, "shift")).Visible)
        Assert.True(G.Rows(RowOf(F, "inv id")).Visible)
        Assert.Empty(Boxes)
    End Sub

    ' ItemMove's screen: the move types of group 101 all ticked; customer id and name fill each other and an
    ' unknown id is refused.
    <Fact>
    Public Sub ItemMoveFilter()
        StockData()
        Dim F = Run("ItemMove", Qr("ItemName"))
        Dim M = F.fgMoveTypes
        Assert.Equal("1:مشتريات 2:مبيعات 3:مرتجع مشتريات 4:مرتجع مبيعات", String.Join(" ", Enumerable.Range(0, M.Rows.Count).Select(Function(r) M(r, 1) & ":" & M(r, 2))))
        Assert.True(Enumerable.Range(0, M.Rows.Count).All(Function(r) M.GetCellCheck(r, 0) = CheckEnum.Checked))
        Type(F, "customer id", "2")
        Assert.Equal("Omar=2", Shown(F, "customer name"))
        Pick(F, "customer name", "Ali")
        Assert.Equal("1=1", Shown(F, "customer id"))
        Type(F, "customer id", "9")
        Assert.Equal({"Invalid Value العميل الاسم (9)"}, Boxes)
        Assert.Equal("=0", Shown(F, "customer id"))
    End Sub

    ' F10 on the account sign row: the lookup lists the accounts in code order, the search keeps Sales, Enter writes
    ' its sign back and the name row follows; Esc leaves the row as it was. F10 on the customer id row returns the id.
    <Fact>
    Public Sub F10Lookup()
        AccData()
        StockData()
        Dim F = Run("AccMove", Qr("AccName"))
        Dim Seen = Lookup(F, "acc sign", Sub(H)
                                             H.txtSearch.Text = "Sal"
                                             KeyTo(H.txtSearch, Keys.Down)
                                             KeyTo(H.fgMain, Keys.Down)
                                             KeyTo(H.fgMain, Keys.Enter)
                                         End Sub)
        Assert.Equal("1:CA:Cash 3:BA:Bank 2:SA:Sales", Seen)
        Assert.Equal("SA=SA", Shown(F, "acc sign"))
        Assert.Equal("Sales=2", Shown(F, "acc"))
        ' Once the lookup has closed the program's windows take input again, and F10 opens it again.
        Assert.All(Application.OpenForms.Cast(Of Form), Sub(x) Assert.True(x.Enabled, x.Name))
        Seen = Lookup(F, "acc sign", Sub(H)
                                         KeyTo(H.fgMain, Keys.Down)
                                         KeyTo(H.txtSearch, Keys.Escape)
                                     End Sub)
        Assert.Equal("1:CA:Cash 3:BA:Bank 2:SA:Sales", Seen)
        Assert.Equal("SA=SA", Shown(F, "acc sign"))
        Assert.Empty(Application.OpenForms.OfType(Of ReportFilterHelp))
        Assert.All(Application.OpenForms.Cast(Of Form), Sub(x) Assert.True(x.Enabled, x.Name))

        Dim F2 = Run("ItemMove", Qr("ItemName"))
        Seen = Lookup(F2, "customer id", Sub(H)
                                      H.txtSearch.Text = "Om"
                                      KeyTo(H.txtSearch, Keys.Down)
                                      KeyTo(H.fgMain, Keys.Down)
                                      H.cmdOk.PerformClick()
                                  End Sub)
        Assert.Equal("1:Ali 2:Omar", Seen)
        Assert.Equal("2=2", Shown(F2, "customer id"))
        Assert.Equal("Omar=2", Shown(F2, "customer name"))
        Assert.Empty(Boxes)
    End Sub
    ' The other rows with a lookup: the search runs on the lookup's name column, OK writes the chosen row's value back
    ' and the linked row follows.
    <Theory>
    <InlineData("ItemMove", "vendor id", "Ve", "vendor name", "1=1|Vend=1")>
    <InlineData("B_Vendors", "vendor id", "Sup", "vendor name", "5=5|Supplier=5")>
    <InlineData("ItemMove", "item sign", "Bre", "item name", "BR=BR|Bread=2")>
    <InlineData("FixedAssets", "asset sign", "Des", "asset name", "FA2=FA2|Desk=2")>
    Public Sub LookupRows(ByVal Cat As String, ByVal Key As String, ByVal Search As String, ByVal Linked As String, ByVal Result As String)
        StockData()
        Exec("Insert Into FixedAssets (ID, FaSign, Describtion) Values (1, 'FA1', 'Car'), (2, 'FA2', 'Desk')")
        Exec("Insert Into Vendors (ID, Name) Values (5, 'Supplier')")
        Dim F = Run(Cat, Qr("X"))
        Dim Seen = Lookup(F, Key, Sub(H)
                                      H.txtSearch.Text = Search
                                      KeyTo(H.txtSearch, Keys.Down)
                                      KeyTo(H.fgMain, Keys.Down)
                                      H.cmdOk.PerformClick()
                                  End Sub)
        Assert.DoesNotContain("(left open)", Seen)
        Assert.Equal(Result, Shown(F, Key) & "|" & Shown(F, Linked))
        Assert.Empty(Boxes)
    End Sub
#End Region

#Region "grid reports"
    ' AccMove: the account by its sign, moves from 05/02/2025: first one opening row with the balance before that date,
    ' dated the day before, then the moves, debit first for a debit-nature account, with the other side's account; the
    ' last-entry time shows hours and minutes.
    <Fact>
    Public Sub GridAccMove()
        AccData()
        Exec("Update AccMoveBatch Set LastDatetime=@p0 Where ID=2", New DateTime(2025, 2, 10, 9, 5, 0))
        ' Every line has cost center HQ (group Main) as its own and as its account's default, so these filters keep all.
        Exec("Insert Into CostCenter (ID, Name, Sign, GroupID) Values (1, 'HQ', 'HQ', 271)")
        Exec("Insert Into FixedGroupsItems (ID, GroupID, Name) Values (271, 27, 'Main')")
        Exec("Update Accounts Set DefaultCostCenter=1")
        Exec("Update AccMoveMaster Set Cc1=1")
        Dim F = Run("AccMove", Qr("MoveDate", "AccName", "MasterNote", "OtherSideAccName", "Debit", "Credit", "LastDatetime"))
        Type(F, "acc sign", "CA")
        Type(F, "move date f", "05/02/2025")
        Type(F, "cc def sign", "HQ")
        Pick(F, "cc1 group", "Main")
        Dim G = Grid(F)
        Assert.Equal("MoveDate:تاريخ القيد/تاريخ القيد AccName:اسم الحساب/اسم الحساب OtherSideAccName:الحساب المقابل/الحساب المقابل MasterNote:بيان السجل/بيان السجل Debit:مدين/مدين Credit:دائن/دائن LastDatetime:تاريخ اخر تسجيل/تاريخ اخر تسجيل", Heads(G))
        Assert.Equal("2025/02/04|Cash||رصيد ماقبله|100|0|2000/01/01  00:00 ; 2025/02/10|Cash|Sales|d|50|0|2025/02/10  09:05 ; 2025/03/20|Cash|Bank|c|0|30|", Cells(G))
        Assert.Empty(Boxes)
    End Sub

    ' AccTotals: one row per account, posted batches only when asked (not-posted by default), the branch 1 only.
    <Fact>
    Public Sub GridAccTotals()
        AccData()
        Dim F = Run("AccTotals", Qr("AccID", "AccName", "Debit", "Credit"))
        Assert.Equal("1|Cash|50|0 ; 2|Sales|0|50", Cells(Grid(F)))
        Pick(F, "batch state", "مرحل")
        Type(F, "acc br code", "1")
        Assert.Equal("1|Cash|100|30 ; 3|Bank|30|0", Cells(Grid(F)))
        Assert.Empty(Boxes)
    End Sub

    ' ItemMove: lines from 05/02/2025 with the opening quantity of their item, the quantity split into box / bag /
    ' piece; its temporary views are gone afterwards.
    <Fact>
    Public Sub GridItemMove()
        StockData()
        Dim F = Run("ItemMove", Qr("InvID", "InvTypeName", "CustName", "ItemName", "QFirst", "Qty", "QText"))
        Type(F, "move date f", "05/02/2025")
        Dim G = Grid(F)
        Assert.Equal("InvID:معرف الفاتورة/معرف الفاتورة InvTypeName:نوع الفاتورة/نوع الفاتورة CustName:العميل/العميل ItemName:اسم الصنف/اسم الصنف QFirst:كمية أول المدة/كمية أول المدة Qty:الكمية/الكمية QText:كمية/مجمعة", Heads(G))
        Assert.Equal("2|مبيعات|Ali|Apple|5|2.55|2 / 6 / 6 ; 3|مبيعات|Omar|Bread|20|3|3", Cells(G))
        Assert.Equal(5, Exec("Select Count(*) From INFORMATION_SCHEMA.TABLES Where TABLE_TYPE='VIEW'"))
        Assert.Empty(Boxes)
    End Sub

    ' Inv_Acc: one row per invoice and store with its value and the stock entry booked for it; a customer keeps his.
    <Fact>
    Public Sub GridInvAcc()
        StockData()
        Exec("Insert Into AccMoveBatch (ID, [Date], InvID) Values (9, @p0, 2)", D("10/02/2025"))
        Exec("Insert Into AccMoveInfo (ID, BatchID, MoveDate) Values (9, 9, @p0)", D("10/02/2025"))
        Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Debit, StID, CurRate) Values (90, 9, 1, 15.3, 1, 2)")
        Dim F = Run("Inv_Acc", Qr("InvID", "InvTypeName", "CustName", "VendName", "StoreName", "ItemValue", "Debit"))
        Assert.Equal(4, F.fgMoveTypes.Rows.Count)
        Assert.Equal("1|مشتريات|Vend||70|Main|0 ; 2|مبيعات||Ali|30.6|Main|30.6 ; 3|مبيعات||Omar|6|Side|0", Cells(Grid(F)))
        Type(F, "customer id", "1")
        Assert.Equal("2|مبيعات||Ali|30.6|Main|30.6", Cells(Grid(F)))
        Assert.Empty(Boxes)
    End Sub

    ' Gard: the stock of each item in a store (purchases in, sales out), split into units; one store only; an invoice
    ' type without a sign leaves its item at 0.
    <Fact>
    Public Sub GridGard()
        StockData()
        Dim F = Run("Gard", Qr("StoreName", "ItemName", "Q", "Q1", "Q2", "Q3", "QText"))
        Assert.Equal("20|20|0|0|20|Main|Bread ; -3|-3|0|0|-3|Side|Bread ; 2.45|2|5|4|2 / 5 / 4|Main|Apple", Cells(Grid(F)))
        Type(F, "store id", "1")
        Assert.Equal("Main=1", Shown(F, "store name"))
        Assert.Equal("20|20|0|0|20|Main|Bread ; 2.45|2|5|4|2 / 5 / 4|Main|Apple", Cells(Grid(F)))
        Exec("Insert Into InvMaster (ID, InvType, InvDate) Values (4, 50, @p0)", D("01/03/2025"))
        Exec("Insert Into InvDetail (ID, InvID, StoreID, ItemID, Qty) Values (5, 4, 2, 1, 7)")
        Type(F, "store id", "2")
        Assert.Equal("-3|-3|0|0|-3|Side|Bread ; 0|0|0|0|0|Side|Apple", Cells(Grid(F)))
        Assert.Empty(Boxes)
    End Sub

    ' B_Items: all items with their class tree; a class keeps its items.
    <Fact>
    Public Sub GridBItems()
        StockData()
        Dim F = Run("B_Items", Qr("ItemID", "ItemName", "TreeName1", "TreeName2"))
        Assert.Equal("2|Food||Bread ; 1|Food|Fruit|Apple", Cells(Grid(F)))
        Pick(F, "item class", "Fruit")
        Assert.Equal("1|Food|Fruit|Apple", Cells(Grid(F)))
        Assert.Empty(Boxes)
    End Sub

    ' B_Customers: every customer with the parts of OtherInfo.
    <Fact>
    Public Sub GridBCustomers()
        StockData()
        Dim F = Run("B_Customers", Qr("CustID", "CustName", "OtherInfo1", "OtherInfo2"))
        Assert.Equal("1|Ali|a1|a2 ; 2|Omar|o1|", Cells(Grid(F)))
        Assert.Empty(Boxes)
    End Sub

    ' B_Vendors and B_Accounts: copies of the items report (they list Items with the B_Items fields).
    <Fact>
    Public Sub GridBVendorsAccounts()
        StockData()
        Assert.Equal("2|Bread ; 1|Apple", Cells(Grid(Run("B_Vendors", Qr("ItemID", "ItemName")))))
        Assert.Equal("2|Bread ; 1|Apple", Cells(Grid(Run("B_Accounts", Qr("ItemID", "ItemName")))))
        Assert.Empty(Boxes)
    End Sub

    ' FixedAssets: depreciation before and within the period, the yearly rate, the state text; one state only.
    <Fact>
    Public Sub GridFixedAssets()
        AccData()
        Exec("Insert Into FixedAssets (ID, FaSign, Describtion, AssetLife, OriginalValue, AssetState, AssetAccID) Values (1, 'FA1', 'Car', 8, 1000, 1, 3), (2, 'FA2', 'Desk', 0, 200, 4, 0)")
        Exec("Insert Into AssetsDep (ID, AssetID, DepVal, BatchID) Values (1, 1, 100, 1), (2, 1, 50, 3)")
        Dim F = Run("FixedAssets", Qr("FaSign", "Describtion", "FaAccName", "AssetLife", "AccDepVal1", "AccDepVal2", "LastDeprDate", "AssetState"))
        Assert.Equal("FA1|Car|Bank|12.5|0|150|2025/03/20|تحت الاستخدام ; FA2|Desk||0|0|0|1900/01/01|تم البيع", Cells(Grid(F)))
        Type(F, "date f", "05/02/2025")
        Assert.Equal("FA1|Car|Bank|12.5|100|50|2025/03/20|تحت الاستخدام ; FA2|Desk||0|0|0|1900/01/01|تم البيع", Cells(Grid(F)))
        Pick(F, "asset state", "تحت الاستخدام")
        Assert.Equal("FA1|Car|Bank|12.5|100|50|2025/03/20|تحت الاستخدام", Cells(Grid(F)))
        Assert.Empty(Boxes)
    End Sub
#End Region

#Region "Rules"
    ''' <summary>The MasterID column of an AccMove grid, sorted.</summary>
    Private Shared Function Masters(ByVal G As ReportGrid) As String
        Return String.Join(",", Cells(G).Split({" ; "}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) CInt(x)).OrderBy(Function(x) x))
    End Function

    ' Which AccMove filter keeps which lines (batch 1: lines 10, 11; batch 2: 20, 21; batch 3: 30, 31). A value in
    ' brackets is picked from the row's list, any other is typed. Dates read day first: 10/02/2025 is 10 February.
    <Theory>
    <InlineData("batch state", "[مرحل]", "10,11,30,31")>
    <InlineData("batch state", "[غير مرحل]", "20,21")>
    <InlineData("book", "[Daily]", "20,21")>
    <InlineData("user", "[admin]", "20,21")>
    <InlineData("batch date t", "10/02/2025", "10,11,20,21")>
    <InlineData("move date t", "9-2-2025", "10,11")>
    <InlineData("acc br code", "1/1", "30")>
    <InlineData("acc sign", "SA", "11,21")>
    Public Sub Rule_AccMoveFilters(ByVal Key As String, ByVal Value As String, ByVal Lines As String)
        AccData()
        Dim F = Run("AccMove", Qr("MasterID"))
        If Value.StartsWith("[") Then Pick(F, Key, Value.Trim("["c, "]"c)) Else Type(F, Key, Value)
        Assert.Equal(Lines, Masters(Grid(F)))
        Assert.Empty(Boxes)
    End Sub

    ' Which ItemMove filter keeps which lines (invoice:item): a customer keeps his sales only, a vendor his purchases.
    <Theory>
    <InlineData("customer id", "1", "2:Apple")>
    <InlineData("vendor id", "1", "1:Apple ; 1:Bread")>
    <InlineData("store id", "2", "3:Bread")>
    <InlineData("item name", "[Apple]", "1:Apple ; 2:Apple")>
    <InlineData("inv doc", "S2", "3:Bread")>
    <InlineData("move date t", "10/02/2025", "1:Apple ; 1:Bread ; 2:Apple")>
    Public Sub Rule_ItemMoveFilters(ByVal Key As String, ByVal Value As String, ByVal Lines As String)
        StockData()
        Dim F = Run("ItemMove", Qr("InvID", "ItemName"))
        If Value.StartsWith("[") Then Pick(F, Key, Value.Trim("["c, "]"c)) Else Type(F, Key, Value)
        Assert.Equal(Lines, String.Join(" ; ", Cells(Grid(F)).Split({" ; "}, StringSplitOptions.None).OrderBy(Function(x) x)).Replace("|", ":"))
        Assert.Empty(Boxes)
    End Sub

    ' A named customer group adds its row to ItemMove (labelled with the group's name); a value picked there keeps the
    ' lines of that group's customers.
    <Fact>
    Public Sub Rule_CustOtherInfo()
        StockData()
        Exec("Update FixedGroups Set Name='Region' Where ID=1001")
        Exec("Insert Into FixedGroupsItems (ID, GroupID, Name) Values (5001, 1001, 'North'), (5002, 1001, 'South')")
        Exec("Update Customers Set GroupID1=5000 + ID")
        Dim F = Run("ItemMove", Qr("InvID", "CustName"))
        Assert.Equal("بيانات العميل Region", F.igMainFilter.GetRowLabel("cust other info 1"))
        Pick(F, "cust other info 1", "South")
        Assert.Equal("3|Omar", Cells(Grid(F)))
        Assert.Empty(Boxes)
    End Sub

    ' A named item spec (group type 11, by position) adds its row, captioned "name - unit", to Gard and B_Items; the
    ' text typed there keeps the items of that spec.
    <Fact>
    Public Sub Rule_ItemSpec()
        StockData()
        Exec("Update FixedGroups Set Name='Colour', SpecUnit='std' Where ID=11002")
        Exec("Update Items Set Spec2='Red' Where ID=1")
        Dim F = Run("B_Items", Qr("ItemName"))
        Assert.Equal("Colour - std", F.igMainFilter.GetRowLabel("item spec 2"))
        Type(F, "item spec 2", "Red")
        Assert.Equal("Apple", Cells(Grid(F)))
        Dim F2 = Run("Gard", Qr("ItemName", "Q"))
        Type(F2, "item spec 2", "Red")
        Assert.Equal("2.45|Apple", Cells(Grid(F2)))
        Assert.Empty(Boxes)
    End Sub

    ' Date rows take day/month/year with "/", "-", "*" or "+", a missing year is this year, and keep dd/MM/yyyy;
    ' an impossible date is refused with the message and the row keeps its value.
    <Fact>
    Public Sub Rule_DateRows()
        Dim F = Run("Gard", Qr("ItemName"))
        Type(F, "move date f", "3-2-2025")
        Assert.Equal("03/02/2025=03/02/2025", Shown(F, "move date f"))
        Type(F, "move date t", "7*2")
        Assert.Equal("07/02/" & Now.Year, F.igMainFilter.GetRowValue("move date t"))
        Type(F, "move date f", "31/2/2025")
        Assert.Equal({"Invalid Date."}, Boxes)
        F.igMainFilter.fg.FinishEditing(True)
        Assert.Equal("03/02/2025", F.igMainFilter.GetRowValue("move date f"))
    End Sub

    ' The stock quantity (in main units) split into main, sub and small units by the item's two packs (with packs of 1
    ' the main part keeps its decimals in the text; its column, 0 As Q1 in the query, is an integer).
    <Theory>
    <InlineData(2.55, 12, 10, "2|6|6|2 / 6 / 6")>
    <InlineData(3, 12, 10, "3|0|0|3")>
    <InlineData(1.5, 1, 1, "2|0|0|1.5")>
    <InlineData(0.5, 4, 1, "0|2|0|0 / 2")>
    <InlineData(1.75, 2, 4, "1|1|2|1 / 1 / 2")>
    Public Sub Rule_QuantitySplit(ByVal Qty As Double, ByVal MainPack As Double, ByVal SubPack As Double, ByVal Split As String)
        Exec("Insert Into Items (ID, Name, MainUnitPack, SubUnitPack) Values (1, 'X', @p0, @p1)", MainPack, SubPack)
        Exec("Insert Into InvMaster (ID, InvType, InvDate) Values (1, 1, @p0)", D("01/02/2025"))
        Exec("Insert Into InvDetail (ID, InvID, StoreID, ItemID, Qty) Values (1, 1, 1, 1, @p0)", Qty)
        Assert.Equal(Split, Cells(Grid(Run("Gard", Qr("Q1", "Q2", "Q3", "QText")))))
        Assert.Empty(Boxes)
    End Sub

    ' The move-type ticks of ItemMove and Inv_Acc: all ticked takes every type, some only those, none nothing.
    <Fact>
    Public Sub Rule_MoveTypes()
        StockData()
        Dim F = Run("ItemMove", Qr("InvID", "ItemName"))
        Dim M = F.fgMoveTypes
        M.StartEditing(0, 0)
        Assert.Equal("2|Apple ; 3|Bread", Cells(Grid(F)))
        For r = 1 To 3
            M.StartEditing(r, 0)
        Next
        Assert.Equal("", Cells(Grid(F)))
        Dim F2 = Run("Inv_Acc", Qr("InvID"))
        F2.fgMoveTypes.StartEditing(1, 0)
        Assert.Equal("1", Cells(Grid(F2)))
        Assert.Empty(Boxes)
    End Sub

    ' QrData flag 0 hides the Grid button; CrData flag 0 hides Print and the report list and puts the Grid button in
    ' Print's place; allowed fields none: the grid says so and closes.
    <Fact>
    Public Sub Rule_CrQrData()
        Dim F = Run("B_Items", "0‚ItemName")
        Assert.False(F.cmdGridRep.Visible)
        Assert.False(F.cmdPrint.Visible)
        Assert.False(F.panRepForm.Visible)
        Dim F2 = Run("B_Items", "1")
        Assert.True(F2.cmdGridRep.Visible)
        Assert.Equal(F2.cmdPrint.Left, F2.cmdGridRep.Left)
        Dim G = Grid(F2)
        Assert.Equal({"الاستعلام لا يحتوي على أي حقول"}, Boxes)
        Assert.True(G.IsDisposed)
    End Sub
#End Region

End Class

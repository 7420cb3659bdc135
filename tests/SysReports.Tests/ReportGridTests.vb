Imports System.Drawing
Imports C1.Win.C1FlexGrid

' The result grid's tools and the drill-down from a grid row, reached as a user
' reaches them: reports list, an AccMove row, Run, Grid.
<Collection("Db")>
Public Class ReportGridTests
    Inherits SysTest

    Private Const AllFields As String = "1‚BatchID‚MoveDate‚AccName‚MasterNote‚Debit‚Credit‚InvID‚PurInvRef‚HolderID"
    Private WithEvents DialogWatch As New Windows.Forms.Timer With {.Interval = 50}
    Private SaveAs As String

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
        CheckSettingsItems()
        UpdateDbFields()
        Exec("Insert Into Users (ID, Name, Password, UserIsSupervisor) Values (1, 'admin', '1', 1)")
        MySysUser.UserID = "1" : MySysUser.UserName = "admin" : MySysUser.IsAdmin = True
        ' Cash (1), Sales (2), Bank (3); a customer and a vendor; an item sold in boxes of 10 packs of 12 pieces.
        Exec("Insert Into Accounts (ID, Name, Sign, Code1, Code2) Values (1, 'Cash', 'CA', 1, 0), (2, 'Sales', 'SA', 2, 0), (3, 'Bank', 'BA', 1, 1)")
        Exec("Insert Into Customers (ID, Name) Values (1, 'Ali')")
        Exec("Insert Into Vendors (ID, Name) Values (1, 'Omar')")
        Exec("Insert Into Stores (ID, Name) Values (1, 'Main')")
        Exec("Insert Into SystemCounters (ID, Name) Values (1, 'Sales')")
        Exec("Insert Into Items (ID, Name, Sign, MainUnit, SubUnit, SmallUnit, MainUnitPack, SubUnitPack) Values (1, 'Pen', 'P1', 'Box', 'Pack', 'Piece', 10, 12), (2, 'Ink', 'I1', 'Bottle', '', '', 1, 1)")
        ' Sale invoice 5 (customer Ali): 2.55 boxes at 10 less 0.5 plus 2.5 tax, 1 bottle at 20; 5 off the invoice.
        Exec("Insert Into InvMaster (ID, InvType, ClientVendorID, InvDate, DocNo, SerialType, Serial, CurID, CurRate, DiscountCash, Notes) Values (5, 2, 1, @p0, 'D5', 1, 7, 1, 1, 5, 'n5')", D("01/02/2025"))
        Exec("Insert Into InvDetail (ID, InvID, StoreID, ItemID, Qty, Price, DiscountCash, SaleTaxPer) Values (51, 5, 1, 1, 2.55, 10, 0.5, 2.5), (52, 5, 1, 2, 1, 20, 0, 0)")
        Exec("Insert Into InvMaster (ID, InvType, ClientVendorID, InvDate, CurID) Values (6, 1, 1, @p0, 1)", D("10/02/2025"))
        ' Batch 1 (invoice 5) Cash 100 / Sales 100; batch 2 (holder 9) Cash 50 (paying purchase 6) / Sales 50; batch 3 Bank 30 / Cash 30.
        Dim B = {New Object() {1, "01/02/2025", 5, 0, 1, 2, 100, 0}, New Object() {2, "10/02/2025", 0, 9, 1, 2, 50, 6}, New Object() {3, "20/03/2025", 0, 0, 3, 1, 30, 0}}
        For Each x In B
            Exec("Insert Into AccMoveBatch (ID, BatchNo, [Date], InvID, HolderID, SerialType, Serial, Note) Values (@p0, @p0 + 10, @p1, @p2, @p3, 1, @p0 + 2, 'batch ' + @p4)", x(0), D(x(1)), x(2), x(3), CStr(x(0)))
            Exec("Insert Into AccMoveInfo (ID, BatchID, MoveDate) Values (@p0, @p0, @p1)", x(0), D(x(1)))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Debit, CurID, CurRate, DocNo, Note, PurInvRef) Values (@p0 * 10, @p0, @p1, @p2, 1, 1, 'doc', 'd', @p3)", x(0), x(4), x(6), x(7))
            Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Credit, CurID, CurRate, DocNo, Note) Values (@p0 * 10 + 1, @p0, @p1, @p2, 1, 1, 'doc', 'c')", x(0), x(5), x(6))
        Next
    End Sub

#Region "Helpers"
    Private Shared Function D(ByVal Text As String) As DateTime
        Return DateTime.ParseExact(Text, "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A row of the category in the reports list with these allowed fields, Run, then Grid: the result grid.</summary>
    Private Function Grid(Optional ByVal Qr As String = AllFields, Optional ByVal Cat As String = "AccMove") As ReportGrid
        Exec("Delete From Reports")
        Exec("Insert Into Reports (RepName, RepCat, CrData, QrData, TreeLevel) Values ('R', @p1, '0', @p0, 1)", Qr, Cat)
        Dim L As New MainReportsList
        L.Show()
        L.fgReports.Row = L.fgReports.Rows.Count - 1
        L.cmdRun.PerformClick()
        Application.OpenForms.OfType(Of ReportFilter).Last().cmdGridRep.PerformClick()
        Return Application.OpenForms.OfType(Of ReportGrid).Last()
    End Function

    ''' <summary>Edits a cell as a user does: the editor opens, takes the text (a list's label), Enter.</summary>
    Private Shared Sub Edit(ByVal G As C1FlexGrid, ByVal R As Integer, ByVal C As Integer, ByVal Text As String)
        Assert.True(G.StartEditing(R, C))
        If Text IsNot Nothing Then G.Editor.Text = Text
        Assert.True(G.FinishEditing())
    End Sub

    ''' <summary>Sets a row of the layout's property list (grouping, merging, printing) by the label its list shows.</summary>
    Private Shared Sub Prop(ByVal G As ReportGrid, ByVal Key As String, ByVal Text As String)
        For r = 0 To G.fgProp.Rows.Count - 1
            If G.fgProp(r, "ItemName") = Key Then Edit(G.fgProp, r, G.fgProp.Cols("ItemValue").Index, Text) : Return
        Next
        Throw New ArgumentException(Key)
    End Sub

    ''' <summary>Ticks or unticks a field in the field list (column visibility).</summary>
    Private Shared Sub Tick(ByVal G As ReportGrid, ByVal Field As String)
        For r = 0 To G.fgFileldsList.Rows.Count - 1
            If G.fgFileldsList(r, "FieldName") = Field Then Edit(G.fgFileldsList, r, G.fgFileldsList.Cols("FieldSelect").Index, Nothing) : Return
        Next
    End Sub

    ''' <summary>The layouts saved in Reports.xml for AccMove: "name=data" each.</summary>
    Private Function Saved() As String
        Dim Doc As New XmlDocument
        Doc.Load(MySysPaths.ReportsSettings)
        Return String.Join(" ; ", Doc.SelectNodes("//QueryForms/AccMove/Form").Cast(Of XmlNode).Select(Function(n) n.Attributes("FormName").Value & "=" & n.InnerText))
    End Function

    Private Shared Function Visible(ByVal G As ReportGrid) As String
        Return String.Join(",", Enumerable.Range(1, G.fgReport.Cols.Count - 1).Where(Function(c) G.fgReport.Cols(c).Visible).Select(Function(c) G.fgReport.Cols(c).Name))
    End Function

    ''' <summary>The right-click menu over a data row: which actions it enables.</summary>
    Private Shared Function Menu(ByVal G As ReportGrid, ByVal Row As Integer) As String
        G.fgReport.Row = Row
        G.cmsAction.Show(G.fgReport, New Point(5, 5))
        Dim S = String.Join(",", G.cmsAction.Items.Cast(Of ToolStripItem).Where(Function(i) i.Enabled).Select(Function(i) i.Name))
        G.cmsAction.Close()
        Return S
    End Function

    Private Shared Function RowOf(ByVal G As ReportGrid, ByVal Col As String, ByVal Value As String) As Integer
        For r = G.fgReport.Rows.Fixed To G.fgReport.Rows.Count - 1
            If G.fgReport.GetDataDisplay(r, Col) = Value Then Return r
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Answers a file dialog the program opens (Mono's own form): types SaveAs into its name box and presses Save; a
    ''' dialog still open at the next tick is closed, so that no test waits on it.
    ''' </summary>
    Private Sub DialogWatch_Tick(sender As Object, e As EventArgs) Handles DialogWatch.Tick
        For Each F In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "DialogForm").ToList()
            Try
                If F.Tag Is Nothing Then
                    F.Tag = "answered"
                    Dim Flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                    Dim Dlg = F.GetType().GetField("owner", Flags).GetValue(F)
                    CType(GetType(FileDialog).GetField("fileNameComboBox", Flags).GetValue(Dlg), ComboBox).Text = SaveAs
                    CType(GetType(FileDialog).GetField("openSaveButton", Flags).GetValue(Dlg), Button).PerformClick()
                Else
                    F.Close()
                End If
            Catch ex As Exception
                F.Close()
            End Try
        Next
    End Sub
#End Region

#Region "result grid"
    ' Layouts: new (all fields), a field unticked then Save, a second new one (current visibility), the field ticked
    ' again and saved, rename by editing the name; selecting each applies it; delete the current one (the other one
    ' is applied). A grid opened again lists only a layout whose fields are all allowed, and applies it at load.
    <Fact>
    Public Sub SavedLayouts()
        Dim G = Grid()
        Assert.Equal(6, G.fgReport.Rows.Count - G.fgReport.Rows.Fixed)
        G.cmdNewForm.PerformClick()
        Tick(G, "MasterNote")
        Assert.False(G.fgReport.Cols("MasterNote").Visible)
        G.cmdSaveForm.PerformClick()
        G.cmdNewForm.PerformClick()
        Tick(G, "MasterNote")
        G.cmdSaveForm.PerformClick()
        Edit(G.fgCustomForms, 1, 0, "Full")
        Dim S = Saved()
        Assert.StartsWith("نموذج جديد=MoveDate,BatchID,AccName,Debit,Credit,InvID,PurInvRef,HolderID|", S)
        Assert.Contains(" ; Full=MoveDate,BatchID,AccName,MasterNote,Debit,Credit,InvID,PurInvRef,HolderID|", S)
        Assert.EndsWith("|,,,,,,,,|,,,,,,,,,|,,,,,,", S)
        G.fgCustomForms.Row = 0
        Assert.Equal("MoveDate,BatchID,AccName,Debit,Credit,InvID,PurInvRef,HolderID", Visible(G))
        Assert.Equal(CheckEnum.Unchecked, G.fgFileldsList.GetCellCheck(3, G.fgFileldsList.Cols("FieldSelect").Index))
        G.fgCustomForms.Row = 1
        Assert.True(G.fgReport.Cols("MasterNote").Visible)
        G.cmdDelForm.PerformClick()
        Assert.False(G.fgReport.Cols("MasterNote").Visible)
        Assert.DoesNotContain("Full", Saved())
        G.Close()
        Assert.Equal(0, Grid("1‚BatchID‚MoveDate‚AccName‚MasterNote‚Debit‚Credit‚InvID‚PurInvRef").fgCustomForms.Rows.Count)
        Dim G3 = Grid()
        Assert.Equal("نموذج جديد", G3.fgCustomForms(0, "FormName"))
        Assert.False(G3.fgReport.Cols("MasterNote").Visible)
    End Sub

    ' Grouping on three levels (batch: Sum of debit, account: Count, note: Average of credit) puts subtotal nodes
    ' above each run (clearing level 1 regroups without it); merging MoveDate joins the rows of one date; both are
    ' saved with the layout.
    <Fact>
    Public Sub GroupingAndMerging()
        Dim G = Grid()
        G.cmdNewForm.PerformClick()
        ' The merged date: the two rows of batch 1 share 2025/02/01.
        Prop(G, "Merge1", "تاريخ القيد")
        Dim R1 = RowOf(G, "MoveDate", "2025/02/01")
        Dim M = G.fgReport.GetMergedRange(R1, G.fgReport.Cols("MoveDate").Index)
        Assert.Equal(R1 + 1, M.r2)
        Prop(G, "Gr1Field", "معرف الصفحة") : Prop(G, "Gr1CalcField", "مدين") : Prop(G, "Gr1CalcType", "مجموع")
        Prop(G, "Gr2Field", "اسم الحساب") : Prop(G, "Gr2CalcField", "مدين") : Prop(G, "Gr2CalcType", "عدد")
        Prop(G, "Gr3Field", "بيان السجل") : Prop(G, "Gr3CalcField", "دائن") : Prop(G, "Gr3CalcType", "متوسط")
        Dim F = G.fgReport
        Dim Subs As New List(Of String)
        For r = F.Rows.Fixed To F.Rows.Count - 1
            If F.Rows(r).IsNode Then
                Dim Lv = F.Rows(r).Node.Level
                Dim Col = {"BatchID", "AccName", "MasterNote"}(Lv)
                Subs.Add(Lv & ":" & F.GetDataDisplay(r, Col) & "=" & F.GetDataDisplay(r, If(Lv = 2, "Credit", "Debit")))
            End If
        Next
        Assert.Equal(3 + 6 + 6, Subs.Count)
        Assert.Equal({"0:1=100", "0:2=50", "0:3=30"}, Subs.Where(Function(s) s.StartsWith("0:")).ToArray())
        Assert.Equal({"1:Bank=1", "1:Cash=1", "1:Cash=1", "1:Cash=1", "1:Sales=1", "1:Sales=1"}, Subs.Where(Function(s) s.StartsWith("1:")).OrderBy(Function(s) s).ToArray())
        Assert.Equal({"2:c=100", "2:c=30", "2:c=50", "2:d=0", "2:d=0", "2:d=0"}, Subs.Where(Function(s) s.StartsWith("2:")).OrderBy(Function(s) s).ToArray())
        G.cmdSaveForm.PerformClick()
        Dim Data = Saved()
        Assert.Contains("|BatchID,Debit,Sum,AccName,Debit,Count,MasterNote,Credit,Average|MoveDate,,,,,,,,,|", Data)
        Prop(G, "Gr1Field", "")
        Dim Nodes = Enumerable.Range(F.Rows.Fixed, F.Rows.Count - F.Rows.Fixed).Where(Function(r) F.Rows(r).IsNode).ToList()
        Assert.Equal(12, Nodes.Count)
        Assert.All(Nodes, Sub(r) Assert.Equal("", F.GetDataDisplay(r, "BatchID")))
    End Sub

    ' Statistics of the current column on the data tab: count, sum, average, max, min for numbers; first, last and
    ' range in days for dates; yes and no counts for ticks (customers' cash payment flag).
    <Fact>
    Public Sub ColumnStatistics()
        Dim G = Grid()
        CType(G.c1tpDataInfo.Parent, C1.Win.C1Command.C1DockingTab).SelectedTab = G.c1tpDataInfo
        G.fgReport.Col = G.fgReport.Cols("Debit").Index
        Dim Stat = Function() String.Join(" ", Enumerable.Range(0, G.fgDataInfo.Rows.Count).Select(Function(r) G.fgDataInfo(r, 1).ToString))
        Assert.Equal("6 180 30 100 0", Stat())
        G.fgReport.Col = G.fgReport.Cols("MoveDate").Index
        Assert.Equal("6 2025/02/01 2025/03/20 47", Stat())
        ' Subtotal rows of a grouping are not data rows.
        Dim Tabs = CType(G.c1tpDataInfo.Parent, C1.Win.C1Command.C1DockingTab)
        Tabs.SelectedIndex = 0 ' the layout designer
        G.cmdNewForm.PerformClick()
        Prop(G, "Gr1Field", "معرف الصفحة") : Prop(G, "Gr1CalcField", "مدين") : Prop(G, "Gr1CalcType", "مجموع")
        Tabs.SelectedTab = G.c1tpDataInfo
        G.fgReport.Col = G.fgReport.Cols("Debit").Index
        Assert.Equal("6 180 30 100 0", Stat())
        Exec("Update Customers Set PayCashFlag = 1")
        Exec("Insert Into Customers (ID, Name) Values (2, 'Sara'), (3, 'Hana')")
        Dim C = Grid("1‚CustID‚CustName‚PayCashFlag", "B_Customers")
        CType(C.c1tpDataInfo.Parent, C1.Win.C1Command.C1DockingTab).SelectedTab = C.c1tpDataInfo
        C.fgReport.Col = C.fgReport.Cols("PayCashFlag").Index
        Assert.Equal("3 1 2", String.Join(" ", Enumerable.Range(0, C.fgDataInfo.Rows.Count).Select(Function(r) C.fgDataInfo(r, 1).ToString)))
    End Sub

    ' Print: the layout's orientation and margins go to the page settings; the preview shows the pages so set, with
    ' the layout's name in the header.
    <Fact>
    Public Sub PrintPreview()
        Dim G = Grid()
        G.cmdNewForm.PerformClick()
        Prop(G, "PrintPageOrientaion", "أفقي")
        Prop(G, "PrintPageMarginTop", "0.5")
        Prop(G, "PrintPageMarginLeft", "1.2")
        Dim PR = Enumerable.Range(0, G.fgProp.Rows.Count).First(Function(r) G.fgProp(r, "ItemName") = "PrintPageMarginRight")
        Assert.True(G.fgProp.StartEditing(PR, G.fgProp.Cols("ItemValue").Index))
        G.fgProp.Editor.Text = "12"
        Assert.False(G.fgProp.FinishEditing())
        G.fgProp.FinishEditing(True)
        Assert.Single(Boxes)
        G.cmdPrint.PerformClick()
        Dim P = G.fgReport.PrintParameters
        Assert.True(P.PrintDocument.DefaultPageSettings.Landscape)
        Assert.Equal(50, P.PrintDocument.DefaultPageSettings.Margins.Top)
        Assert.Equal(120, P.PrintDocument.DefaultPageSettings.Margins.Left)
        Assert.Equal(50, P.PrintDocument.DefaultPageSettings.Margins.Right)
        Assert.EndsWith(vbTab & "نموذج جديد", P.Header)
        Dim Preview = Application.OpenForms.Cast(Of Form).Single(Function(x) x.Name = "PrintPreview")
        Dim Pages = CType(Preview.Tag, Bitmap())
        Assert.Single(Pages)
        Assert.True(Pages(0).Width > Pages(0).Height)
    End Sub

    ' Export: the file chosen in the save dialog is a workbook a spreadsheet program opens: both header rows and
    ' the rows, visible columns only, numbers as numbers.
    <Fact>
    Public Sub Export()
        Dim G = Grid()
        Tick(G, "MasterNote")
        SaveAs = Path.Combine(AppDir, "out.xls")
        DialogWatch.Start()
        G.cmdExport.PerformClick()
        DialogWatch.Stop()
        Dim Doc As New XmlDocument
        Doc.Load(SaveAs)
        Dim Ns As New XmlNamespaceManager(Doc.NameTable)
        Ns.AddNamespace("s", "urn:schemas-microsoft-com:office:spreadsheet")
        Dim Rows = Doc.SelectNodes("//s:Row", Ns).Cast(Of XmlNode).Select(Function(r) String.Join("|", r.SelectNodes("s:Cell/s:Data", Ns).Cast(Of XmlNode).Select(Function(c) c.InnerText))).ToList()
        Assert.Equal(8, Rows.Count)
        Assert.Equal("|تاريخ القيد|معرف الصفحة|اسم الحساب|مدين|دائن|معرف الفاتورة|مرجع سداد المشتريات|معرف حافظة الاوراق التجارية", Rows(0))
        Assert.StartsWith("|2025/02/01|1|", Rows(2))
        Assert.Equal("Number", Doc.SelectNodes("//s:Row", Ns)(2).SelectSingleNode("s:Cell[3]/s:Data/@s:Type", Ns).Value)
    End Sub

    ' Loading many rows shows the progress; the loading window's cancel stops the filling where it is.
    <Fact>
    Public Sub LoadingCancel()
        Exec("Insert Into AccMoveMaster (ID, MoveInfoID, AccID, Debit) Values " & String.Join(", ", Enumerable.Range(1000, 250).Select(Function(i) "(" & i & ", 3, 1, 1)")))
        Dim L = Global.SysReports.My.MyProject.Forms.Sys_Loading
        AddHandler L.lPercent.TextChanged, Sub() L.cmdExit.PerformClick()
        Dim G = Grid()
        Assert.InRange(G.fgReport.Rows.Count - G.fgReport.Rows.Fixed, 1, 10)
    End Sub
#End Region

#Region "drill-down"
    ' Batch: the voucher with its header and lines and totals; Inv: the invoice with its customer, lines (quantity
    ' split into boxes, packs and pieces) and totals; InvPur: the purchase invoice with its vendor; Ch: the holder.
    <Fact>
    Public Sub DrillDown()
        Dim G = Grid()
        Dim R1 = RowOf(G, "BatchID", "1")
        Assert.Equal("Batch,Inv", Menu(G, R1))
        G.cmsAction.Items("Batch").PerformClick()
        Dim V = Application.OpenForms.OfType(Of GeneralVoucher).Single()
        Assert.Equal("1|01/02/2025|11|1|3|batch 1", String.Join("|", {"id", "date", "doc_no", "ser_type", "ser", "desc"}.Select(Function(k) V.igFilter.GetRowValue(k))))
        Dim Lines = Enumerable.Range(1, V.fgMain.Rows.Count - 1).Select(Function(r) V.fgMain.GetDataDisplay(r, "AccName") & ":" & Val(V.fgMain(r, "Debit")) & "/" & Val(V.fgMain(r, "Credit")) & ":" & V.fgMain(r, "Ser")).ToList()
        Assert.Equal({"Cash:100/0:1", "Sales:0/100:1"}, Lines.OrderBy(Function(x) x).ToArray())
        Assert.Equal("2 100 100 1", String.Join(" ", {0, 1, 2, 4}.Select(Function(r) V.fgInfo(r, 1))))

        G.cmsAction.Items("Inv").PerformClick()
        Dim S = Application.OpenForms.OfType(Of St_Inv).Single()
        Assert.Equal("5|D5|Ali|n5", String.Join("|", {"id", "doc no", "customer", "notes"}.Select(Function(k) S.igFilter.GetRowValue(k))))
        Assert.Equal("Sales  [7]", S.igFilter.GetRowValue("ser"))
        Assert.Equal("مبيعات|01/02/2025|عملة 1  [1.0000]", S.Text & "|" & S.igFilter.GetRowValue("date") & "|" & S.igFilter.GetRowValue("cur"))
        Dim Inv = Enumerable.Range(1, S.fgMain.Rows.Count - 1).Select(Function(r) S.fgMain(r, "ItemName") & ":" & S.fgMain(r, "QtyText").ToString.Trim & ":" & S.fgMain(r, "Unit").ToString.Trim & ":" & S.fgMain(r, "Total")).ToList()
        Assert.Equal({"Ink:1:Bottle:20", "Pen:2 /5 /6:Box / Pack  / Piece:27.5"}, Inv.OrderBy(Function(x) x).ToArray())
        ' Lines 25.5 + 20 = 45.5 gross, less 0.5 discount 45, plus 2.5 tax 47.5, less 5 off the invoice 42.5.
        Assert.Equal("45.5 0.5 45 2.5 47.5 5 42.5", String.Join(" ", {0, 1, 2, 3, 4, 6, 7}.Select(Function(r) S.fgInfo(r, 1))))
        S.Close()

        Dim R2 = RowOf(G, "PurInvRef", "6")
        Assert.Equal("Batch,InvPur,Ch", Menu(G, R2))
        G.cmsAction.Items("InvPur").PerformClick()
        Dim P = Application.OpenForms.OfType(Of St_Inv).Single()
        Assert.Equal("6|Omar", P.igFilter.GetRowValue("id") & "|" & P.igFilter.GetRowValue("vendor"))
        ' The header rows a sales invoice was closed with do not hide the purchase invoice's vendor row.
        Assert.Contains("vendor", P.igFilter.GetUsedRows().Split("‚"c))
        G.cmsAction.Items("Ch").PerformClick()
        Assert.Equal("9", Application.OpenForms.OfType(Of Ch_Holder).Single().lID.Text)
        Assert.Empty(Boxes)
    End Sub

    ' An action stays disabled where its key is 0 (batch 3 has no invoice, holder or purchase), not among the
    ' report's allowed fields (HolderID left out) or empty (a subtotal row but its group's), and a disabled action opens nothing.
    <Fact>
    Public Sub RowActions_DisabledWithoutKey()
        Dim G = Grid("1‚BatchID‚MoveDate‚AccName‚Debit‚Credit‚InvID‚PurInvRef")
        Assert.Equal("Batch", Menu(G, RowOf(G, "BatchID", "3")))
        Dim R2 = RowOf(G, "PurInvRef", "6")
        Assert.Equal("Batch,InvPur", Menu(G, R2))
        Assert.Equal("Batch", Menu(G, If(R2 = RowOf(G, "BatchID", "2"), R2 + 1, R2 - 1)))
        G.cmsAction.Items("Ch").PerformClick()
        Assert.Empty(Application.OpenForms.OfType(Of Ch_Holder))
        ' A batch's subtotal row holds its batch and no other key.
        G.cmdNewForm.PerformClick()
        Prop(G, "Gr1Field", "معرف الصفحة")
        Assert.True(G.fgReport.Rows(G.fgReport.Rows.Fixed).IsNode)
        Assert.Equal("Batch", Menu(G, G.fgReport.Rows.Fixed))
    End Sub
#End Region

End Class

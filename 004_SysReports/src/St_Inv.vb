' Shows one stored invoice, identified by MyID, as a read-only report: a header panel of invoice
' fields, a grid of its detail lines and a summary grid of totals. Form_Load first reads the
' invoice type, because that type decides which header rows InitHeader adds and which query
' LoadInv runs. It then restores saved layouts, fills the header and lines in LoadInv, and lets
' ShowCounts add up the grid into the summary. The invoice type is also the key for the header
' layout saved on close, so each type keeps its own arrangement.
Imports C1.Win.C1FlexGrid
Imports DataAcessLib
Imports SolneRia.GenLib
Public Class St_Inv
    ''' <summary>
    ''' MyID must be set by the caller before the form loads, because every query filters on it.
    ''' </summary>
    Public MyID As Integer, IsReadOnly As Boolean
    Dim ttpMain As New ToolTip
    Dim FormIsLoading As Boolean = True
    ''' <summary>
    ''' Stays 0 if GetInvType fails, so no customer or vendor row is added and LoadInv falls to its
    ''' third query.
    ''' </summary>
    Dim CurInvType As Integer
    Dim CurInvTypeName As String

    Private Sub Form_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveFormDims(Me)
        SaveGridDims(fgMain, Me.Name)
        SaveSplitDims(spltMain, Me.Name)
        SaveIgDims(igFilter, Me.Name, CurInvType)
    End Sub

    Private Sub cmdExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    Private Sub Form_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.Reports
        Me.Text = Trans("فاتورة")

        ' ID and ItemID are kept but hidden. Qty holds the raw quantity that ShowCounts
        ' multiplies, while the visible QtyText column shows the split form.
        fgMain.Cols("ID").Visible = False
        fgMain.Cols("ItemID").Visible = False
        fgMain.Cols("Qty").Visible = False

        ' Spill lets long text run into empty neighbouring cells, including the fixed header row.
        fgMain.AllowMerging = AllowMergingEnum.Spill
        fgMain.AllowMergingFixed = AllowMergingEnum.Spill
        fgMain.Rows(0).AllowMerging = True

        ' GetInvType must come before InitHeader and LoadInv, since both branch on CurInvType.
        GetInvType()
        InitHeader()

        ' Saved sizes are restored before the data is loaded. FormClosing saves the same four
        ' layouts under Me.Name, the header's rows per invoice type (a customer or a vendor row).
        LoadFormDims(Me)
        LoadGridDims(fgMain, Me.Name)
        LoadSplitDims(spltMain, Me.Name)
        LoadIgDims(igFilter, Me.Name, CurInvType)
        LoadInv()
        FormIsLoading = False
        ' Runs a second time after LoadInv's own call. Its static flag keeps the summary labels
        ' from being rebuilt.
        ShowCounts()

        ttpMain.SetToolTip(cmdExit, MyMsgs._Exit)

    End Sub

    ''' <summary>
    ''' Reads InvType for the invoice, then looks up its display name in FixedGroupsItems and uses
    ''' that as the window title. This replaces the translated title set in Form_Load.
    ''' </summary>
    Private Sub GetInvType()
        Dim Prog As IDataAccess = GetDataEngin()
        Dim CurResult As ResultSet
        Try
            CurResult = Prog.GetData("SELECT InvType From InvMaster Where InvMaster.ID=" & MyID & " ")
            CurInvType = CurResult.ValueInt32("InvType")

            CurResult = Prog.GetData("SELECT [Name] AS InvTypeName From FixedGroupsItems WHERE GroupID=101 And InvType=" & CurInvType, False)
            CurInvTypeName = CurResult.ValueString("InvTypeName")
            Me.Text = CurInvTypeName

        Catch ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & ex.Message)

        End Try
        Prog.Close()

    End Sub
    ''' <summary>
    ''' Fixes the two side column widths, then adds one header row per invoice field. Keys such as
    ''' "doc no" and "cur" are the names LoadInv later writes to, so they must match.
    ''' </summary>
    Private Sub InitHeader()
        igFilter.SideColWidth1 = 90
        igFilter.SideColWidth2 = 70

        igFilter.AddRow("id", "", "x", Trans("معرف"), , , "New")
        igFilter.AddRow("date", "date", "d", Trans("التاريخ"), , , "New")
        igFilter.AddRow("doc no", "", "s", Trans("ر. مستند"), , , "New")
        igFilter.AddRow("ser", "ser", "s", Trans("المسلسل"), , , "New")
        ' Types 2 and 4 get a customer row and types 1 and 3 a vendor row, matching the joins in
        ' LoadInv. Any other type gets neither row.
        If CurInvType = 2 Or CurInvType = 4 Then
            igFilter.AddRow("customer", "", "s", Trans("العميل"), , , "New")
        ElseIf CurInvType = 1 Or CurInvType = 3 Then
            igFilter.AddRow("vendor", "", "s", Trans("المورد"), , , "New")
        End If
        igFilter.AddRow("cur", "", "s", Trans("العملة"), , , "New")
        igFilter.AddRow("disc", "", "n", Trans("الخصم"), , , "New")
        igFilter.AddRow("total", "", "n", Trans("الاجمالي"), , , "New")
        igFilter.AddRow("notes", "", "s", Trans("ملاحظات"), , , "New")

    End Sub

    ''' <summary>
    ''' Fills the header from InvMaster, then rebuilds the line grid from InvDetail, and finally
    ''' refreshes the summary.
    ''' </summary>
    Private Sub LoadInv()
        Dim Prog As IDataAccess = GetDataEngin()
        Dim CurResult As ResultSet
        Try
            If CurInvType = 2 Or CurInvType = 4 Then
                CurResult = Prog.GetData("SELECT InvMaster.ID, InvDate, DocNo, SystemCounters.Name As SerialTypeName, Serial, IsNull(Customers.Name,'') As CustName, Curency.Name As CurName, CurRate, DiscountCash, Notes, InvType     From InvMaster          Left Join Customers ON InvMaster.ClientVendorID=Customers.ID          Left Join Curency ON InvMaster.CurID=Curency.ID          Left Join SystemCounters ON InvMaster.SerialType=SystemCounters.ID " &
                                     "    Where InvMaster.ID=" & MyID & " ")
            ElseIf CurInvType = 1 Or CurInvType = 3 Then
                CurResult = Prog.GetData("SELECT InvMaster.ID, InvDate, DocNo, SystemCounters.Name As SerialTypeName, Serial, IsNull(Vendors.Name,'') As VendName, Curency.Name As CurName, CurRate, DiscountCash, Notes, InvType     From InvMaster          Left Join Vendors ON InvMaster.ClientVendorID=Vendors.ID          Left Join Curency ON InvMaster.CurID=Curency.ID          Left Join SystemCounters ON InvMaster.SerialType=SystemCounters.ID " &
                                         "    Where InvMaster.ID=" & MyID & " ")
            Else
                CurResult = Prog.GetData("SELECT InvMaster.ID, InvDate, DocNo, SystemCounters.Name As SerialTypeName, Serial, Curency.Name As CurName, CurRate, DiscountCash, Notes, InvType     From InvMaster          Left Join Curency ON InvMaster.CurID=Curency.ID          Left Join SystemCounters ON InvMaster.SerialType=SystemCounters.ID " &
                                         "    Where InvMaster.ID=" & MyID & " ")
            End If
            igFilter.SetRowValue("id", MyID)
            igFilter.SetRowValue("date", CurResult.ValueDateTime("InvDate"))
            igFilter.SetRowValue("doc no", CurResult.ValueString("DocNo"))
            ' Joins the serial type name and the number as "Name  [Serial]". In the same way, a
            ' currency rate of 3.75 shows as "Name  [3.7500]" through the N4 format.
            igFilter.SetRowValue("ser", $"{CurResult.ValueString("SerialTypeName")}  [{CurResult.ValueString("Serial")}]")
            igFilter.SetRowValue("cur", $"{CurResult.ValueString("CurName")}  [{CurResult.ValueDouble("CurRate"):N4}]")
            igFilter.SetRowValue("notes", CurResult.ValueString("Notes"))
            If CurInvType = 2 Or CurInvType = 4 Then
                igFilter.SetRowValue("customer", CurResult.ValueString("CustName"))
            ElseIf CurInvType = 1 Or CurInvType = 3 Then
                igFilter.SetRowValue("vendor", CurResult.ValueString("VendName"))
            End If

            ' The invoice-level discount goes into summary row 6 here, before ShowCounts reads it
            ' back to work out the net value.
            fgInfo(6, 1) = Math.Round(CurResult.ValueDouble("DiscountCash"), 2)

        Catch ex As Exception
            ' If the header fails, the connection is closed and the lines are not loaded.
            Prog.Close()
            SayErr(MyMsgs.Err & vbCrLf & ex.Message)
            Exit Sub
        End Try

        Try
            'Prepare default grid
            fgMain.Rows.Count = 1

            Dim MyResult As ResultSet
            MyResult = Prog.GetData("SELECT InvDetail.ID, StoreID, ItemID, Items.Sign As ItemSign, Items.Name As ItemName, Qty, Price, DiscountCash As DiscValue, InvDetail.SaleTaxPer As TaxValue, InvDetail.Notes, Stores.Name As StoreName,       Items.MainUnit, Items.MainUnitPack, Items.SubUnit, Items.SubUnitPack, Items.SmallUnit      FROM InvDetail          Left Join Items ON InvDetail.ItemID=Items.ID          Left Join Stores ON InvDetail.StoreID=Stores.ID " &
                                    $"     Where InvDetail.InvID={MyID} ")
            Dim MainQty As Double
            For J As Integer = 0 To MyResult.Count - 1
                MainQty = MyResult.ValueDouble("Qty", J)
                Dim Main As Double = GetQty(MainQty, MyResult.ValueInt32("MainUnitPack", J), MyResult.ValueInt32("SubUnitPack", J), 1)
                Dim Sub1 As Double = GetQty(MainQty, MyResult.ValueInt32("MainUnitPack", J), MyResult.ValueInt32("SubUnitPack", J), 2)
                Dim Sub2 As Double = GetQty(MainQty, MyResult.ValueInt32("MainUnitPack", J), MyResult.ValueInt32("SubUnitPack", J), 3)
                Dim QtyText As String = $"{Main} {IIf(Sub1 > 0 Or Sub2 > 0, $"/{Sub1}", "")} {IIf(Sub2 > 0, $"/{Sub2}", "")}"

                Dim Price As Double = MyResult.ValueDouble("Price", J)
                Dim Total As Double = MainQty * Price
                Dim DiscountValue As Double = MyResult.ValueDouble("DiscValue", J)
                ' The stored values are amounts, and percentages are derived from them. Take Qty
                ' 10 and Price 5: Total is 50, and a discount of 5 gives 10%. Total becomes 45,
                ' and a tax of 4.5 gives 10% of the discounted amount. The final Total is 49.5.
                Dim DiscountPer As Double = Math.Round(DiscountValue / Total * 100, 2)
                Total = Total - DiscountValue
                Dim TaxValue As Double = MyResult.ValueDouble("TaxValue", J)
                Dim TaxPer As Double = Math.Round(TaxValue / Total * 100, 2)
                Total = Total + TaxValue
                Dim UnitText As String = $"{MyResult.ValueString("MainUnit", J)} {IIf(Sub1 > 0 Or Sub2 > 0, $"/ {MyResult.ValueString("SubUnit", J)}", "")}  {IIf(Sub2 > 0, $"/ {MyResult.ValueString("SmallUnit", J)}", "")}"

                ' Each argument is built as a column key and its value joined by the "‚"
                ' character, not a plain comma. Ser numbers the lines from 1.
                fgAddItem(fgMain, "ID‚" & MyResult.ValueString("ID", J),
                              "Ser‚" & J + 1,
                              "ItemID‚" & MyResult.ValueString("ItemID", J),
                              "ItemSign‚" & MyResult.ValueString("ItemSign", J),
                              "ItemName‚" & MyResult.ValueString("ItemName", J),
                              "Qty‚" & MainQty,
                              "QtyText‚" & QtyText,
                              "Unit‚" & UnitText,
                              "Price‚" & MyResult.ValueDouble("Price", J),
                              "DiscPer‚" & DiscountPer,
                              "DiscValue‚" & DiscountValue,
                              "TaxPer‚" & TaxPer,
                              "TaxValue‚" & TaxValue,
                              "Total‚" & Total,
                              "Store‚" & MyResult.ValueString("StoreName", J),
                              "Notes‚" & MyResult.ValueString("Notes", J)
                              )
            Next

        Catch ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & ex.Message)
        End Try
        Prog.Close()

        ShowCounts()
    End Sub

    ''' <summary>
    ''' Fills the eight-row summary grid from the line grid. Row 5 is an empty grey separator.
    ''' </summary>
    Sub ShowCounts()
        ' Static keeps its value across calls, so the label column and the row layout are set up
        ' only on the first call.
        Static FormatedInfo As Boolean

        If FormatedInfo = False Then
            FormatedInfo = True
            fgInfo.Rows.Count = 8
            fgInfo.Cols.Fixed = 0
            fgInfo.Rows.Fixed = 0

            fgInfo(0, 0) = "الاجمالي"
            fgInfo(1, 0) = "الخصم"
            fgInfo(2, 0) = "الاجمالي بعد الخصم"
            fgInfo(3, 0) = "الضريبة"
            fgInfo(4, 0) = "الاجمالي بعد الضريبة"
            fgInfo.Rows(5).Height = 8
            fgInfo.Rows(5).StyleNew.BackColor = Color.Gray
            fgInfo(6, 0) = "خصم الفاتورة"
            fgInfo(7, 0) = "صافي القيمة"
        End If

        Dim Total As Double = 0
        Dim Disc As Double = 0
        Dim AfterDisc As Double = 0
        Dim Tax As Double = 0
        Dim NetVal As Double = 0

        ' Starts at 1 to skip the header row. Val turns an empty or non-numeric cell into 0. The
        ' total is taken before discount and tax (quantity × price), as the rows below subtract and add them.
        For J As Integer = 1 To fgMain.Rows.Count - 1
            Total = Total + Val(fgMain(J, "Qty")) * Val(fgMain(J, "Price"))
            Disc = Disc + Val(fgMain(J, "DiscValue"))
            Tax = Tax + Val(fgMain(J, "TaxValue"))
        Next

        AfterDisc = Total - Disc
        NetVal = AfterDisc + Tax

        fgInfo(0, 1) = System.Math.Round(Total, 2)
        fgInfo(1, 1) = System.Math.Round(Disc, 2)

        fgInfo(2, 1) = System.Math.Round(AfterDisc, 2)
        fgInfo(3, 1) = System.Math.Round(Tax, 2)
        fgInfo(4, 1) = System.Math.Round(NetVal, 2)
        ' Net value minus the invoice discount from row 6. For example, 49.5 − 2 gives 47.5. Row 6
        ' is read back with Val, so an empty cell counts as 0.
        fgInfo(7, 1) = System.Math.Round(NetVal - Val(fgInfo(6, 1)), 2)
        ' Discount rows are green and the tax row is red. The final net row gets a grey
        ' background.
        fgInfo.Rows(1).StyleNew.ForeColor = Color.Green
        fgInfo.Rows(6).StyleNew.ForeColor = Color.Green
        fgInfo.Rows(3).StyleNew.ForeColor = Color.Red
        fgInfo.Rows(7).StyleNew.BackColor = Color.LightGray

    End Sub

End Class

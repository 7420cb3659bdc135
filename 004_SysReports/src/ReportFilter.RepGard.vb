' Builds a stock balance of items per store from invoice movements and shows it either as a
' Crystal report or in a ReportGrid window. RepGard reads filter values from igMainFilter and
' turns them into two SQL fragments. One fragment restricts movement rows inside a grouped
' subquery; the other restricts items in the outer query. After a DataSet is filled from SQL
' Server, each balance is split into main, sub and small unit quantities plus a display text.
' ShowType picks the output path, and both paths read the same filled table, so the unit breakdown
' must run before either one.
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

#Region "Reports"


    ''' <summary>
    ''' ShowType "Rep" takes the Crystal path; any other value takes the grid path. The method opens
    ''' its own connection from SysDbConnection and closes it in the Finally block, so callers need
    ''' not supply one. Filter values come only from igMainFilter rows looked up by key text, so
    ''' those keys must match the rows defined in the filter grid.
    ''' </summary>
    Private Sub RepGard(ShowType As String)
        Dim MoveYears As String
        Dim MoveDate As String
        Dim MoveDateFrom As String
        Dim MoveDateTo As String
        Dim StoreGroupID As Long
        Dim StoreID As Long
        Dim ItemClassID As Long
        Dim ItemID As Long
        Dim sSQL As String
        Dim sSQLT As String
        Dim RepTitle As String
        Dim RepFilter As String
        Dim rep As ReportDocument
        Dim Rows As SqlClient.SqlDataReader
        Dim Rows2 As SqlClient.SqlDataReader
        Dim repRowsList As ArrayList

        Dim I As Integer
        Dim J As Integer
        Dim iID As Long
        Dim LastID As Long
        Dim Lvl As Integer
        Dim Lvl2 As Integer
        Dim wObj As ReportGrid
        ' Declared with upper bound 20, giving indexes 0 to 20. The loops use 1 to 20 so each
        ' index maps to the Items.GroupID column with the same number, and index 0 stays unused.
        Dim ItemCats(20) As Integer
        ' Same layout as ItemCats: indexes 1 to 10 pair with Items.Spec1 to Spec10 and with
        ' parameters @Spec1 to @Spec10.
        Dim ItemSpecs(10) As String

        ' Both fragments start empty and grow only by pieces that begin with " And ", so they can
        ' follow a fixed first condition. An empty fragment leaves that side of the query
        ' unfiltered.
        Dim ItemFilterSQL As String = ""
        ' DBsFilterSQL goes inside the grouped movement subquery, so it limits which invoice lines
        ' are summed. ItemFilterSQL goes in the outer Where and removes whole result rows after
        ' summing.
        Dim DBsFilterSQL As String = ""

        ' Dates stay as raw text; an empty string leaves that end of the range open.
        MoveDateFrom = igMainFilter.GetRowValue("move date f")
        MoveDateTo = igMainFilter.GetRowValue("move date t")

        ' Val returns 0 for a blank or non-numeric value, and each filter below is added only when
        ' its ID is greater than 0, so 0 means no filter. A value of "7", for example, gives
        ' StoreGroupID 7 and adds the clause on Stores.GroupID.
        StoreGroupID = Val(igMainFilter.GetRowValue("store group"))
        StoreID = Val(igMainFilter.GetRowValue("store id"))
        ItemClassID = Val(igMainFilter.GetRowValue("item class"))
        ItemID = Val(igMainFilter.GetRowValue("item name"))

        ' Reads "item cat 1" to "item cat 20"; a blank entry yields 0 and adds no clause.
        For I = 1 To 20
            ItemCats(I) = Val(igMainFilter.GetRowValue("item cat " & I))
        Next
        ' Spec filters stay as strings because they are compared as text and bound as parameters
        ' rather than parsed as numbers.
        For I = 1 To 10
            ItemSpecs(I) = igMainFilter.GetRowValue("item spec " & I)
        Next
        ' Each date bound is checked on its own, so a single bound gives a one-sided range: only a
        ' from date yields InvDate >= that date with no upper limit. Both comparisons are
        ' inclusive. Each value is formatted by GeneralLib.DBDateFormat and placed straight into
        ' the SQL text.
        If MoveDateFrom <> "" Or MoveDateTo <> "" Then
            If MoveDateFrom <> "" Then
                DBsFilterSQL &= " And InvMaster.InvDate>=" & GeneralLib.DBDateFormat(MoveDateFrom, False) & " "
            End If
            If MoveDateTo <> "" Then
                DBsFilterSQL &= " And InvMaster.InvDate<=" & GeneralLib.DBDateFormat(MoveDateTo, False) & " "
            End If
        End If

        ' IDs are Long values, so they enter the SQL text as plain digits.
        If StoreID > 0 Then
            DBsFilterSQL &= " And (InvDetail.StoreID=" & StoreID & ") "
        End If

        ' This works inside the subquery because Stores is joined there on InvDetail.StoreID. The
        ' outer query joins Stores again only to read the store name.
        If StoreGroupID > 0 Then
            DBsFilterSQL &= " And (Stores.GroupID=" & StoreGroupID & ") "
        End If

        ' Placed on the movement side, so only that item's invoice lines are summed.
        If ItemID > 0 Then
            DBsFilterSQL &= " And (InvDetail.ItemID=" & ItemID & ") "
        End If

        ' Exact match on the item's own ItemClassID. An item in any other class is not matched,
        ' even one whose class TreeIndex starts with this class's index.
        If ItemClassID > 0 Then
            ItemFilterSQL &= " And (Items.ItemClassID=" & ItemClassID & ") "
        End If

        ' Each nonzero category adds its own clause, and the clauses combine with And. For
        ' example, ItemCats(3)=5 and ItemCats(7)=2 give Items.GroupID3=5 and Items.GroupID7=2, and
        ' an item must satisfy both.
        For I = 1 To 20
            If ItemCats(I) > 0 Then
                ItemFilterSQL &= " And (Items.GroupID" & I & "=" & ItemCats(I) & ") "
            End If
        Next

        ' Blank or whitespace-only specs are skipped. Each kept spec adds a placeholder @SpecN
        ' instead of its text. The matching parameter is added after the adapter is built, using
        ' the same test, so the two loops must stay in step or the query would reference a
        ' parameter that was never supplied.
        For I = 1 To 10
            If ItemSpecs(I) IsNot Nothing AndAlso ItemSpecs(I).Trim <> "" Then
                ItemFilterSQL &= " And (Items.Spec" & I & "=@Spec" & I & ") "
            End If
        Next

        ' Inner subquery aliased Gard. It sums Qty times SumSign for each store, item and Mark,
        ' where SumSign comes from StMovesSumType matched on the invoice's InvType, so each
        ' invoice type adds or subtracts. Only lines with ItemType=1 count. A line whose InvType
        ' has no StMovesSumType row gives a NULL product, which SUM ignores. Mark is grouped but
        ' not selected outward, so one store and item can yield several rows, one per distinct
        ' Mark.
        sSQL = " (SELECT InvDetail.StoreID, " _
            & " InvDetail.ItemID, InvDetail.Mark, " _
            & " Sum([Qty]*SumSign) AS Q " _
            & "     FROM InvDetail " _
            & "          Left Join InvMaster ON InvMaster.ID = InvDetail.InvID " _
            & "          Left Join StMovesSumType ON InvMaster.InvType = StMovesSumType.InvType " _
            & "          Left Join Stores ON InvDetail.StoreID=Stores.ID " _
            & "     Where InvDetail.ItemType=1 " & DBsFilterSQL _
            & "    GROUP BY InvDetail.StoreID, InvDetail.ItemID, InvDetail.Mark ) As Gard "

        ' Q1, Q2, Q3 and QText are constant slots that the loop below overwrites. TreeCode1 to
        ' TreeCode5 are the first 5, 10, 15, 20 and 25 characters of TreeIndex. For the
        ' ancestor-name joins, TreeIndex is padded with 25 dashes, so a prefix longer than the
        ' index is filled with dashes rather than cut short. For a 10-character index, level 1
        ' matches its first 5 characters, level 2 the whole index, and level 3 the index plus five
        ' dashes. ItemFilterSQL follows the always-true (1=1), and ordering by TreeIndex keeps
        ' each class branch together.
        sSQLT = " Select Gard.Q, 0 As Q1, 0 As Q2, 0 As Q3, '' As QText, Gard.StoreID, Stores.Name As StoreName, Gard.ItemID, ItemsClass.TreeIndex, ItemsClass.Name As TreeName,  " _
            & " SUBSTRING(ItemsClass.TreeIndex,1,5) As TreeCode1, " _
            & " SUBSTRING(ItemsClass.TreeIndex,1,10) As TreeCode2, " _
            & " SUBSTRING(ItemsClass.TreeIndex,1,15) As TreeCode3, " _
            & " SUBSTRING(ItemsClass.TreeIndex,1,20) As TreeCode4, " _
            & " SUBSTRING(ItemsClass.TreeIndex,1,25) As TreeCode5,  " _
            & " ItemsClass_1.Name As TreeName1, ItemsClass_2.Name As TreeName2, " _
            & " ItemsClass_3.Name As TreeName3, ItemsClass_4.Name As TreeName4, " _
            & " ItemsClass_5.Name As TreeName5,  " _
            & " Items.Name As ItemName, Items.Sign As ItemSign, Items.ItemClassID, " _
            & " Items.BarCode, Items.MainUnit, Items.SubUnit, Items.SmallUnit, " _
            & " Items.MainUnitPack, Items.SubUnitPack, Items.PhotoPath, Items.SaleTaxPer, " _
            & " Items.SellPrice1, Items.SellPrice2, Items.SellPrice3, Items.SellPrice4, " _
            & " Items.SellPrice5, Items.SellPrice6, Items.SellPrice7, Items.SellPrice8, " _
            & " Items.SellPrice9, Items.SellPrice10, Items.MinPurchasePrice1, " _
            & " Items.MinPurchasePrice2, Items.MinPurchasePrice3, Items.MinPurchasePrice4, " _
            & " Items.MinPurchasePrice5,  " _
            & " Items.MaxPurchasePrice1, Items.MaxPurchasePrice2, Items.MaxPurchasePrice3, " _
            & " Items.MaxPurchasePrice4, Items.MaxPurchasePrice5, Items.AveragePrice1, " _
            & " Items.AveragePrice2, Items.AveragePrice3, Items.AveragePrice4, " _
            & " Items.AveragePrice5, Items.LastPurchasePrice1, Items.LastPurchasePrice2, " _
            & " Items.LastPurchasePrice3, Items.LastPurchasePrice4, Items.LastPurchasePrice5,  " _
            & " Items.StandardPrice, Items.MinQty, Items.MaxQty, Items.ReOrderQty, " _
            & " Items.Commissionable, Items.SerialNo, Items.Used, Items.Notes, Items.Spec1, " _
            & " Items.Spec2, Items.Spec3, Items.Spec4, Items.Spec5, Items.Spec6, " _
            & " Items.Spec7, Items.Spec8, Items.Spec9, Items.Spec10, Items.MinDate1, " _
            & " Items.MinDate2, Items.MinDate3, Items.MinDate4, Items.MinDate5, " _
            & " Items.MaxDate1, Items.MaxDate2, Items.MaxDate3, Items.MaxDate4, " _
            & " Items.MaxDate5,  " _
            & " Items.LastDate1, Items.LastDate2, Items.LastDate3, Items.LastDate4, " _
            & " Items.LastDate5, Items.PriceType, Items.ReCalDate, Items.SubPrice, " _
            & " Items.SmallPrice, Items.SubBarcode, Items.SmallBarcode, " _
            & " Items.DaysBeforeExpire, Items.LName, Items.LMainUnit, Items.FUnit, " _
            & " Items.LSubUnit, Items.LSmallUnit,  " _
            & " Items.GroupID1, Items.GroupID2,  Items.GroupID3,  Items.GroupID4, " _
            & " Items.GroupID5,  Items.GroupID6, Items.GroupID7, Items.GroupID8, " _
            & " Items.GroupID9, Items.GroupID10, Items.GroupID11, Items.GroupID12, " _
            & " Items.GroupID13, Items.GroupID14, Items.GroupID15, Items.GroupID16," _
            & " Items.GroupID17, Items.GroupID18, Items.GroupID19, Items.GroupID20," _
            & "  " _
            & " Gr1.Name As Group1, " _
            & " Gr2.Name As Group2, " _
            & " Gr3.Name As Group3, " _
            & " Gr4.Name As Group4, " _
            & " Gr5.Name As Group5, " _
            & " Gr6.Name As Group6, " _
            & " Gr7.Name As Group7, " _
            & " Gr8.Name As Group8, " _
            & " Gr9.Name As Group9, " _
            & " Gr10.Name As Group10, " _
            & " Gr11.Name As Group11, " _
            & " Gr12.Name As Group12, " _
            & " Gr13.Name As Group13, " _
            & " Gr14.Name As Group14, " _
            & " Gr15.Name As Group15, " _
            & " Gr16.Name As Group16, " _
            & " Gr17.Name As Group17, " _
            & " Gr18.Name As Group18, " _
            & " Gr19.Name As Group19, " _
            & " Gr20.Name As Group20 " _
            & " From " & sSQL _
            & " Left Join Items ON Items.ID=Gard.ItemID " _
            & "  " _
            & "  Left Join Stores ON Stores.ID=Gard.StoreID  " _
            & "  Left Join ItemsClass ON ItemsClass.ID=Items.ItemClassID " _
            & "  Left Join ItemsClass As ItemsClass_1 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,5)=ItemsClass_1.TreeIndex " _
            & "  Left Join ItemsClass As ItemsClass_2 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,10)=ItemsClass_2.TreeIndex " _
            & "  Left Join ItemsClass As ItemsClass_3 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,15)=ItemsClass_3.TreeIndex " _
            & "  Left Join ItemsClass As ItemsClass_4 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,20)=ItemsClass_4.TreeIndex " _
            & "  Left Join ItemsClass As ItemsClass_5 On SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,25)=ItemsClass_5.TreeIndex  " _
            & "  Left Join ItemsGroups As Gr1 ON Gr1.ID=Items.GroupID1 " _
            & "  Left Join ItemsGroups As Gr2 ON Gr2.ID=Items.GroupID2 " _
            & "  Left Join ItemsGroups As Gr3 ON Gr3.ID=Items.GroupID3 " _
            & "  Left Join ItemsGroups As Gr4 ON Gr4.ID=Items.GroupID4 " _
            & "  Left Join ItemsGroups As Gr5 ON Gr5.ID=Items.GroupID5 " _
            & "  Left Join ItemsGroups As Gr6 ON Gr6.ID=Items.GroupID6 " _
            & "  Left Join ItemsGroups As Gr7 ON Gr7.ID=Items.GroupID7 " _
            & "  Left Join ItemsGroups As Gr8 ON Gr8.ID=Items.GroupID8 " _
            & "  Left Join ItemsGroups As Gr9 ON Gr9.ID=Items.GroupID9 " _
            & "  Left Join ItemsGroups As Gr10 ON Gr10.ID=Items.GroupID10 " _
            & "  Left Join ItemsGroups As Gr11 On Gr11.ID=Items.GroupID11  " _
            & "  Left Join ItemsGroups As Gr12 ON Gr12.ID=Items.GroupID12 " _
            & "  Left Join ItemsGroups As Gr13 ON Gr13.ID=Items.GroupID13 " _
            & "  Left Join ItemsGroups As Gr14 ON Gr14.ID=Items.GroupID14 " _
            & "  Left Join ItemsGroups As Gr15 ON Gr15.ID=Items.GroupID15 " _
            & "  Left Join ItemsGroups As Gr16 ON Gr16.ID=Items.GroupID16 " _
            & "  Left Join ItemsGroups As Gr17 ON Gr17.ID=Items.GroupID17 " _
            & "  Left Join ItemsGroups As Gr18 ON Gr18.ID=Items.GroupID18 " _
            & "  Left Join ItemsGroups As Gr19 ON Gr19.ID=Items.GroupID19 " _
            & "  Left Join ItemsGroups As Gr20 ON Gr20.ID=Items.GroupID20 " _
            & " Where (1=1) " & ItemFilterSQL _
            & " Order By ItemsClass.TreeIndex "

        ' The connection is opened before the Try, so a failure to open propagates without
        ' reaching the Finally. Once it is open, the Finally closes it on every path.
        Dim sqlConx As New SqlClient.SqlConnection
        Dim sqlCmd As New SqlClient.SqlCommand
        sqlConx.ConnectionString = SysDbConnection
        sqlConx.Open()
        Try
        sqlCmd.Connection = sqlConx
        ' The adapter and DataSets are declared inside the Try, so the disposal calls at its end
        ' can reach them but the Finally cannot.
        Dim MyDataAdapter As SqlDataAdapter = New SqlDataAdapter
        Dim MyDs As DataSet = New DataSet
        Dim DBDsFilters As DataSet = New DataSet

        ' The adapter is given the open connection. Fill leaves an already open connection open,
        ' so the same connection stays usable until it is closed later.
        MyDataAdapter = New SqlDataAdapter(sSQLT, sqlConx)
        ' Adds @Spec1 to @Spec10 only for the specs that put a placeholder into ItemFilterSQL,
        ' using the same non-blank test. The untrimmed text is bound, so leading spaces typed in
        ' the filter take part in the comparison.
        For I = 1 To 10
            If ItemSpecs(I) IsNot Nothing AndAlso ItemSpecs(I).Trim <> "" Then
                MyDataAdapter.SelectCommand.Parameters.AddWithValue("@Spec" & I, ItemSpecs(I))
            End If
        Next
        ' Fill puts the result in MyDs.Tables(0). With no rows, the loops below do nothing, and
        ' the outputs get an empty table or only the header row.
        MyDataAdapter.Fill(MyDs)
        ' DataSet.Copy gives a separate set with both structure and data. The unit columns are
        ' written into this copy, and it is the one handed to both outputs.
        DBDsFilters = MyDs.Copy

        ' Splits each balance Q, counted in main units, into whole main units, sub units and small
        ' units. The arithmetic treats MainUnitPack as sub units per main unit and SubUnitPack as
        ' small units per sub unit.
        For Each aRow As DataRow In DBDsFilters.Tables(0).Rows
            ' Q arrives as the signed sum from the subquery. The pack sizes are read through SafeN
            ' into Integer variables, so a fractional pack value is rounded to a whole number.
            Dim myQty As Double = SafeN(aRow("Q"))
            Dim MainUnits As Integer = SafeN(aRow("MainUnitPack"))
            Dim SubUnits As Integer = SafeN(aRow("SubUnitPack"))
            ' A MainUnitPack of 1 keeps the main quantity with up to two decimals; otherwise it is
            ' cut to a whole number. Rounding to 8 places before Int keeps a value such as
            ' 2.9999999999 from dropping to 2. Int rounds toward minus infinity, so a Q of -2.5
            ' with pack 12 gives -3 main units and 6 sub units.
            Dim MainUnitsQty As Double = IIf(MainUnits = 1, Math.Round(myQty, 2), Int(Math.Round(myQty, 8)))
            ' The main-unit remainder times MainUnitPack gives sub units, made whole unless
            ' SubUnitPack is 1. Example: Q 2.7625 with MainUnitPack 12 and SubUnitPack 10 gives
            ' main 2, then 0.7625 × 12 = 9.15, so sub is 9.
            Dim SubUnitsQty As Double = IIf(SubUnits = 1, (myQty - MainUnitsQty) * MainUnits, Int(Math.Round((myQty - MainUnitsQty) * MainUnits, 6)))
            ' Whatever remains after the main and sub units, expressed in small units. For the
            ' example above, (2.7625 − 2 − 9/12) × 10 × 12 = 0.0125 × 120 = 1.5. A MainUnitPack of
            ' 0 gives 0 here, and the sub line also yields 0 because it multiplies by 0.
            Dim SmallUnitsQty As Double = IIf(MainUnits = 0, 0, (myQty - MainUnitsQty - SubUnitsQty / MainUnits) * SubUnits * MainUnits)
            ' Written into the constant columns from the query, so every row already has a slot
            ' for these values.
            aRow("Q1") = MainUnitsQty
            aRow("Q2") = SubUnitsQty
            aRow("Q3") = SmallUnitsQty

            ' Each part shows as a whole number when it has no fraction, otherwise rounded to two
            ' decimals. Sub and small parts are appended after " / " only when greater than 0. The
            ' example above reads "2 / 9 / 1.5", and a Q of exactly 3 reads "3".
            aRow("QText") = IIf(MainUnitsQty = Int(MainUnitsQty), Int(MainUnitsQty), Math.Round(MainUnitsQty, 2)) _
                & IIf(SubUnitsQty > 0, " / " & IIf(SubUnitsQty = Int(SubUnitsQty), Int(SubUnitsQty), Math.Round(SubUnitsQty, 2)), "") _
                & IIf(SmallUnitsQty > 0, " / " & IIf(SmallUnitsQty = Int(SmallUnitsQty), Int(SmallUnitsQty), Math.Round(SmallUnitsQty, 2)), "")

        Next

        ' "Rep" sends the table to a Crystal Reports document; every other ShowType value builds
        ' string rows for ReportGrid.
        If ShowType = "Rep" Then
            rep = New ReportDocument()
            ' The report file comes from the path in ReportName; its fields are bound to
            ' DBDsFilters.Tables(0) two lines below.
            rep.Load(ReportName)
            GeneralLib.GetNamedItem(SafeS(rep.SummaryInfo.ReportComments), "SqlCat", vbCrLf, ":")
            ' The table passed here carries the computed Q1, Q2, Q3 and QText values along with
            ' the query columns.
            rep.SetDataSource(DBDsFilters.Tables(0))


            ' GetFilterText gives the filter description shown on the report.
            RepFilter = igMainFilter.GetFilterText
            ' A separator character is appended only when the text is not blank, so an empty
            ' filter stays empty.
            RepFilter = RepFilter & IIf(RepFilter.Trim = "", "", "‚")
            SetReportFormula(rep, "RepFilterText", RepFilter, True)
            ' ReportShow receives the loaded document and this form's caption. On this path the
            ' connection is closed only by the Finally.
            ReportShow.MyRepDoc = rep
            ReportShow.Text = Me.Text
            ' Show opens the window without waiting for it to close, so the method goes straight
            ' on to disposal and the Finally.
            ReportShow.Show()
        Else
            ' Rows for ReportGrid are plain string arrays in an ArrayList, with the header array
            ' first.
            repRowsList = New ArrayList

            Try

                ' Column names in the order the row arrays are built. Position N here names value
                ' N in every row, so adding or moving a column means changing both arrays at the
                ' same position.
                Dim CI() As String = New String() {
                            "Q",
                            "Q1",
                            "Q2",
                            "Q3",
                            "QText",
                            "StoreID",
                            "StoreName",
                            "ItemID",
                            "TreeIndex",
                            "TreeName",
                            "TreeCode1",
                            "TreeCode2",
                            "TreeCode3",
                            "TreeCode4",
                            "TreeCode5",
                            "TreeName1",
                            "TreeName2",
                            "TreeName3",
                            "TreeName4",
                            "TreeName5",
                            "ItemName",
                            "ItemSign",
                            "ItemClassID",
                            "BarCode",
                            "MainUnit",
                            "SubUnit",
                            "SmallUnit",
                            "MainUnitPack",
                            "SubUnitPack",
                            "PhotoPath",
                            "SaleTaxPer",
                            "SellPrice1",
                            "SellPrice2",
                            "SellPrice3",
                            "SellPrice4",
                            "SellPrice5",
                            "SellPrice6",
                            "SellPrice7",
                            "SellPrice8",
                            "SellPrice9",
                            "SellPrice10",
                            "MinPurchasePrice1",
                            "MinPurchasePrice2",
                            "MinPurchasePrice3",
                            "MinPurchasePrice4",
                            "MinPurchasePrice5",
                            "MaxPurchasePrice1",
                            "MaxPurchasePrice2",
                            "MaxPurchasePrice3",
                            "MaxPurchasePrice4",
                            "MaxPurchasePrice5",
                            "AveragePrice1",
                            "AveragePrice2",
                            "AveragePrice3",
                            "AveragePrice4",
                            "AveragePrice5",
                            "LastPurchasePrice1",
                            "LastPurchasePrice2",
                            "LastPurchasePrice3",
                            "LastPurchasePrice4",
                            "LastPurchasePrice5",
                            "StandardPrice",
                            "MinQty",
                            "MaxQty",
                            "ReOrderQty",
                            "Commissionable",
                            "SerialNo",
                            "Used",
                            "Notes",
                            "Spec1",
                            "Spec2",
                            "Spec3",
                            "Spec4",
                            "Spec5",
                            "Spec6",
                            "Spec7",
                            "Spec8",
                            "Spec9",
                            "Spec10",
                            "MinDate1",
                            "MinDate2",
                            "MinDate3",
                            "MinDate4",
                            "MinDate5",
                            "MaxDate1",
                            "MaxDate2",
                            "MaxDate3",
                            "MaxDate4",
                            "MaxDate5",
                            "LastDate1",
                            "LastDate2",
                            "LastDate3",
                            "LastDate4",
                            "LastDate5",
                            "PriceType",
                            "ReCalDate",
                            "SubPrice",
                            "SmallPrice",
                            "SubBarcode",
                            "SmallBarcode",
                            "DaysBeforeExpire",
                            "LName",
                            "LMainUnit",
                            "FUnit",
                            "LSubUnit",
                            "LSmallUnit",
                            "GroupID1",
                            "GroupID2",
                            "GroupID3",
                            "GroupID4",
                            "GroupID5",
                            "GroupID6",
                            "GroupID7",
                            "GroupID8",
                            "GroupID9",
                            "GroupID10",
                            "GroupID11",
                            "GroupID12",
                            "GroupID13",
                            "GroupID14",
                            "GroupID15",
                            "GroupID16",
                            "GroupID17",
                            "GroupID18",
                            "GroupID19",
                            "GroupID20",
                            "Group1",
                            "Group2",
                            "Group3",
                            "Group4",
                            "Group5",
                            "Group6",
                            "Group7",
                            "Group8",
                            "Group9",
                            "Group10",
                            "Group11",
                            "Group12",
                            "Group13",
                            "Group14",
                            "Group15",
                            "Group16",
                            "Group17",
                            "Group18",
                            "Group19",
                            "Group20"
                        }

                ' The header goes in first, so data rows start at index 1 of repRowsList.
                repRowsList.Add(CI)

                ' Walks the same rows the Crystal path would use, after the unit columns have been
                ' filled.
                For Each MyRow As DataRow In DBDsFilters.Tables(0).Rows
                    ' Each value is converted into a String element. Most fields pass through
                    ' SafeS, SafeN or SafeDbDateStr, while Q1, Q2, Q3, QText, StoreID and ItemID
                    ' are taken as stored. The trailing number comments give each position and
                    ' follow the CI order.
                    Dim RowDet As String() = New String() {
                            SafeN(MyRow("Q")),                                  ' 00 Qty
                            MyRow("Q1"),                                        ' 01 Qty
                            MyRow("Q2"),                                        ' 02 Qty
                            MyRow("Q3"),                                        ' 03 Qty
                            MyRow("QText"),                                     ' 04 Qty
                            MyRow("StoreID"),                                   ' 05 id
                            SafeS(MyRow("StoreName")),                          ' 06 String(50)
                            MyRow("ItemID"),                                    ' 07 id
                            SafeS(MyRow("TreeIndex")),                          ' 08 String(50)
                            SafeS(MyRow("TreeName")),                           ' 09 String(50)
                            SafeS(MyRow("TreeCode1")),                          ' 10 String(50)
                            SafeS(MyRow("TreeCode2")),                          ' 11 String(50)
                            SafeS(MyRow("TreeCode3")),                          ' 12 String(50)
                            SafeS(MyRow("TreeCode4")),                          ' 13 String(50)
                            SafeS(MyRow("TreeCode5")),                          ' 14 String(50)
                            SafeS(MyRow("TreeName1")),                          ' 15 String(50)
                            SafeS(MyRow("TreeName2")),                          ' 16 String(50)
                            SafeS(MyRow("TreeName3")),                          ' 17 String(50)
                            SafeS(MyRow("TreeName4")),                          ' 18 String(50)
                            SafeS(MyRow("TreeName5")),                          ' 19 String(50)
                            SafeS(MyRow("ItemName")),                           ' 20 String(100)
                            SafeS(MyRow("ItemSign")),                           ' 21 String(100)
                            SafeN(MyRow("ItemClassID")),                        ' 22 id
                            SafeS(MyRow("BarCode")),                            ' 23 String(30)
                            SafeS(MyRow("MainUnit")),                           ' 24 String(30)
                            SafeS(MyRow("SubUnit")),                            ' 25 String(30)
                            SafeS(MyRow("SmallUnit")),                          ' 26 String(30)
                            SafeN(MyRow("MainUnitPack")),                       ' 27 money
                            SafeN(MyRow("SubUnitPack")),                        ' 28 money
                            SafeS(MyRow("PhotoPath")),                          ' 29 String(250)
                            SafeN(MyRow("SaleTaxPer")),                         ' 30 money
                            SafeN(MyRow("SellPrice1")),                         ' 31 money
                            SafeN(MyRow("SellPrice2")),                         ' 32 money
                            SafeN(MyRow("SellPrice3")),                         ' 33 money
                            SafeN(MyRow("SellPrice4")),                         ' 34 money
                            SafeN(MyRow("SellPrice5")),                         ' 35 money
                            SafeN(MyRow("SellPrice6")),                         ' 36 money
                            SafeN(MyRow("SellPrice7")),                         ' 37 money
                            SafeN(MyRow("SellPrice8")),                         ' 38 money
                            SafeN(MyRow("SellPrice9")),                         ' 39 money
                            SafeN(MyRow("SellPrice10")),                        ' 40 money
                            SafeN(MyRow("MinPurchasePrice1")),                  ' 41 money
                            SafeN(MyRow("MinPurchasePrice2")),                  ' 42 money
                            SafeN(MyRow("MinPurchasePrice3")),                  ' 43 money
                            SafeN(MyRow("MinPurchasePrice4")),                  ' 44 money
                            SafeN(MyRow("MinPurchasePrice5")),                  ' 45 money
                            SafeN(MyRow("MaxPurchasePrice1")),                  ' 46 money
                            SafeN(MyRow("MaxPurchasePrice2")),                  ' 47 money
                            SafeN(MyRow("MaxPurchasePrice3")),                  ' 48 money
                            SafeN(MyRow("MaxPurchasePrice4")),                  ' 49 money
                            SafeN(MyRow("MaxPurchasePrice5")),                  ' 50 money
                            SafeN(MyRow("AveragePrice1")),                      ' 51 money
                            SafeN(MyRow("AveragePrice2")),                      ' 52 money
                            SafeN(MyRow("AveragePrice3")),                      ' 53 money
                            SafeN(MyRow("AveragePrice4")),                      ' 54 money
                            SafeN(MyRow("AveragePrice5")),                      ' 55 money
                            SafeN(MyRow("LastPurchasePrice1")),                 ' 56 money
                            SafeN(MyRow("LastPurchasePrice2")),                 ' 57 money
                            SafeN(MyRow("LastPurchasePrice3")),                 ' 58 money
                            SafeN(MyRow("LastPurchasePrice4")),                 ' 59 money
                            SafeN(MyRow("LastPurchasePrice5")),                 ' 60 money
                            SafeN(MyRow("StandardPrice")),                      ' 61 money
                            SafeN(MyRow("MinQty")),                             ' 62 money
                            SafeN(MyRow("MaxQty")),                             ' 63 money
                            SafeN(MyRow("ReOrderQty")),                         ' 64 money
                            SafeN(MyRow("Commissionable")),                     ' 65 int
                            SafeN(MyRow("SerialNo")),                           ' 66 int
                            SafeN(MyRow("Used")),                               ' 67 int
                            SafeS(MyRow("Notes")),                              ' 68 String(250)
                            SafeS(MyRow("Spec1")),                              ' 69 String(111)
                            SafeS(MyRow("Spec2")),                              ' 70 String(111)
                            SafeS(MyRow("Spec3")),                              ' 71 String(111)
                            SafeS(MyRow("Spec4")),                              ' 72 String(111)
                            SafeS(MyRow("Spec5")),                              ' 73 String(111)
                            SafeS(MyRow("Spec6")),                              ' 74 String(111)
                            SafeS(MyRow("Spec7")),                              ' 75 String(111)
                            SafeS(MyRow("Spec8")),                              ' 76 String(111)
                            SafeS(MyRow("Spec9")),                              ' 77 String(111)
                            SafeS(MyRow("Spec10")),                             ' 78 String(111)
                            SafeDbDateStr(MyRow("MinDate1")),                   ' 79 smalldatetime
                            SafeDbDateStr(MyRow("MinDate2")),                   ' 80 smalldatetime
                            SafeDbDateStr(MyRow("MinDate3")),                   ' 81 smalldatetime
                            SafeDbDateStr(MyRow("MinDate4")),                   ' 82 smalldatetime
                            SafeDbDateStr(MyRow("MinDate5")),                   ' 83 smalldatetime
                            SafeDbDateStr(MyRow("MaxDate1")),                   ' 84 smalldatetime
                            SafeDbDateStr(MyRow("MaxDate2")),                   ' 85 smalldatetime
                            SafeDbDateStr(MyRow("MaxDate3")),                   ' 86 smalldatetime
                            SafeDbDateStr(MyRow("MaxDate4")),                   ' 87 smalldatetime
                            SafeDbDateStr(MyRow("MaxDate5")),                   ' 88 smalldatetime
                            SafeDbDateStr(MyRow("LastDate1")),                  ' 89 smalldatetime
                            SafeDbDateStr(MyRow("LastDate2")),                  ' 90 smalldatetime
                            SafeDbDateStr(MyRow("LastDate3")),                  ' 91 smalldatetime
                            SafeDbDateStr(MyRow("LastDate4")),                  ' 92 smalldatetime
                            SafeDbDateStr(MyRow("LastDate5")),                  ' 93 smalldatetime
                            SafeN(MyRow("PriceType")),                          ' 94 int
                            SafeDbDateStr(MyRow("ReCalDate")),                  ' 95 smalldatetime
                            SafeN(MyRow("SubPrice")),                           ' 96 money
                            SafeN(MyRow("SmallPrice")),                         ' 97 money
                            SafeS(MyRow("SubBarcode")),                         ' 98 String(50)
                            SafeS(MyRow("SmallBarcode")),                       ' 99 String(50)
                            SafeN(MyRow("DaysBeforeExpire")),                   ' 100 int
                            SafeS(MyRow("LName")),                              ' 101 String(50)
                            SafeS(MyRow("LMainUnit")),                          ' 102 String(50)
                            SafeS(MyRow("FUnit")),                              ' 103 String(50)
                            SafeS(MyRow("LSubUnit")),                           ' 104 String(50)
                            SafeS(MyRow("LSmallUnit")),                         ' 105 String(50)
                            SafeN(MyRow("GroupID1")),                           ' 106 int
                            SafeN(MyRow("GroupID2")),                           ' 107 int
                            SafeN(MyRow("GroupID3")),                           ' 108 int
                            SafeN(MyRow("GroupID4")),                           ' 109 int
                            SafeN(MyRow("GroupID5")),                           ' 110 int
                            SafeN(MyRow("GroupID6")),                           ' 111 int
                            SafeN(MyRow("GroupID7")),                           ' 112 int
                            SafeN(MyRow("GroupID8")),                           ' 113 int
                            SafeN(MyRow("GroupID9")),                           ' 114 int
                            SafeN(MyRow("GroupID10")),                          ' 115 int
                            SafeN(MyRow("GroupID11")),                          ' 116 int
                            SafeN(MyRow("GroupID12")),                          ' 117 int
                            SafeN(MyRow("GroupID13")),                          ' 118 int
                            SafeN(MyRow("GroupID14")),                          ' 119 int
                            SafeN(MyRow("GroupID15")),                          ' 120 int
                            SafeN(MyRow("GroupID16")),                          ' 121 int
                            SafeN(MyRow("GroupID17")),                          ' 122 int
                            SafeN(MyRow("GroupID18")),                          ' 123 int
                            SafeN(MyRow("GroupID19")),                          ' 124 int
                            SafeN(MyRow("GroupID20")),                          ' 125 int
                            SafeS(MyRow("Group1")),                             ' 126 String(50)
                            SafeS(MyRow("Group2")),                             ' 127 String(50)
                            SafeS(MyRow("Group3")),                             ' 128 String(50)
                            SafeS(MyRow("Group4")),                             ' 129 String(50)
                            SafeS(MyRow("Group5")),                             ' 130 String(50)
                            SafeS(MyRow("Group6")),                             ' 131 String(50)
                            SafeS(MyRow("Group7")),                             ' 132 String(50)
                            SafeS(MyRow("Group8")),                             ' 133 String(50)
                            SafeS(MyRow("Group9")),                             ' 134 String(50)
                            SafeS(MyRow("Group10")),                            ' 135 String(50)
                            SafeS(MyRow("Group11")),                            ' 136 String(50)
                            SafeS(MyRow("Group12")),                            ' 137 String(50)
                            SafeS(MyRow("Group13")),                            ' 138 String(50)
                            SafeS(MyRow("Group14")),                            ' 139 String(50)
                            SafeS(MyRow("Group15")),                            ' 140 String(50)
                            SafeS(MyRow("Group16")),                            ' 141 String(50)
                            SafeS(MyRow("Group17")),                            ' 142 String(50)
                            SafeS(MyRow("Group18")),                            ' 143 String(50)
                            SafeS(MyRow("Group19")),                            ' 144 String(50)
                            SafeS(MyRow("Group20"))                             ' 145 String(50)
                            }
                    repRowsList.Add(RowDet)
                Next

                ' On this path the command is disposed and the connection closed as soon as the
                ' rows are copied, before the grid opens. The Finally closes it again, which
                ' ADO.NET allows on a closed connection.
                sqlCmd.Dispose()
                sqlConx.Close()

            Catch Ex As Exception
                ' The message is shown and execution continues, so the grid still opens with the
                ' rows gathered before the error.
                SayErr(Ex.Message)
            End Try


            ' The grid window gets the report category "Gard", a field list from Get_Q_fieldsList
            ' with the same key, the string rows and the allowed fields in QrFieldsAllowed.
            wObj = New ReportGrid
            wObj.MyRepCat = "Gard"
            wObj.MyRepFields = Get_Q_fieldsList("Gard")
            wObj.MyRepData = repRowsList
            ' The action string holds three semicolon-separated parts: the action name ItemMove,
            ' the column name ItemID, and an Arabic caption.
            wObj.MyRepActions = New String() _
        {
            "ItemMove;ItemID" & ";حركة الصنف"
        }
            ' Gives the grid this form together with the method name ShowExtraDetails as the
            ' target for its actions.
            wObj.MyRepActionsInfo = New Object() _
        {
            Me,
            "ShowExtraDetails"
        }

            wObj.Text = Me.Text
            wObj.MyRepAllowedFields = QrFieldsAllowed
            ' Show opens the grid without waiting for the user, so the method carries on to
            ' disposal and the Finally.
            wObj.Show()

        End If

        ' Disposal runs only when no exception escaped the earlier steps; the Finally below still
        ' runs in either case.
        DBDsFilters.Dispose()
        MyDataAdapter.Dispose()
        Finally
            ' Runs on both output paths and after any exception inside the Try, so the connection
            ' opened above is closed even when Fill or report loading fails.
            sqlConx.Close()
        End Try
    End Sub

#End Region


End Class

' Builds and shows an item-movement report from the values entered in igMainFilter. Those values
' become SQL filter fragments, and three temporary views are created: invoice headers with lookup
' names, plus customers and vendors keyed by a letter-prefixed ID. A detail query joins to those
' views. After the DataSet is filled, each row gets computed values in memory: its invoice's line
' count, quantities split into pack units, and customer and vendor group names. The views are then
' dropped. The rows go either to a Crystal ReportDocument or, as string arrays with a header row,
' to a ReportGrid; creating, querying and dropping the views all happen on one open connection.
Imports System.Data.SqlClient

Imports CrystalDecisions.CrystalReports.Engine
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports SolneRia
Imports C1.Win.C1Command
Imports System.Math

Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ShowType "Rep" sends the result table to a Crystal report; any other value builds a
    ''' ReportGrid from string arrays. Either way the same query and in-memory post-processing run
    ''' first.
    ''' </summary>
    Private Sub RepItemMove(ShowType As String)
        Dim MoveDateF As String = igMainFilter.GetRowValue("move date f")
        Dim MoveDateT As String = igMainFilter.GetRowValue("move date t")
        ' Val turns a blank or non-numeric cell into 0, so every numeric filter below uses "> 0"
        ' to mean "set"; a blank cell adds no condition.
        Dim CustID As Long = Val(igMainFilter.GetRowValue("customer id"))
        Dim VendID As Long = Val(igMainFilter.GetRowValue("vendor id"))
        Dim SPGroupID As Long = Val(igMainFilter.GetRowValue("sales person group id"))
        Dim SPID As Long = Val(igMainFilter.GetRowValue("sales person id"))
        Dim StGroupID As Long = Val(igMainFilter.GetRowValue("store group"))
        Dim StID As Long = Val(igMainFilter.GetRowValue("store id"))
        Dim ItClassID As Long = Val(igMainFilter.GetRowValue("item class"))
        Dim ItId As Long = Val(igMainFilter.GetRowValue("item name"))
        Dim InvID As Long = Val(igMainFilter.GetRowValue("inv id"))
        ' Text filters are trimmed so a cell holding only spaces counts as empty and adds no
        ' condition.
        Dim InvDoc As String = igMainFilter.GetRowValue("inv doc").Trim
        Dim InvEzn As String = igMainFilter.GetRowValue("inv ezn").Trim
        Dim PoID As Long = Val(igMainFilter.GetRowValue("po id"))
        Dim PurInvID As Long = Val(igMainFilter.GetRowValue("pur inv id"))
        Dim PurInvDoc As String = igMainFilter.GetRowValue("pur inv doc").Trim
        Dim PurInvEzn As String = igMainFilter.GetRowValue("pur inv ezn").Trim
        Dim PurCustID As Long = Val(igMainFilter.GetRowValue("pur customer id"))
        Dim PurMoveDateF As String = igMainFilter.GetRowValue("pur move date f")
        Dim PurMoveDateT As String = igMainFilter.GetRowValue("pur move date t")

        ' SqlFilter is appended to the WHERE of the detail query, whose aliases are InvM, Cust,
        ' Vend, St, Items and InvMPur. SqlFilterV goes into the opening-balance subquery, which
        ' uses the raw InvMaster, InvDetail and Items tables, so each condition must be written
        ' once per alias set.
        Dim SqlFilter As String = ""
        Dim RepPremText As String = ""

        ' These three start as Nothing. Concatenating onto Nothing, or interpolating it, yields
        ' the other text alone, so an unset value leaves its view unfiltered or its query
        ' unchanged.
        Dim SqlFilterC As String
        Dim SqlFilterVend As String
        Dim SqlFilterV As String

        ' The result is used at the end of the filter building: "ALL" adds nothing, an empty
        ' string forces no rows, and anything else is appended after
        ' "InvMaster.InvType"/"InvM.InvType" as the rest of a condition. RepPremText is passed
        ' along here and later printed after the filter text on the Crystal report.
        Dim InvTypes As String = GetInvTypesFilter(RepPremText)

        ' Index 0 is left unused so that slot i matches the column suffix i in the GroupID and
        ' OtherInfo names used later.
        Dim CustInfos(20) As Long
        For i As Integer = 1 To 20
            CustInfos(i) = Val(igMainFilter.GetRowValue($"cust other info {i}"))
        Next
        Dim VendInfos(10) As Long
        Dim InvInfos(10) As String
        Dim PurInvInfos(10) As String
        For i As Integer = 1 To 10
            VendInfos(i) = Val(igMainFilter.GetRowValue($"vend other info {i}"))
            InvInfos(i) = igMainFilter.GetRowValue($"inv other info {i}")
            PurInvInfos(i) = igMainFilter.GetRowValue($"pur inv other info {i}")
        Next

        ' A customer filter narrows the customer view itself and also limits invoices to types 2
        ' and 4. If a vendor filter is also set, both type conditions are ANDed, and no type can
        ' be in both pairs.
        If CustID > 0 Then
            SqlFilterC = " Where Customers.ID=" & CustID
            SqlFilter = SqlFilter & " And (InvM.InvType=2 Or InvM.InvType=4) And (Cust.ID=" & CustID & ") "
            SqlFilterV = SqlFilterV & " And (InvMaster.InvType=2 Or InvMaster.InvType=4) And (InvMaster.ClientVendorID=" & CustID & ") "
        End If
        ' Same pattern for vendors, limited to invoice types 1 and 3 and the vendor view narrowed
        ' to that ID.
        If VendID > 0 Then
            SqlFilterVend = " Where Vendors.ID=" & VendID
            SqlFilter = SqlFilter & " And (InvM.InvType=1 Or InvM.InvType=3) And (Vend.ID=" & VendID & ") "
            SqlFilterV = SqlFilterV & " And (InvMaster.InvType=1 Or InvMaster.InvType=3) And (InvMaster.ClientVendorID=" & VendID & ") "
        End If
        If SPID > 0 Then
            SqlFilter = SqlFilter & " And (InvM.SalesPersonID=" & SPID & ") "
            SqlFilterV = SqlFilterV & " And (InvMaster.SalesPersonID=" & SPID & ") "
        End If
        ' Salesperson group, store group and the purchase-side filters below are added to
        ' SqlFilter only, so the opening balance ignores them.
        If SPGroupID > 0 Then
            SqlFilter = SqlFilter & " And (InvM.SalesPersonGroup=" & SPGroupID & ") "
        End If
        If StID > 0 Then
            SqlFilter = SqlFilter & " And (St.ID=" & StID & ") "
            SqlFilterV = SqlFilterV & " And (InvDetail.StoreID=" & StID & ") "
        End If
        If StGroupID > 0 Then
            SqlFilter = SqlFilter & " And (St.GroupID=" & StGroupID & ") "
        End If
        If ItId > 0 Then
            SqlFilter = SqlFilter & " And (InvDetail.ItemID=" & ItId & ") "
            SqlFilterV = SqlFilterV & " And (InvDetail.ItemID=" & ItId & ") "
        End If
        If ItClassID > 0 Then
            SqlFilter = SqlFilter & " And (Items.ItemClassID=" & ItClassID & ") "
            SqlFilterV = SqlFilterV & " And (Items.ItemClassID=" & ItClassID & ") "
        End If
        If InvID > 0 Then
            SqlFilter = SqlFilter & " And (InvDetail.InvID=" & InvID & ") "
            SqlFilterV = SqlFilterV & " And (InvDetail.InvID=" & InvID & ") "
        End If

        ' Document and voucher numbers go in as named parameters instead of literal text. Their
        ' values are bound on the adapter's command before the fill.
        If InvDoc <> "" Then
            SqlFilter = SqlFilter & " And (InvM.DocNo=@InvDoc) "
            SqlFilterV = SqlFilterV & " And (InvMaster.DocNo=@InvDoc) "
        End If
        If InvEzn <> "" Then
            SqlFilter = SqlFilter & " And (InvM.EznNo=@InvEzn) "
            SqlFilterV = SqlFilterV & " And (InvMaster.EznNo=@InvEzn) "
        End If

        If PoID > 0 Then
            SqlFilter = SqlFilter & " And (InvDetail.PoID=" & PoID & ") "
            SqlFilterV = SqlFilterV & " And (InvDetail.PoID=" & PoID & ") "
        End If
        If PurInvID > 0 Then
            SqlFilter = SqlFilter & " And (InvDetail.PurInvID=" & PurInvID & ") "
            SqlFilterV = SqlFilterV & " And (InvDetail.PurInvID=" & PurInvID & ") "
        End If

        ' InvMPur is the second join of the invoice-header view, reached through
        ' InvDetail.PurInvID, so these conditions filter on the linked purchase invoice.
        If PurInvDoc <> "" Then
            SqlFilter = SqlFilter & " And (InvMPur.DocNo=@PurInvDoc) "
        End If
        If PurInvEzn <> "" Then
            SqlFilter = SqlFilter & " And (InvMPur.EznNo=@PurInvEzn) "
        End If

        If PurCustID > 0 Then
            SqlFilter = SqlFilter & " And (InvMPur.InvType=2 Or InvMPur.InvType=4) And (InvMPur.ClientVendorID=" & PurCustID & ") "
        End If

        ' A start date splits the data in two. The detail rows take InvDate >= start, and the
        ' opening-balance subquery takes InvDate < start, so the opening figure covers all
        ' movement before the period. An end date limits only the detail rows.
        If MoveDateF <> "" Or MoveDateT <> "" Then
            If MoveDateF <> "" Then
                SqlFilter = SqlFilter & " And InvM.InvDate>=" & DBDateFormat(MoveDateF, False) & " "
                SqlFilterV = SqlFilterV & " And InvMaster.InvDate<" & DBDateFormat(MoveDateF, False) & " "
            End If
            If MoveDateT <> "" Then SqlFilter = SqlFilter & " And InvM.InvDate<=" & DBDateFormat(MoveDateT, False) & " "
        End If

        If PurMoveDateF <> "" Or PurMoveDateT <> "" Then
            If PurMoveDateF <> "" Then SqlFilter = SqlFilter & " And InvMPur.InvDate>=" & DBDateFormat(PurMoveDateF, False) & " "
            If PurMoveDateT <> "" Then SqlFilter = SqlFilter & " And InvMPur.InvDate<=" & DBDateFormat(PurMoveDateT, False) & " "
        End If

        ' Group columns are compared with IsNull(...,0). A customer with no group in slot i
        ' therefore has value 0, which never equals a selected group, since only positive
        ' selections add a condition.
        For i As Integer = 1 To 20
            If CustInfos(i) > 0 Then SqlFilter = SqlFilter & $" And IsNull(Cust.GroupID{i},0)={CustInfos(i)}"
        Next
        For i As Integer = 1 To 10
            If VendInfos(i) > 0 Then SqlFilter = SqlFilter & $" And IsNull(Vend.GroupID{i},0)={VendInfos(i)}"

            ' Other-info text is compared through the @InvInfo{i} and @PurInvInfo{i} parameters
            ' bound before the fill, with a NULL column treated as empty text.
            If InvInfos(i) > 0 Then SqlFilter = SqlFilter & $" And IsNull(InvM.OtherInfo{i},'')=@InvInfo{i}"
            If PurInvInfos(i) > 0 Then SqlFilter = SqlFilter & $" And IsNull(InvMPur.OtherInfo{i},'')=@PurInvInfo{i}"
        Next

        ' This block must run before the opening-balance subquery is built below, because it still
        ' appends to SqlFilterV.
        If InvTypes <> "ALL" Then
            If InvTypes = "" Then
                SqlFilter = SqlFilter & " And (0=1) "
            Else
                SqlFilter = SqlFilter & " And InvM.InvType " & InvTypes
                SqlFilterV = SqlFilterV & " And InvMaster.InvType " & InvTypes
            End If
        End If

        ' Both lists are read once and searched per row later to turn group IDs into names.
        Dim CustGrouping As List(Of SysItem) = GetCustGroups()
        Dim VendGrouping As List(Of SysItem) = GetVendGroups()
        ' The NewObjName suffix names this run's views. The same three names are used to create
        ' them, to join them in the detail query, and to drop them.
        Dim VInvM As String = $"InvM_" & NewObjName()
        Dim VCust As String = $"Cust_" & NewObjName()
        Dim VVend As String = $"Vend_" & NewObjName()
        Dim SqlCV As String
        ' STR pads the number to a fixed width, and RTrim/LTrim remove the padding. Customer 57
        ' becomes 'C57' and vendor 57 becomes 'V57', so the two tables can share one key space in
        ' the joins.
        Dim SqlCC As String = $"SELECT ('C' + RTrim(LTrim(STR(ID)))) AS CvID, * FROM Customers {SqlFilterC}"
        Dim SqlVC As String = $"SELECT ('V' + RTrim(LTrim(STR(ID)))) AS CvID, * FROM Vendors {SqlFilterVend}"
        ' Invoice-type attributes come from FixedGroupsItems rows with GroupID 101. The same
        ' subquery is joined in both the opening-balance query and the header view, so both read
        ' the same SumSign.
        Dim GetInvs As String = "SELECT FixedGroupsItems.InvType, FixedGroupsItems.Name, FixedGroupsItems.Sign, FixedGroupsItems.MoveType, FixedGroupsItems.MoveOrder, FixedGroupsItems.SumSign FROM FixedGroupsItems WHERE FixedGroupsItems.GroupID=101 "

        ' Department names come from the FixedGroupsItems rows with GroupID 47 and are joined by
        ' DepartmentID in the header view.
        Dim GetDeps As String = "SELECT FixedGroupsItems.ID, FixedGroupsItems.Name From FixedGroupsItems WHERE FixedGroupsItems.GroupID=47 "
        ' Store rows are joined with their type name (FixedGroups, GroupType 4) and group name
        ' (FixedGroupsItems, GroupID 26). Left joins keep stores that have neither.
        Dim GetStores As String = "SELECT Stores.ID, Stores.Name AS StoreName, Stores.StoreType, Stores.GroupID, StoreTypes.Name AS StoreTypeName, StoreGroups.Name AS StoreGroupName FROM (Stores LEFT JOIN (Select ID, Name From FixedGroups Where GroupType=4) AS StoreTypes ON Stores.StoreType=StoreTypes.ID) LEFT JOIN (Select ID, Name From FixedGroupsItems Where GroupID=26) AS StoreGroups ON Stores.GroupID=StoreGroups.ID "

        Dim SqlQfirst As String
        Dim SqlQ As String

        ' SqlQfirst is first the opening-balance subquery and is then reused as the column list
        ' spliced into SqlD. SqlQ holds the join that goes with it. Per item, QFirst is
        ' Sum(Qty*SumSign), so every detail row of an item carries the same opening figures. A
        ' type missing from group 101 has a NULL SumSign, and SUM skips its rows.
        If MoveDateF <> "" Then
            SqlQfirst = "SELECT InvDetail.ItemID, Sum(([Qty]*[InvTypes].[SumSign])) AS Qfirst, Sum(([fQty]*[InvTypes].[SumSign])) AS fQFirst, Sum(([Qty]*[InvTypes].[SumSign]*[InvDetail].[AveragePrice])) AS QfirstAvValue FROM (InvDetail LEFT JOIN InvMaster ON InvDetail.InvID = InvMaster.ID) LEFT JOIN (" & GetInvs & ") As InvTypes ON InvMaster.InvType = InvTypes.InvType " &
                " LEFT JOIN Items ON InvDetail.ItemID=Items.ID " &
                " Where (1=1) " & SqlFilterV & " GROUP BY InvDetail.ItemID "
            SqlQ = "        LEFT JOIN (" & SqlQfirst & ") As OB ON InvDetail.ItemID = OB.ItemID "
            SqlQfirst = " OB.QFirst As QFirst, OB.fQFirst As fQFirst, OB.QFirstAvValue As QFirstAvValue, "
        Else
            ' Without a start date there is no opening-balance join, and constant zeros keep the
            ' same column names so later code can read them unconditionally.
            SqlQ = " "
            SqlQfirst = " 0 As QFirst, 0 As fQFirst, 0 As QFirstAvValue, "
        End If

        ' CvID here is the invoice type's Sign followed by the client/vendor ID. The Cust and Vend
        ' joins in SqlD therefore match only when that Sign equals the 'C' or 'V' prefix the
        ' customer and vendor views put on their IDs.
        SqlCV = "SELECT (InvTypes.Sign + RTrim(LTrim(STR([ClientVendorID])))) AS CvID, InvMaster.*, InvTypes.Name AS InvTypeName, InvTypes.Sign, InvTypes.MoveType, InvTypes.MoveOrder, InvTypes.SumSign, Users.Name AS UserName, LastUsers.Name AS LastUserName, PostUsers.Name AS PostUserName, UnPostUsers.Name AS UnPostUserName, Curency.Name AS CurName, Curency.Sign AS CurSign, Curency.Rate AS CurCurrentRate, SalesPersons.Name AS SalesPersonName, SalesPersons.SaleGroup AS SalesPersonGroup, Dep.Name AS DepName " &
                "   FROM InvMaster " &
                " LEFT JOIN (" & GetInvs & ") As InvTypes ON InvMaster.InvType = InvTypes.InvType " &
                " LEFT JOIN Users ON InvMaster.UserID = Users.ID " &
                " LEFT JOIN Users AS LastUsers ON InvMaster.LastUserID = LastUsers.ID " &
                " LEFT JOIN Users AS PostUsers ON InvMaster.PostUserID = PostUsers.ID " &
                " LEFT JOIN Users AS UnPostUsers ON InvMaster.UnPostUserID = UnPostUsers.ID " &
                " LEFT JOIN Curency ON InvMaster.CurID = Curency.ID " &
                " LEFT JOIN SalesPersons ON InvMaster.SalesPersonID = SalesPersons.ID " &
                " LEFT JOIN ( " & GetDeps & " ) Dep ON InvMaster.DepartmentID = Dep.ID " &
                " Where (1=1) "

        ' This is the main detail query: one row per InvDetail line with ItemType 1. The header
        ' view is joined twice, as InvM for the line's own invoice and as InvMPur for its purchase
        ' invoice. The constant columns (InvCnt, Q1..Q3, QText, Qf1..Qf3, QfText and the empty
        ' CustInfo/VendInfo names) only reserve slots that the loops below fill in.
        Dim SqlD As String = " SELECT " &
            "InvDetail.ItemType, " &
            "InvDetail.InvID, " &
            "InvDetail.StoreID, " &
            "InvDetail.StoreID2, " &
            "InvDetail.ItemID, " &
            "InvDetail.Qty, " &
            "InvDetail.Price, " &
            "InvDetail.DiscountCash, " &
            "InvDetail.DiscountPer, " &
            "InvDetail.SaleTaxPer, " &
            "InvDetail.AveragePrice, " &
            "InvDetail.OrderID, " &
            "InvDetail.InvCostPrice, " &
            "InvDetail.OverCost, " &
            "InvDetail.ItemDiscountCash, " &
            "InvDetail.PoID, " &
            "InvDetail.FQty, " &
            "InvDetail.Vat, " &
            "InvM.InvDate, " &
            "InvM.DocNo, " &
            "InvM.DiscountCash As InvDiscountCash, " &
            "InvM.DiscountPer As InvDiscountPer, " &
            "InvM.CurRate, " &
            "InvM.EznNo, " &
            "InvM.UnitID, " &
            "InvM.LastUnitID, " &
            "InvM.PostUnitID, " &
            "InvM.UnPostUnitID, " &
            "InvM.DateTime As InvDateTime, " &
            "InvM.LastDateTime, " &
            "InvM.PostDateTime, " &
            "InvM.UnPostDateTime, " &
            "InvM.CashValue, " &
            $"{SqlQfirst}" &
            "        InvM.OtherInfo1, " &
            "InvM.OtherInfo2, " &
            "InvM.OtherInfo3, " &
            "InvM.OtherInfo4, " &
            "InvM.OtherInfo5, " &
            "InvM.OtherInfo6, " &
            "InvM.OtherInfo7, " &
            "InvM.OtherInfo8, " &
            "InvM.OtherInfo9, " &
            "InvM.OtherInfo10, " &
            "InvM.InvTypeName, " &
            "InvM.Sign As InvTypeSign, " &
            "InvM.MoveType, " &
            "InvM.MoveOrder, " &
            "InvM.SumSign, " &
            "InvM.InvType As InvType, " &
            "InvM.UserName, " &
            "InvM.LastUserName, " &
            "InvM.PostUserName, " &
            "InvM.UnPostUserName, " &
            "InvM.CurName, " &
            "InvM.CurSign, " &
            "InvM.SalesPersonName, " &
            "InvM.DepName, " &
            "InvM.SerialFormat, " &
            "InvM.OtherTaxPer, " &
            $"        Items.Name As ItemName, " &
            "Items.LName As ItemLName, " &
            "Items.Sign As ItemSign, " &
            "Items.BarCode As ItemBarCode, " &
            "Items.MainUnit As ItemMainUnit, " &
            "Items.SubUnit As ItemSubUnit, " &
            "Items.SmallUnit As ItemSmallUnit, " &
            "Items.MainUnitPack As ItemMainUnitPack, " &
            "Items.SubUnitPack As ItemSubUnitPack, " &
            "Items.FUnit, " &
            "Items.Used As ItemUsed, " &
            "Items.Spec1 As ItemSpec1, " &
            "Items.Spec2 As ItemSpec2, " &
            "Items.Spec3 As ItemSpec3, " &
            "Items.Spec4 As ItemSpec4, " &
            "Items.Spec5 As ItemSpec5, " &
            "Items.Spec6 As ItemSpec6, " &
            "Items.Spec7 As ItemSpec7, " &
            "Items.Spec8 As ItemSpec8, " &
            "Items.Spec9 As ItemSpec9, " &
            "Items.Spec10 As ItemSpec10, " &
            "        Items.SellPrice1 As ItemSellPrice1, " &
            "Items.SellPrice2 As ItemSellPrice2, " &
            "Items.SellPrice3 As ItemSellPrice3, " &
            "Items.SellPrice4 As ItemSellPrice4, " &
            "Items.SellPrice5 As ItemSellPrice5, " &
            "Items.SellPrice6 As ItemSellPrice6, " &
            "Items.SellPrice7 As ItemSellPrice7, " &
            "Items.SellPrice8 As ItemSellPrice8, " &
            "Items.SellPrice9 As ItemSellPrice9, " &
            "Items.SellPrice10 As ItemSellPrice10, " &
            "        IsNull(Cust.GroupID1,0) As CustInfo1ID, '' As CustInfo1, " &
            "IsNull(Cust.GroupID2,0) As CustInfo2ID, '' As CustInfo2, " &
            "IsNull(Cust.GroupID3,0) As CustInfo3ID, '' As CustInfo3, " &
            "IsNull(Cust.GroupID4,0) As CustInfo4ID, '' As CustInfo4, " &
            "IsNull(Cust.GroupID5,0) As CustInfo5ID, '' As CustInfo5, " &
            "IsNull(Cust.GroupID6,0) As CustInfo6ID, '' As CustInfo6, " &
            "IsNull(Cust.GroupID7,0) As CustInfo7ID, '' As CustInfo7, " &
            "IsNull(Cust.GroupID8,0) As CustInfo8ID, '' As CustInfo8, " &
            "IsNull(Cust.GroupID9,0) As CustInfo9ID, '' As CustInfo9, " &
            "IsNull(Cust.GroupID10,0) As CustInfo10ID, '' As CustInfo10, " &
            "IsNull(Cust.GroupID11,0) As CustInfo11ID, '' As CustInfo11, " &
            "IsNull(Cust.GroupID12,0) As CustInfo12ID, '' As CustInfo12, " &
            "IsNull(Cust.GroupID13,0) As CustInfo13ID, '' As CustInfo13, " &
            "IsNull(Cust.GroupID14,0) As CustInfo14ID, '' As CustInfo14, " &
            "IsNull(Cust.GroupID15,0) As CustInfo15ID, '' As CustInfo15, " &
            "IsNull(Cust.GroupID16,0) As CustInfo16ID, '' As CustInfo16, " &
            "IsNull(Cust.GroupID17,0) As CustInfo17ID, '' As CustInfo17, " &
            "IsNull(Cust.GroupID18,0) As CustInfo18ID, '' As CustInfo18, " &
            "IsNull(Cust.GroupID19,0) As CustInfo19ID, '' As CustInfo19, " &
            "IsNull(Cust.GroupID20,0) As CustInfo20ID, '' As CustInfo20, " &
            $"        IsNull(Vend.GroupID1,0) As VendInfo1ID, '' As VendInfo1, " &
            "IsNull(Vend.GroupID2,0) As VendInfo2ID, '' As VendInfo2, " &
            "IsNull(Vend.GroupID3,0) As VendInfo3ID, '' As VendInfo3, " &
            "IsNull(Vend.GroupID4,0) As VendInfo4ID, '' As VendInfo4, " &
            "IsNull(Vend.GroupID5,0) As VendInfo5ID, '' As VendInfo5, " &
            "IsNull(Vend.GroupID6,0) As VendInfo6ID, '' As VendInfo6, " &
            "IsNull(Vend.GroupID7,0) As VendInfo7ID, '' As VendInfo7, " &
            "IsNull(Vend.GroupID8,0) As VendInfo8ID, '' As VendInfo8, " &
            "IsNull(Vend.GroupID9,0) As VendInfo9ID, '' As VendInfo9, " &
            "IsNull(Vend.GroupID10,0) As VendInfo10ID, '' As VendInfo10, " &
            $"        Po.Sign As PoSign, Po.PoDate As PoDate, Po.Description As PoDescription, Customers.Name AS PoCustName, ItemsClass.Name AS ItemClassName, ItemsClass.TreeIndex AS ItemTreeIndex, " &
            "St.StoreName, " &
            "St.StoreTypeName, " &
            "St.StoreGroupName, " &
            "SideGroups.Name AS SideName, " &
            "SideGroups.Sign AS SideSign, " &
            "Vend.Name AS VendName, " &
            "Cust.Name AS CustName, " &
            $"        InvMPur.InvDate AS InvDatePur, InvMPur.DocNo AS DocNoPur, InvMPur.CurRate AS CurRatePur, InvMPur.EznNo AS EznNoPur, InvMPur.OtherInfo1 AS OtherInfo1Pur, InvMPur.OtherInfo2 AS OtherInfo2Pur, InvMPur.OtherInfo3 AS OtherInfo3Pur, InvMPur.OtherInfo4 AS OtherInfo4Pur, InvMPur.OtherInfo5 AS OtherInfo5Pur, InvMPur.OtherInfo6 AS OtherInfo6Pur, InvMPur.OtherInfo7 AS OtherInfo7Pur, InvMPur.OtherInfo8 AS OtherInfo8Pur, InvMPur.OtherInfo9 AS OtherInfo9Pur, InvMPur.OtherInfo10 AS OtherInfo10Pur, InvMPur.InvTypeName As InvPurTypeName, InvMPur.Sign As InvPurSign, InvMPur.MoveType As InvPurMoveType, InvMPur.MoveOrder As InvPurMoveOrder, InvMPur.SumSign As InvPurSumSign, InvMPur.CurName As InvPurCurName, InvMPur.CurSign As InvPurCurSign, " &
            "SideGroupsPur.Name AS SideNamePur, " &
            "CustPur.Name AS CustNamePur, " &
            $"VendPur.Name AS VendNamePur, " &
             $"        0 As InvCnt, 0 As Q1, 0 As Q2, 0 As Q3, '' As QText, 0 As Qf1, 0 As Qf2, 0 As Qf3, '' As QfText" &
             $"    FROM InvDetail " &
             $"        LEFT JOIN {VInvM} As InvM ON InvDetail.InvID = InvM.ID " &
             $"           LEFT JOIN {VCust} As Cust ON InvM.CvID = Cust.CvID " &
             $"           LEFT JOIN {VVend} As Vend ON InvM.CvID = Vend.CvID " &
             $"           LEFT JOIN SideGroups ON InvM.SideID = SideGroups.ID " &
             $"        LEFT JOIN Po ON InvDetail.PoID = Po.ID " &
             $"           LEFT JOIN Customers ON Po.CustID = Customers.ID " &
             $"        LEFT JOIN Items ON InvDetail.ItemID = Items.ID " &
             $"           LEFT JOIN ItemsClass ON Items.ItemClassID = ItemsClass.ID " &
             $"        LEFT JOIN ({GetStores}) As St ON InvDetail.StoreID = St.ID " &
             $"        LEFT JOIN {VInvM} As InvMPur ON InvDetail.PurInvID = InvMPur.ID " &
             $"           LEFT JOIN SideGroups AS SideGroupsPur ON InvMPur.SideID = SideGroupsPur.ID " &
             $"          LEFT JOIN {VCust} As CustPur ON InvMPur.CvID = CustPur.CvID " &
             $"           LEFT JOIN {VVend} As VendPur ON InvMPur.CvID = VendPur.CvID " &
             $"{SqlQ}" &
             $"   WHERE (InvDetail.ItemType=1) {SqlFilter}"


        ' One connection is used for everything, because the views must exist when the adapter
        ' runs the query that names them.
        Dim Sdb As New SqlConnection
        Dim Sdbc As New SqlCommand
        Sdb.ConnectionString = SysDbConnection
        Sdb.Open()
        Try
        Sdbc.Connection = Sdb

        ' The views are created before the fill. The header view must exist before the detail
        ' query because SqlD refers to it by its generated name.
        Sdbc.CommandText = $"CREATE VIEW {VInvM} AS " & SqlCV
        Sdbc.ExecuteNonQuery()

        Sdbc.CommandText = $"CREATE VIEW {VCust} AS " & SqlCC
        Sdbc.ExecuteNonQuery()

        Sdbc.CommandText = $"CREATE VIEW {VVend} AS " & SqlVC
        Sdbc.ExecuteNonQuery()

        Dim Sda As New SqlDataAdapter
        Dim SCommand As New DataSet
        Dim SCopy As New DataSet

        ' This adapter replaces the one created just above and runs SqlD on the already open
        ' connection.
        Sda = New SqlDataAdapter(SqlD, Sdb)
        ' Every parameter is added even when its condition was not appended. This lets the filter
        ' code include a parameter reference or not without matching changes here.
        Sda.SelectCommand.Parameters.AddWithValue("@InvDoc", InvDoc)
        Sda.SelectCommand.Parameters.AddWithValue("@InvEzn", InvEzn)
        Sda.SelectCommand.Parameters.AddWithValue("@PurInvDoc", PurInvDoc)
        Sda.SelectCommand.Parameters.AddWithValue("@PurInvEzn", PurInvEzn)
        For i As Integer = 1 To 10
            ' If(..., "") passes an empty string when the grid cell returned Nothing.
            Sda.SelectCommand.Parameters.AddWithValue($"@InvInfo{i}", If(InvInfos(i), ""))
            Sda.SelectCommand.Parameters.AddWithValue($"@PurInvInfo{i}", If(PurInvInfos(i), ""))
        Next
        Sda.Fill(SCommand)
        ' The copy is what the loops below change and what both outputs read.
        SCopy = SCommand.Copy()

        ' The first pass counts detail lines per invoice in the result. For example, invoice 15
        ' with three matching lines gives an entry (15, 3), which the second pass copies into
        ' InvCnt on each of those three rows.
        Dim InvInfoList As New List(Of InvInfo)
        For Each SCopyRow As DataRow In SCopy.Tables(0).Rows
            Dim iInvID As Long = SCopyRow("InvID")
            Dim FoundLine As InvInfo = InvInfoList.Find(Function(_Line) _Line.InvID = iInvID)
            If FoundLine Is Nothing Then
                ' The first line of a new invoice starts its count at 1, and later lines increase
                ' it through the shared InvInfo object found in the list.
                InvInfoList.Add(New SysReports.InvInfo(iInvID, 1))
            Else
                FoundLine.InvCnt += 1
            End If
        Next

        Dim InfoField As String
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim Q As Double
        Dim Q1 As Double
        Dim Q2 As Double
        Dim Q3 As Double
        Dim QF As Double
        Dim QF1 As Double
        Dim QF2 As Double
        Dim QF3 As Double
        For Each SCopyRow As DataRow In SCopy.Tables(0).Rows
            Dim iInvID As Integer = SCopyRow("InvID")
            SCopyRow("InvCnt") = InvInfoList.Find(Function(_Line) _Line.InvID = iInvID).InvCnt
            Q = SCopyRow("Qty")
            i1 = SafeN(SCopyRow("ItemMainUnitPack"))
            i2 = SafeN(SCopyRow("ItemSubUnitPack"))
            ' Qty is split into main, sub and small units using the pack sizes i1 and i2. For
            ' example, Qty 2.625 with i1=4 and i2=2 gives Q1=2, Q2=Int(0.625*4)=2,
            ' Q3=(2.625-2-2/4)*2*4=1, and QText "2 / 2 / 1". When i1 is 1, Q1 keeps the fraction
            ' rounded to two places instead of being truncated.
            Q1 = IIf(i1 = 1, Math.Round(Q, 2), Int(Math.Round(Q, 8)))
            Q2 = IIf(i2 = 1, (Q - Q1) * i1, Int(Math.Round((Q - Q1) * i1, 6)))
            ' IIf evaluates both branches, but Q2/i1 is a Double division, so i1=0 yields Infinity
            ' or NaN instead of an exception, and the 0 branch is chosen.
            Q3 = IIf(i1 = 0, 0, (Q - Q1 - Q2 / i1) * i2 * i1)
            SCopyRow("Q1") = Q1
            SCopyRow("Q2") = Q2
            SCopyRow("Q3") = Q3
            ' Each part shows as a whole number when it has no fraction and is otherwise rounded
            ' to two places. The second and third parts are added with " / " only when they are
            ' positive.
            SCopyRow("QText") = IIf(Q1 = Int(Q1), Int(Q1), Math.Round(Q1, 2)) & IIf(Q2 > 0, " / " & IIf(Q2 = Int(Q2), Int(Q2), Math.Round(Q2, 2)), "") & IIf(Q3 > 0, " / " & IIf(Q3 = Int(Q3), Int(Q3), Math.Round(Q3, 2)), "")

            ' FQty is split the same way, but only when positive. Otherwise Qf1..Qf3 and QfText
            ' keep the 0 and '' from the query.
            QF = SCopyRow("FQty")
            If QF > 0 Then
                QF1 = IIf(i1 = 1, Math.Round(QF, 2), Int(Math.Round(QF, 8)))
                QF2 = IIf(i2 = 1, (QF - QF1) * i1, Int(Math.Round((QF - QF1) * i1, 6)))
                QF3 = IIf(i1 = 0, 0, (QF - QF1 - QF2 / i1) * i2 * i1)
                SCopyRow("Qf1") = QF1
                SCopyRow("Qf2") = QF2
                SCopyRow("Qf3") = QF3
                SCopyRow("QfText") = IIf(QF1 = Int(QF1), Int(QF1), Math.Round(QF1, 2)) & IIf(QF2 > 0, " / " & IIf(QF2 = Int(QF2), Int(QF2), Math.Round(QF2, 2)), "") & IIf(QF3 > 0, " / " & IIf(QF3 = Int(QF3), Int(QF3), Math.Round(QF3, 2)), "")
            End If

            ' For customers, slots 1 to min(group count, 20) are filled; for vendors, slots 1 to
            ' min(count, 10). Each slot's ID is looked up in the whole grouping list by ItemID,
            ' and a match writes that item's name into the paired text column. A slot with no
            ' match keeps ''.
            For i As Integer = 0 To Min(CustGrouping.Count - 1, 19)
                InfoField = $"CustInfo{i + 1}ID"
                i3 = CustGrouping.FindIndex(Function(_Line) _Line.ItemID = SCopyRow(InfoField))
                If i3 > -1 Then
                    SCopyRow($"CustInfo{i + 1}") = CustGrouping(i3).ItemName
                End If
            Next
            For i As Integer = 0 To Min(VendGrouping.Count - 1, 9)
                InfoField = $"VendInfo{i + 1}ID"
                i3 = VendGrouping.FindIndex(Function(_Line) _Line.ItemID = SCopyRow(InfoField))
                If i3 > -1 Then
                    SCopyRow($"VendInfo{i + 1}") = VendGrouping(i3).ItemName
                End If
            Next
        Next

        ' The views are dropped only after all rows are processed. The data already sits in SCopy,
        ' so nothing below reads the views again.
        Sdbc.CommandText = $"Drop VIEW {VInvM}"
        Sdbc.ExecuteNonQuery()

        Sdbc.CommandText = $"Drop VIEW {VCust}"
        Sdbc.ExecuteNonQuery()

        Sdbc.CommandText = $"Drop VIEW {VVend}"
        Sdbc.ExecuteNonQuery()
        ' On the Crystal path, the result table becomes the report's data source. The filter text
        ' from igMainFilter, joined to RepPremText with "‚" only when the filter text is not
        ' blank, is passed into the RepFilterText formula.
        If ShowType = "Rep" Then
            Dim Rep As New ReportDocument
            Rep.Load(ReportName)
            GetNamedItem(SafeS(Rep.SummaryInfo.ReportComments), "SqlCat", vbCrLf, ":")
            Rep.SetDataSource(SCopy.Tables(0))
            Dim StrFilterText As String = igMainFilter.GetFilterText()
            StrFilterText = StrFilterText & IIf(StrFilterText.Trim = "", "", "‚") & RepPremText
            SetReportFormula(Rep, "RepFilterText", StrFilterText, True)
            ReportShow.MyRepDoc = Rep
            ReportShow.Text = Me.Text
            ReportShow.Show()
        Else
            ' RepData holds the header array first, then one array per row. The two arrays must
            ' list their columns in the same order, because the grid pairs them by position.
            Dim RepData As New ArrayList

            Try
                Dim Ro() As String = {"InvID", "DocNo", "EznNo", "InvTypeName", "InvTypeSign", "MoveType", "MoveOrder", "VendName", "CustName", "SumSign",
                                      "InvType", "CurName", "CurSign", "CurRate", "InvDiscountCash", "InvDiscountPer", "InvDate", "CashValue", "SalesPersonName",
                                      "DepName", "SerialFormat", "OtherTaxPer", "OrderID", "OtherInfo1", "OtherInfo2", "OtherInfo3", "OtherInfo4", "OtherInfo5", "OtherInfo6",
                                      "OtherInfo7", "OtherInfo8", "OtherInfo9", "OtherInfo10", "InvCnt", "QFirst", "Qf1", "Qf2", "Qf3", "QfText", "fQFirst",
                                      "QFirstAvValue", "Qty", "Q1", "Q2", "Q3", "QText", "FQty", "Vat", "Price", "SaleTaxPer", "DiscountCash", "DiscountPer", "ItemDiscountCash", "AveragePrice", "InvCostPrice", "OverCost",
                                      "StoreID", "StoreID2", "StoreName", "StoreTypeName", "StoreGroupName", "SideName", "SideSign", "ItemUsed",
                                      "ItemType", "ItemID", "ItemName", "ItemLName", "ItemSign", "ItemBarCode", "ItemMainUnit", "ItemSubUnit", "ItemSmallUnit", "ItemMainUnitPack",
                                      "ItemSubUnitPack", "FUnit", "ItemClassName", "ItemTreeIndex", "ItemSpec1", "ItemSpec2", "ItemSpec3", "ItemSpec4", "ItemSpec5", "ItemSpec6", "ItemSpec7", "ItemSpec8",
                                      "ItemSpec9", "ItemSpec10", "ItemSellPrice1", "ItemSellPrice2", "ItemSellPrice3", "ItemSellPrice4", "ItemSellPrice5", "ItemSellPrice6", "ItemSellPrice7", "ItemSellPrice8",
                                      "ItemSellPrice9", "ItemSellPrice10", "CustInfo1ID", "CustInfo1", "CustInfo2ID", "CustInfo2", "CustInfo3ID", "CustInfo3", "CustInfo4ID", "CustInfo4", "CustInfo5ID",
                                      "CustInfo5", "CustInfo6ID", "CustInfo6", "CustInfo7ID", "CustInfo7", "CustInfo8ID", "CustInfo8", "CustInfo9ID", "CustInfo9", "CustInfo10ID", "CustInfo10",
                                      "CustInfo11ID", "CustInfo11", "CustInfo12ID", "CustInfo12", "CustInfo13ID", "CustInfo13", "CustInfo14ID", "CustInfo14", "CustInfo15ID", "CustInfo15",
                                      "CustInfo16ID", "CustInfo16", "CustInfo17ID", "CustInfo17", "CustInfo18ID", "CustInfo18", "CustInfo19ID", "CustInfo19", "CustInfo20ID", "CustInfo20",
                                      "VendInfo1ID", "VendInfo1", "VendInfo2ID", "VendInfo2", "VendInfo3ID", "VendInfo3", "VendInfo4ID", "VendInfo4", "VendInfo5ID", "VendInfo5",
                                      "VendInfo6ID", "VendInfo6", "VendInfo7ID", "VendInfo7", "VendInfo8ID", "VendInfo8", "VendInfo9ID", "VendInfo9", "VendInfo10ID", "VendInfo10",
                                      "PoID", "PoSign", "PoDate", "PoDescription", "PoCustName", "InvDatePur", "DocNoPur", "CurRatePur", "EznNoPur", "InvPurTypeName", "InvPurSign",
                                      "InvPurMoveType", "InvPurMoveOrder", "InvPurSumSign", "InvPurCurName", "InvPurCurSign", "SideNamePur", "CustNamePur", "VendNamePur",
                                      "OtherInfo1Pur", "OtherInfo2Pur", "OtherInfo3Pur", "OtherInfo4Pur", "OtherInfo5Pur", "OtherInfo6Pur", "OtherInfo7Pur", "OtherInfo8Pur", "OtherInfo9Pur", "OtherInfo10Pur",
                                      "UnitID", "LastUnitID", "PostUnitID", "UserName", "LastUserName", "PostUserName", "UnPostUserName", "UnPostUnitID", "InvDateTime", "LastDateTime",
                                      "PostDateTime", "UnPostDateTime"}
                RepData.Add(Ro)

                For Each row As DataRow In SCopy.Tables(0).Rows
                    ' Most values pass through SafeS, SafeN or SafeDbDateStr, so NULLs from the
                    ' left joins turn into plain values. The CustInfo/VendInfo names are taken as
                    ' they are, since the query always gives them '' and the loop above writes
                    ' text.
                    Ro = {row!InvID, SafeS(row!DocNo), SafeS(row!EznNo), SafeS(row!InvTypeName), SafeS(row!InvTypeSign), SafeN(row!MoveType), SafeN(row!MoveOrder),
                        SafeS(row!VendName), SafeS(row!CustName), SafeN(row!SumSign), SafeN(row!InvType), SafeS(row!CurName), SafeS(row!CurSign), SafeN(row!CurRate),
                        SafeN(row!InvDiscountCash), SafeN(row!InvDiscountPer), SafeDbDateStr(row!InvDate), SafeN(row!CashValue), SafeS(row!SalesPersonName),
                        SafeS(row!DepName), SafeS(row!SerialFormat), SafeN(row!OtherTaxPer), SafeN(row!OrderID), SafeS(row!OtherInfo1), SafeS(row!OtherInfo2), SafeS(row!OtherInfo3),
                        SafeS(row!OtherInfo4), SafeS(row!OtherInfo5), SafeS(row!OtherInfo6), SafeS(row!OtherInfo7), SafeS(row!OtherInfo8), SafeS(row!OtherInfo9), SafeS(row!OtherInfo10),
                        SafeN(row!InvCnt), SafeN(row!QFirst), SafeN(row!Qf1), SafeN(row!Qf2), SafeN(row!Qf3), SafeS(row!QfText), SafeN(row!fQFirst), SafeN(row!QFirstAvValue), SafeN(row!Qty), SafeN(row!Q1), SafeN(row!Q2),
                        SafeN(row!Q3), SafeS(row!QText), SafeN(row!FQty), SafeN(row!Vat), SafeN(row!Price), SafeN(row!SaleTaxPer), SafeN(row!DiscountCash), SafeN(row!DiscountPer),
                        SafeN(row!ItemDiscountCash), SafeN(row!AveragePrice), SafeN(row!InvCostPrice), SafeN(row!OverCost), SafeN(row!StoreID), SafeN(row!StoreID2), SafeS(row!StoreName),
                        SafeS(row!StoreTypeName), SafeS(row!StoreGroupName), SafeS(row!SideName), SafeS(row!SideSign), SafeN(row!ItemUsed), SafeN(row!ItemType), row!ItemID, SafeS(row!ItemName), SafeS(row!ItemLName),
                        SafeS(row!ItemSign), SafeS(row!ItemBarCode), SafeS(row!ItemMainUnit), SafeS(row!ItemSubUnit), SafeS(row!ItemSmallUnit), SafeN(row!ItemMainUnitPack),
                        SafeN(row!ItemSubUnitPack), SafeS(row!FUnit), SafeS(row!ItemClassName), SafeS(row!ItemTreeIndex), SafeS(row!ItemSpec1), SafeS(row!ItemSpec2), SafeS(row!ItemSpec3),
                        SafeS(row!ItemSpec4), SafeS(row!ItemSpec5), SafeS(row!ItemSpec6), SafeS(row!ItemSpec7), SafeS(row!ItemSpec8), SafeS(row!ItemSpec9), SafeS(row!ItemSpec10),
                        SafeN(row!ItemSellPrice1), SafeN(row!ItemSellPrice2), SafeN(row!ItemSellPrice3), SafeN(row!ItemSellPrice4), SafeN(row!ItemSellPrice5), SafeN(row!ItemSellPrice6), SafeN(row!ItemSellPrice7),
                        SafeN(row!ItemSellPrice8), SafeN(row!ItemSellPrice9), SafeN(row!ItemSellPrice10), SafeN(row!CustInfo1ID), row!CustInfo1, SafeN(row!CustInfo2ID), row!CustInfo2, SafeN(row!CustInfo3ID), row!CustInfo3,
                        SafeN(row!CustInfo4ID), row!CustInfo4, SafeN(row!CustInfo5ID), row!CustInfo5, SafeN(row!CustInfo6ID), row!CustInfo6, SafeN(row!CustInfo7ID), row!CustInfo7, SafeN(row!CustInfo8ID), row!CustInfo8,
                        SafeN(row!CustInfo9ID), row!CustInfo9, SafeN(row!CustInfo10ID), row!CustInfo10, SafeN(row!CustInfo11ID), row!CustInfo11, SafeN(row!CustInfo12ID), row!CustInfo12, SafeN(row!CustInfo13ID), row!CustInfo13,
                        SafeN(row!CustInfo14ID), row!CustInfo14, SafeN(row!CustInfo15ID), row!CustInfo15, SafeN(row!CustInfo16ID), row!CustInfo16, SafeN(row!CustInfo17ID), row!CustInfo17, SafeN(row!CustInfo18ID), row!CustInfo18,
                        SafeN(row!CustInfo19ID), row!CustInfo19, SafeN(row!CustInfo20ID), row!CustInfo20,
                        SafeN(row!VendInfo1ID), row!VendInfo1, SafeN(row!VendInfo2ID), row!VendInfo2, SafeN(row!VendInfo3ID), row!VendInfo3, SafeN(row!VendInfo4ID), row!VendInfo4, SafeN(row!VendInfo5ID), row!VendInfo5,
                        SafeN(row!VendInfo6ID), row!VendInfo6, SafeN(row!VendInfo7ID), row!VendInfo7, SafeN(row!VendInfo8ID), row!VendInfo8, SafeN(row!VendInfo9ID), row!VendInfo9, SafeN(row!VendInfo10ID), row!VendInfo10,
                        SafeN(row!PoID), SafeS(row!PoSign), SafeDbDateStr(row!PoDate), SafeS(row!PoDescription), SafeS(row!PoCustName), SafeDbDateStr(row!InvDatePur), SafeS(row!DocNoPur),
                        SafeN(row!CurRatePur), SafeS(row!EznNoPur), SafeS(row!InvPurTypeName), SafeS(row!InvPurSign), SafeN(row!InvPurMoveType), SafeN(row!InvPurMoveOrder), SafeN(row!InvPurSumSign),
                        SafeS(row!InvPurCurName), SafeS(row!InvPurCurSign), SafeS(row!SideNamePur), SafeS(row!CustNamePur), SafeS(row!VendNamePur),
                        SafeS(row!OtherInfo1Pur), SafeS(row!OtherInfo2Pur), SafeS(row!OtherInfo3Pur), SafeS(row!OtherInfo4Pur), SafeS(row!OtherInfo5Pur),
                        SafeS(row!OtherInfo6Pur), SafeS(row!OtherInfo7Pur), SafeS(row!OtherInfo8Pur), SafeS(row!OtherInfo9Pur), SafeS(row!OtherInfo10Pur),
                        SafeN(row!UnitID), SafeN(row!LastUnitID), SafeN(row!PostUnitID), SafeS(row!UserName), SafeS(row!LastUserName), SafeS(row!PostUserName), SafeS(row!UnPostUserName), SafeN(row!UnPostUnitID), SafeDbDateStr(row!InvDateTime), SafeDbDateStr(row!LastDateTime),
                        SafeDbDateStr(row!PostDateTime), SafeDbDateStr(row!UnPostDateTime)}
                    RepData.Add(Ro)
                Next
                ' The Finally below closes the connection again. Calling Close on an already
                ' closed SqlConnection does nothing.
                Sdbc.Dispose()
                Sdb.Close()
            Catch ex As Exception
                ' An error while building the arrays is shown, and the grid still opens with
                ' whatever rows were added before it.
                SayErr(ex.Message)
            End Try


            Dim Rep As New ReportGrid
            ' The category "ItemMove" selects the field list returned by Get_Q_fieldsList.
            ' QrFieldsAllowed further limits which fields the grid offers.
            Rep.MyRepCat = "ItemMove"
            Rep.MyRepFields = Get_Q_fieldsList("ItemMove")
            Rep.MyRepData = RepData
            ' Each action string holds three parts separated by semicolons, the middle one a
            ' column name. The form and the name "ShowExtraDetails" are passed as
            ' MyRepActionsInfo.
            Rep.MyRepActions = {"Batch;BatchID;صفحة القيود", "Inv;InvID;الفاتورة", "InvPur;PurInvRef;فاتورة المشتريات", "Ch;HolderID;حافظة الاوراق"}
            Rep.MyRepActionsInfo = {Me, "ShowExtraDetails"}
            Rep.Text = Me.Text
            Rep.MyRepAllowedFields = QrFieldsAllowed
            Rep.Show()
        End If
        SCopy.Dispose()
        Sda.Dispose()
        Finally
        ' The connection is closed here whichever branch ran and whether or not an exception left
        ' the block early.
        Sdb.Close()
        End Try
    End Sub

End Class

' Produces an invoice report that shows, per invoice and store, the item value, discount and sales
' tax next to the debit and credit posted to accounting for that invoice. Filter values are read
' from the main filter grid and turned into SQL conditions. Those conditions are appended to
' nested subqueries that resolve invoice headers, customers, vendors and stores. The combined
' result is filled into a DataSet in one round trip. It is then shown either as a Crystal report
' or as rows passed to a ReportGrid form.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports DataAcessLib

Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ShowType "Rep" sends the result to a Crystal report loaded from ReportName; any other value
    ''' shows it in a ReportGrid built from string arrays.
    ''' </summary>
    Private Sub RepInvAcc(ByVal ShowType As String)
        Dim DateF As String = igMainFilter.GetRowValue("move date f")
        Dim DateT As String = igMainFilter.GetRowValue("move date t")
        ' Val returns 0 for empty or non-numeric text, so an unset filter gives 0 and the matching
        ' "> 0" check below skips it; text such as "12abc" still yields 12.
        Dim CustID As Long = Val(igMainFilter.GetRowValue("customer id"))
        Dim VendID As Long = Val(igMainFilter.GetRowValue("vendor id"))
        Dim SalesID As Long = Val(igMainFilter.GetRowValue("sales person group id"))
        Dim SpID As Long = Val(igMainFilter.GetRowValue("sales person id"))
        Dim StoreGroupID As Long = Val(igMainFilter.GetRowValue("store group"))
        Dim StoreID As Long = Val(igMainFilter.GetRowValue("store id"))
        Dim InvID As Long = Val(igMainFilter.GetRowValue("inv id"))
        Dim InvDoc As String = igMainFilter.GetRowValue("inv doc").Trim()
        Dim InvEzn As String = igMainFilter.GetRowValue("inv ezn").Trim()
        Dim InvTypes As String = ""
        Dim InvQ As String = ""
        ' The result is "ALL" for no type restriction, an empty string when no type is chosen, or
        ' an SQL fragment placed after "InvM.InvType "; InvTypes is later appended to the printed
        ' filter text.
        Dim IvTypesW As String = GetInvTypesFilter(InvTypes)
        Dim SumQ As String = ""
        Dim FilterWAll As String = ""
        Dim FilterW As String = ""
        ' A customer ID narrows the customer lookup and keeps only invoice types 2 and 4. If a
        ' vendor ID is also set, the types are further limited to 1 and 3, so no row can satisfy
        ' both.
        If CustID > 0 Then
            ' Cust is only LEFT JOINed, so this WHERE alone would not drop invoices; the Cust.ID
            ' condition in SumQ is what removes invoices whose CvID has no row in the narrowed
            ' customer set.
            FilterWAll = " Where Customers.ID=" & CustID
            SumQ += " And (InvM.InvType=2 Or InvM.InvType=4) And (Cust.ID=" & CustID & ") "
            InvQ += " And (InvMaster.InvType=2 Or InvMaster.InvType=4) And (InvMaster.ClientVendorID=" & CustID & ") "
        End If
        If VendID > 0 Then
            FilterW = " Where Vendors.ID=" & VendID
            SumQ += " And (InvM.InvType=1 Or InvM.InvType=3) And (Vend.ID=" & VendID & ") "
            InvQ += " And (InvMaster.InvType=1 Or InvMaster.InvType=3) And (InvMaster.ClientVendorID=" & VendID & ") "
        End If
        If SpID > 0 Then
            SumQ += " And (InvM.SalesPersonID=" & SpID & ") "
            InvQ += " And (InvMaster.SalesPersonID=" & SpID & ") "
        End If
        ' The group filter uses the SalesPersonGroup column that the header subquery takes from
        ' SalesPersons.SaleGroup.
        If SalesID > 0 Then
            SumQ += " And (InvM.SalesPersonGroup=" & SalesID & ") "
        End If
        ' Store filters act on the store of each detail line, so an invoice spread over several
        ' stores keeps only the matching store rows.
        If StoreID > 0 Then
            SumQ += " And (St.ID=" & StoreID & ") "
            InvQ += " And (InvDetail.StoreID=" & StoreID & ") "
        End If
        If StoreGroupID > 0 Then
            SumQ += " And (St.GroupID=" & StoreGroupID & ") "
        End If
        If InvID > 0 Then
            SumQ += " And (InvDetail.InvID=" & InvID & ") "
            InvQ += " And (InvDetail.InvID=" & InvID & ") "
        End If
        ' Document and ezn numbers are free text, so they go in as @InvDoc and @InvEzn parameters
        ' rather than being concatenated like the numeric IDs.
        If InvDoc <> "" Then
            SumQ += " And (InvM.DocNo=@InvDoc) "
            InvQ += " And (InvMaster.DocNo=@InvDoc) "
        End If
        If InvEzn <> "" Then
            SumQ += " And (InvM.EznNo=@InvEzn) "
            InvQ += " And (InvMaster.EznNo=@InvEzn) "
        End If
        ' Both bounds are inclusive, and either one may be given alone. The formatted literal
        ' comes from GeneralLib.DBDateFormat.
        If DateF <> "" Or DateT <> "" Then
            If DateF <> "" Then
                SumQ += " And InvM.InvDate>=" & GeneralLib.DBDateFormat(DateF, False) & " "
                InvQ += " And InvMaster.InvDate<" & GeneralLib.DBDateFormat(DateF, False) & " "
            End If
            If DateT <> "" Then SumQ += " And InvM.InvDate<=" & GeneralLib.DBDateFormat(DateT, False) & " "
        End If
        ' An empty type list adds "0=1", which makes the summary return no rows rather than
        ' ignoring the type filter.
        If IvTypesW <> "ALL" Then
            If IvTypesW = "" Then
                SumQ += " And (0=1) "
            Else
                SumQ += " And InvM.InvType " & IvTypesW
                InvQ += " And InvMaster.InvType " & IvTypesW
            End If
        End If

        ' The CvID key prefixes the ID with C or V; STR pads the number, so LTrim/RTrim are
        ' needed. For example, customer 15 becomes 'C15', matching an invoice whose type Sign is
        ' 'C' and ClientVendorID is 15.
        Dim SqlStr As String = "SELECT ('C' + RTrim(LTrim(STR(ID)))) AS CvID, * FROM Customers " + FilterWAll
        Dim SqlStrVend As String = "SELECT ('V' + RTrim(LTrim(STR(ID)))) AS CvID, * FROM Vendors " + FilterW
        ' FixedGroupsItems rows of group 47 serve as the lookup joined below as Dep, and those of
        ' group 101 supply the per-type Name, Sign, MoveType, MoveOrder and SumSign joined on
        ' InvType.
        Dim SqlStrDept As String = "SELECT FixedGroupsItems.ID, FixedGroupsItems.Name From FixedGroupsItems WHERE FixedGroupsItems.GroupID=47 "
        Dim SqlStrInvT As String = "SELECT FixedGroupsItems.InvType, FixedGroupsItems.Name, FixedGroupsItems.Sign, FixedGroupsItems.MoveType, FixedGroupsItems.MoveOrder, FixedGroupsItems.SumSign FROM FixedGroupsItems WHERE FixedGroupsItems.GroupID=101 "
        ' Store type names come from FixedGroups with GroupType 4 and store group names from
        ' FixedGroupsItems group 26. Both are LEFT JOINed, so a store without them still appears
        ' with NULL names.
        Dim SqlStrStore As String = "SELECT Stores.ID, Stores.Name AS StoreName, Stores.StoreType, Stores.GroupID, StoreTypes.Name AS StoreTypeName, StoreGroups.Name AS StoreGroupName FROM (Stores LEFT JOIN (Select ID, Name From FixedGroups Where GroupType=4) AS StoreTypes ON Stores.StoreType=StoreTypes.ID) LEFT JOIN (Select ID, Name From FixedGroupsItems Where GroupID=26) AS StoreGroups ON Stores.GroupID=StoreGroups.ID "
        Dim InvMasterQ As String
        Dim AccQ As String
        Dim SumQInv As String
        ' One row per invoice header, with user, currency, sales person, department and type
        ' details resolved by LEFT JOINs, so a missing lookup yields NULL instead of dropping the
        ' invoice.
        InvMasterQ = "SELECT (InvTypes.Sign + RTrim(LTrim(STR([ClientVendorID])))) AS CvID, InvMaster.*, InvTypes.Name AS InvTypeName, InvTypes.Sign, InvTypes.MoveType, InvTypes.MoveOrder, InvTypes.SumSign, Users.Name AS UserName, LastUsers.Name AS LastUserName, PostUsers.Name AS PostUserName, UnPostUsers.Name AS UnPostUserName, " +
                     "Curency.Name AS CurName, Curency.Sign AS CurSign, Curency.Rate AS CurCurrentRate, SalesPersons.Name AS SalesPersonName, SalesPersons.SaleGroup AS SalesPersonGroup, Dep.Name AS DepName " +
                     "    FROM InvMaster " +
                     "         LEFT JOIN (" + SqlStrInvT + ") As InvTypes ON InvMaster.InvType = InvTypes.InvType " +
                     "         LEFT JOIN Users ON InvMaster.UserID = Users.ID " +
                     "         LEFT JOIN Users AS LastUsers ON InvMaster.LastUserID = LastUsers.ID " +
                     "         LEFT JOIN Users AS PostUsers ON InvMaster.PostUserID = PostUsers.ID " +
                     "         LEFT JOIN Users AS UnPostUsers ON InvMaster.UnPostUserID = UnPostUsers.ID " +
                     "         LEFT JOIN Curency ON InvMaster.CurID = Curency.ID " +
                     "         LEFT JOIN SalesPersons ON InvMaster.SalesPersonID = SalesPersons.ID " +
                     "         LEFT JOIN ( " + SqlStrDept + " ) Dep ON InvMaster.DepartmentID = Dep.ID " +
                     "    Where (1=1) "
        ' Accounting moves are converted with their CurRate and summed per invoice and store.
        ' Moves with StID 0 or less are excluded, so they never reach the report totals.
        AccQ = "SELECT AccMoveBatch.InvID, AccMoveMaster.StID, IsNull(Sum(Debit*CurRate),0) As Debit, IsNull(Sum(Credit*CurRate),0) As Credit " +
               "    FROM AccMoveMaster " +
               "         Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID " +
               "         Left Join AccMoveBatch ON AccMoveInfo.BatchID=AccMoveBatch.ID " +
               "    Where AccMoveMaster.StID>0 " +
               "    Group By AccMoveBatch.InvID, AccMoveMaster.StID "
        ' Detail lines of ItemType 1 are grouped by invoice and store. Header columns are the same
        ' for every line of an invoice, so Min just carries them through. Sales tax is computed
        ' per line before summing: Qty 3, Price 10, DiscountCash 5, SaleTaxPer 14 gives
        ' (30-5)*14/100 = 3.5.
        SumQInv = "SELECT InvDetail.InvID, InvDetail.StoreID, Sum(Qty*Price) As ItemValue, Sum(InvDetail.DiscountCash) As Discount, Sum(((Qty*Price)-InvDetail.DiscountCash)*SaleTaxPer/100) As SaleTax, Min(InvM.InvDate) As InvDate, Min(InvM.DocNo) As DocNo, Min(InvM.DiscountCash) As InvDiscountCash, Min(InvM.DiscountPer) As InvDiscountPer, " +
                  "Min(InvM.CurRate) As CurRate, Min(InvM.EznNo) As EznNo, Min(InvM.UnitID) As UnitID, Min(InvM.LastUnitID) As LastUnitID, Min(InvM.PostUnitID) As PostUnitID, Min(InvM.UnPostUnitID) As UnPostUnitID, Min(InvM.DateTime) As InvDateTime, Min(InvM.LastDateTime) As LastDateTime, Min(InvM.PostDateTime) As PostDateTime, Min(InvM.UnPostDateTime) As UnPostDateTime, Min(InvM.CashValue) As CashValue, " +
                  "       Min(InvM.OtherInfo1) As OtherInfo1, Min(InvM.OtherInfo2) As OtherInfo2, Min(InvM.OtherInfo3) As OtherInfo3, Min(InvM.OtherInfo4) As OtherInfo4, Min(InvM.OtherInfo5) As OtherInfo5, Min(InvM.OtherInfo6) As OtherInfo6, Min(InvM.OtherInfo7) As OtherInfo7, Min(InvM.OtherInfo8) As OtherInfo8, Min(InvM.OtherInfo9) As OtherInfo9, Min(InvM.OtherInfo10) As OtherInfo10, " +
                  "Min(InvM.InvTypeName) As InvTypeName, Min(InvM.Sign) As InvTypeSign, Min(InvM.MoveType) As MoveType, Min(InvM.MoveOrder) As MoveOrder, Min(InvM.SumSign) As SumSign, Min(InvM.InvType) As InvType, Min(InvM.UserName) As UserName, Min(InvM.LastUserName) As LastUserName, Min(InvM.PostUserName) As PostUserName, Min(InvM.UnPostUserName) As UnPostUserName, Min(InvM.CurName) As CurName, Min(InvM.CurSign) As CurSign, IsNull(Min(InvM.SalesPersonName),'') As SalesPersonName, IsNull(Min(InvM.DepName),'') As DepName, Min(InvM.SerialFormat) As SerialFormat, " +
                  "       Min(St.StoreName) As StoreName, Min(St.StoreTypeName) As StoreTypeName, IsNull(Min(St.StoreGroupName),'') As StoreGroupName, IsNull(Min(SideGroups.Name),'') AS SideName, IsNull(Min(SideGroups.Sign),'') AS SideSign, IsNull(Min(Vend.Name),'') AS VendName, IsNull(Min(Cust.Name),'') AS CustName " +
                  "    FROM InvDetail " +
                  "         LEFT JOIN (" + InvMasterQ + ") As InvM ON InvDetail.InvID = InvM.ID " +
                  "         LEFT JOIN (" + SqlStr + ") As Cust ON InvM.CvID = Cust.CvID " +
                  "         LEFT JOIN (" + SqlStrVend + ") As Vend ON InvM.CvID = Vend.CvID " +
                  "         LEFT JOIN SideGroups ON InvM.SideID = SideGroups.ID " +
                  "         LEFT JOIN (" + SqlStrStore + ") As St ON InvDetail.StoreID = St.ID " +
                  "    WHERE (InvDetail.ItemType=1) " + SumQ + "    Group By InvDetail.InvID, InvDetail.StoreID "

        ' The accounting totals are joined on both invoice and store. IsNull turns a missing match
        ' into 0 debit and 0 credit instead of NULL.
        SqlStr = "Select Inv.*, IsNull(Acc.Debit,0) As Debit, IsNull(Acc.Credit,0) As Credit " +
                 "    From (" + SumQInv + ") As Inv " +
                 "         Left Join (" + AccQ + ") As Acc ON Inv.InvID=Acc.InvID And Inv.StoreID=Acc.StID "
        Dim cn As New SqlClient.SqlConnection
        Dim SqlCmd As New SqlClient.SqlCommand
        cn.ConnectionString = SysDbConnection
        cn.Open()
        SqlCmd.Connection = cn
        ' StDate marks the start time, and QExTime is recomputed after the fill to hold the
        ' elapsed milliseconds.
        Dim StDate As TimeSpan = Now.TimeOfDay
        Dim QExTime As Integer = (Now.TimeOfDay - StDate).TotalMilliseconds()
        Dim damt As New SqlDataAdapter

        Dim ds, dss As DataSet
        Dim InvArr As List(Of InvInfo)
        Dim CurInvInf As InvInfo
        ds = New DataSet
        dss = New DataSet
        damt = New SqlClient.SqlDataAdapter(SqlStr, cn)
        ' Both parameters are added every time, because the text may reference either, both or
        ' neither depending on which filters were set.
        damt.SelectCommand.Parameters.AddWithValue("@InvDoc", InvDoc)
        damt.SelectCommand.Parameters.AddWithValue("@InvEzn", InvEzn)
        ' Finally closes the connection even when Fill throws; the exception still propagates out
        ' of this method.
        Try
            damt.Fill(ds)
        Finally
            cn.Close()
        End Try
        ' Everything below reads from the copy dss rather than ds.
        dss = ds.Copy()
        QExTime = (Now.TimeOfDay - StDate).TotalMilliseconds()
        InvArr = New List(Of InvInfo)
        ' Each invoice's first row adds an InvInfo built from its ID and 1, and later rows
        ' increment InvCnt. An invoice with lines in two stores therefore ends with InvCnt 2. Find
        ' scans the whole list for every row.
        For Each Rx As DataRow In dss.Tables(0).Rows
            Dim RowInvID As Long = Rx("InvID")
            CurInvInf = InvArr.Find(Function(x) x.InvID = RowInvID)
            If CurInvInf Is Nothing Then
                InvArr.Add(New InvInfo(RowInvID, 1))
            Else
                CurInvInf.InvCnt += 1
            End If
        Next
        Select Case ShowType
            Case "Rep"
                Dim RepDoc As New ReportDocument
                Dim Qr As String
                Dim MoreD As String
                RepDoc.Load(Me.ReportName)
                ' The report's comments are read as named items, and the "SqlCat" entry is
                ' extracted from them.
                Qr = SysMain.SafeS(RepDoc.SummaryInfo.ReportComments)
                Qr = GeneralLib.GetNamedItem(Qr, "SqlCat", vbCrLf, ":")
                RepDoc.SetDataSource(dss.Tables(0))
                MoreD = igMainFilter.GetFilterText()
                ' A separator is inserted only when the grid's filter text is non-empty, so the
                ' type list never starts with a stray separator.
                MoreD &= IIf(MoreD.Trim() = "", "", "‚") & InvTypes
                SysMain.SetReportFormula(RepDoc, "RepFilterText", MoreD, True)
                ReportShow.MyRepDoc = RepDoc
                ReportShow.Text = Me.Text
                ReportShow.Show()
            Case Else
                Dim RepDt As New ArrayList
                Try
                    ' The first array is the header row. Each data array below must list the same
                    ' columns in the same order, and every name must match an alias produced by
                    ' the SQL.
                    RepDt.Add({"InvID",
                               "StoreID",
                               "ItemValue",
                               "Discount",
                               "SaleTax",
                               "InvDate",
                               "DocNo",
                               "EznNo",
                               "CurName",
                               "CurSign",
                               "CurRate",
                               "InvDiscountCash",
                               "InvDiscountPer",
                               "CashValue",
                               "SalesPersonName",
                               "DepName",
                               "SerialFormat",
                               "OtherInfo1",
                               "OtherInfo2",
                               "OtherInfo3",
                               "OtherInfo4",
                               "OtherInfo5",
                               "OtherInfo6",
                               "OtherInfo7",
                               "OtherInfo8",
                               "OtherInfo9",
                               "OtherInfo10",
                               "InvType",
                               "InvTypeName",
                               "InvTypeSign",
                               "MoveType",
                               "MoveOrder",
                               "SumSign",
                               "StoreName",
                               "StoreTypeName",
                               "StoreGroupName",
                               "SideName",
                               "SideSign",
                               "VendName",
                               "CustName",
                               "UnitID",
                               "LastUnitID",
                               "PostUnitID",
                               "UserName",
                               "LastUserName",
                               "PostUserName",
                               "UnPostUserName",
                               "UnPostUnitID",
                               "InvDateTime",
                               "LastDateTime",
                               "PostDateTime",
                               "UnPostDateTime",
                               "Debit",
                               "Credit"})
                    For Each Rx As DataRow In dss.Tables(0).Rows
                        ' SafeN and SafeS convert NULL-able database values before they go into
                        ' the string array, and SafeDbDateStr formats the date and time columns.
                        RepDt.Add(New String() {Rx("InvID"),
                                   SysMain.SafeN(Rx("StoreID")),
                                   SysMain.SafeN(Rx("ItemValue")),
                                   SysMain.SafeN(Rx("Discount")),
                                   SysMain.SafeN(Rx("SaleTax")),
                                   SafeDbDateStr(Rx("InvDate")),
                                   SysMain.SafeS(Rx("DocNo")),
                                   SysMain.SafeS(Rx("EznNo")),
                                   SysMain.SafeS(Rx("CurName")),
                                   SysMain.SafeS(Rx("CurSign")),
                                   SysMain.SafeN(Rx("CurRate")),
                                   SysMain.SafeN(Rx("InvDiscountCash")),
                                   SysMain.SafeN(Rx("InvDiscountPer")),
                                   SysMain.SafeN(Rx("CashValue")),
                                   SysMain.SafeS(Rx("SalesPersonName")),
                                   SysMain.SafeS(Rx("DepName")),
                                   SysMain.SafeS(Rx("SerialFormat")),
                                   SysMain.SafeS(Rx("OtherInfo1")),
                                   SysMain.SafeS(Rx("OtherInfo2")),
                                   SysMain.SafeS(Rx("OtherInfo3")),
                                   SysMain.SafeS(Rx("OtherInfo4")),
                                   SysMain.SafeS(Rx("OtherInfo5")),
                                   SysMain.SafeS(Rx("OtherInfo6")),
                                   SysMain.SafeS(Rx("OtherInfo7")),
                                   SysMain.SafeS(Rx("OtherInfo8")),
                                   SysMain.SafeS(Rx("OtherInfo9")),
                                   SysMain.SafeS(Rx("OtherInfo10")),
                                   SysMain.SafeN(Rx("InvType")),
                                   SysMain.SafeS(Rx("InvTypeName")),
                                   SysMain.SafeS(Rx("InvTypeSign")),
                                   SysMain.SafeN(Rx("MoveType")),
                                   SysMain.SafeN(Rx("MoveOrder")),
                                   SysMain.SafeN(Rx("SumSign")),
                                   SysMain.SafeS(Rx("StoreName")),
                                   SysMain.SafeS(Rx("StoreTypeName")),
                                   SysMain.SafeS(Rx("StoreGroupName")),
                                   SysMain.SafeS(Rx("SideName")),
                                   SysMain.SafeS(Rx("SideSign")),
                                   SysMain.SafeS(Rx("VendName")),
                                   SysMain.SafeS(Rx("CustName")),
                                   SysMain.SafeN(Rx("UnitID")),
                                   SysMain.SafeN(Rx("LastUnitID")),
                                   SysMain.SafeN(Rx("PostUnitID")),
                                   SysMain.SafeS(Rx("UserName")),
                                   SysMain.SafeS(Rx("LastUserName")),
                                   SysMain.SafeS(Rx("PostUserName")),
                                   SysMain.SafeS(Rx("UnPostUserName")),
                                   SysMain.SafeN(Rx("UnPostUnitID")),
                                   SafeDbDateStr(Rx("InvDateTime")),
                                   SafeDbDateStr(Rx("LastDateTime")),
                                   SafeDbDateStr(Rx("PostDateTime")),
                                   SafeDbDateStr(Rx("UnPostDateTime")),
                                   SysMain.SafeN(Rx("Debit")),
                                   SysMain.SafeN(Rx("Credit"))})
                    Next
                    SqlCmd.Dispose()
                    cn.Close()
                Catch ex As Exception
                    ' An error is only shown as a message. The grid below still opens with
                    ' whatever rows were added before the failure.
                    SysMain.SayErr(ex.Message)
                End Try

                Dim frmRep As New ReportGrid
                frmRep.MyRepCat = "Inv_Acc"
                ' The field definitions and the category "Inv_Acc" must agree with the header
                ' names listed above.
                frmRep.MyRepFields = Get_Q_fieldsList("Inv_Acc")
                frmRep.MyRepData = RepDt
                ' Each action row offers an invoice action keyed on InvID. This form and the name
                ' ShowExtraDetails are passed as the target the grid uses for that action.
                frmRep.MyRepActions = {"Inv;InvID;الفاتورة"}
                frmRep.MyRepActionsInfo = New Object() {Me, "ShowExtraDetails"}
                frmRep.Text = Me.Text
                frmRep.MyRepAllowedFields = Me.QrFieldsAllowed
                frmRep.Show()
        End Select
        dss.Dispose()
        damt.Dispose()
        ' Closing an already closed SqlConnection has no effect, so this is harmless after the
        ' Finally above.
        cn.Close()
    End Sub


End Class

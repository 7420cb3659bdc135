Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports SysReports.ReportGrid

Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Shows the customer list as a Crystal report when ShowType is "Rep", and as a ReportGrid for
    ''' any other value.
    ''' </summary>
    Private Sub RepB_Customers(ShowType As String)

        ' ItemClass and ItemName are Long, so Val's Double result is converted on assignment; a
        ' fractional entry such as "3.7" becomes 4.
        Dim ItemClass As Long, ItemName As Long
        ' Declared with upper bound 20, so indexes run 0 to 20. Only 1 to 20 are filled and read,
        ' matching the suffixes of the "item cat N" rows and the GroupID1..GroupID20 columns.
        Dim ItemGroup(20) As Integer
        ' Bound 10 gives indexes 0 to 10. Entries 1 to 10 line up with the "item spec N" filter
        ' rows and the Spec1..Spec10 columns.
        Dim ItemSpec(10) As String
        ' Starts empty, and every clause appended below begins with " And ", so the text always
        ' reads as a series of extra conditions.
        Dim FltStr As String = ""
        ' Val returns 0 for an empty or non-numeric cell, and the tests below act only on values
        ' above zero. A cleared filter row therefore adds no condition.
        ItemClass = Val(igMainFilter.GetRowValue("item class"))
        ItemName = Val(igMainFilter.GetRowValue("item name"))
        For I As Integer = 1 To 20
            ' Each cell is converted to Integer, so a number above Integer.MaxValue raises an
            ' overflow error here, before any SQL is built.
            ItemGroup(I) = Val(igMainFilter.GetRowValue("item cat " & I))
        Next
        For I As Integer = 1 To 10
            ' Spec cells are kept as text, not passed through Val, because they are compared as
            ' strings below. A cell may come back as Nothing.
            ItemSpec(I) = igMainFilter.GetRowValue("item spec " & I)
        Next

        If ItemName > 0 Then
            ' For example, ItemName 42 appends " And (Items.ID=42) ".
            FltStr = FltStr & " And (Items.ID=" & ItemName & ") "
        End If
        If ItemClass > 0 Then
            ' Runs after the item-name check, so when both are set the text holds the ID clause
            ' first and the class clause second.
            FltStr = FltStr & " And (Items.ItemClassID=" & ItemClass & ") "
        End If

        For I As Integer = 1 To 20
            If ItemGroup(I) > 0 Then
                ' The group column name is built from the loop index. I=5 with ItemGroup(5)=7
                ' appends " And (Items.GroupID5=7) ". Each selected group adds one more condition
                ' that must also hold.
                FltStr = FltStr & " And (Items.GroupID" & I & "=" & ItemGroup(I) & ") "
            End If
        Next
        For I As Integer = 1 To 10
            ' The IsNot Nothing test comes first because AndAlso short-circuits, so Trim is never
            ' called on a missing value. A spec of only spaces adds no clause.
            If ItemSpec(I) IsNot Nothing AndAlso ItemSpec(I).Trim <> "" Then
                ' The value goes between single quotes exactly as entered, untrimmed. For example,
                ' spec 2 "Red" appends " And (Items.Spec2='Red') ".
                FltStr = FltStr & " And (Items.Spec" & I & "='" & ItemSpec(I) & "') "
            End If
        Next

        Dim Str As String, FltrTxt As String
        Dim Cn As SqlConnection
        Dim Cmd As SqlCommand
        Dim DA As SqlDataAdapter
        ' Ds receives the query result, and Ds2 is the copy that both display paths read and later
        ' dispose.
        Dim Ds As DataSet, Ds2 As DataSet

        ' TreeIndex holds 5 characters per class level, so TreeCode1..5 are its first 5, 10, 15,
        ' 20 and 25 characters. For a 10-character index, TreeCode3..5 all equal the full 10
        ' characters.
        Str = " SELECT Customers.ID As CustID, Customers.Name As CustName, Customers.LName As CustLName, CustSign, [Address] As CustAddress, ContactPerson, WorkPhone1, WorkPhone2, WorkPhone3, HomePhone, Fax, Mobile, Email, WebSite, " &
            "  SUBSTRING(CustClass.TreeIndex,1,5) As TreeCode1, SUBSTRING(CustClass.TreeIndex,1,10) As TreeCode2, SUBSTRING(CustClass.TreeIndex,1,15) As TreeCode3, SUBSTRING(CustClass.TreeIndex,1,20) As TreeCode4, SUBSTRING(CustClass.TreeIndex,1,25) As TreeCode5, " &
            "  CustClass_1.Name As TreeName1, CustClass_2.Name As TreeName2, CustClass_3.Name As TreeName3, CustClass_4.Name As TreeName4, CustClass_5.Name As TreeName5, " &
            "  Customers.Used, CashLimit, PayPaperLimit, TotalLimit, PayCashFlag, PayCreditFlag, PayDiscountFlag, CreditSellPercent, CreditServicePercent, DiscountSellPercent, DiscountServicePercent, " &
            "  DiscName1, DiscPer1, DiscDate1, DiscName2, DiscPer2, DiscDate2, DiscName3, DiscPer3, DiscDate3, LimitDays, " &
            "  GroupID1, GroupID2, GroupID3, GroupID4, GroupID5, GroupID6, GroupID7, GroupID8, GroupID9, GroupID10, GroupID11, GroupID12, GroupID13, GroupID14, GroupID15, GroupID16, GroupID17, GroupID18, GroupID19, GroupID20, " &
            "  Gr1.Name As Group1, Gr2.Name As Group2, Gr3.Name As Group3, Gr4.Name As Group4, Gr5.Name As Group5, Gr6.Name As Group6, Gr7.Name As Group7, Gr8.Name As Group8, Gr9.Name As Group9, Gr10.Name As Group10, Gr11.Name As Group11, Gr12.Name As Group12, Gr13.Name As Group13, Gr14.Name As Group14, Gr15.Name As Group15, Gr16.Name As Group16, Gr17.Name As Group17, Gr18.Name As Group18, Gr19.Name As Group19, Gr20.Name As Group20, " &
            "  AccID, Accounts.Name As CustAccName, TermID As CustPayTermID, MPayTerms.Name As CustPayTerm, CplID, MItemList.Name As CplName, " &
            "  DefaultPriceList As DefaultPriceList_Items, PlItems.Name As DefPriceListName_Items, ServiceDefaultPriceList As DefaultPriceList_Services, PlServices.Name As DefPriceListName_Services, DefaultSalesPerson, SalesPersons.Name As CustDefSalesPerson, " &
            "  CustClassID, OtherInfo, '' As OtherInfo1, '' As OtherInfo2, '' As OtherInfo3, '' As OtherInfo4, '' As OtherInfo5, '' As OtherInfo6, '' As OtherInfo7, '' As OtherInfo8, '' As OtherInfo9, '' As OtherInfo10, '' As OtherInfo11, '' As OtherInfo12, '' As OtherInfo13, '' As OtherInfo14, '' As OtherInfo15, '' As OtherInfo16, '' As OtherInfo17, '' As OtherInfo18, '' As OtherInfo19, '' As OtherInfo20, '' As OtherInfo21, '' As OtherInfo22, '' As OtherInfo23, '' As OtherInfo24, '' As OtherInfo25, '' As OtherInfo26, '' As OtherInfo27, '' As OtherInfo28, '' As OtherInfo29, '' As OtherInfo30 " &
            "  FROM Customers " &
            "      Left Join Accounts ON Customers.AccID=Accounts.ID " &
            "      Left Join MPayTerms ON Customers.TermID=MPayTerms.ID " &
            "      Left Join MItemList ON Customers.CplID=MItemList.ID " &
            "      Left Join PriceLists As PlItems ON Customers.DefaultPriceList=PlItems.ID " &
            "      Left Join PriceLists As PlServices ON Customers.ServiceDefaultPriceList=PlServices.ID " &
            "      Left Join SalesPersons ON Customers.DefaultSalesPerson=SalesPersons.ID " &
            "      Left Join CustClass ON CustClass.ID=Customers.CustClassID " &
            "      Left Join CustClass As CustClass_1 ON SUBSTRING(CustClass.TreeIndex + REPLICATE('-',25),1,5)=CustClass_1.TreeIndex " &
            "      Left Join CustClass As CustClass_2 ON SUBSTRING(CustClass.TreeIndex + REPLICATE('-',25),1,10)=CustClass_2.TreeIndex " &
            "      Left Join CustClass As CustClass_3 ON SUBSTRING(CustClass.TreeIndex + REPLICATE('-',25),1,15)=CustClass_3.TreeIndex " &
            "      Left Join CustClass As CustClass_4 ON SUBSTRING(CustClass.TreeIndex + REPLICATE('-',25),1,20)=CustClass_4.TreeIndex " &
            "      Left Join CustClass As CustClass_5 On SUBSTRING(CustClass.TreeIndex + REPLICATE('-',25),1,25)=CustClass_5.TreeIndex " &
            "      Left Join CustsGroups As Gr1 ON Gr1.ID=Customers.GroupID1 " &
            "      Left Join CustsGroups As Gr2 ON Gr2.ID=Customers.GroupID2 " &
            "      Left Join CustsGroups As Gr3 ON Gr3.ID=Customers.GroupID3 " &
            "      Left Join CustsGroups As Gr4 ON Gr4.ID=Customers.GroupID4 " &
            "      Left Join CustsGroups As Gr5 ON Gr5.ID=Customers.GroupID5 " &
            "      Left Join CustsGroups As Gr6 ON Gr6.ID=Customers.GroupID6 " &
            "      Left Join CustsGroups As Gr7 ON Gr7.ID=Customers.GroupID7 " &
            "      Left Join CustsGroups As Gr8 ON Gr8.ID=Customers.GroupID8 " &
            "      Left Join CustsGroups As Gr9 ON Gr9.ID=Customers.GroupID9 " &
            "      Left Join CustsGroups As Gr10 ON Gr10.ID=Customers.GroupID10 " &
            "      Left Join CustsGroups As Gr11 On Gr11.ID=Customers.GroupID11 " &
            "      Left Join CustsGroups As Gr12 ON Gr12.ID=Customers.GroupID12 " &
            "      Left Join CustsGroups As Gr13 ON Gr13.ID=Customers.GroupID13 " &
            "      Left Join CustsGroups As Gr14 ON Gr14.ID=Customers.GroupID14 " &
            "      Left Join CustsGroups As Gr15 ON Gr15.ID=Customers.GroupID15 " &
            "      Left Join CustsGroups As Gr16 ON Gr16.ID=Customers.GroupID16 " &
            "      Left Join CustsGroups As Gr17 ON Gr17.ID=Customers.GroupID17 " &
            "      Left Join CustsGroups As Gr18 ON Gr18.ID=Customers.GroupID18 " &
            "      Left Join CustsGroups As Gr19 ON Gr19.ID=Customers.GroupID19 " &
            "      Left Join CustsGroups As Gr20 ON Gr20.ID=Customers.GroupID20 "

        Cn = New SqlConnection
        Cmd = New SqlCommand

        ' SysDbConnection is a member of this form, and every query in this method runs on that
        ' one connection.
        Cn.ConnectionString = SysDbConnection
        ' Open is called before the Try begins. If it throws, the error goes straight to the
        ' caller and the Finally block does not run.
        Cn.Open()
        Try
        Cmd.Connection = Cn

        DA = New SqlDataAdapter
        Ds = New DataSet
        Ds2 = New DataSet
        ' The connection is already open when Fill runs. The adapter therefore leaves it open
        ' afterwards instead of closing it itself.
        DA = New SqlDataAdapter(Str, Cn)

        ' Fill puts the single SELECT result into Tables(0), which is the only table the rest of
        ' the method reads.
        DA.Fill(Ds)
        ' DataSet.Copy copies both the schema and the rows. Writing the OtherInfo columns in the
        ' loop below changes Ds2 only, never Ds.
        Ds2 = Ds.Copy
        ' Both the report and the grid read Ds2, so the OtherInfo columns must be filled here
        ' before either path runs.
        For Each Dr As DataRow In Ds2.Tables(0).Rows
            ' The query returns OtherInfo1..OtherInfo30 as empty literals, so the columns exist
            ' before they are written. Parts of OtherInfo after the 30th do not appear in any
            ' column.
            For J As Integer = 1 To 30
                ' The separator is the low single quotation mark "‚", not an ASCII comma. Column J
                ' gets the J-th part of OtherInfo returned by StrPart.
                Dr("OtherInfo" & J) = StrPart(Dr("OtherInfo"), J, "‚")
            Next
        Next

        ' Only the exact value "Rep" takes the report path. Any other value, including an empty
        ' string, opens the grid.
        If ShowType = "Rep" Then
            Dim rptH As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            ' ReportName is a member of this form and names the report file to load. A new
            ' ReportDocument is created on every call.
            rptH.Load(ReportName)

            Dim CurSqlCat As String = GetNamedItem(SafeS(rptH.SummaryInfo.ReportComments), "SqlCat", vbNewLine, ":")
            ' The report's fields bind by column name, so renaming an alias in the query breaks
            ' the matching report field.
            rptH.SetDataSource(Ds2.Tables(0))

            ' The filter text is read from the same filter grid that supplied the item values at
            ' the top of the method.
            FltrTxt = igMainFilter.GetFilterText()
            ' The "‚" is appended only when there is filter text, so an empty filter stays empty.
            FltrTxt = FltrTxt & IIf(FltrTxt.Trim = "", "", "‚")
            ' The formula is called RepFilterText, so the report shows the same filter description
            ' whichever customers were returned.
            SetReportFormula(rptH, "RepFilterText", FltrTxt, True)

            ' The titles are ordered by ID. Row I-1 of the result titles column OtherInfoI, so
            ' this query must return at least 30 rows for the loop below.
            Dim sTitle As Array = GetData3("Select [Name] From FixedGroups Where GroupType=15 Order By ID")

            For I As Integer = 1 To 30
                ' The heading is taken from the first field of each returned row. OtherInfoHeadI
                ' is paired with OtherInfoI, the I-th part split out of OtherInfo.
                SetReportFormula(rptH, "OtherInfoHead" & I, sTitle(I - 1)(0), True)
            Next

            ' The report window is shown non-modally, and this method carries on to the disposal
            ' at its end.
            ReportShow.MyRepDoc = rptH
            ' The report window takes this form's caption, so it carries the same title as the
            ' filter screen.
            ReportShow.Text = Me.Text
            ReportShow.Show()

        Else

            ' The list holds one String array per line: the header first, then one array per
            ' customer. ReportGrid receives it as MyRepData.
            Dim ListOfItems = New ArrayList

            ' This inner Try catches only errors raised while building the rows, so the grid below
            ' is still created and the outer Finally still runs.
            Try

                ' The first list entry is the header row. Its 128 names must match the value array
                ' below in count and order, or values appear under the wrong column.
                Dim newRow() As String = {"CustID", "CustName", "CustLName", "CustSign", "CustAddress", "ContactPerson", "WorkPhone1", "WorkPhone2", "WorkPhone3", _
                                             "HomePhone", "Fax", "Mobile", "Email", "WebSite", "Used", _
                                             "TreeCode1", "TreeCode2", "TreeCode3", "TreeCode4", "TreeCode5", "TreeName1", "TreeName2", "TreeName3", "TreeName4", "TreeName5", _
                                             "CashLimit", "PayPaperLimit", "TotalLimit", "PayCashFlag", "PayCreditFlag", "PayDiscountFlag", "CreditSellPercent", "CreditServicePercent", "DiscountSellPercent", "DiscountServicePercent", _
                                             "DiscName1", "DiscPer1", "DiscDate1", "DiscName2", "DiscPer2", "DiscDate2", "DiscName3", "DiscPer3", "DiscDate3", "LimitDays", _
                                             "GroupID1", "GroupID2", "GroupID3", "GroupID4", "GroupID5", "GroupID6", "GroupID7", "GroupID8", "GroupID9", "GroupID10", "GroupID11", "GroupID12", "GroupID13", "GroupID14", "GroupID15", "GroupID16", "GroupID17", "GroupID18", "GroupID19", "GroupID20", _
                                             "Group1", "Group2", "Group3", "Group4", "Group5", "Group6", "Group7", "Group8", "Group9", "Group10", "Group11", "Group12", "Group13", "Group14", "Group15", "Group16", "Group17", "Group18", "Group19", "Group20", _
                                             "AccID", "CustAccName", "CustPayTermID", "CustPayTerm", "CplID", "CplName", "DefaultPriceList_Items", "DefPriceListName_Items", "DefaultPriceList_Services", "DefPriceListName_Services", "DefaultSalesPerson", "CustDefSalesPerson", "CustClassID", _
                                             "OtherInfo1", "OtherInfo2", "OtherInfo3", "OtherInfo4", "OtherInfo5", "OtherInfo6", "OtherInfo7", "OtherInfo8", "OtherInfo9", "OtherInfo10", "OtherInfo11", "OtherInfo12", "OtherInfo13", "OtherInfo14", "OtherInfo15", "OtherInfo16", "OtherInfo17", "OtherInfo18", "OtherInfo19", "OtherInfo20", "OtherInfo21", "OtherInfo22", "OtherInfo23", "OtherInfo24", "OtherInfo25", "OtherInfo26", "OtherInfo27", "OtherInfo28", "OtherInfo29", "OtherInfo30"}

                ' Added before any data row, so index 0 of the list is always the header, even
                ' when the query returns no customers.
                ListOfItems.Add(newRow)

                ' Values not wrapped in SafeS, SafeN or SafeDbDateStr are converted to String
                ' directly. A NULL in one of them raises an error that ends this loop at that row.
                For Each Dr As DataRow In Ds2.Tables(0).Rows

                    ' Name columns that can be NULL, mostly from left joins, go through SafeS.
                    ' Discount percents and dates go through SafeN and SafeDbDateStr.
                    newRow = {Dr("CustID"), SafeS(Dr("CustName")), SafeS(Dr("CustLName")), Dr("CustSign"), Dr("CustAddress"), Dr("ContactPerson"), Dr("WorkPhone1"), Dr("WorkPhone2"), Dr("WorkPhone3"), _
                              Dr("HomePhone"), Dr("Fax"), Dr("Mobile"), Dr("Email"), Dr("WebSite"), Dr("Used"), _
                             SafeS(Dr("TreeCode1")), SafeS(Dr("TreeCode2")), SafeS(Dr("TreeCode3")), SafeS(Dr("TreeCode4")), SafeS(Dr("TreeCode5")), SafeS(Dr("TreeName1")), SafeS(Dr("TreeName2")), SafeS(Dr("TreeName3")), SafeS(Dr("TreeName4")), SafeS(Dr("TreeName5")), _
                             Dr("CashLimit"), Dr("PayPaperLimit"), Dr("TotalLimit"), Dr("PayCashFlag"), Dr("PayCreditFlag"), Dr("PayDiscountFlag"), Dr("CreditSellPercent"), Dr("CreditServicePercent"), Dr("DiscountSellPercent"), Dr("DiscountServicePercent"), _
                             SafeS(Dr("DiscName1")), SafeN(Dr("DiscPer1")), SafeDbDateStr(Dr("DiscDate1")), SafeS(Dr("DiscName2")), SafeN(Dr("DiscPer2")), SafeDbDateStr(Dr("DiscDate2")), SafeS(Dr("DiscName3")), SafeN(Dr("DiscPer3")), SafeDbDateStr(Dr("DiscDate3")), _
                             Dr("LimitDays"), Dr("GroupID1"), Dr("GroupID2"), Dr("GroupID3"), Dr("GroupID4"), Dr("GroupID5"), Dr("GroupID6"), Dr("GroupID7"), Dr("GroupID8"), Dr("GroupID9"), Dr("GroupID10"), Dr("GroupID11"), Dr("GroupID12"), Dr("GroupID13"), Dr("GroupID14"), Dr("GroupID15"), Dr("GroupID16"), Dr("GroupID17"), Dr("GroupID18"), Dr("GroupID19"), Dr("GroupID20"), _
                             SafeS(Dr("Group1")), SafeS(Dr("Group2")), SafeS(Dr("Group3")), SafeS(Dr("Group4")), SafeS(Dr("Group5")), SafeS(Dr("Group6")), SafeS(Dr("Group7")), SafeS(Dr("Group8")), SafeS(Dr("Group9")), SafeS(Dr("Group10")), SafeS(Dr("Group11")), SafeS(Dr("Group12")), SafeS(Dr("Group13")), SafeS(Dr("Group14")), SafeS(Dr("Group15")), SafeS(Dr("Group16")), SafeS(Dr("Group17")), SafeS(Dr("Group18")), SafeS(Dr("Group19")), SafeS(Dr("Group20")), _
                             Dr("AccID"), SafeS(Dr("CustAccName")), Dr("CustPayTermID"), SafeS(Dr("CustPayTerm")), Dr("CplID"), SafeS(Dr("CplName")), Dr("DefaultPriceList_Items"), SafeS(Dr("DefPriceListName_Items")), Dr("DefaultPriceList_Services"), SafeS(Dr("DefPriceListName_Services")), Dr("DefaultSalesPerson"), SafeS(Dr("CustDefSalesPerson")), Dr("CustClassID"), _
                             Dr("OtherInfo1"), Dr("OtherInfo2"), Dr("OtherInfo3"), Dr("OtherInfo4"), Dr("OtherInfo5"), Dr("OtherInfo6"), Dr("OtherInfo7"), Dr("OtherInfo8"), Dr("OtherInfo9"), Dr("OtherInfo10"), Dr("OtherInfo11"), Dr("OtherInfo12"), Dr("OtherInfo13"), Dr("OtherInfo14"), Dr("OtherInfo15"), Dr("OtherInfo16"), Dr("OtherInfo17"), Dr("OtherInfo18"), Dr("OtherInfo19"), Dr("OtherInfo20"), Dr("OtherInfo21"), Dr("OtherInfo22"), Dr("OtherInfo23"), Dr("OtherInfo24"), Dr("OtherInfo25"), Dr("OtherInfo26"), Dr("OtherInfo27"), Dr("OtherInfo28"), Dr("OtherInfo29"), Dr("OtherInfo30")}

                    ListOfItems.Add(newRow)

                Next

                ' Cmd and the connection are released here only when every row was built. After an
                ' error, or on the report path, only the outer Finally closes the connection.
                Cmd.Dispose()
                Cn.Close()

            Catch ex As Exception
                ' An error while building rows only shows a message. The grid still opens with the
                ' rows added so far.
                SayErr(ex.Message)
            End Try

            ' A new grid window is created on each call. It receives the category, field list,
            ' data and actions below before Show.
            Dim RepGrid As New ReportGrid


            RepGrid.MyRepCat = "B_Customers"
            ' "B_Customers" is the same key as MyRepCat above, and the two must be kept the same.
            RepGrid.MyRepFields = Get_Q_fieldsList("B_Customers")
            ' The list is handed over as it stands. After an error it holds the header and only
            ' the rows added before the failure.
            RepGrid.MyRepData = ListOfItems
            ' The entry has three semicolon-separated parts. The second part, CustID, is a column
            ' name from the header row above.
            RepGrid.MyRepActions = {"CustsMove;CustID;حركة العميل"}
            ' The action target is this form, and its method is given by name as a string.
            ' Renaming ShowExtraDetails will not be caught when compiling.
            RepGrid.MyRepActionsInfo = {Me, "ShowExtraDetails"}
            RepGrid.Text = Me.Text
            ' QrFieldsAllowed is a member of this form and is passed through unchanged.
            RepGrid.MyRepAllowedFields = QrFieldsAllowed

            ' Show returns without waiting for the window, so the Finally runs right after it,
            ' while the grid is still open.
            RepGrid.Show()

        End If

        Finally
        ' This runs for both display paths. Closing a SqlConnection that is already closed does
        ' not throw.
        Ds2.Dispose()
        DA.Dispose()
        ' This close can run only after the connection has opened, because a failure in Open
        ' leaves the method before the Try begins.
        Cn.Close()
        End Try

    End Sub

End Class

Imports System.Data.SqlClient

Imports CrystalDecisions.CrystalReports.Engine
Imports DataAcessLayer.DbTables


Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads items that match the filter row, with their five class-tree ancestors and twenty group
    ''' names. The result is shown either as a Crystal report or as a grid with an item-movement
    ''' action.
    ''' </summary>
    Private Sub RepB_Vendors(ByVal ShowType As String)
        ' Item ID and class ID filters are held as Long and compared with 0 below, so a negative
        ' or zero value adds no condition.
        Dim CLID As Long
        Dim ItID As Long
        ' Indexes 1 to 20 and 1 to 10 are used, matching GroupID1..20 and Spec1..10. Element 0 of
        ' each array stays unused.
        Dim ItCats(20) As Integer
        ' Spec values stay as strings because they are matched as text through SQL parameters, not
        ' as numbers like the class, item and category filters.
        Dim ItSpecs(10) As String

        ' Collects the extra WHERE conditions. Starting empty means that with no filter set, only
        ' "Where (1=1)" reaches the query.
        Dim ItClass As String = ""
        ' Val gives 0 for an empty or non-numeric cell, and 0 means no filter for that field.
        CLID = Val(igMainFilter.GetRowValue("item class"))
        ' Val reads leading digits and returns a Double, which is converted to Long here. For
        ' example "12abc" gives 12, "abc" gives 0 (no filter), and "3.6" rounds to 4.
        ItID = Val(igMainFilter.GetRowValue("item name"))
        ' Each category cell "item cat N" is read into slot N, so slot numbers match the GroupIDN
        ' columns tested below.
        For I = 1 To 20
            ItCats(I) = Val(igMainFilter.GetRowValue("item cat " & I))
        Next
        For I = 1 To 10
            ItSpecs(I) = igMainFilter.GetRowValue("item spec " & I)
        Next

        ' Every fragment starts with " And" because it is appended after "Where (1=1)". With no
        ' filters set, the query returns every item.
        If ItID > 0 Then ItClass &= " And (Items.ID=" & ItID & ") "
        ' Item and class conditions are combined with And, so setting both keeps only an item that
        ' has that ID and also belongs to that class. The values are numbers, so they are written
        ' straight into the SQL text.
        If CLID > 0 Then ItClass &= " And (Items.ItemClassID=" & CLID & ") "
        ' Each category filter N is tested only against column GroupIDN, so category slot numbers
        ' must line up with the GroupID columns.
        For I = 1 To 20
            ' A category left at 0 adds nothing. For example, category 3 set to 7 appends " And
            ' (Items.GroupID3=7) ", and several set categories must all match.
            If ItCats(I) > 0 Then
                ItClass &= " And (Items.GroupID" & I & "=" & ItCats(I) & ") "
            End If
        Next
        For I = 1 To 10
            ' This test must stay identical to the one where the parameters are added. Otherwise
            ' the SQL names an @Spec that has no parameter, or a parameter is added that the SQL
            ' never uses, and the query fails.
            If ItSpecs(I) IsNot Nothing AndAlso ItSpecs(I).Trim <> "" Then
                ' Spec text goes into the SQL only as a named placeholder, and its value is bound
                ' later as a parameter. A cell of only spaces trims to empty, so it adds no
                ' condition.
                ItClass &= " And (Items.Spec" & I & "=@Spec" & I & ") "
            End If
        Next


        ' Built in full before the connection opens, so the filter fragments in ItClass must be
        ' complete at this point.
        Dim SqlCom As String

        ' TreeCode1..5 are TreeIndex prefixes of 5, 10, 15, 20 and 25 characters. For the
        ' ancestor-name joins, TreeIndex is first padded with 25 dashes, so a prefix longer than
        ' the index holds dashes and matches no ancestor row. For example, a 10-character index
        ' fills TreeName1 and TreeName2, while TreeName3..5 stay null. Left joins keep items with
        ' no class or groups, with null names. Ordering by TreeIndex lists items in tree order.
        SqlCom = " Select Items.ID As ItemID, ItemsClass.TreeIndex, ItemsClass.Name As TreeName, " & _
        "  SUBSTRING(ItemsClass.TreeIndex,1,5) As TreeCode1, SUBSTRING(ItemsClass.TreeIndex,1,10) As TreeCode2, SUBSTRING(ItemsClass.TreeIndex,1,15) As TreeCode3, SUBSTRING(ItemsClass.TreeIndex,1,20) As TreeCode4, SUBSTRING(ItemsClass.TreeIndex,1,25) As TreeCode5, " & _
        "  ItemsClass_1.Name As TreeName1, ItemsClass_2.Name As TreeName2, ItemsClass_3.Name As TreeName3, ItemsClass_4.Name As TreeName4, ItemsClass_5.Name As TreeName5, " & _
        "  Items.Name As ItemName, Items.Sign As ItemSign, Items.ItemClassID, Items.BarCode, Items.MainUnit, Items.SubUnit, Items.SmallUnit, Items.MainUnitPack, " & _
        "  Items.SubUnitPack, Items.PhotoPath, Items.SaleTaxPer, Items.SellPrice1, Items.SellPrice2, Items.SellPrice3, Items.SellPrice4, Items.SellPrice5, Items.SellPrice6, " & _
        "  Items.SellPrice7, Items.SellPrice8, Items.SellPrice9, Items.SellPrice10, Items.MinPurchasePrice1, Items.MinPurchasePrice2, Items.MinPurchasePrice3, " & _
        "  Items.MinPurchasePrice4, Items.MinPurchasePrice5, " & _
        "  Items.MaxPurchasePrice1, Items.MaxPurchasePrice2, Items.MaxPurchasePrice3, Items.MaxPurchasePrice4, Items.MaxPurchasePrice5, Items.AveragePrice1, " & _
        "  Items.AveragePrice2, Items.AveragePrice3, Items.AveragePrice4, Items.AveragePrice5, Items.LastPurchasePrice1, Items.LastPurchasePrice2, Items.LastPurchasePrice3, " & _
        "  Items.LastPurchasePrice4, Items.LastPurchasePrice5, " & _
        "  Items.StandardPrice, Items.MinQty, Items.MaxQty, Items.ReOrderQty, Items.Commissionable, Items.SerialNo, Items.Used, Items.Notes, Items.Spec1, Items.Spec2, " & _
        "  Items.Spec3, Items.Spec4, Items.Spec5, Items.Spec6, Items.Spec7, Items.Spec8, Items.Spec9, Items.Spec10, Items.MinDate1, Items.MinDate2, Items.MinDate3, " & _
        "  Items.MinDate4, Items.MinDate5, Items.MaxDate1, Items.MaxDate2, Items.MaxDate3, Items.MaxDate4, Items.MaxDate5, " & _
        "  Items.LastDate1, Items.LastDate2, Items.LastDate3, Items.LastDate4, Items.LastDate5, Items.PriceType, Items.ReCalDate, Items.SubPrice, Items.SmallPrice, Items.SubBarcode, Items.SmallBarcode, Items.DaysBeforeExpire, Items.LName, Items.LMainUnit, Items.FUnit, Items.LSubUnit, Items.LSmallUnit, " & _
        "  Items.GroupID1, Items.GroupID2, " & _
        " Items.GroupID3, " & _
        " Items.GroupID4," & _
        " Items.GroupID5, " & _
        " Items.GroupID6," & _
        " Items.GroupID7," & _
        " Items.GroupID8," & _
        " Items.GroupID9," & _
        " Items.GroupID10," & _
        " Items.GroupID11," & _
        " Items.GroupID12," & _
        " Items.GroupID13," & _
        " Items.GroupID14," & _
        " Items.GroupID15," & _
        " Items.GroupID16," & _
        " Items.GroupID17," & _
        " Items.GroupID18," & _
        " Items.GroupID19," & _
        " Items.GroupID20, " & _
        "  Gr1.Name As Group1, Gr2.Name As Group2, Gr3.Name As Group3, Gr4.Name As Group4, Gr5.Name As Group5, Gr6.Name As Group6, Gr7.Name As Group7, Gr8.Name As Group8, Gr9.Name As Group9, Gr10.Name As Group10, Gr11.Name As Group11, Gr12.Name As Group12, Gr13.Name As Group13, Gr14.Name As Group14, Gr15.Name As Group15, Gr16.Name As Group16, Gr17.Name As Group17, Gr18.Name As Group18, Gr19.Name As Group19, Gr20.Name As Group20 " & _
        " From Items  " & _
        "    Left Join ItemsClass ON ItemsClass.ID=Items.ItemClassID " & _
        "    Left Join ItemsClass As ItemsClass_1 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,5)=ItemsClass_1.TreeIndex " & _
        "    Left Join ItemsClass As ItemsClass_2 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,10)=ItemsClass_2.TreeIndex " & _
        "    Left Join ItemsClass As ItemsClass_3 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,15)=ItemsClass_3.TreeIndex " & _
        "    Left Join ItemsClass As ItemsClass_4 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,20)=ItemsClass_4.TreeIndex " & _
        "    Left Join ItemsClass As ItemsClass_5 On SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,25)=ItemsClass_5.TreeIndex " & _
        "    Left Join ItemsGroups As Gr1 ON Gr1.ID=Items.GroupID1 " & _
        "    Left Join ItemsGroups As Gr2 ON Gr2.ID=Items.GroupID2 " & _
        "    Left Join ItemsGroups As Gr3 ON Gr3.ID=Items.GroupID3 " & _
        "    Left Join ItemsGroups As Gr4 ON Gr4.ID=Items.GroupID4 " & _
        "    Left Join ItemsGroups As Gr5 ON Gr5.ID=Items.GroupID5 " & _
        "    Left Join ItemsGroups As Gr6 ON Gr6.ID=Items.GroupID6 " & _
        "    Left Join ItemsGroups As Gr7 ON Gr7.ID=Items.GroupID7 " & _
        "    Left Join ItemsGroups As Gr8 ON Gr8.ID=Items.GroupID8 " & _
        "    Left Join ItemsGroups As Gr9 ON Gr9.ID=Items.GroupID9 " & _
        "    Left Join ItemsGroups As Gr10 ON Gr10.ID=Items.GroupID10 " & _
        "    Left Join ItemsGroups As Gr11 On Gr11.ID=Items.GroupID11 " & _
        "    Left Join ItemsGroups As Gr12 ON Gr12.ID=Items.GroupID12 " & _
        "    Left Join ItemsGroups As Gr13 ON Gr13.ID=Items.GroupID13 " & _
        "    Left Join ItemsGroups As Gr14 ON Gr14.ID=Items.GroupID14 " & _
        "    Left Join ItemsGroups As Gr15 ON Gr15.ID=Items.GroupID15 " & _
        "    Left Join ItemsGroups As Gr16 ON Gr16.ID=Items.GroupID16 " & _
        "    Left Join ItemsGroups As Gr17 ON Gr17.ID=Items.GroupID17 " & _
        "    Left Join ItemsGroups As Gr18 ON Gr18.ID=Items.GroupID18 " & _
        "    Left Join ItemsGroups As Gr19 ON Gr19.ID=Items.GroupID19 " & _
        "    Left Join ItemsGroups As Gr20 ON Gr20.ID=Items.GroupID20 " & _
        " Where (1=1) " & ItClass & _
        " Order By ItemsClass.TreeIndex "


        ' The connection is created here, but is only opened just before the Try so that the
        ' Finally below can close it.
        Dim DbConn As New SqlConnection
        Dim DbCmd As New SqlCommand
        ' SysDbConnection provides the connection string. Nothing else in this method changes
        ' which database is used.
        DbConn.ConnectionString = SysDbConnection

        ' Open is called before Try, so if opening fails the exception leaves the method at once
        ' and the Finally, which would close an unopened connection, is not reached.
        DbConn.Open()
        Try
        DbCmd.Connection = DbConn

        ' The adapter runs the SELECT. Its parameters must be added before Fill, because Fill
        ' sends the command with whatever parameters it holds at that moment.
        Dim DbAdapter As New SqlDataAdapter
        Dim DbDs As New DataSet
        Dim RepDs As New DataSet

        ' Builds the adapter's SelectCommand from the finished SQL text on the open connection,
        ' and the @Spec parameters are attached to that command.
        DbAdapter = New SqlDataAdapter(SqlCom, DbConn)
        For I = 1 To 10
            ' Same condition as when the Spec placeholders were built, so each @SpecN in the SQL
            ' gets exactly one value. The value is sent as entered, without the Trim used in the
            ' test.
            If ItSpecs(I) IsNot Nothing AndAlso ItSpecs(I).Trim <> "" Then
                ' AddWithValue takes the parameter type from the String value. Each name "@SpecN"
                ' uses the same N as the placeholder written into the SQL.
                DbAdapter.SelectCommand.Parameters.AddWithValue("@Spec" & I, ItSpecs(I))
            End If
        Next
        ' Fill has no Catch, so a query error leaves this method before either view opens.
        DbAdapter.Fill(DbDs)
        ' DataSet.Copy makes a separate DataSet with the same schema and rows. Both the report and
        ' the grid read from this copy.
        RepDs = DbDs.Copy

        ' Only the exact string "Rep" prints a report. Any other value, in any case, opens the
        ' grid.
        If ShowType = "Rep" Then
            ' A new ReportDocument is made on each call, and ReportShow takes ownership of it for
            ' display.
            Dim Rp As New ReportDocument
            ' ReportName holds the report file this form loads. The report's fields must match the
            ' column aliases in the SELECT, because the data source is the query result as is.
            Rp.Load(ReportName)

            Dim acParams As String = GetNamedItem(SysMain.SafeS(Rp.SummaryInfo.ReportComments), "SqlCat", vbCrLf, ":")

            ' The report is bound to the copied table, not to the table the adapter filled.
            Rp.SetDataSource(RepDs.Tables(0))

            ' Set report parameters
            Dim FilterText As String = igMainFilter.GetFilterText()
            ' The separator is added only when there is filter text, so an unfiltered report does
            ' not start with a stray mark.
            FilterText &= IIf(FilterText.Trim = "", "", "‚")
            ' The filter text goes to the report through its "RepFilterText" formula, so the
            ' printed report shows which filters produced it.
            SetReportFormula(Rp, "RepFilterText", FilterText, True)

            ' The document and caption are set on ReportShow before Show, so the viewer already
            ' has both when it opens.
            ReportShow.MyRepDoc = Rp
            ReportShow.Text = Me.Text
            ReportShow.Show()
        Else
            ' Holds the grid data as string arrays: the header first, then one array per result
            ' row.
            Dim RepCols As New ArrayList
            Try

                ' Header row for the grid. This order must match the order of the O assignments
                ' below one for one, because the values go into O by position. A new column needs
                ' the same position here, in O and in the SELECT list.
                Dim ICols() = {"ItemID", "TreeIndex", "TreeName", "TreeCode1", "TreeCode2", "TreeCode3", "TreeCode4", "TreeCode5", "TreeName1", "TreeName2", "TreeName3", "TreeName4", "TreeName5", "ItemName", "ItemSign", "ItemClassID", "BarCode", "MainUnit", "SubUnit", "SmallUnit", "MainUnitPack", "SubUnitPack", "PhotoPath", "SaleTaxPer", "SellPrice1", "SellPrice2", "SellPrice3", "SellPrice4", "SellPrice5", "SellPrice6", "SellPrice7", "SellPrice8", "SellPrice9", "SellPrice10", "MinPurchasePrice1", "MinPurchasePrice2", "MinPurchasePrice3", "MinPurchasePrice4", "MinPurchasePrice5", "MaxPurchasePrice1", "MaxPurchasePrice2", "MaxPurchasePrice3", "MaxPurchasePrice4", "MaxPurchasePrice5", "AveragePrice1", "AveragePrice2", "AveragePrice3", "AveragePrice4", "AveragePrice5", "LastPurchasePrice1", "LastPurchasePrice2", "LastPurchasePrice3", "LastPurchasePrice4", "LastPurchasePrice5", "StandardPrice", "MinQty", "MaxQty", "ReOrderQty", "Commissionable", "SerialNo", "Used", "Notes", "Spec1", "Spec2", "Spec3", "Spec4", "Spec5", "Spec6", "Spec7", "Spec8", "Spec9", "Spec10", "MinDate1", "MinDate2", "MinDate3", "MinDate4", "MinDate5", "MaxDate1", "MaxDate2", "MaxDate3", "MaxDate4", "MaxDate5", "LastDate1", "LastDate2", "LastDate3", "LastDate4", "LastDate5", "PriceType", "ReCalDate", "SubPrice", "SmallPrice", "SubBarcode", "SmallBarcode", "DaysBeforeExpire", "LName", "LMainUnit", "FUnit", "LSubUnit", "LSmallUnit", "GroupID1", "GroupID2", "GroupID3", "GroupID4", "GroupID5", "GroupID6", "GroupID7", "GroupID8", "GroupID9", "GroupID10", "GroupID11", "GroupID12", "GroupID13", "GroupID14", "GroupID15", "GroupID16", "GroupID17", "GroupID18", "GroupID19", "GroupID20", "Group1", "Group2", "Group3", "Group4", "Group5", "Group6", "Group7", "Group8", "Group9", "Group10", "Group11", "Group12", "Group13", "Group14", "Group15", "Group16", "Group17", "Group18", "Group19", "Group20"}
                ' The first entry in RepCols is the header array. Each later entry is one row
                ' array of the same length.
                RepCols.Add(ICols)

                ' Tables(0) is the single table Fill created from the one SELECT. An empty result
                ' leaves RepCols with only the header.
                For Each Dr As DataRow In RepDs.Tables(0).Rows
                    Dim I As Long
                    ' Each row array has exactly as many cells as ICols has headers. An extra
                    ' assignment below would run past the end and throw, and the Catch would then
                    ' report it with the grid holding only the rows finished before that one.
                    Dim O(ICols.Length - 1) As String
                    I = -1
                    ' ItemID is written without a Safe helper and converts to String when
                    ' assigned. It comes from Items.ID, the key the ItemMove action uses.
                    I += 1 : O(I) = Dr!ItemID
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeIndex)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeName)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeCode1)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeCode2)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeCode3)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeCode4)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeCode5)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeName1)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeName2)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeName3)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeName4)
                    I += 1 : O(I) = SysMain.SafeS(Dr!TreeName5)
                    I += 1 : O(I) = SysMain.SafeS(Dr!ItemName)
                    I += 1 : O(I) = SysMain.SafeS(Dr!ItemSign)
                    I += 1 : O(I) = Dr!ItemClassID
                    I += 1 : O(I) = SysMain.SafeS(Dr!BarCode)
                    I += 1 : O(I) = SysMain.SafeS(Dr!MainUnit)
                    I += 1 : O(I) = SysMain.SafeS(Dr!SubUnit)
                    I += 1 : O(I) = SysMain.SafeS(Dr!SmallUnit)
                    ' Numeric columns go through SysMain.SafeN and text columns through
                    ' SysMain.SafeS, and the result becomes a String when stored in O.
                    I += 1 : O(I) = SysMain.SafeN(Dr!MainUnitPack)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SubUnitPack)
                    I += 1 : O(I) = SysMain.SafeS(Dr!PhotoPath)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SaleTaxPer)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice1)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice2)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice3)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice4)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice5)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice6)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice7)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice8)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice9)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SellPrice10)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MinPurchasePrice1)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MinPurchasePrice2)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MinPurchasePrice3)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MinPurchasePrice4)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MinPurchasePrice5)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MaxPurchasePrice1)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MaxPurchasePrice2)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MaxPurchasePrice3)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MaxPurchasePrice4)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MaxPurchasePrice5)
                    I += 1 : O(I) = SysMain.SafeN(Dr!AveragePrice1)
                    I += 1 : O(I) = SysMain.SafeN(Dr!AveragePrice2)
                    I += 1 : O(I) = SysMain.SafeN(Dr!AveragePrice3)
                    I += 1 : O(I) = SysMain.SafeN(Dr!AveragePrice4)
                    I += 1 : O(I) = SysMain.SafeN(Dr!AveragePrice5)
                    I += 1 : O(I) = SysMain.SafeN(Dr!LastPurchasePrice1)
                    I += 1 : O(I) = SysMain.SafeN(Dr!LastPurchasePrice2)
                    I += 1 : O(I) = SysMain.SafeN(Dr!LastPurchasePrice3)
                    I += 1 : O(I) = SysMain.SafeN(Dr!LastPurchasePrice4)
                    I += 1 : O(I) = SysMain.SafeN(Dr!LastPurchasePrice5)
                    I += 1 : O(I) = SysMain.SafeN(Dr!StandardPrice)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MinQty)
                    I += 1 : O(I) = SysMain.SafeN(Dr!MaxQty)
                    I += 1 : O(I) = SysMain.SafeN(Dr!ReOrderQty)
                    I += 1 : O(I) = SysMain.SafeN(Dr!Commissionable)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SerialNo)
                    I += 1 : O(I) = SysMain.SafeN(Dr!Used)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Notes)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec1)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec2)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec3)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec4)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec5)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec6)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec7)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec8)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec9)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Spec10)
                    ' Date columns are turned into display text by SafeDbDateStr before they go
                    ' into the grid.
                    I += 1 : O(I) = SafeDbDateStr(Dr!MinDate1)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MinDate2)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MinDate3)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MinDate4)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MinDate5)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MaxDate1)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MaxDate2)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MaxDate3)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MaxDate4)
                    I += 1 : O(I) = SafeDbDateStr(Dr!MaxDate5)
                    I += 1 : O(I) = SafeDbDateStr(Dr!LastDate1)
                    I += 1 : O(I) = SafeDbDateStr(Dr!LastDate2)
                    I += 1 : O(I) = SafeDbDateStr(Dr!LastDate3)
                    I += 1 : O(I) = SafeDbDateStr(Dr!LastDate4)
                    I += 1 : O(I) = SafeDbDateStr(Dr!LastDate5)
                    I += 1 : O(I) = SysMain.SafeN(Dr!PriceType)
                    I += 1 : O(I) = SafeDbDateStr(Dr!ReCalDate)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SubPrice)
                    I += 1 : O(I) = SysMain.SafeN(Dr!SmallPrice)
                    I += 1 : O(I) = SysMain.SafeS(Dr!SubBarcode)
                    I += 1 : O(I) = SysMain.SafeS(Dr!SmallBarcode)
                    I += 1 : O(I) = SysMain.SafeN(Dr!DaysBeforeExpire)
                    I += 1 : O(I) = SysMain.SafeS(Dr!LName)
                    I += 1 : O(I) = SysMain.SafeS(Dr!LMainUnit)
                    I += 1 : O(I) = SysMain.SafeS(Dr!FUnit)
                    I += 1 : O(I) = SysMain.SafeS(Dr!LSubUnit)
                    I += 1 : O(I) = SysMain.SafeS(Dr!LSmallUnit)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID1)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID2)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID3)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID4)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID5)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID6)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID7)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID8)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID9)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID10)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID11)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID12)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID13)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID14)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID15)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID16)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID17)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID18)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID19)
                    I += 1 : O(I) = SysMain.SafeN(Dr!GroupID20)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group1)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group2)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group3)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group4)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group5)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group6)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group7)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group8)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group9)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group10)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group11)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group12)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group13)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group14)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group15)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group16)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group17)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group18)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group19)
                    I += 1 : O(I) = SysMain.SafeS(Dr!Group20)

                    ' Adds the finished row after the header and any earlier rows, in the
                    ' TreeIndex order the query returned.
                    RepCols.Add(O)

                Next
                ' Disposing and closing here runs only when every row was built without error. The
                ' Finally closes the connection on every path.
                DbCmd.Dispose()
                DbConn.Close()

            Catch ex As Exception
                ' On an error the message is shown and the grid still opens below, with whatever
                ' rows were added before the failure.
                SayErr(ex.Message)
            End Try

            ' A new ReportGrid is opened on each call, and all of its properties are set before
            ' Show.
            Dim k As New ReportGrid
            k.MyRepCat = "B_Items"
            ' MyRepCat and the fields list use the same key "B_Items", so the grid's field
            ' metadata matches its category.
            k.MyRepFields = Get_Q_fieldsList("B_Items")
            ' The grid receives the whole list, with the header array at index 0 and the rows
            ' after it.
            k.MyRepData = RepCols
            ' The action refers to the ItemID column, so ItemID has to stay in ICols.
            k.MyRepActions = {"ItemMove;ItemID;حركة الصنف"}
            ' The handler is passed as a method name in a string, so renaming ShowExtraDetails on
            ' this form breaks the action without a compile error.
            k.MyRepActionsInfo = {Me, "ShowExtraDetails"}
            ' Both views take this form's caption, so the window shows which report was run.
            k.Text = Me.Text
            ' QrFieldsAllowed is passed through unchanged, and the grid applies it to choose which
            ' fields can be shown.
            k.MyRepAllowedFields = QrFieldsAllowed
            k.Show()
        End If
        ' Both branches reach here. In the report branch this is where the connection opened above
        ' is closed. After the grid branch has already closed it, closing again has no effect.
        DbDs.Dispose()
        ' Releases the adapter and its SelectCommand once both views have their data. The report
        ' uses RepDs, not DbDs.
        DbAdapter.Dispose()
        Finally
        ' Runs whether Fill, the report load or the grid setup throws, so the connection opened
        ' before the Try is closed on every path after a successful open.
        DbConn.Close()
        End Try
    End Sub
End Class

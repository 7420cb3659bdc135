' Builds and runs a filtered item query, then shows the result either as a Crystal report or as a
' row list in a report grid. The filter grid supplies an item ID, an item class, twenty group IDs
' and ten spec texts. Positive numbers are written straight into the WHERE text. Non-blank spec
' texts become SQL parameters whose names must match the placeholders. One SQL Server connection
' is opened for the fill and closed in a Finally block on every path. The ShowType argument picks
' the output: "Rep" loads the report file named by ReportName, and any other value builds a header
' row plus one string array per record for a ReportGrid window.
Imports C1.Win.C1FlexGrid
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient


Partial Public Class ReportFilter
    Inherits Form


    ''' <summary>
    ''' ShowType "Rep" sends the rows to a Crystal report; every other value sends them to the grid.
    ''' Both paths open their window with Show, so the method returns while the window stays open.
    ''' </summary>
    Private Sub RepB_Items(ByVal ShowType As String)
        Dim MyItemClass As Long
        Dim MyItemID As Long

        ' VB array bounds are upper indexes, so GroupID has slots 0 to 20 and GroupSpec has slots
        ' 0 to 10. The loops use 1 to N so each index equals the column suffix (GroupID4, Spec3),
        ' and slot 0 stays unused.
        Dim GroupID(20) As Integer
        Dim GroupSpec(10) As String

        Dim WS As String = ""

        ' Val turns a blank or non-numeric cell into 0, and 0 later means "no filter". An empty
        ' filter row therefore returns every item.
        MyItemClass = Val(igMainFilter.GetRowValue("item class"))
        MyItemID = Val(igMainFilter.GetRowValue("item name"))

        For I As Integer = 1 To 20
            ' Each cell "item cat N" feeds the condition on Items.GroupIDN with the same N.
            GroupID(I) = Val(igMainFilter.GetRowValue("item cat " & I))
        Next

        For I As Integer = 1 To 10
            ' Spec cells are kept as text, not passed through Val, because they are compared as
            ' strings through parameters.
            GroupSpec(I) = igMainFilter.GetRowValue("item spec " & I)
        Next


        ' WS collects fragments that each begin with " And", so they can follow the fixed "(1=1)"
        ' in the WHERE clause in any order or number. The IDs are inlined as literals because they
        ' come out of Val and so are numbers.
        If MyItemID > 0 Then
            WS = WS & " And (Items.ID=" & MyItemID & ") "

        End If

        ' Only values above zero filter. Zero or negative input leaves the class unrestricted.
        If MyItemClass > 0 Then
            WS = WS & " And (Items.ItemClassID=" & MyItemClass & ") "
        End If

        For I As Integer = 1 To 20
            If GroupID(I) > 0 Then
                ' Example: GroupID(4) = 7 appends " And (Items.GroupID4=7) ". Several group
                ' filters are ANDed, so an item must match all of them.
                WS = WS & " And (Items.GroupID" & I & "=" & GroupID(I) & ") "

            End If
        Next
        For I As Integer = 1 To 10
            ' A spec counts as set only if it is not Nothing and not blank after trimming. The
            ' parameter loop further down repeats this exact test; if the two ever differ, a
            ' placeholder is sent without a value and the query fails.
            If GroupSpec(I) IsNot Nothing AndAlso GroupSpec(I).Trim <> "" Then
                ' Example: spec 3 = "Red" appends " And (Items.Spec3=@Spec3) ", and the matching
                ' value "Red" is bound later as @Spec3.
                WS = WS & " And (Items.Spec" & I & "=@Spec" & I & ") "

            End If
        Next

        Dim SelectStr As String



        ' Class names are looked up by TreeIndex prefixes of 5, 10, 15, 20 and 25 characters, one
        ' per tree level. Before cutting, the index is padded with 25 dashes. For a 10-character
        ' index "AAAAABBBBB", the level-3 key becomes "AAAAABBBBB-----", which matches only a
        ' class whose TreeIndex contains those dashes, so TreeName3 to TreeName5 normally come
        ' back NULL instead of repeating the item's own class. The TreeCode columns are not
        ' padded, so TreeCode3 for that index is the 10-character index itself. All joins are
        ' LEFT, so an item with no class or with empty group IDs still appears, with NULL names.
        ' The column aliases here must stay in the same order as both string arrays built further
        ' down.
        SelectStr = " Select Items.ID As ItemID, ItemsClass.TreeIndex, ItemsClass.Name As TreeName,  " _
                   & " SUBSTRING(ItemsClass.TreeIndex,1,5) As TreeCode1, SUBSTRING(ItemsClass.TreeIndex,1,10) As TreeCode2, SUBSTRING(ItemsClass.TreeIndex,1,15) As TreeCode3, SUBSTRING(ItemsClass.TreeIndex,1,20) As TreeCode4, SUBSTRING(ItemsClass.TreeIndex,1,25) As TreeCode5,  " _
                   & " ItemsClass_1.Name As TreeName1, ItemsClass_2.Name As TreeName2, ItemsClass_3.Name As TreeName3, ItemsClass_4.Name As TreeName4, ItemsClass_5.Name As TreeName5,  " _
                   & " Items.Name As ItemName, Items.Sign As ItemSign, Items.ItemClassID, Items.BarCode, Items.MainUnit, Items.SubUnit, Items.SmallUnit, Items.MainUnitPack, Items.SubUnitPack," _
                   & " Items.PhotoPath, Items.SaleTaxPer, Items.SellPrice1, Items.SellPrice2, Items.SellPrice3, Items.SellPrice4, Items.SellPrice5, " _
                   & " Items.SellPrice6, Items.SellPrice7, Items.SellPrice8, Items.SellPrice9, Items.SellPrice10, " _
                   & " Items.MinPurchasePrice1, Items.MinPurchasePrice2, Items.MinPurchasePrice3, Items.MinPurchasePrice4, Items.MinPurchasePrice5,  " _
                   & " Items.MaxPurchasePrice1, Items.MaxPurchasePrice2, Items.MaxPurchasePrice3, Items.MaxPurchasePrice4, Items.MaxPurchasePrice5," _
                   & " Items.AveragePrice1, Items.AveragePrice2, Items.AveragePrice3, Items.AveragePrice4, Items.AveragePrice5," _
                   & " Items.LastPurchasePrice1, Items.LastPurchasePrice2, Items.LastPurchasePrice3, Items.LastPurchasePrice4, Items.LastPurchasePrice5," _
                   & "  Items.StandardPrice, Items.MinQty, Items.MaxQty, Items.ReOrderQty, Items.Commissionable, Items.SerialNo, Items.Used, Items.Notes," _
                   & " Items.Spec1, Items.Spec2, Items.Spec3, Items.Spec4, Items.Spec5, Items.Spec6, Items.Spec7, Items.Spec8, Items.Spec9, Items.Spec10,  " _
                   & " Items.MinDate1, Items.MinDate2, Items.MinDate3, Items.MinDate4, Items.MinDate5, Items.MaxDate1, Items.MaxDate2, Items.MaxDate3," _
                   & " Items.MaxDate4, Items.MaxDate5,  " _
                   & " Items.LastDate1, Items.LastDate2, Items.LastDate3, Items.LastDate4, Items.LastDate5, Items.PriceType, Items.ReCalDate, " _
                   & " Items.SubPrice, Items.SmallPrice, Items.SubBarcode, Items.SmallBarcode, Items.DaysBeforeExpire, " _
                   & " Items.LName, Items.LMainUnit, Items.FUnit, Items.LSubUnit, Items.LSmallUnit,  " _
                   & " Items.GroupID1, Items.GroupID2,  Items.GroupID3,  Items.GroupID4, Items.GroupID5," _
                   & " Items.GroupID6, Items.GroupID7, Items.GroupID8, Items.GroupID9, Items.GroupID10," _
                   & " Items.GroupID11, Items.GroupID12, Items.GroupID13, Items.GroupID14, Items.GroupID15," _
                   & " Items.GroupID16, Items.GroupID17, Items.GroupID18, Items.GroupID19, Items.GroupID20,  " _
                   & " Gr1.Name As Group1, Gr2.Name As Group2, Gr3.Name As Group3, Gr4.Name As Group4, Gr5.Name As Group5," _
                   & " Gr6.Name As Group6, Gr7.Name As Group7, Gr8.Name As Group8, Gr9.Name As Group9, Gr10.Name As Group10," _
                   & " Gr11.Name As Group11, Gr12.Name As Group12, Gr13.Name As Group13, Gr14.Name As Group14, Gr15.Name As Group15," _
                   & " Gr16.Name As Group16, Gr17.Name As Group17, Gr18.Name As Group18, Gr19.Name As Group19, Gr20.Name As Group20 " _
                   & " From Items      " _
                   & " Left Join ItemsClass ON ItemsClass.ID=Items.ItemClassID     " _
                   & " Left Join ItemsClass As ItemsClass_1 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,5)=ItemsClass_1.TreeIndex     " _
                   & " Left Join ItemsClass As ItemsClass_2 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,10)=ItemsClass_2.TreeIndex      " _
                   & " Left Join ItemsClass As ItemsClass_3 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,15)=ItemsClass_3.TreeIndex      " _
                   & " Left Join ItemsClass As ItemsClass_4 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,20)=ItemsClass_4.TreeIndex      " _
                   & " Left Join ItemsClass As ItemsClass_5 On SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,25)=ItemsClass_5.TreeIndex      " _
                   & " Left Join ItemsGroups As Gr1 ON Gr1.ID=Items.GroupID1      " _
                   & " Left Join ItemsGroups As Gr2 ON Gr2.ID=Items.GroupID2      " _
                   & " Left Join ItemsGroups As Gr3 ON Gr3.ID=Items.GroupID3      " _
                   & " Left Join ItemsGroups As Gr4 ON Gr4.ID=Items.GroupID4      " _
                   & " Left Join ItemsGroups As Gr5 ON Gr5.ID=Items.GroupID5      " _
                   & " Left Join ItemsGroups As Gr6 ON Gr6.ID=Items.GroupID6      " _
                   & " Left Join ItemsGroups As Gr7 ON Gr7.ID=Items.GroupID7      " _
                   & " Left Join ItemsGroups As Gr8 ON Gr8.ID=Items.GroupID8      " _
                   & " Left Join ItemsGroups As Gr9 ON Gr9.ID=Items.GroupID9      " _
                   & " Left Join ItemsGroups As Gr10 ON Gr10.ID=Items.GroupID10      " _
                   & " Left Join ItemsGroups As Gr11 On Gr11.ID=Items.GroupID11      " _
                   & " Left Join ItemsGroups As Gr12 ON Gr12.ID=Items.GroupID12      " _
                   & " Left Join ItemsGroups As Gr13 ON Gr13.ID=Items.GroupID13      " _
                   & " Left Join ItemsGroups As Gr14 ON Gr14.ID=Items.GroupID14      " _
                   & " Left Join ItemsGroups As Gr15 ON Gr15.ID=Items.GroupID15      " _
                   & " Left Join ItemsGroups As Gr16 ON Gr16.ID=Items.GroupID16      " _
                   & " Left Join ItemsGroups As Gr17 ON Gr17.ID=Items.GroupID17      " _
                   & " Left Join ItemsGroups As Gr18 ON Gr18.ID=Items.GroupID18      " _
                   & " Left Join ItemsGroups As Gr19 ON Gr19.ID=Items.GroupID19      " _
                   & " Left Join ItemsGroups As Gr20 ON Gr20.ID=Items.GroupID20 " _
                     & " Where (1=1) " & WS _
                     & " Order By ItemsClass.TreeIndex "


        'Load data into grid ------------------------------------------------
        Dim SelectDa As SqlDataAdapter
        ' SelectDs receives the fill; SelectDs1 receives a copy of it that both output paths read.
        Dim SelectDs As DataSet
        Dim SelectDs1 As DataSet

        Dim SelectDt As DataTable
        Dim SelectRs As DataRow

        'End of loading data into grid --------------------------------------

        Dim Rep As ReportDocument

        ' The connection string comes from SysDbConnection. TSqlCommand is attached to this
        ' connection but runs no query in the code below.
        Dim MySqlConnection As New SqlConnection
        Dim TSqlCommand As New SqlCommand

        Dim MyHead As String
        MySqlConnection.ConnectionString = SysDbConnection
        ' This Try has no Catch, so a failure in Open, Fill or report loading reaches the caller
        ' after Finally closes the connection.
        Try
        MySqlConnection.Open()
        TSqlCommand.Connection = MySqlConnection

        SelectDa = New SqlDataAdapter
        SelectDs = New DataSet
        SelectDs1 = New DataSet
        ' The adapter uses the already open connection. Fill leaves an open connection open, which
        ' is why it is closed explicitly afterwards.
        SelectDa = New SqlDataAdapter(SelectStr, MySqlConnection)
        For I As Integer = 1 To 10
            If GroupSpec(I) IsNot Nothing AndAlso GroupSpec(I).Trim <> "" Then
                SelectDa.SelectCommand.Parameters.AddWithValue("@Spec" & I, GroupSpec(I))
            End If
        Next

        ' Results land in Tables(0); an empty result just gives a table with no rows.
        SelectDa.Fill(SelectDs)

        ' Copy duplicates both schema and rows, so the report or grid works on data separate from
        ' SelectDs.
        SelectDs1 = SelectDs.Copy

        Dim CatList As String
        ' The comparison is case-sensitive text equality, so only exactly "Rep" selects the report
        ' path.
        If ShowType = "Rep" Then
            Rep = New ReportDocument
            ' ReportName must point to a loadable report file; a load error propagates out through
            ' the Finally.
            Rep.Load(ReportName)

            CatList = GetNamedItem(SafeS(Rep.SummaryInfo.ReportComments), "SqlCat", vbNewLine, ":")


            ' The report's fields bind by column name, so they depend on the aliases in the SELECT
            ' text.
            Rep.SetDataSource(SelectDs1.Tables(0))

            MyHead = igMainFilter.GetFilterText

            ' A separator character is added only when the filter text is not blank, so an empty
            ' filter gives an empty header.
            MyHead = MyHead & IIf(MyHead.Trim = "", "", "‚")
            ' The header text is passed to the report under the name RepFilterText.
            SetReportFormula(Rep, "RepFilterText", MyHead, True)


            ' ReportShow receives the loaded document and is shown without blocking. The
            ' connection is still closed by the Finally block once this method exits.
            ReportShow.MyRepDoc = Rep
            ReportShow.Text = Me.Text
            ReportShow.Show()
        Else
            ' The grid data is an ArrayList of String arrays: entry 0 holds the column names, and
            ' every later entry holds one item's values at the same positions.
            Dim MyDataList As Collections.ArrayList
            Dim MyDataRow() As String

            MyDataList = New ArrayList
            Try
                ' These names repeat the SELECT aliases in the same order. Adding, removing or
                ' moving a column means changing the SQL, this array and the row array below
                ' together.
                MyDataRow = New String() {"ItemID", "TreeIndex", "TreeName", "TreeCode1", "TreeCode2", "TreeCode3", "TreeCode4", "TreeCode5",
                              "TreeName1", "TreeName2", "TreeName3", "TreeName4", "TreeName5",
                              "ItemName", "ItemSign", "ItemClassID", "BarCode", "MainUnit", "SubUnit", "SmallUnit", "MainUnitPack", "SubUnitPack",
                              "PhotoPath", "SaleTaxPer", "SellPrice1", "SellPrice2", "SellPrice3", "SellPrice4", "SellPrice5",
                              "SellPrice6", "SellPrice7", "SellPrice8", "SellPrice9", "SellPrice10",
                              "MinPurchasePrice1", "MinPurchasePrice2", "MinPurchasePrice3", "MinPurchasePrice4", "MinPurchasePrice5",
                              "MaxPurchasePrice1", "MaxPurchasePrice2", "MaxPurchasePrice3", "MaxPurchasePrice4", "MaxPurchasePrice5",
                              "AveragePrice1", "AveragePrice2", "AveragePrice3", "AveragePrice4", "AveragePrice5",
                              "LastPurchasePrice1", "LastPurchasePrice2", "LastPurchasePrice3", "LastPurchasePrice4", "LastPurchasePrice5",
                              "StandardPrice", "MinQty", "MaxQty", "ReOrderQty", "Commissionable", "SerialNo", "Used", "Notes",
                              "Spec1", "Spec2", "Spec3", "Spec4", "Spec5", "Spec6", "Spec7", "Spec8", "Spec9", "Spec10",
                              "MinDate1", "MinDate2", "MinDate3", "MinDate4", "MinDate5", "MaxDate1", "MaxDate2", "MaxDate3",
                              "MaxDate4", "MaxDate5",
                              "LastDate1", "LastDate2", "LastDate3", "LastDate4", "LastDate5", "PriceType", "ReCalDate",
                              "SubPrice", "SmallPrice", "SubBarcode", "SmallBarcode", "DaysBeforeExpire",
                              "LName", "LMainUnit", "FUnit", "LSubUnit", "LSmallUnit",
                              "GroupID1", "GroupID2", "GroupID3", "GroupID4", "GroupID5",
                              "GroupID6", "GroupID7", "GroupID8", "GroupID9", "GroupID10",
                              "GroupID11", "GroupID12", "GroupID13", "GroupID14", "GroupID15",
                              "GroupID16", "GroupID17", "GroupID18", "GroupID19", "GroupID20",
                              "Group1", "Group2", "Group3", "Group4", "Group5",
                              "Group6", "Group7", "Group8", "Group9", "Group10",
                              "Group11", "Group12", "Group13", "Group14", "Group15",
                              "Group16", "Group17", "Group18", "Group19", "Group20"}

                ' The header row is added first, so the list is never empty even when the query
                ' returns nothing.
                MyDataList.Add(MyDataRow)

                For Each SelectRs In SelectDs1.Tables(0).Rows
                    ' ItemID is taken as is because it is Items.ID from the base table. Every
                    ' other column goes through SafeS, SafeN or SafeDbDateStr, one per text,
                    ' number or date column, before being stored as a string. The position of each
                    ' value must match the header entry at the same index.
                    MyDataRow = New String() {SelectRs("ItemID"), SafeS(SelectRs("TreeIndex")), SafeS(SelectRs("TreeName")),
                                              SafeS(SelectRs("TreeCode1")), SafeS(SelectRs("TreeCode2")), SafeS(SelectRs("TreeCode3")),
                                              SafeS(SelectRs("TreeCode4")), SafeS(SelectRs("TreeCode5")),
                                              SafeS(SelectRs("TreeName1")), SafeS(SelectRs("TreeName2")), SafeS(SelectRs("TreeName3")),
                                              SafeS(SelectRs("TreeName4")), SafeS(SelectRs("TreeName5")),
                                             SafeS(SelectRs("ItemName")), SafeS(SelectRs("ItemSign")), SafeN(SelectRs("ItemClassID")), SafeS(SelectRs("BarCode")),
                                             SafeS(SelectRs("MainUnit")), SafeS(SelectRs("SubUnit")),
                                             SafeS(SelectRs("SmallUnit")), SafeN(SelectRs("MainUnitPack")), SafeN(SelectRs("SubUnitPack")),
                                             SafeS(SelectRs("PhotoPath")), SafeN(SelectRs("SaleTaxPer")), SafeN(SelectRs("SellPrice1")),
                                             SafeN(SelectRs("SellPrice2")), SafeN(SelectRs("SellPrice3")), SafeN(SelectRs("SellPrice4")),
                                             SafeN(SelectRs("SellPrice5")), SafeN(SelectRs("SellPrice6")), SafeN(SelectRs("SellPrice7")),
                                             SafeN(SelectRs("SellPrice8")), SafeN(SelectRs("SellPrice9")), SafeN(SelectRs("SellPrice10")),
                                             SafeN(SelectRs("MinPurchasePrice1")), SafeN(SelectRs("MinPurchasePrice2")), SafeN(SelectRs("MinPurchasePrice3")),
                                             SafeN(SelectRs("MinPurchasePrice4")), SafeN(SelectRs("MinPurchasePrice5")),
                                             SafeN(SelectRs("MaxPurchasePrice1")), SafeN(SelectRs("MaxPurchasePrice2")), SafeN(SelectRs("MaxPurchasePrice3")),
                                             SafeN(SelectRs("MaxPurchasePrice4")), SafeN(SelectRs("MaxPurchasePrice5")),
                                             SafeN(SelectRs("AveragePrice1")), SafeN(SelectRs("AveragePrice2")), SafeN(SelectRs("AveragePrice3")),
                                             SafeN(SelectRs("AveragePrice4")), SafeN(SelectRs("AveragePrice5")),
                                             SafeN(SelectRs("LastPurchasePrice1")), SafeN(SelectRs("LastPurchasePrice2")), SafeN(SelectRs("LastPurchasePrice3")),
                                             SafeN(SelectRs("LastPurchasePrice4")), SafeN(SelectRs("LastPurchasePrice5")),
                                             SafeN(SelectRs("StandardPrice")), SafeN(SelectRs("MinQty")), SafeN(SelectRs("MaxQty")), SafeN(SelectRs("ReOrderQty")),
                                             SafeN(SelectRs("Commissionable")), SafeN(SelectRs("SerialNo")), SafeN(SelectRs("Used")), SafeS(SelectRs("Notes")),
                                             SafeS(SelectRs("Spec1")), SafeS(SelectRs("Spec2")), SafeS(SelectRs("Spec3")), SafeS(SelectRs("Spec4")), SafeS(SelectRs("Spec5")),
                                             SafeS(SelectRs("Spec6")), SafeS(SelectRs("Spec7")), SafeS(SelectRs("Spec8")), SafeS(SelectRs("Spec9")), SafeS(SelectRs("Spec10")),
                                             SafeDbDateStr(SelectRs("MinDate1")), SafeDbDateStr(SelectRs("MinDate2")), SafeDbDateStr(SelectRs("MinDate3")),
                                             SafeDbDateStr(SelectRs("MinDate4")), SafeDbDateStr(SelectRs("MinDate5")), SafeDbDateStr(SelectRs("MaxDate1")),
                                             SafeDbDateStr(SelectRs("MaxDate2")), SafeDbDateStr(SelectRs("MaxDate3")), SafeDbDateStr(SelectRs("MaxDate4")),
                                             SafeDbDateStr(SelectRs("MaxDate5")),
                                             SafeDbDateStr(SelectRs("LastDate1")), SafeDbDateStr(SelectRs("LastDate2")), SafeDbDateStr(SelectRs("LastDate3")),
                                             SafeDbDateStr(SelectRs("LastDate4")), SafeDbDateStr(SelectRs("LastDate5")),
                                             SafeN(SelectRs("PriceType")), SafeDbDateStr(SelectRs("ReCalDate")), SafeN(SelectRs("SubPrice")),
                                             SafeN(SelectRs("SmallPrice")), SafeS(SelectRs("SubBarcode")), SafeS(SelectRs("SmallBarcode")),
                                             SafeN(SelectRs("DaysBeforeExpire")),
                                             SafeS(SelectRs("LName")), SafeS(SelectRs("LMainUnit")), SafeS(SelectRs("FUnit")), SafeS(SelectRs("LSubUnit")), SafeS(SelectRs("LSmallUnit")),
                                             SafeN(SelectRs("GroupID1")), SafeN(SelectRs("GroupID2")), SafeN(SelectRs("GroupID3")), SafeN(SelectRs("GroupID4")), SafeN(SelectRs("GroupID5")),
                                             SafeN(SelectRs("GroupID6")), SafeN(SelectRs("GroupID7")), SafeN(SelectRs("GroupID8")), SafeN(SelectRs("GroupID9")), SafeN(SelectRs("GroupID10")),
                                             SafeN(SelectRs("GroupID11")), SafeN(SelectRs("GroupID12")), SafeN(SelectRs("GroupID13")), SafeN(SelectRs("GroupID14")), SafeN(SelectRs("GroupID15")),
                                             SafeN(SelectRs("GroupID16")), SafeN(SelectRs("GroupID17")), SafeN(SelectRs("GroupID18")), SafeN(SelectRs("GroupID19")), SafeN(SelectRs("GroupID20")),
                                             SafeS(SelectRs("Group1")), SafeS(SelectRs("Group2")), SafeS(SelectRs("Group3")), SafeS(SelectRs("Group4")), SafeS(SelectRs("Group5")),
                                             SafeS(SelectRs("Group6")), SafeS(SelectRs("Group7")), SafeS(SelectRs("Group8")), SafeS(SelectRs("Group9")), SafeS(SelectRs("Group10")),
                                             SafeS(SelectRs("Group11")), SafeS(SelectRs("Group12")), SafeS(SelectRs("Group13")), SafeS(SelectRs("Group14")), SafeS(SelectRs("Group15")),
                                             SafeS(SelectRs("Group16")), SafeS(SelectRs("Group17")), SafeS(SelectRs("Group18")), SafeS(SelectRs("Group19")), SafeS(SelectRs("Group20"))}
                    MyDataList.Add(MyDataRow)

                Next


                ' Closing here only affects the grid path; the Finally block closes again on every
                ' path, and closing an already closed SqlConnection is allowed.
                TSqlCommand.Dispose()
                MySqlConnection.Close()


            Catch tEX As Exception
                ' The error is shown and processing goes on. The grid still opens with the header
                ' and any rows added before the failure.
                SayErr(tEX.Message)
            End Try

            Dim REPGRID2 As ReportGrid

            REPGRID2 = New ReportGrid


            ' "B_Items" is both the grid's category and the key used to fetch its field list, so
            ' the two stay in step.
            REPGRID2.MyRepCat = "B_Items"
            REPGRID2.MyRepFields = Get_Q_fieldsList("B_Items")
            REPGRID2.MyRepData = MyDataList
            ' The action entry refers to ItemID, which is the first alias in the header row, so
            ' renaming that column affects this entry as well.
            REPGRID2.MyRepActions = {"ItemMove;ItemID;حركة الصنف"}
            ' The action info pairs this form with the name ShowExtraDetails.
            REPGRID2.MyRepActionsInfo = {Me, "ShowExtraDetails"}


            REPGRID2.Text = Me.Text
            ' QrFieldsAllowed is passed unchanged and limits the fields the grid may show.
            REPGRID2.MyRepAllowedFields = QrFieldsAllowed
            REPGRID2.Show()

        End If
        ' These disposals run only when no exception occurred; on an error only the Finally block
        ' below runs.
        SelectDs1.Dispose()

        SelectDa.Dispose()

        Finally
        ' This Close runs on success and on every exception from the outer Try, so the connection
        ' is never left open by this method.
        MySqlConnection.Close()
        End Try

    End Sub

End Class

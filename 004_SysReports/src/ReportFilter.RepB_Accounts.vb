' Builds a filtered item listing from the form's main filter grid and shows it either as a Crystal
' report or in a grid window. The filter values become And clauses appended to a fixed Select over
' Items. That Select joins each item's class, the five ancestor class levels found by TreeIndex
' prefix, and twenty group names. Spec filters are passed as SqlParameters, while class, item and
' group filters are concatenated as numbers. The query runs once through a data adapter, and
' ShowType picks the output: "Rep" binds the table to the report file in ReportName, and any other
' value turns each row into an array for ReportGrid.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient


Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' ShowType "Rep" gives the Crystal report; any other value, including an empty one, gives the
    ''' grid.
    ''' </summary>
    Private Sub RepB_Accounts(ByVal ShowType As String)
        Dim ItClass, ItID As Long
        ' The arrays are sized 21 and 11 so they can be indexed 1..20 and 1..10 like the filter
        ' row names; element 0 is never used.
        Dim ItGroup(20) As Integer
        Dim ItSpec(10) As String
        Dim cC As String = ""
        ' Val yields 0 for an empty or non-numeric filter value, and 0 means "no filter" in the
        ' checks below.
        ItClass = Val(igMainFilter.GetRowValue("item class"))
        ItID = Val(igMainFilter.GetRowValue("item name"))
        For I As Integer = 1 To 20
            ItGroup(I) = Val(igMainFilter.GetRowValue("item cat " & I))
        Next
        For I As Integer = 1 To 10
            ItSpec(I) = igMainFilter.GetRowValue("item spec " & I)
        Next
        ' Each clause starts with And so it can follow the fixed (1=1) in the Where; with no
        ' filters set, cC stays empty and every item is returned.
        If ItID > 0 Then cC &= " And (Items.ID=" & ItID & ") "
        If ItClass > 0 Then cC &= " And (Items.ItemClassID=" & ItClass & ") "
        For I As Integer = 1 To 20
            If ItGroup(I) > 0 Then cC &= " And (Items.GroupID" & I & "=" & ItGroup(I) & ") "
        Next
        For I As Integer = 1 To 10
            ' Spec values are text, so only a placeholder @SpecI goes into the SQL; the value
            ' itself is attached after the adapter is created. A blank or whitespace-only spec
            ' adds no clause.
            If Not ItSpec(I) Is Nothing AndAlso ItSpec(I).Trim <> "" Then cC &= " And (Items.Spec" & I & "=@Spec" & I & ") "
        Next
        ' TreeIndex is read as five-character levels, and TreeCode1..5 are its 5- to 25-character
        ' prefixes. For a 10-character index "AAAAABBBBB", TreeCode1 is "AAAAA", and TreeCode2
        ' through TreeCode5 are all "AAAAABBBBB".
        Dim cS As String = " Select Items.ID As ItemID, ItemsClass.TreeIndex, ItemsClass.Name As TreeName, " &
                 "  SUBSTRING(ItemsClass.TreeIndex,1,5) As TreeCode1, " &
                 "  SUBSTRING(ItemsClass.TreeIndex,1,10) As TreeCode2, " &
                 "  SUBSTRING(ItemsClass.TreeIndex,1,15) As TreeCode3, " &
                 "  SUBSTRING(ItemsClass.TreeIndex,1,20) As TreeCode4, " &
                 "  SUBSTRING(ItemsClass.TreeIndex,1,25) As TreeCode5, " &
                 "  ItemsClass_1.Name As TreeName1, " &
                 "  ItemsClass_2.Name As TreeName2, " &
                 "  ItemsClass_3.Name As TreeName3, " &
                 "  ItemsClass_4.Name As TreeName4, " &
                 "  ItemsClass_5.Name As TreeName5, " &
                 "  Items.Name As ItemName, Items.Sign As ItemSign, Items.ItemClassID, Items.BarCode, Items.MainUnit, Items.SubUnit, Items.SmallUnit, Items.MainUnitPack, Items.SubUnitPack, Items.PhotoPath, " &
                 "  Items.SaleTaxPer, Items.SellPrice1, Items.SellPrice2, Items.SellPrice3, Items.SellPrice4, Items.SellPrice5, Items.SellPrice6, Items.SellPrice7, Items.SellPrice8, Items.SellPrice9, " &
                 "  Items.SellPrice10, Items.MinPurchasePrice1, Items.MinPurchasePrice2, Items.MinPurchasePrice3, Items.MinPurchasePrice4, Items.MinPurchasePrice5,  " &
                 "  Items.MaxPurchasePrice1, Items.MaxPurchasePrice2, Items.MaxPurchasePrice3, Items.MaxPurchasePrice4, Items.MaxPurchasePrice5, Items.AveragePrice1, Items.AveragePrice2, Items.AveragePrice3, Items.AveragePrice4, Items.AveragePrice5, " &
                 "  Items.LastPurchasePrice1, Items.LastPurchasePrice2, Items.LastPurchasePrice3, Items.LastPurchasePrice4, Items.LastPurchasePrice5,  " &
                 "  Items.StandardPrice, Items.MinQty, Items.MaxQty, Items.ReOrderQty, Items.Commissionable, Items.SerialNo, Items.Used, Items.Notes, Items.Spec1, Items.Spec2, Items.Spec3, Items.Spec4, Items.Spec5, Items.Spec6, Items.Spec7, Items.Spec8, Items.Spec9, Items.Spec10, " &
                 "  Items.MinDate1, Items.MinDate2, Items.MinDate3, Items.MinDate4, Items.MinDate5, Items.MaxDate1, Items.MaxDate2, Items.MaxDate3, Items.MaxDate4, Items.MaxDate5,  " &
                 "  Items.LastDate1, Items.LastDate2, Items.LastDate3, Items.LastDate4, Items.LastDate5, Items.PriceType, Items.ReCalDate, " &
                 "  Items.SubPrice, Items.SmallPrice, Items.SubBarcode, Items.SmallBarcode, Items.DaysBeforeExpire, Items.LName, Items.LMainUnit, Items.FUnit, Items.LSubUnit, Items.LSmallUnit,  " &
                 "  Items.GroupID1, Items.GroupID2, " &
                 " Items.GroupID3, " &
                 " Items.GroupID4, Items.GroupID5, " &
                 " Items.GroupID6, Items.GroupID7, Items.GroupID8, Items.GroupID9, Items.GroupID10, Items.GroupID11, Items.GroupID12, Items.GroupID13, Items.GroupID14, Items.GroupID15, Items.GroupID16, Items.GroupID17, Items.GroupID18, Items.GroupID19, Items.GroupID20, " &
                 "  Gr1.Name As Group1, Gr2.Name As Group2, Gr3.Name As Group3, Gr4.Name As Group4, Gr5.Name As Group5, Gr6.Name As Group6, Gr7.Name As Group7, Gr8.Name As Group8, Gr9.Name As Group9, Gr10.Name As Group10, Gr11.Name As Group11, Gr12.Name As Group12, Gr13.Name As Group13, Gr14.Name As Group14, Gr15.Name As Group15, Gr16.Name As Group16, Gr17.Name As Group17, Gr18.Name As Group18, Gr19.Name As Group19, Gr20.Name As Group20 " &
                 " From Items " &
                 "      Left Join ItemsClass ON ItemsClass.ID=Items.ItemClassID " &
                 "      Left Join ItemsClass As ItemsClass_1 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,5)=ItemsClass_1.TreeIndex" &
                 "      Left Join ItemsClass As ItemsClass_2 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,10)=ItemsClass_2.TreeIndex " &
                 "      Left Join ItemsClass As ItemsClass_3 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,15)=ItemsClass_3.TreeIndex " &
                 "      Left Join ItemsClass As ItemsClass_4 ON SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,20)=ItemsClass_4.TreeIndex " &
                 "      Left Join ItemsClass As ItemsClass_5 On SUBSTRING(ItemsClass.TreeIndex + REPLICATE('-',25),1,25)=ItemsClass_5.TreeIndex " &
                 "      Left Join ItemsGroups As Gr1 ON Gr1.ID=Items.GroupID1 " &
                 "      Left Join ItemsGroups As Gr2 ON Gr2.ID=Items.GroupID2 " &
                 "      Left Join ItemsGroups As Gr3 ON Gr3.ID=Items.GroupID3 " &
                 "      Left Join ItemsGroups As Gr4 ON Gr4.ID=Items.GroupID4 " &
                 "      Left Join ItemsGroups As Gr5 ON Gr5.ID=Items.GroupID5 " &
                 "      Left Join ItemsGroups As Gr6 ON Gr6.ID=Items.GroupID6 " &
                 "      Left Join ItemsGroups As Gr7 ON Gr7.ID=Items.GroupID7 " &
                 "      Left Join ItemsGroups As Gr8 ON Gr8.ID=Items.GroupID8 " &
                 "      Left Join ItemsGroups As Gr9 ON Gr9.ID=Items.GroupID9 " &
                 "      Left Join ItemsGroups As Gr10 ON Gr10.ID=Items.GroupID10 " &
                 "      Left Join ItemsGroups As Gr11 On Gr11.ID=Items.GroupID11 " &
                 "      Left Join ItemsGroups As Gr12 ON Gr12.ID=Items.GroupID12 " &
                 "      Left Join ItemsGroups As Gr13 ON Gr13.ID=Items.GroupID13 " &
                 "      Left Join ItemsGroups As Gr14 ON Gr14.ID=Items.GroupID14 " &
                 "      Left Join ItemsGroups As Gr15 ON Gr15.ID=Items.GroupID15 " &
                 "      Left Join ItemsGroups As Gr16 ON Gr16.ID=Items.GroupID16 " &
                 "      Left Join ItemsGroups As Gr17 ON Gr17.ID=Items.GroupID17 " &
                 "      Left Join ItemsGroups As Gr18 ON Gr18.ID=Items.GroupID18 " &
                 "      Left Join ItemsGroups As Gr19 ON Gr19.ID=Items.GroupID19 " &
                 "      Left Join ItemsGroups As Gr20 ON Gr20.ID=Items.GroupID20 "

        ' Ordering by TreeIndex keeps items of the same class branch together, since a parent's
        ' index is a prefix of its children's.
        cS &= " Where (1=1) " & cC & " Order By ItemsClass.TreeIndex "
        Dim SConn As New SqlConnection
        Dim SComm As New SqlCommand
        ' The connection is opened before the Try, so a failure to open is not covered by the
        ' Finally below.
        SConn.ConnectionString = SysDbConnection : SConn.Open() : SComm.Connection = SConn
        Try
        Dim SDA As New SqlDataAdapter
        Dim MyDS As New DataSet, MyDT As New DataSet
        ' The adapter is given the finished SQL text and the open connection; the earlier empty
        ' adapter is simply replaced.
        SDA = New SqlDataAdapter(cS, SConn)
        For I As Integer = 1 To 10
            ' The condition must match the one used when building cC exactly, so that every @SpecI
            ' placeholder in the SQL has a parameter and no unused parameter is added.
            If Not ItSpec(I) Is Nothing AndAlso ItSpec(I).Trim <> "" Then SDA.SelectCommand.Parameters.AddWithValue("@Spec" & I, ItSpec(I))
        Next
        ' Fill puts the result into Tables(0); DataSet.Copy copies both schema and rows, so MyDT
        ' does not share its tables with MyDS.
        SDA.Fill(MyDS) : MyDT = MyDS.Copy
        Dim Rs As String, T As String
        If ShowType = "Rep" Then
            Dim MyRepDoc As New ReportDocument
            MyRepDoc.Load(ReportName)
            ' Reads the "SqlCat" entry from the report's own comment text, using CrLf and ":" as
            ' the separators passed to GetNamedItem.
            T = GetNamedItem(SafeS(MyRepDoc.SummaryInfo.ReportComments), "SqlCat", vbCrLf, ":")
            ' The report receives the raw table, so its field names must match the column aliases
            ' in the Select.
            MyRepDoc.SetDataSource(MyDT.Tables(0))
            Rs = igMainFilter.GetFilterText()
            ' The separator character is appended only when there is filter text, so an unfiltered
            ' report gets an empty string rather than a lone separator.
            Rs &= IIf(Rs.Trim = "", "", "‚")
            SetReportFormula(MyRepDoc, "RepFilterText", Rs, True)
            ' ReportShow is given the loaded document and shown with this form's caption.
            ReportShow.MyRepDoc = MyRepDoc
            ReportShow.Text = Me.Text : ReportShow.Show()
        Else
            ' Values holds the header array followed by one array per data row, and ReportGrid
            ' receives it as its data.
            Dim Values As New ArrayList
            ' The header names follow the same order as the Select list and the per-row arrays
            ' below; adding or moving a column means changing all three in step.
            Dim HRow() As String = {"ItemID", "TreeIndex", "TreeName", "TreeCode1", "TreeCode2", "TreeCode3", "TreeCode4", "TreeCode5",
                      "TreeName1", "TreeName2", "TreeName3", "TreeName4", "TreeName5", "ItemName", "ItemSign", "ItemClassID", "BarCode", "MainUnit", "SubUnit", "SmallUnit",
                      "MainUnitPack", "SubUnitPack", "PhotoPath", "SaleTaxPer", "SellPrice1", "SellPrice2", "SellPrice3", "SellPrice4", "SellPrice5",
                      "SellPrice6", "SellPrice7", "SellPrice8", "SellPrice9", "SellPrice10", "MinPurchasePrice1", "MinPurchasePrice2", "MinPurchasePrice3", "MinPurchasePrice4", "MinPurchasePrice5",
                      "MaxPurchasePrice1", "MaxPurchasePrice2", "MaxPurchasePrice3", "MaxPurchasePrice4", "MaxPurchasePrice5", "AveragePrice1", "AveragePrice2", "AveragePrice3", "AveragePrice4", "AveragePrice5",
                      "LastPurchasePrice1", "LastPurchasePrice2", "LastPurchasePrice3", "LastPurchasePrice4", "LastPurchasePrice5", "StandardPrice", "MinQty", "MaxQty", "ReOrderQty", "Commissionable",
                      "SerialNo", "Used", "Notes", "Spec1", "Spec2", "Spec3", "Spec4", "Spec5", "Spec6", "Spec7", "Spec8", "Spec9", "Spec10",
                      "MinDate1", "MinDate2", "MinDate3", "MinDate4", "MinDate5", "MaxDate1", "MaxDate2", "MaxDate3", "MaxDate4", "MaxDate5",
                      "LastDate1", "LastDate2", "LastDate3", "LastDate4", "LastDate5", "PriceType", "ReCalDate", "SubPrice", "SmallPrice", "SubBarcode", "SmallBarcode", "DaysBeforeExpire",
                      "LName", "LMainUnit", "FUnit", "LSubUnit", "LSmallUnit",
                      "GroupID1", "GroupID2", "GroupID3", "GroupID4", "GroupID5", "GroupID6", "GroupID7", "GroupID8", "GroupID9", "GroupID10",
                      "GroupID11", "GroupID12", "GroupID13", "GroupID14", "GroupID15", "GroupID16", "GroupID17", "GroupID18", "GroupID19", "GroupID20",
                      "Group1", "Group2", "Group3", "Group4", "Group5", "Group6", "Group7", "Group8", "Group9", "Group10",
                      "Group11", "Group12", "Group13", "Group14", "Group15", "Group16", "Group17", "Group18", "Group19", "Group20"
                     }
            Values.Add(HRow)
            Try
                For Each dr As DataRow In MyDT.Tables(0).Rows
                    ' Nulls are normalised per column type: text goes through SafeS, numbers and
                    ' flags through SafeN, and dates through SafeDbDateStr. ItemID and ItemClassID
                    ' are taken as they are.
                    HRow = {dr!ItemID, SafeS(dr!TreeIndex), SafeS(dr!TreeName), SafeS(dr!TreeCode1), SafeS(dr!TreeCode2), SafeS(dr!TreeCode3), SafeS(dr!TreeCode4), SafeS(dr!TreeCode5), SafeS(dr!TreeName1), SafeS(dr!TreeName2), SafeS(dr!TreeName3), SafeS(dr!TreeName4), SafeS(dr!TreeName5),
                     SafeS(dr!ItemName), SafeS(dr!ItemSign), dr!ItemClassID, SafeS(dr!BarCode), SafeS(dr!MainUnit), SafeS(dr!SubUnit), SafeS(dr!SmallUnit), SafeN(dr!MainUnitPack), SafeN(dr!SubUnitPack), SafeS(dr!PhotoPath), SafeN(dr!SaleTaxPer),
                     SafeN(dr!SellPrice1), SafeN(dr!SellPrice2), SafeN(dr!SellPrice3), SafeN(dr!SellPrice4), SafeN(dr!SellPrice5), SafeN(dr!SellPrice6), SafeN(dr!SellPrice7), SafeN(dr!SellPrice8), SafeN(dr!SellPrice9), SafeN(dr!SellPrice10),
                     SafeN(dr!MinPurchasePrice1), SafeN(dr!MinPurchasePrice2), SafeN(dr!MinPurchasePrice3), SafeN(dr!MinPurchasePrice4), SafeN(dr!MinPurchasePrice5),
                     SafeN(dr!MaxPurchasePrice1), SafeN(dr!MaxPurchasePrice2), SafeN(dr!MaxPurchasePrice3), SafeN(dr!MaxPurchasePrice4), SafeN(dr!MaxPurchasePrice5),
                     SafeN(dr!AveragePrice1), SafeN(dr!AveragePrice2), SafeN(dr!AveragePrice3), SafeN(dr!AveragePrice4), SafeN(dr!AveragePrice5),
                     SafeN(dr!LastPurchasePrice1), SafeN(dr!LastPurchasePrice2), SafeN(dr!LastPurchasePrice3), SafeN(dr!LastPurchasePrice4), SafeN(dr!LastPurchasePrice5),
                     SafeN(dr!StandardPrice), SafeN(dr!MinQty), SafeN(dr!MaxQty), SafeN(dr!ReOrderQty), SafeN(dr!Commissionable),
                     SafeN(dr!SerialNo), SafeN(dr!Used), SafeS(dr!Notes), SafeS(dr!Spec1), SafeS(dr!Spec2), SafeS(dr!Spec3), SafeS(dr!Spec4), SafeS(dr!Spec5), SafeS(dr!Spec6), SafeS(dr!Spec7), SafeS(dr!Spec8), SafeS(dr!Spec9), SafeS(dr!Spec10),
                     SafeDbDateStr(dr!MinDate1), SafeDbDateStr(dr!MinDate2), SafeDbDateStr(dr!MinDate3), SafeDbDateStr(dr!MinDate4), SafeDbDateStr(dr!MinDate5),
                     SafeDbDateStr(dr!MaxDate1), SafeDbDateStr(dr!MaxDate2), SafeDbDateStr(dr!MaxDate3), SafeDbDateStr(dr!MaxDate4), SafeDbDateStr(dr!MaxDate5),
                     SafeDbDateStr(dr!LastDate1), SafeDbDateStr(dr!LastDate2), SafeDbDateStr(dr!LastDate3), SafeDbDateStr(dr!LastDate4), SafeDbDateStr(dr!LastDate5), SafeN(dr!PriceType), SafeDbDateStr(dr!ReCalDate),
                     SafeN(dr!SubPrice), SafeN(dr!SmallPrice), SafeS(dr!SubBarcode), SafeS(dr!SmallBarcode), SafeN(dr!DaysBeforeExpire),
                     SafeS(dr!LName), SafeS(dr!LMainUnit), SafeS(dr!FUnit), SafeS(dr!LSubUnit), SafeS(dr!LSmallUnit),
                     SafeN(dr!GroupID1), SafeN(dr!GroupID2), SafeN(dr!GroupID3), SafeN(dr!GroupID4), SafeN(dr!GroupID5),
                     SafeN(dr!GroupID6), SafeN(dr!GroupID7), SafeN(dr!GroupID8), SafeN(dr!GroupID9), SafeN(dr!GroupID10),
                     SafeN(dr!GroupID11), SafeN(dr!GroupID12), SafeN(dr!GroupID13), SafeN(dr!GroupID14), SafeN(dr!GroupID15),
                     SafeN(dr!GroupID16), SafeN(dr!GroupID17), SafeN(dr!GroupID18), SafeN(dr!GroupID19), SafeN(dr!GroupID20),
                     SafeS(dr!Group1), SafeS(dr!Group2), SafeS(dr!Group3), SafeS(dr!Group4), SafeS(dr!Group5), SafeS(dr!Group6), SafeS(dr!Group7), SafeS(dr!Group8), SafeS(dr!Group9), SafeS(dr!Group10),
                     SafeS(dr!Group11), SafeS(dr!Group12), SafeS(dr!Group13), SafeS(dr!Group14), SafeS(dr!Group15), SafeS(dr!Group16), SafeS(dr!Group17), SafeS(dr!Group18), SafeS(dr!Group19), SafeS(dr!Group20)
                              }
                    ' Each pass reuses HRow as a variable but assigns it a new array, so the rows
                    ' already added to Values are not overwritten.
                    Values.Add(HRow)
                Next
                ' On success the command is disposed and the connection closed here, before the
                ' grid opens; the outer Finally calls Close again on the already closed
                ' connection.
                SComm.Dispose() : SConn.Close()
            Catch ex As Exception
                ' If building a row fails, the message is shown and the loop stops. The grid below
                ' is still opened with the header and any rows collected before the error.
                SayErr(ex.Message)
            End Try

            With New ReportGrid
                .MyRepCat = "B_Items"
                ' The field list is looked up by the same category string "B_Items" used for
                ' MyRepCat.
                .MyRepFields = Get_Q_fieldsList("B_Items")
                .MyRepData = Values
                ' The action entry is a semicolon-separated string made of an action name, the key
                ' column ItemID (which must stay in the header row), and a display label.
                .MyRepActions = {"ItemMove;ItemID;حركة الصنف"}
                ' Passes this form and the method name "ShowExtraDetails" together with the action
                ' list.
                .MyRepActionsInfo = {Me, "ShowExtraDetails"}

                .Text = Me.Text
                .MyRepAllowedFields = QrFieldsAllowed
                .Show()
            End With
        End If
        ' Reached only when neither branch throws. An exception from the report branch or from the
        ' adapter skips these Dispose calls but still reaches the Finally.
        MyDT.Dispose() : SDA.Dispose()
        Finally
        ' Runs on every exit from the Try, including exceptions raised by Fill or by the report
        ' load, so the connection opened above is always closed.
        SConn.Close()
        End Try


    End Sub

End Class

' Builds and runs the account-totals report for the filter form. It reads the filter rows from
' igMainFilter and turns them into two SQL WHERE fragments plus a parameter list. These are
' wrapped in one query that sums movements per account and then attaches account details.
' Movement-level conditions go in StrFilter and apply inside the grouped subquery, before the sums
' are taken. Account-level conditions go in AccFilter and apply to the outer query. The same SQL
' and parameters then feed either a Crystal report or a ReportGrid filled row by row from a data
' reader.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ShowType selects the output: only the exact string "Rep" gives the Crystal report, and any
    ''' other value, including an empty string, gives the grid.
    ''' </summary>
    Private Sub RepAccTotals(ByVal ShowType As String)
        ' Both fragments start empty, and every condition is appended with a leading And, so each
        ' can follow its fixed "Where (1=1)" without checking what came before.
        Dim StrFilter, AccFilter As String

        StrFilter = ""
        AccFilter = ""

        Dim BatchDateF, BatchDateT, MoveDateF, MoveDateT As String
        Dim BookID, AccID, CurID, BatchState, BatchSource, UserID, Cc1Group, Cc1ID, Cc2Group, Cc2ID, CcDef, InvID, PurInvID, Shift As Long
        Dim AccBrCode As String
        ' Sorting by the ten level codes lists accounts in tree order, the same order the TreeCode
        ' column encodes.
        Dim OrderText As String = " Order By Accounts.Code1, Accounts.Code2, Accounts.Code3, Accounts.Code4, Accounts.Code5, Accounts.Code6, Accounts.Code7, Accounts.Code8, Accounts.Code9, Accounts.Code10 "
        ' Holds the parameters for the date and code-level conditions; both output paths attach
        ' this same list to their command.
        Dim SqlParams As New List(Of SqlParameter)

        BatchDateF = igMainFilter.GetRowValue("batch date f")
        BatchDateT = igMainFilter.GetRowValue("batch date t")

        MoveDateF = igMainFilter.GetRowValue("move date f")
        MoveDateT = igMainFilter.GetRowValue("move date t")

        ' Val turns a blank or non-numeric filter value into 0, which the checks below treat as
        ' "no filter" for these IDs.
        BookID = Val(igMainFilter.GetRowValue("book"))
        AccID = Val(igMainFilter.GetRowValue("acc"))
        CurID = Val(igMainFilter.GetRowValue("curency"))

        BatchState = Val(igMainFilter.GetRowValue("batch state"))
        BatchSource = Val(igMainFilter.GetRowValue("batch source"))

        UserID = Val(igMainFilter.GetRowValue("user"))
        Cc1Group = Val(igMainFilter.GetRowValue("cc1 group"))
        Cc1ID = Val(igMainFilter.GetRowValue("cc1"))
        Cc2Group = Val(igMainFilter.GetRowValue("cc2 group"))
        Cc2ID = Val(igMainFilter.GetRowValue("cc2"))
        CcDef = Val(igMainFilter.GetRowValue("cc def"))
        InvID = Val(igMainFilter.GetRowValue("inv id"))
        PurInvID = Val(igMainFilter.GetRowValue("pur inv id"))

        Shift = Val(igMainFilter.GetRowValue("shift"))

        AccBrCode = igMainFilter.GetRowValue("acc br code")

        Dim Strsql, strSqlLevelCodes, strSqlTreeCode As String
        Dim LevelNo As Integer

        ' Batch state uses -1, not 0, as its no-filter value, so state 0 can still be selected.
        If BatchState <> -1 Then StrFilter = StrFilter & " And (AccMoveBatch.State=" & BatchState & ") "

        ' Values 1 to 9 each add one fixed clause, and any other value, including 0, leaves the
        ' source unfiltered. Values 1 to 3 need a batch with no invoice and no holder plus a given
        ' BatchType, while 4 and 5 only need a nonzero invoice or holder.
        Select Case BatchSource
            Case 1 : StrFilter = StrFilter & " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=0) "
            Case 2 : StrFilter = StrFilter & " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=2) "
            Case 3 : StrFilter = StrFilter & " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=3) "
            Case 4 : StrFilter = StrFilter & " And (AccMoveBatch.InvId<>0) "
            Case 5 : StrFilter = StrFilter & " And (AccMoveBatch.HolderID<>0) "
            Case 6 : StrFilter = StrFilter & " And (BatchType=-1) "
            Case 7 : StrFilter = StrFilter & " And (BatchType=5 or BatchType=6) "
            Case 8 : StrFilter = StrFilter & " And (BatchType=1) "
            Case 9 : StrFilter = StrFilter & " And (BatchType=7) "
        End Select

        If BookID <> 0 Then StrFilter = StrFilter & " And (AccMoveBatch.BookID=" & BookID & ") "
        ' Dates stay strings and are converted on the server with style 103 (dd/mm/yyyy), so the
        ' filter grid must supply them in that form; both bounds are inclusive.
        If BatchDateF <> "" Then
            StrFilter = StrFilter & " And (AccMoveBatch.[Date]>=Convert(SmallDateTime,@BatchDateF,103)) "
            SqlParams.Add(New SqlParameter("@BatchDateF", BatchDateF))
        End If
        If BatchDateT <> "" Then
            StrFilter = StrFilter & " And (AccMoveBatch.[Date]<=Convert(SmallDateTime,@BatchDateT,103)) "
            SqlParams.Add(New SqlParameter("@BatchDateT", BatchDateT))
        End If
        ' Move dates test each AccMoveInfo row, whereas batch dates test the batch's own date;
        ' both pairs can be combined.
        If MoveDateF <> "" Then
            StrFilter = StrFilter & " And (AccMoveInfo.MoveDate>=Convert(SmallDateTime,@MoveDateF,103)) "
            SqlParams.Add(New SqlParameter("@MoveDateF", MoveDateF))
        End If
        If MoveDateT <> "" Then
            StrFilter = StrFilter & " And (AccMoveInfo.MoveDate<=Convert(SmallDateTime,@MoveDateT,103)) "
            SqlParams.Add(New SqlParameter("@MoveDateT", MoveDateT))
        End If
        If UserID <> 0 Then StrFilter = StrFilter & " And (AccMoveBatch.UserID=" & UserID & ") "
        If AccID <> 0 Then AccFilter = AccFilter & " And (AccMoveMaster.AccID=" & AccID & ") "
        If CurID <> 0 Then StrFilter = StrFilter & " And (AccMoveMaster.CurID=" & CurID & ") "
        If Cc1ID <> 0 Then StrFilter = StrFilter & " And (AccMoveMaster.Cc1=" & Cc1ID & ") "
        If Cc2ID <> 0 Then StrFilter = StrFilter & " And (AccMoveMaster.Cc2=" & Cc2ID & ") "
        ' The default cost centre is a property of the account, so this condition goes to
        ' AccFilter and is checked in the outer query after totals are grouped.
        If CcDef <> 0 Then AccFilter = AccFilter & " And (Accounts.DefaultCostCenter=" & CcDef & ") "
        ' Group conditions use the Cost1 and Cost2 joins inside the subquery; once a group is
        ' chosen, a movement without a matching cost centre has a null GroupID and drops out of
        ' the sums.
        If Cc1Group <> 0 Then StrFilter = StrFilter & " And (Cost1.GroupID=" & Cc1Group & ") "
        If Cc2Group <> 0 Then StrFilter = StrFilter & " And (Cost2.GroupID=" & Cc2Group & ") "
        If Shift <> 0 Then StrFilter = StrFilter & " And AccMoveBatch.Shift=" & Shift
        If InvID <> 0 Then StrFilter = StrFilter & " And InvRef=" & InvID
        If PurInvID <> 0 Then StrFilter = StrFilter & " And PurInvRef=" & PurInvID

        ' Each level value comes from StrPart with "/" as separator, and a value that Val reads as
        ' 0 stops the loop, so later levels stay unfiltered. For example, if levels 1 to 3 yield
        ' 5, 12 and 0, only Code1=5 and Code2=12 are required.
        If AccBrCode <> "" Then
            For LevelNo = 1 To 10
                strSqlLevelCodes = GeneralLib.StrPart(AccBrCode, LevelNo, "/")
                If Val(strSqlLevelCodes) = 0 Then Exit For
                AccFilter = AccFilter & " And (Accounts.Code" & LevelNo & "=@Code" & LevelNo & ") "
                SqlParams.Add(New SqlParameter("@Code" & LevelNo, Val(strSqlLevelCodes)))
            Next
        End If
        ' Pads each level code to five digits and joins all ten. For example, Code1=3, Code2=41
        ' and the rest 0 give "00003" + "00041" + eight "00000" blocks, a 50-character key that
        ' sorts like the tree. A code longer than five digits keeps only its last five.
        strSqlTreeCode = "RIGHT('00000' + LTRIM(STR(Accounts.Code1)), 5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code2)), 5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code3)), 5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code4)), 5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code5)), 5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code6)), 5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code7)), 5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code8)),5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code9)), 5) + " &
            "RIGHT('00000' + LTRIM(STR(Accounts.Code10)), 5) "
        ' The inner query groups filtered movements by AccID. EqDebit and EqCredit round each
        ' line's amount times rate to 5 decimals before summing, while CurRate is a plain average.
        ' For example, debits 100 at 1.5 and 50 at 2 give EqDebit 250 and CurRate 1.75.
        Strsql = " Select AccID, Accounts.Name As AccName, Accounts.Sign As AccSign, " &
            "Debit, Credit, EqDebit, EqCredit, CurRate, " &
            "Accounts.DefaultCostCenter As DefCc, CostDef.Name As DefCcName, Accounts.DividType, " &
            "Accounts.Describtion, " & strSqlTreeCode & " As TreeCode, " &
            "Accounts.Code1, Accounts.Code2, Accounts.Code3, Accounts.Code4, Accounts.Code5, " &
            "Accounts.Code6, Accounts.Code7, Accounts.Code8, Accounts.Code9, Accounts.Code10, " &
            "MainAcc.Name As MainAccName, SubAcc.Name As SubAccName " &
            " From " &
            "        ( " &
            "         Select AccMoveMaster.AccID, " &
            "Sum(AccMoveMaster.Debit) As Debit, Sum(AccMoveMaster.Credit) As Credit, " &
            "Sum(Round(AccMoveMaster.Debit*AccMoveMaster.CurRate,5)) As EqDebit, " &
            "Sum(Round(AccMoveMaster.Credit*AccMoveMaster.CurRate,5)) As EqCredit, " &
            "Avg(AccMoveMaster.CurRate) As CurRate " &
            "         FROM AccMoveMaster " &
            "              Left JOIN AccMoveInfo ON AccMoveInfo.ID = AccMoveMaster.MoveInfoID " &
            "              Left JOIN AccMoveBatch ON AccMoveInfo.BatchID = AccMoveBatch.ID " &
            "              Left JOIN Curency ON AccMoveMaster.CurID = Curency.ID " &
            "              Left Join Book On Book.ID = AccMoveBatch.BookID " &
            "              Left Join Users On AccMoveBatch.UserID=Users.ID " &
            "              Left Join InvMaster On AccMoveBatch.InvID=InvMaster.ID " &
            "              Left Join ChHolders On AccMoveBatch.HolderID=ChHolders.ID " &
            "              Left join CostCenter As Cost1 On AccMoveMaster.CC1=Cost1.ID " &
            "              Left join CostCenter As Cost2 On AccMoveMaster.CC2=Cost2.ID " &
            "              Left Join FixedGroupsItems As FG3 On InvMaster.InvType=FG3.InvType " &
            "         Where (1=1) " & StrFilter &
            "          Group By AccMoveMaster.AccID " &
            "       ) As Q " &
            "       Left Join Accounts On Q.AccID = Accounts.ID " &
            "       Left Join Accounts As MainAcc On Accounts.FinanceAccID=MainAcc.ID " &
            "       Left Join Accounts As SubAcc On Accounts.SubAccID=SubAcc.ID " &
            "       Left join CostCenter As CostDef On Accounts.DefaultCostCenter=CostDef.ID " &
            " Where (1=1) " & AccFilter & OrderText


        ' The report path loads the layout from ReportName and binds the first returned table as
        ' its data source.
        If ShowType = "Rep" Then

            Dim MyRepDoc As ReportDocument = New ReportDocument
            Dim MyAdapter As New SqlDataAdapter()
            Dim MyDS As New DataSet()
            MyRepDoc.Load(ReportName)
            Dim SysDbConnection = New SqlConnection
            SysDbConnection.ConnectionString = SysMain.SysDbConnection
            SysDbConnection.Open()
            ' The connection is opened before Try, and Finally closes it even if filling or report
            ' setup fails; exceptions are not caught here and reach the caller.
            Try

            Dim MyAdapt As New SqlDataAdapter(Strsql, SysDbConnection)
            MyAdapt.SelectCommand.Parameters.AddRange(SqlParams.ToArray())
            MyAdapt.Fill(MyDS)
            MyRepDoc.SetDataSource(MyDS.Tables(0))

            Dim strFilterInfo As String
            strFilterInfo = igMainFilter.GetFilterText()

            ' Passes the readable filter description to the report's RepFilterText formula so the
            ' printout shows which filters produced it.
            SetReportFormula(MyRepDoc, "RepFilterText", strFilterInfo, True)

            ReportShow.MyRepDoc = MyRepDoc
            ReportShow.Text = Me.Text
            ReportShow.Show()
            MyDS.Dispose()
            MyAdapt.Dispose()
            Finally
                SysDbConnection.Close()
            End Try

        Else
            ' The grid path reads rows itself into OrdersData, an ArrayList of arrays, instead of
            ' filling a DataSet.
            Dim SysDbConnection = New SqlConnection
            Dim SysDbCommand As New SqlCommand
            Dim MorderDataReader As SqlDataReader
            Dim Orders As String()
            Dim OrdersData As New ArrayList

            Dim RepGrid As ReportGrid

            Try
                SysDbConnection.ConnectionString = SysMain.SysDbConnection
                SysDbConnection.Open()
                SysDbCommand.Connection = SysDbConnection
                SysDbCommand.CommandText = Strsql
                SysDbCommand.Parameters.AddRange(SqlParams.ToArray())

                ' The first entry of OrdersData is the header row of column names; every data row
                ' below must keep exactly this order.
                Orders = {"AccID", "AccName", "AccSign", "TreeCode", "Debit", "Credit", "EqDebit", "EqCredit", "CurRate", "DefCc", "DefCcName", "DividType", "Describtion", "MainAccName", "SubAccName", "Code1", "Code2", "Code3", "Code4", "Code5", "Code6", "Code7", "Code8", "Code9", "Code10"}
                OrdersData.Add(Orders)

                MorderDataReader = SysDbCommand.ExecuteReader
                Do While MorderDataReader.Read()
                    ' Columns are read by name from the query aliases, so renaming an alias in
                    ' Strsql means changing it here too.
                    Orders = {MorderDataReader("AccID"), SafeS(MorderDataReader("AccName")), SafeS(MorderDataReader("AccSign")), SafeS(MorderDataReader("TreeCode")), SafeN(MorderDataReader("Debit")), SafeN(MorderDataReader("Credit")), SafeN(MorderDataReader("EqDebit")), SafeN(MorderDataReader("EqCredit")), SafeN(MorderDataReader("CurRate")), SafeN(MorderDataReader("DefCc")), SafeS(MorderDataReader("DefCcName")), SafeN(MorderDataReader("DividType")), SafeS(MorderDataReader("Describtion")), SafeS(MorderDataReader("MainAccName")), SafeS(MorderDataReader("SubAccName")), SafeN(MorderDataReader("Code1")), SafeN(MorderDataReader("Code2")), SafeN(MorderDataReader("Code3")), SafeN(MorderDataReader("Code4")), SafeN(MorderDataReader("Code5")), SafeN(MorderDataReader("Code6")), SafeN(MorderDataReader("Code7")), SafeN(MorderDataReader("Code8")), SafeN(MorderDataReader("Code9")), SafeN(MorderDataReader("Code10"))}
                    OrdersData.Add(Orders)
                Loop
                MorderDataReader.Close()
                SysDbCommand.Dispose()
                SysDbConnection.Close()
            Catch ex As Exception
                ' The error is shown to the user, not rethrown, so the grid below still opens,
                ' holding the header and whatever rows were read before the failure.
                SayErr(ex.Message)
            Finally
                ' Finally repeats the clean-up so it also runs after an error; closing an already
                ' closed reader or connection again has no effect.
                If MorderDataReader IsNot Nothing Then MorderDataReader.Close()
                SysDbCommand.Dispose()
                SysDbConnection.Close()
            End Try

            ' The grid receives the collected rows, the field list for "AccTotals" and a
            ' drill-down action keyed on the AccID column, with this form and "ShowExtraDetails"
            ' passed as the action target.
            RepGrid = New ReportGrid
            RepGrid.MyRepCat = ("AccMove")
            RepGrid.MyRepFields = Get_Q_fieldsList("AccTotals")
            RepGrid.MyRepData = OrdersData
            RepGrid.MyRepActions = {"AccMoves;AccID;حركة حساب"}
            RepGrid.MyRepActionsInfo = {Me, "ShowExtraDetails"}
            RepGrid.Text = Me.Text
            RepGrid.MyRepAllowedFields = QrFieldsAllowed
            RepGrid.Show()
        End If
    End Sub

End Class

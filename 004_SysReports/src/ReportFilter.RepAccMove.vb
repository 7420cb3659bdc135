' Builds and runs the account-movement report for the filter form. RepAccMove reads every
' criterion from igMainFilter and turns each one that is set into SQL conditions, collected in two
' WHERE fragments, plus an ORDER BY clause; together they make one detail query. When a move-date
' start is given, a grouped opening-balance query is joined in front of the detail query with
' Union, so each account and currency pair gets a carried-forward row. ShowType "Rep" sends the
' result to a Crystal report shown through ReportShow. Any other value reads the rows into a list
' whose first entry is a header, then opens a ReportGrid.
Imports SolneRia
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1Input
Imports C1.Win.C1Editor
Imports C1.Win.C1List
Imports C1.Win.C1SplitContainer
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filter values are read as text. Dates stay strings, and every other criterion becomes a Long
    ''' where 0 means "not set", so each If below adds its condition only for a nonzero value.
    ''' </summary>
    Private Sub RepAccMove(ByVal ShowType As String)
        Dim dFrom, dTo, dm1, dm2 As String, BookID, AccID, CurID, BatchState, BatchSource, UserID, Cc1Group, Cc1, Cc2Group, Cc2, CcDef, InvID, PurInvRef, ShiftID As Long, BranchCode As String
        Dim FrText As String
        FrText = ""
        ' Date filters are kept as raw text and only tested against "" below, so an empty cell
        ' means no date bound.
        dFrom = igMainFilter.GetRowValue("batch date f")
        dTo = igMainFilter.GetRowValue("batch date t")
        dm1 = igMainFilter.GetRowValue("move date f")
        dm2 = igMainFilter.GetRowValue("move date t")

        ' Val returns 0 for an empty or non-numeric cell and reads leading digits otherwise ("12x"
        ' gives 12), so a blank filter cell adds no condition.
        BookID = Val(igMainFilter.GetRowValue("book"))
        AccID = Val(igMainFilter.GetRowValue("acc"))
        CurID = Val(igMainFilter.GetRowValue("curency"))
        BatchState = Val(igMainFilter.GetRowValue("batch state"))
        BatchSource = Val(igMainFilter.GetRowValue("batch source"))
        UserID = Val(igMainFilter.GetRowValue("user"))
        Cc1Group = Val(igMainFilter.GetRowValue("cc1 group"))
        Cc1 = Val(igMainFilter.GetRowValue("cc1"))
        Cc2Group = Val(igMainFilter.GetRowValue("cc2 group"))
        Cc2 = Val(igMainFilter.GetRowValue("cc2"))
        CcDef = Val(igMainFilter.GetRowValue("cc def"))
        InvID = Val(igMainFilter.GetRowValue("inv id"))
        PurInvRef = Val(igMainFilter.GetRowValue("pur inv id"))
        ShiftID = Val(igMainFilter.GetRowValue("shift"))
        BranchCode = igMainFilter.GetRowValue("acc br code")

        ' Q1Filter restricts the detail rows and Q2Filter restricts the opening-balance aggregate.
        ' Most criteria go into both so the balance covers the same accounts, currencies and cost
        ' centres as the detail. Q2Filter is used inside a subquery that joins only AccMoveMaster,
        ' AccMoveInfo, AccMoveBatch, Accounts, Cost1 and Cost2, so any condition added to it must
        ' reference only those.
        Dim Q1Filter As String = ""
        Dim Q2Filter As String = ""
        Dim Q3OrderFilter As String = " Order By MoveDate"
        ' Only the date texts travel as SQL parameters. Numeric criteria are concatenated directly
        ' as Long values.
        Dim QParams As New Dictionary(Of String, String)
        ' Three-way choice: 0 leaves state unfiltered, 1 keeps State=1, and any other nonzero
        ' value (for example 2) keeps State=0.
        If BatchState <> 0 Then
            Q1Filter &= " And (AccMoveBatch.State=" & IIf(BatchState = 1, 1, 0) & ") "
            Q2Filter &= " And (AccMoveBatch.State=" & IIf(BatchState = 1, 1, 0) & ") "
        End If
        ' Cases 1 to 3 accept only batches with no invoice and no holder, narrowed to one
        ' BatchType. Case 4 needs an invoice and case 5 a holder. Cases 6 to 9 test BatchType
        ' alone, and case 7 accepts two types. Zero or any value outside 1 to 9 adds nothing.
        Select Case BatchSource
            Case 1
                Q1Filter &= " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=0) "
                Q2Filter &= " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=0) "
            Case 2
                Q1Filter &= " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=2) "
                Q2Filter &= " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=2) "
            Case 3
                Q1Filter &= " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=3) "
                Q2Filter &= " And (AccMoveBatch.InvId=0 and AccMoveBatch.HolderID=0 and BatchType=3) "
            Case 4
                Q1Filter &= " And (AccMoveBatch.InvId<>0) "
                Q2Filter &= " And (AccMoveBatch.InvId<>0) "
            Case 5
                Q1Filter &= " And (AccMoveBatch.HolderID<>0) "
                Q2Filter &= " And (AccMoveBatch.HolderID<>0) "
            Case 6
                Q1Filter &= " And (BatchType=-1) "
                Q2Filter &= " And (BatchType=-1) "
            Case 7
                Q1Filter &= " And (BatchType=5 or BatchType=6) "
                Q2Filter &= " And (BatchType=5 or BatchType=6) "
            Case 8
                Q1Filter &= " And (BatchType=1) "
                Q2Filter &= " And (BatchType=1) "
            Case 9
                Q1Filter &= " And (BatchType=7) "
                Q2Filter &= " And (BatchType=7) "
        End Select
        If BookID <> 0 Then
            Q1Filter &= " And (AccMoveBatch.BookID=" & BookID & ") "
            Q2Filter &= " And (AccMoveBatch.BookID=" & BookID & ") "
        End If
        ' The batch-date range goes only into Q1Filter, so the opening balance is not limited by
        ' batch date. Style 103 in Convert makes SQL Server read the parameter text as dd/mm/yyyy.
        If (dFrom <> "") Then
            Q1Filter &= " And (AccMoveBatch.[Date]>=Convert(SmallDateTime,@dFrom,103)) "
            QParams("@dFrom") = dFrom
        End If

        If (dTo <> "") Then
            Q1Filter &= " And (AccMoveBatch.[Date]<=Convert(SmallDateTime,@dTo,103)) "
            QParams("@dTo") = dTo
        End If
        ' The same @dm1 value splits the data in two. Detail rows take moves on or after it, and
        ' the balance aggregate takes moves strictly before it, so no move is counted in both
        ' parts.
        If (dm1 <> "") Then
            Q1Filter &= " And (AccMoveInfo.MoveDate>=Convert(SmallDateTime,@dm1,103)) "
            Q2Filter &= " And (AccMoveInfo.MoveDate<Convert(SmallDateTime,@dm1,103)) "
            QParams("@dm1") = dm1
        End If
        ' The upper move-date bound applies only to detail rows, because the balance part already
        ' ends before dm1.
        If (dm2 <> "") Then
            Q1Filter &= " And (AccMoveInfo.MoveDate<=Convert(SmallDateTime,@dm2,103)) "
            QParams("@dm2") = dm2
        End If
        If UserID <> 0 Then
            Q1Filter &= " And (AccMoveBatch.UserID=" & UserID & ") "
            Q2Filter &= " And (AccMoveBatch.UserID=" & UserID & ") "
        End If
        ' Besides filtering, a chosen account decides the sort order within each move date.
        If AccID <> 0 Then
            Q1Filter &= " And (AccMoveMaster.AccID=" & AccID & ") "
            Q2Filter &= " And (AccMoveMaster.AccID=" & AccID & ") "
            Dim FisAccType As Long
            ' The derived table ACT lists first-level accounts (Code2=0) with their AccType.
            ' Joining on Code1 gives the AccType of the top-level ancestor of the chosen account.
            FisAccType = SysMain.GetData("Select ACT.AccType From Accounts Left Join (Select Code1 as C1, AccType From Accounts Where Code2=0) as ACT On Accounts.Code1=ACT.C1 Where ID=" & AccID)
            ' Root type 1 puts credit lines first on a date, type 2 puts debit lines first, and
            ' any other type keeps ordering by MoveDate alone.
            If FisAccType = 1 Then
                Q3OrderFilter = " Order By MoveDate, Credit Desc, Debit Desc"
            End If
            If FisAccType = 2 Then
                Q3OrderFilter = " Order By MoveDate, Debit Desc, Credit Desc"
            End If
        End If
        If CurID <> 0 Then
            Q1Filter &= " And (AccMoveMaster.CurID=" & CurID & ") "
            Q2Filter &= " And (AccMoveMaster.CurID=" & CurID & ") "
        End If
        If Cc1 <> 0 Then
            Q1Filter &= " And (AccMoveMaster.Cc1=" & Cc1 & ") "
            Q2Filter &= " And (AccMoveMaster.Cc1=" & Cc1 & ") "
        End If
        If Cc2 <> 0 Then
            Q1Filter &= " And (AccMoveMaster.Cc2=" & Cc2 & ") "
            Q2Filter &= " And (AccMoveMaster.Cc2=" & Cc2 & ") "
        End If
        If CcDef <> 0 Then
            Q1Filter &= " And (Accounts.DefaultCostCenter=" & CcDef & ") "
            Q2Filter &= " And (Accounts.DefaultCostCenter=" & CcDef & ") "
        End If
        If Cc1Group <> 0 Then
            Q1Filter &= " And (Cost1.GroupID=" & Cc1Group & ") "
            Q2Filter &= " And (Cost1.GroupID=" & Cc1Group & ") "
        End If
        If Cc2Group <> 0 Then
            Q1Filter &= " And (Cost2.GroupID=" & Cc2Group & ") "
            Q2Filter &= " And (Cost2.GroupID=" & Cc2Group & ") "
        End If
        If ShiftID <> 0 Then
            Q1Filter &= " And AccMoveBatch.Shift=" & ShiftID
            Q2Filter &= " And AccMoveBatch.Shift=" & ShiftID
        End If
        If InvID <> 0 Then
            Q1Filter &= " And InvRef=" & InvID
            Q2Filter &= " And InvRef=" & InvID
        End If
        If PurInvRef <> 0 Then
            Q1Filter &= " And PurInvRef=" & PurInvRef
            Q2Filter &= " And PurInvRef=" & PurInvRef
        End If

        Dim BrCode1, Q1, BrCodeFld, BrCodeWhere As String
        Dim i As Integer

        ' BranchCode is a "/"-separated code path matched level by level. For "1/3", the
        ' conditions are Accounts.Code1=1 And Accounts.Code2=3. The loop stops at the first part
        ' that Val reads as 0 and never goes past Code10.
        If BranchCode <> "" Then
            For i = 1 To 10
                BrCode1 = StrPart(BranchCode, i, "/")
                If Val(BrCode1) = 0 Then Exit For
                Q1Filter &= " And (Accounts.Code" & i & "=" & CLng(Val(BrCode1)) & ") "
                Q2Filter &= " And (Accounts.Code" & i & "=" & CLng(Val(BrCode1)) & ") "
            Next
        End If

        ' Builds the MoveName column. The CASE sorts batches by BatchType, InvID, HolderID and
        ' HolderType into labels passed through TranslationLib.Trans. A plain batch (type 0) shows
        ' its book name unless BookID is 0. Invoice batches take the FixedGroupsItems name matched
        ' on InvType. A row that matches no branch gets NULL.
        BrCodeFld = " (Case When BatchType=-1 Then '" & TranslationLib.Trans("قيد افتتاحى") & "' When InvID=0 and HolderID=0 and BatchType=0 Then (Case When BookID=0 Then '" & TranslationLib.Trans("قيد يومية") & "' Else Book.Name End) When InvID=0 and HolderID=0 and BatchType=1 Then '" & TranslationLib.Trans("قيد فروق عملة") & "' When InvID=0 and HolderID=0 and BatchType=2 Then '" & TranslationLib.Trans("سند صرف") & "' When InvID=0 and HolderID=0 and BatchType=3 Then '" & TranslationLib.Trans("سند قبض") & "' When InvID=0 and HolderID=0 and BatchType=5 Then '" & TranslationLib.Trans("تسوية أوراق قبض") & "' When InvID=0 and HolderID=0 and BatchType=6 Then '" & TranslationLib.Trans("تسوية أوراق دفع") & "' When InvID=0 and HolderID=0 and BatchType=7 Then '" & TranslationLib.Trans("قيد إهلاك") & "' When InvID=0 and HolderID<>0 and HolderType=1 Then '" & TranslationLib.Trans("أوراق قبض") & "' When InvID=0 and HolderID<>0 and HolderType=2 Then '" & TranslationLib.Trans("أوراق دفع") & "' When InvID<>0 Then FG3.Name End) "
        ' Builds the TreeCode column by left-padding each of Code1 to Code10 to five digits. Codes
        ' 1/3/0/… give "00001" + "00003" followed by eight "00000" blocks, a 50-character string.
        BrCodeWhere = "RIGHT('00000' + LTRIM(STR(Accounts.Code1)), 5) + RIGHT('00000' + LTRIM(STR(Accounts.Code2)), 5) + RIGHT('00000' + LTRIM(STR(Accounts.Code3)), 5) + RIGHT('00000' + LTRIM(STR(Accounts.Code4)), 5) + RIGHT('00000' + LTRIM(STR(Accounts.Code5)), 5) + RIGHT('00000' + LTRIM(STR(Accounts.Code6)), 5) + RIGHT('00000' + LTRIM(STR(Accounts.Code7)), 5) + RIGHT('00000' + LTRIM(STR(Accounts.Code8)),5) + RIGHT('00000' + LTRIM(STR(Accounts.Code9)), 5) + RIGHT('00000' + LTRIM(STR(Accounts.Code10)), 5) "
        ' Detail query. Where (1=1) lets every fragment start with " And ". The Op* columns are
        ' constant 0 here and carry values only in the balance rows. Subquery Q counts debit and
        ' credit lines per MoveInfoID and sums their AccIDs, and Qo picks each line's other side.
        ' With debits to accounts 10 and 11 against one credit to 20, both debit lines get 20,
        ' because CrCount=1 makes the sum equal that single ID. The credit line gets -1, because
        ' DbCount=2. A debit line with no credit line falls to -2. AccLevel1 to AccLevel4 are the
        ' ancestor accounts found by matching leading codes with the next code equal to 0.
        Q1 = " Select AccMoveBatch.LastDatetime, MainAcc.Name As MainAccName, MainAcc.Sign As MainAccSign, SubAcc.Name As SubAccName, isNull(OMainAcc.Name,'') As OMainAccName, isNull(OSubAcc.Name,'') As OSubAccName, Invmaster.SerialFormat As InvSer, InvRef, PurInvRef, " & BrCodeFld & " As MoveName,  AccMoveMaster.ID As MasterID, BatchNo, AccMoveBatch.BatchType, InvMaster.InvType, ChHolders.HolderType, AccMoveBatch.HolderID, AccMoveBatch.BookID, AccMoveBatch.SerialFormat, AccMoveBatch.ID As BatchID, AccMoveBatch.[Date], AccMoveBatch.State, AccMoveBatch.InvID, AccMoveBatch.UserID, AccMoveInfo.MoveDate, Book.Name As BookName, AccMoveMaster.AccID,  AccMoveMaster.Debit, AccMoveMaster.Credit, Round(AccMoveMaster.Debit*AccMoveMaster.CurRate,2) As EqDebit, Round(AccMoveMaster.Credit*AccMoveMaster.CurRate,2) As EqCredit, 0 As  OpDebit, 0 As OpCredit, 0 As OpEqDebit, 0 As OpEqCredit, AccMoveMaster.DocNo, AccMoveMaster.DocNo1, AccMoveMaster.CurID, AccMoveMaster.CurRate, AccMoveMaster.Cc1, AccMoveMaster.Cc2, Users.Name As UserName, AccMoveMaster.Note As MasterNote, AccMoveBatch.Note As BatchNote, " & BrCodeWhere & " As TreeCode, Curency.Sign As CurSign, Curency.Name As CurName, Cost1.GroupID As CCGroupID1, Cost2.GroupID As CCGroupID2, Cost1.Name As CC1Name, Cost2.Name As CC2Name, FG1.Name As CCGroupName1, FG2.Name As CCGroupName2, AccMoveBatch.Shift, (Case When Qo.OtherAccID=-1 Then '" & TranslationLib.Trans("مذكورين") & "' When Qo.OtherAccID=-2 Then '" & TranslationLib.Trans("مذكورين - مذكورين") & "' Else OtherAccInfo.Name End) As OtherSideAccName,  Accounts.Name As AccName, Accounts.Sign As AccSign, Accounts.DefaultCostCenter As DefCc, CostDef.Name As DefCcName, Accounts.DividType, Accounts.Describtion, Accounts.FinanceAccID, Accounts.Code1 As AccCode1, Accounts.Code2 As AccCode2, Accounts.Code3 As AccCode3, Accounts.Code4 As AccCode4, Accounts.Code5 As AccCode5, Accounts.Code6 As AccCode6, Accounts.Code7 As AccCode7, Accounts.Code8 As AccCode8, Accounts.Code9 As AccCode9, Accounts.Code10 As AccCode10,  AccLevel1.Name As AccLevel1Name, AccLevel1.Sign As AccLevel1Sign, AccLevel2.Name As AccLevel2Name, AccLevel2.Sign As AccLevel2Sign, AccLevel3.Name As AccLevel3Name, AccLevel3.Sign As AccLevel3Sign, AccLevel4.Name As AccLevel4Name, AccLevel4.Sign As AccLevel4Sign  FROM AccMoveMaster  Left JOIN AccMoveInfo ON AccMoveInfo.ID = AccMoveMaster.MoveInfoID  Left JOIN AccMoveBatch ON AccMoveInfo.BatchID = AccMoveBatch.ID  Left JOIN Curency ON AccMoveMaster.CurID = Curency.ID  Left Join Accounts On AccMoveMaster.AccID = Accounts.ID  Left Join Book On Book.ID = AccMoveBatch.BookID  Left Join Users On AccMoveBatch.UserID=Users.ID  Left Join InvMaster On AccMoveBatch.InvID=InvMaster.ID  Left Join ChHolders On AccMoveBatch.HolderID=ChHolders.ID  Left join CostCenter As Cost1 On AccMoveMaster.CC1=Cost1.ID  Left Join FixedGroupsItems As FG1 On Cost1.GroupID=FG1.ID  Left join CostCenter As Cost2 On AccMoveMaster.CC2=Cost2.ID  Left Join FixedGroupsItems As FG2 On Cost2.GroupID=FG2.ID  Left join CostCenter As CostDef On Accounts.DefaultCostCenter=CostDef.ID  Left Join FixedGroupsItems As FG3 On InvMaster.InvType=FG3.InvType  Left Join Accounts As MainAcc On Accounts.FinanceAccID=MainAcc.ID  Left Join Accounts As SubAcc On Accounts.SubAccID=SubAcc.ID  Left Join (Select ID, AccMoveMaster.MoveInfoID, Debit, Credit, AccID, (Case When Debit<>0 And Q.CrCount=1 Then Q.AccCreditID When Debit<>0 And Q.CrCount>1 Then -1 When Credit<>0 And Q.DbCount=1 Then Q.AccDebitID When Credit<>0 And Q.DbCount>1 Then -1 Else -2 End) As OtherAccID From AccMoveMaster Left Join (Select MoveInfoID, Sum(Case When Debit<>0 Then AccID Else 0 End) As AccDebitID, Sum(Case When Credit<>0 Then AccID Else 0 End) As AccCreditID, Sum(Case When Debit<>0 Then 1 Else 0 End) As DbCount, Sum(Case When Credit<>0 Then 1 Else 0 End) As CrCount From AccMoveMaster Group By MoveInfoID) As Q On AccMoveMaster.MoveInfoID=Q.MoveInfoID) As Qo On AccMoveMaster.ID=Qo.ID  Left Join Accounts As OtherAccInfo On Qo.OtherAccID=OtherAccInfo.ID   Left Join Accounts As OMainAcc On OtherAccInfo.FinanceAccID=OMainAcc.ID  Left Join Accounts As OSubAcc On OtherAccInfo.SubAccID=OSubAcc.ID  Left Join Accounts As AccLevel1 On Accounts.Code1=AccLevel1.Code1 And AccLevel1.Code2=0  Left Join Accounts As AccLevel2 On Accounts.Code1=AccLevel2.Code1 And Accounts.Code2=AccLevel2.Code2 And AccLevel2.Code3=0  Left Join Accounts As AccLevel3 On Accounts.Code1=AccLevel3.Code1 And Accounts.Code2=AccLevel3.Code2 And Accounts.Code3=AccLevel3.Code3 And AccLevel3.Code4=0  Left Join Accounts As AccLevel4 On Accounts.Code1=AccLevel4.Code1 And Accounts.Code2=AccLevel4.Code2 And Accounts.Code3=AccLevel4.Code3 And Accounts.Code4=AccLevel4.Code4 And AccLevel4.Code5=0  Where (1=1) " & Q1Filter & Q3OrderFilter
        ' With a move-date start, one balance row per AccID and CurID is placed before the detail
        ' query, using Union with the same column order and count. Net is Sum(Debit-Credit):
        ' debits 500 and credits 800 give -300, so Debit 0 and Credit 300. OpDebit 500 and
        ' OpCredit 800 keep the gross totals. Eq* columns do the same with amounts rounded after
        ' the rate is applied. MoveDate is dm1 minus one day, so the final Order By places the
        ' balance ahead of that account's detail rows.
        If (dm1 <> "") Then
            Q1 = "Select Convert(datetime,'1/1/2000',103) As LastDatetime, MainAcc.Name As MainAccName, MainAcc.Sign As MainAccSign, SubAcc.Name As SubAccName, '' As OMainAccName, '' As OSubAccName, '' As InvSer, 0 As InvRef, 0 As PurInvRef, '' As MoveName, 0 As MasterID,'' As BatchNo, 0 As BatchType, 0 As InvType, 0 As HolderType, 0 As HolderID, 0 As BookID, 0 As SerialFormat, 0 As BatchID, '' As Date, 0 As State, 0 As InvID, 0 As UserID, Convert(SmallDateTime,'" & CDate(dm1).AddDays(-1).ToShortDateString & "',103) As MoveDate, '' As BookName, Qacc.AccID, Debit, Credit, EqDebit, EqCredit, OpDebit, OpCredit, OpEqDebit, OpEqCredit, '' As DocNo, '' As DocNo1, CurID, CurRate, 0 As Cc1, 0 As Cc2, '' As UserName, '" & TranslationLib.Trans("رصيد ماقبله") & "' As MasterNote, '' As BatchNote, '' As TreeCode, Curency.Sign As CurSign, Curency.Name As CurName, 0 As CCGroupID1, 0 As CCGroupID2, '' As CC1Name, '' As CC2Name, '' As CCGroupName1, '' As CCGroupName2, 0 As Shift,              '' As OtherSideAccName, Accounts.Name As AccName, Accounts.Sign As AccSign, Accounts.DefaultCostCenter As DefCc, CostDef.Name As DefCcName, Accounts.DividType, Accounts.Describtion, Accounts.FinanceAccID, Accounts.Code1 As AccCode1, Accounts.Code2 As AccCode2, Accounts.Code3 As AccCode3, Accounts.Code4 As AccCode4, Accounts.Code5 As AccCode5, Accounts.Code6 As AccCode6, Accounts.Code7 As AccCode7, Accounts.Code8 As AccCode8, Accounts.Code9 As AccCode9, Accounts.Code10 As AccCode10,    AccLevel1.Name As AccLevel1Name, AccLevel1.Sign As AccLevel1Sign, AccLevel2.Name As AccLevel2Name, AccLevel2.Sign As AccLevel2Sign, AccLevel3.Name As AccLevel3Name, AccLevel3.Sign As AccLevel3Sign, AccLevel4.Name As AccLevel4Name, AccLevel4.Sign As AccLevel4Sign  From (  Select Convert(SmallDateTime,'31/01/2015',103) As MoveDate, AccMoveMaster.AccID, AccMoveMaster.CurID, Avg(AccMoveMaster.CurRate) As CurRate,         (Case when Sum(AccMoveMaster.Debit-AccMoveMaster.Credit)>0 Then Sum(AccMoveMaster.Debit-AccMoveMaster.Credit) Else 0 End) As Debit,         (Case when Sum(AccMoveMaster.Debit-AccMoveMaster.Credit)<0 Then Abs(Sum(AccMoveMaster.Debit-AccMoveMaster.Credit)) Else 0 End) As Credit,         (Case When Sum(Round((AccMoveMaster.Debit-AccMoveMaster.Credit)*AccMoveMaster.CurRate,2))>0 Then Sum(Round((AccMoveMaster.Debit-AccMoveMaster.Credit)*AccMoveMaster.CurRate,2)) Else 0 End)  As EqDebit,         (Case When Sum(Round((AccMoveMaster.Debit-AccMoveMaster.Credit)*AccMoveMaster.CurRate,2))<0 Then Abs(Sum(Round((AccMoveMaster.Debit-AccMoveMaster.Credit)*AccMoveMaster.CurRate,2))) Else 0 End)  As EqCredit,         Sum(AccMoveMaster.Debit) As OpDebit, Sum(AccMoveMaster.Credit) As OpCredit, Sum(Round(AccMoveMaster.Debit * AccMoveMaster.CurRate, 2)) As OpEqDebit, Sum(Round(AccMoveMaster.Credit * AccMoveMaster.CurRate, 2)) As OpEqCredit  FROM AccMoveMaster       LEFT JOIN AccMoveInfo ON AccMoveInfo.ID = AccMoveMaster.MoveInfoID       LEFT JOIN AccMoveBatch ON AccMoveInfo.BatchID = AccMoveBatch.ID       LEFT JOIN Accounts ON AccMoveMaster.AccID = Accounts.ID       LEFT JOIN CostCenter As Cost1 On AccMoveMaster.CC1=Cost1.ID       LEFT JOIN CostCenter As Cost2 On AccMoveMaster.CC2=Cost2.ID  Where (1=1) " & Q2Filter & " Group By AccMoveMaster.AccID, AccMoveMaster.CurID  ) As Qacc   Left Join Accounts ON Qacc.AccID=Accounts.ID  Left Join Accounts As MainAcc On Accounts.FinanceAccID=MainAcc.ID  Left Join Accounts As SubAcc On Accounts.SubAccID=SubAcc.ID  Left join CostCenter As CostDef On Accounts.DefaultCostCenter=CostDef.ID  Left join Curency ON Qacc.CurID = Curency.ID  Left Join Accounts As AccLevel1 On Accounts.Code1=AccLevel1.Code1 And AccLevel1.Code2=0  Left Join Accounts As AccLevel2 On Accounts.Code1=AccLevel2.Code1 And Accounts.Code2=AccLevel2.Code2 And AccLevel2.Code3=0  Left Join Accounts As AccLevel3 On Accounts.Code1=AccLevel3.Code1 And Accounts.Code2=AccLevel3.Code2 And Accounts.Code3=AccLevel3.Code3 And AccLevel3.Code4=0  Left Join Accounts As AccLevel4 On Accounts.Code1=AccLevel4.Code1 And Accounts.Code2=AccLevel4.Code2 And Accounts.Code3=AccLevel4.Code3 And Accounts.Code4=AccLevel4.Code4 And AccLevel4.Code5=0  Union " & Q1
        End If

        ' Report output: the whole query result becomes the Crystal report's data source. The
        ' method returns before the grid code runs.
        If ShowType = "Rep" Then
            Dim repDoc As ReportDocument
            repDoc = New ReportDocument
            Dim mySqlAdp = New SqlClient.SqlDataAdapter
            Dim SqlDt As New DataSet
            ' ReportName is loaded before the data is bound, so the report definition must exist
            ' at that path.
            repDoc.Load(ReportName)
            GetNamedItem(SafeS(repDoc.SummaryInfo.ReportComments), "SqlCat", vbCrLf, ":")
            Dim SqlCon = New SqlClient.SqlConnection
            SqlCon.ConnectionString = SysDbConnection
            ' The connection is opened outside the Try, and the Finally below closes it even if
            ' filling or showing the report throws.
            SqlCon.Open()
            Try
            Dim myDbCom As SqlClient.SqlDataAdapter
            myDbCom = New SqlClient.SqlDataAdapter(Q1, SqlCon)
            ' Each date key collected above must be added, because the query text refers to it by
            ' name. @dm1 may appear in both halves of the Union but needs only one value.
            For Each QParam In QParams
                myDbCom.SelectCommand.Parameters.AddWithValue(QParam.Key, QParam.Value)
            Next
            myDbCom.Fill(SqlDt)
            ' Only the first table of the filled DataSet reaches the report.
            repDoc.SetDataSource(SqlDt.Tables(0))

            FrText = igMainFilter.GetFilterText
            ' The readable filter summary from igMainFilter is passed into the report's
            ' RepFilterText formula.
            SetReportFormula(repDoc, "RepFilterText", FrText, True)
            ReportShow.MyRepDoc = repDoc

            ReportShow.Text = Me.Text
            ReportShow.Show()

            SqlDt.Dispose()
            myDbCom.Dispose()
            Finally
                SqlCon.Close()
            End Try
            Exit Sub
        End If

        Dim SrcConn As New SqlClient.SqlConnection
        Dim cmdRep As New SqlClient.SqlCommand
        Dim ReadRep As SqlClient.SqlDataReader
        Dim CnlP() As String
        Dim ListRows As New ArrayList

        Try

            SrcConn.ConnectionString = SysDbConnection
            SrcConn.Open()

            cmdRep.Connection = SrcConn
            cmdRep.CommandText = Q1
            For Each QParam In QParams
                cmdRep.Parameters.AddWithValue(QParam.Key, QParam.Value)
            Next
            ' The first list entry is the header row. Its names must stay in the same order as the
            ' values built per row below, because rows are plain string arrays matched by
            ' position. Three names differ from the SQL columns they hold: BatchDate holds Date,
            ' BatchSerialFormat holds SerialFormat and BatchState holds State.
            CnlP = {"MasterID", "BatchID", "BatchNo", "BatchType", "BatchNote", "BatchDate", "MoveName", "MoveDate", "AccSign", "TreeCode", "AccID", "AccName", "Debit", "Credit", "EqDebit", "EqCredit", "DocNo", "DocNo1", "CurID", "CurRate", "CurSign", "CCGroupID1", "CCGroupName1", "Cc1", "CC1Name", "CCGroupID2", "CCGroupName2", "Cc2", "CC2Name", "DefCC", "DividType", "OtherSideAccName", "Describtion", "MasterNote", "MainAccName", "SubAccName", "OMainAccName", "OSubAccName", "BookID", "BookName", "InvSer", "InvRef", "PurInvRef", "InvType", "InvID", "HolderType", "HolderID", "BatchSerialFormat", "UserID",
                    "UserName", "LastDatetime", "Shift", "BatchState"}
            ListRows.Add(CnlP)

            ReadRep = cmdRep.ExecuteReader()
            Do While ReadRep.Read
                ' SafeN and SafeS convert each database value, and SafeDbDateStr turns dates into
                ' text. MasterID and AccID are copied without conversion. Balance rows supply 0
                ' and empty-string placeholders in these same columns.
                CnlP = {ReadRep("MasterID"), SafeN(ReadRep("BatchID")), SafeN(ReadRep("BatchNo")), SafeN(ReadRep("BatchType")), SafeS(ReadRep("BatchNote")), SafeDbDateStr(ReadRep("Date")), SafeS(ReadRep("MoveName")), SafeDbDateStr(ReadRep("MoveDate")), SafeS(ReadRep("AccSign")), SafeS(ReadRep("TreeCode")), ReadRep("AccID"), SafeS(ReadRep("AccName")), SafeN(ReadRep("Debit")), SafeN(ReadRep("Credit")), SafeN(ReadRep("EqDebit")), SafeN(ReadRep("EqCredit")), SafeS(ReadRep("DocNo")), SafeS(ReadRep("DocNo1")), SafeN(ReadRep("CurID")), SafeN(ReadRep("CurRate")), SafeS(ReadRep("CurSign")), SafeN(ReadRep("CCGroupID1")), SafeS(ReadRep("CCGroupName1")), SafeN(ReadRep("Cc1")), SafeS(ReadRep("CC1Name")), SafeN(ReadRep("CCGroupID2")), SafeS(ReadRep("CCGroupName2")), SafeN(ReadRep("Cc2")), SafeS(ReadRep("CC2Name")), SafeN(ReadRep("DefCC")), SafeN(ReadRep("DividType")), SafeS(ReadRep("OtherSideAccName")), SafeS(ReadRep("Describtion")), SafeS(ReadRep("MasterNote")), SafeS(ReadRep("MainAccName")), SafeS(ReadRep("SubAccName")), SafeS(ReadRep("OMainAccName")),
                SafeS(ReadRep("OSubAccName")), SafeN(ReadRep("BookID")), SafeS(ReadRep("BookName")), SafeS(ReadRep("InvSer")), SafeN(ReadRep("InvRef")), SafeN(ReadRep("PurInvRef")), SafeN(ReadRep("InvType")), SafeN(ReadRep("InvID")), SafeN(ReadRep("HolderType")), SafeN(ReadRep("HolderID")), SafeS(ReadRep("SerialFormat")), SafeN(ReadRep("UserID")), SafeS(ReadRep("UserName")), SafeDbDateStr(ReadRep("LastDatetime")), SafeN(ReadRep("Shift")), SafeN(ReadRep("State"))}

                ListRows.Add(CnlP)
            Loop

            ReadRep.Close()
            cmdRep.Dispose()
            SrcConn.Close()
        Catch ex As Exception
            ' Errors are reported through SayErr and not rethrown, so execution continues to the
            ' grid with whatever rows were read, at least the header.
            SayErr(ex.Message)
        Finally
            SrcConn.Close()
        End Try
        Dim MyRepBrowser As New ReportGrid
        ' The grid gets the "AccMove" category, its field list from Get_Q_fieldsList and the
        ' header-first row list built above.
        MyRepBrowser.MyRepCat = "AccMove"
        MyRepBrowser.MyRepFields = Get_Q_fieldsList("AccMove")
        MyRepBrowser.MyRepData = ListRows
        ' Each action is "kind;column;caption", and its second part matches a header name in CnlP:
        ' BatchID, InvID, PurInvRef or HolderID. Renaming one of those header entries means
        ' changing the matching action here too.
        MyRepBrowser.MyRepActions = {"Batch;BatchID;صفحة القيود", "Inv;InvID;الفاتورة", "InvPur;PurInvRef;فاتورة المشتريات", "Ch;HolderID;حافظة الاوراق"}
        ' Passes this form and the name of its ShowExtraDetails method as the target for the row
        ' actions.
        MyRepBrowser.MyRepActionsInfo = {Me, "ShowExtraDetails"}
        MyRepBrowser.Text = Me.Text
        ' The grid gets this form's QrFieldsAllowed setting along with the data.
        MyRepBrowser.MyRepAllowedFields = Me.QrFieldsAllowed
        MyRepBrowser.Show()

    End Sub

End Class

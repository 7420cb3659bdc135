' Builds the fixed-asset report and runs the invoice-type picker on the report filter form.
' Rep_FixedAssets turns the main filter grid's values into SQL conditions and runs one query. It
' sends the rows either to a Crystal report or to a ReportGrid, which is given this form and the
' name ShowExtraDetails for its row actions. FillStoreInvTypes loads the fgMoveTypes check grid,
' and the right-click handler checks or clears every row at once. GetInvTypesFilter reads the
' check grid back into an IN clause and a caption, so the grid has to be filled before it is read.
Imports C1.Win.C1FlexGrid
Imports System.Data.SqlClient

Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

#Region "Reports"

    ''' <summary>
    ''' Builds the query from the filter grid and shows it: ShowType "Rep" picks the Crystal report
    ''' and any other value picks the grid. Val turns an empty or non-numeric choice into 0. Each id
    ''' filter is added only when it is above zero, so 0 means no restriction on that field.
    ''' </summary>
    Private Sub Rep_FixedAssets(ByVal ShowType As String)
        Dim f_DateF As String, f_DateT As String
            Dim WhereStr As String = ""
            Dim f_AssetName As Long
        Dim f_AssetType As Long
        Dim f_AssetPlace As Long
        Dim f_AssetState As Long
        f_AssetName = Val(igMainFilter.GetRowValue("asset name"))
        f_AssetType = Val(igMainFilter.GetRowValue("asset type"))
        f_AssetPlace = Val(igMainFilter.GetRowValue("asset place"))
        f_AssetState = Val(igMainFilter.GetRowValue("asset state"))
        f_DateF = igMainFilter.GetRowValue("date f")
        f_DateT = igMainFilter.GetRowValue("date t")
        Dim FilterText As String
        Dim AccDepDateWhr1 As String = " And (1=0) "
        ' An empty second condition lets the in-range sum and LastDeprDate cover every
        ' depreciation row when no dates are given.
        Dim AccDepDateWhr2 As String = ""
        ' Only a start date bounds the first sum, giving depreciation before the range; the second
        ' sum takes both bounds. With no start date nothing lies before the range, so the first sum is empty.
        If f_DateF <> "" Or f_DateT <> "" Then
            If f_DateF <> "" Then AccDepDateWhr1 = " And AccMoveBatch.Date<" & GeneralLib.DBDateFormat(f_DateF, False) & " "
            If f_DateF <> "" Then AccDepDateWhr2 = AccDepDateWhr2 & " And AccMoveBatch.Date>=" & GeneralLib.DBDateFormat(f_DateF, False) & " "
            If f_DateT <> "" Then AccDepDateWhr2 = AccDepDateWhr2 & " And AccMoveBatch.Date<=" & GeneralLib.DBDateFormat(f_DateT, False) & " "
        End If
        ' Each condition starts with And, so any combination can follow the fixed Where (1=1) at
        ' the end of the query.
        If f_AssetName > 0 Then
            WhereStr = WhereStr + " And (FixedAssets.ID=" & f_AssetName & ") "
        End If
        If f_AssetType > 0 Then
            WhereStr = WhereStr + " And (FixedAssets.AssetType=" & f_AssetType & ") "
        End If
        If f_AssetPlace > 0 Then
            WhereStr = WhereStr + " And (FixedAssets.AssetPlace=" & f_AssetPlace & ") "
        End If
        If f_AssetState > 0 Then
            WhereStr = WhereStr + " And (FixedAssets.AssetState=" & f_AssetState & ") "
        End If
        ' AssetLife comes back as a yearly percentage, not years: a life of 8 gives Round(100/8,2)
        ' = 12.5, and a life of 0 yields 0 instead of dividing by zero. AssetState codes 1 to 4
        ' become text labels, and any other code gives NULL. Both depreciation sums are left
        ' joins, so an asset with no depreciation rows still appears, with sums of 0 through
        ' IsNull.
        Dim SqlStr As String = " Select " _
                                & "FaSign, " _
                                & "IsNull(Acc1.Sign,'') FaAccSign, " _
                                & "IsNull(Acc1.Name,'') FaAccName, " _
                                & "IsNull(Acc2.Sign,'') As DepAccSign, " _
                                & "IsNull(Acc2.Name,'') As DepAccName, " _
                                & "IsNull(Acc3.Sign,'') As ADepAccSign, " _
                                & "IsNull(Acc3.Name,'') As ADepAccName, " _
                                & "FixedAssets.Describtion, " _
                                & "        PurDate, FirstUseDate, " _
                                & "(Case When AssetLife=0 Then 0 " _
                                & "Else Round(100/AssetLife,2) End) As AssetLife, " _
                                & "OriginalValue, " _
                                & "IsNull(AccDepVal1,0) As AccDepVal1, " _
                                & "IsNull(AccDepVal2,0) As AccDepVal2, " _
                                & "OpenAccDepr, " _
                                & "IsNull(LastDeprDate,'') As LastDeprDate, Instrument, " _
                                & "        IsNull(AssetsPlace.Name,'') As PlaceName, " _
                                & "isNull(FaClass.Name,'') As ClassName, " _
                                & "IsNull(AssetsTypes.Name,'') As TypeName, " _
                                & "(Case When AssetState=1 Then 'تحت الاستخدام' When AssetState=2 Then 'تم الاهلاك' when AssetState=3 Then 'غير متابع' When AssetState=4 Then 'تم البيع' End) As AssetState " _
                                & "     From FixedAssets  " _
                                & "         Left Join Accounts As Acc1 On Acc1.ID=FixedAssets.AssetAccID " _
                                & "          Left Join Accounts As Acc2 On Acc2.ID=FixedAssets.DeprAccID " _
                                & "          Left Join Accounts As Acc3 On Acc3.ID=FixedAssets.SumDeprAccID " _
                                & String.Format("          Left Join (Select AssetID, Sum(DepVal) As AccDepVal1 From AssetsDep Left Join AccMoveBatch On AccMoveBatch.ID=AssetsDep.BatchID Where (1=1) {0} Group By AssetID) As DInfo1 on DInfo1.AssetID=FixedAssets.ID ", AccDepDateWhr1) _
                                & String.Format("          Left Join (Select AssetID, Sum(DepVal) As AccDepVal2, IsNull(Max(Date),'') As LastDeprDate From AssetsDep Left Join AccMoveBatch On AccMoveBatch.ID=AssetsDep.BatchID Where (1=1) {0} Group By AssetID) As DInfo2 ON DInfo2.AssetID=FixedAssets.ID ", AccDepDateWhr2) _
                                & "          Left Join FaClass ON FixedAssets.FaClassID=FaClass.ID " _
                                & "          Left Join (Select ID, Name From FixedGroupsItems Where GroupID=21) As AssetsTypes on FixedAssets.AssetType=AssetsTypes.ID " _
                                & "          Left Join (Select ID, Name From FixedGroupsItems Where GroupID=22) As AssetsPlace on FixedAssets.AssetPlace=AssetsPlace.ID " _
                                & String.Format("          Where (1=1) {0}  ", WhereStr)
        Dim cn As New SqlConnection
        Dim cmd As New SqlCommand
        cn.ConnectionString = SysMain.SysDbConnection
        Try
        cn.Open()
        cmd.Connection = cn
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet
        ' Fill loads every matching asset into the first table of ds, which both display branches
        ' read.
        da = New SqlDataAdapter(SqlStr, cn)
        da.Fill(ds)
        If ShowType = "Rep" Then
            Dim Srrp = New CrystalDecisions.CrystalReports.Engine.ReportDocument
            Srrp.Load(ReportName)
            Srrp.SetDataSource(ds.Tables(0))
            FilterText = igMainFilter.GetFilterText
            ' A separator character is appended only when the filter text is not blank, before the
            ' text goes into the report's RepFilterText formula.
            FilterText = FilterText & IIf(FilterText.Trim = "", "", "‚")
            SetReportFormula(Srrp, "RepFilterText", FilterText, True)
            ReportShow.MyRepDoc = Srrp
            ReportShow.Text = Me.Text
            ReportShow.Show()
        Else
            Dim MyGridDt1 As New ArrayList
            Try
                ' The header row is the first entry of the grid data, so every data row added
                ' below must list its values in this same column order.
                Dim PrHd() As String = {"FaSign", "Describtion", "FaAccSign", "FaAccName", "DepAccSign", "DepAccName", "ADepAccSign", "ADepAccName", "PurDate", "FirstUseDate", "AssetLife", "OriginalValue", "AccDepVal1", "AccDepVal2", "OpenAccDepr", "LastDeprDate", "Instrument", "TypeName", "PlaceName", "ClassName", "AssetState"}
                MyGridDt1.Add(PrHd)
                For Each Rx As DataRow In ds.Tables(0).Rows
                    ' Dates go through SafeDbDateStr and amounts through SafeN, position by
                    ' position against the header array above.
                    Dim Str() As String = {Rx("FaSign"), Rx("Describtion"), SafeS(Rx("FaAccSign")), SafeS(Rx("FaAccName")), SafeS(Rx("DepAccSign")), SafeS(Rx("DepAccName")), SafeS(Rx("ADepAccSign")), SafeS(Rx("ADepAccName")), SafeDbDateStr(Rx("PurDate")), SafeDbDateStr(Rx("FirstUseDate")), SafeN(Rx("AssetLife")), SafeN(Rx("OriginalValue")), SafeN(Rx("AccDepVal1")), SafeN(Rx("AccDepVal2")), SafeN(Rx("OpenAccDepr")), SafeDbDateStr(Rx("LastDeprDate")), SafeN(Rx("Instrument")), SafeS(Rx("TypeName")), SafeS(Rx("PlaceName")), SafeS(Rx("ClassName")), SafeS(Rx("AssetState"))}
                    MyGridDt1.Add(Str)
                Next
                cmd.Dispose()
                cn.Close()
            Catch ex As Exception
                SayErr(ex.Message)
            End Try
            Dim R As New ReportGrid
            R.MyRepCat = "FixedAssets"
            R.MyRepFields = Get_Q_fieldsList("FixedAssets")
            R.MyRepData = MyGridDt1
            R.MyRepActions = New String() {}
            ' The grid receives this form and the method name ShowExtraDetails as the target for
            ' its actions.
            R.MyRepActionsInfo = {Me, "ShowExtraDetails"}
            R.Text = Me.Text
            R.MyRepAllowedFields = QrFieldsAllowed
            R.Show()
        End If
        ds.Dispose()
        da.Dispose()
        Finally
        ' The Finally closes the connection on every path, including when Fill or the report load
        ' throws.
        cn.Close()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Joins the current minute, second and user id. For example, minute 5 and second 9 for user 12
    ''' give "5_9_12", with no zero padding.
    ''' </summary>
    Function NewObjName() As String
        Dim SS As String = Now.Minute & "_" & Now.Second & "_" & MySysUser.UserID
        Return (SS)
    End Function

    ''' <summary>
    ''' Dispatches a grid action by its key. "Batch" opens a voucher only when Val gives an id above
    ''' 0. "Inv" and "InvPur" share the invoice form, and "Ch" opens the holder form. "AccMoves",
    ''' "Gard" and any unknown key do nothing.
    ''' </summary>
    Sub ShowExtraDetails(ByVal Act_Key As String, ByVal Act_Val As String)
        Select Case Act_Key
            Case "Batch"
                Dim bID As Integer = Val(Act_Val)
                If bID > 0 Then OpenVoucher(bID)
            Case "Inv", "InvPur"
                St_Inv.MyID = Act_Val
                St_Inv.Show()
            Case "Ch"
                Ch_Holder.MyID = Act_Val
                Ch_Holder.Show()
            Case "AccMoves"
            Case "Gard"
        End Select
    End Sub

    Private Sub FillStoreInvTypes()
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        ' Clearing to zero rows first keeps a reload from duplicating entries.
        fgMoveTypes.Rows.Count = 0
        Try
            cn.ConnectionString = SysDbConnection
            cn.Open()
            cmd.Connection = cn
            cmd.CommandText = "SELECT FixedGroupsItems.InvType AS ID, " _
                & "FixedGroupsItems.Name AS Name " _
                & "From FixedGroupsItems" _
                & " WHERE (FixedGroupsItems.GroupID=101) "
            Dim Rd As SqlClient.SqlDataReader = cmd.ExecuteReader()
            Do While Rd.Read
                ' Each row holds the check value -1, the InvType taken from group 101 items, and
                ' the name. GetInvTypesFilter reads these same three columns by position.
                fgMoveTypes.AddItem(-1 & vbTab & SafeN(Rd("ID")) & vbTab & SafeS(Rd("Name")))
            Loop
            Rd.Close()
            cmd.Dispose()
            cn.Close()
        Catch ex As Exception
            SayErr(ex.Message)
        Finally
            cn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns "ALL" when every row is checked, which includes an empty grid because the loop never
    ''' clears the flag. Otherwise it returns the checked InvType ids as an IN clause.
    ''' InvTypesFilterText is appended to rather than replaced, so callers pass it in empty.
    ''' </summary>
    Private Function GetInvTypesFilter(ByRef InvTypesFilterText As String) As String
        GetInvTypesFilter = ""
        Dim f_AllMoveTypes As Boolean = True
        For I As Integer = 0 To fgMoveTypes.Rows.Count - 1
            If fgMoveTypes.GetCellCheck(I, 0) = CheckEnum.Checked Then
                ' Val then CStr keeps only the number: checked ids 1 and 3 build "1,3," before
                ' FixStringEnds is given the trailing comma, and the result becomes " IN(1,3) ".
                GetInvTypesFilter = GetInvTypesFilter & CStr(Val(fgMoveTypes(I, 1))) & ","
                InvTypesFilterText = InvTypesFilterText & fgMoveTypes(I, 2) & " - "
            Else
                f_AllMoveTypes = False
            End If
        Next
        If f_AllMoveTypes Then
            GetInvTypesFilter = "ALL"
            InvTypesFilterText = ""
        Else
            GetInvTypesFilter = GetInvTypesFilter.Trim
            FixStringEnds(GetInvTypesFilter, ",")
            ' With nothing checked the list stays empty and an empty string is returned, while the
            ' caption still gets its label prefix.
            If GetInvTypesFilter <> "" Then GetInvTypesFilter = " IN(" & GetInvTypesFilter & ") "
            FixStringEnds(InvTypesFilterText, "-")
            InvTypesFilterText = Trans("انواع الفواتير", Nothing) & " : " & InvTypesFilterText
        End If
    End Function

    ''' <summary>
    ''' A right-click on the check column toggles all rows at once. If the current row is checked,
    ''' every row is set to 0; otherwise every row is set to 1.
    ''' </summary>
    Private Sub fgMoveTypes_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles fgMoveTypes.MouseDown
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        If fgMoveTypes.Col <> 0 Then Exit Sub
        If fgMoveTypes.GetCellCheck(fgMoveTypes.Row, 0) = CheckEnum.Checked Then
            fgMoveTypes.SetData(fgMoveTypes.GetCellRange(0, 0, fgMoveTypes.Rows.Count - 1, 0), 0)
        Else
            fgMoveTypes.SetData(fgMoveTypes.GetCellRange(0, 0, fgMoveTypes.Rows.Count - 1, 0), 1)
        End If
    End Sub

End Class

''' <summary>
''' Holds an invoice id together with a count, both set at once by the constructor.
''' </summary>
Friend Class InvInfo
    Public InvID As Integer
    Public InvCnt As Integer
    Public Sub New(ByVal id As Integer, ByVal cnt As Integer)
        InvID = id
        InvCnt = cnt
    End Sub
End Class

' Converts database values that may be DBNull into strings, and sends the grid, print and
' clear-filter buttons to the matching report routines. Both report buttons choose a routine by
' the lower-cased MyJob value. The grid button passes "Grid" and the print button passes "Rep", so
' each routine serves both outputs. Before printing, ReportName is set from the report combo.
Imports DataAcessLib.DataAcess
Imports C1.Win.C1List
Imports System.Windows.Forms
Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' DBNull becomes "0"; any other value is returned through its own ToString.
    ''' </summary>
    Public Function SafeDbNumStr(ByVal X) As String
        If IsDBNull(X) Then
            SafeDbNumStr = "0"
        Else
            SafeDbNumStr = X.ToString
        End If
    End Function
    ''' <summary>
    ''' DBNull becomes an empty string; any other value, such as a date, uses its own ToString, so
    ''' the text follows that type's default format.
    ''' </summary>
    Public Function SafeDbDateStr(ByVal X) As String
        If IsDBNull(X) Then
            SafeDbDateStr = ""
        Else
            SafeDbDateStr = X.ToString
        End If
    End Function
    ''' <summary>
    ''' Non-null values go through CBool first, so a numeric 1 gives "True" and 0 gives "False"; a
    ''' value CBool cannot convert throws InvalidCastException.
    ''' </summary>
    Public Function SafeDbBoolStr(ByVal X) As String
        If IsDBNull(X) Then
            SafeDbBoolStr = "False"
        Else
            SafeDbBoolStr = CBool(X).ToString
        End If
    End Function

#Region "Main Functions"
    Private Sub cmdGridRep_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdGridRep.Click
        ' Lower-casing makes the match case-insensitive, so "AccMove" and "accmove" run the same
        ' routine; a job with no matching case does nothing.
        Select Case MyJob.ToLower
            Case "accmove"
                Call RepAccMove("Grid")
            Case "acctotals"
                Call RepAccTotals("Grid")
            Case "itemmove"
                Call RepItemMove("Grid")
            Case "inv_acc"
                Call RepInvAcc("Grid")
            Case "gard"
                Call RepGard("Grid")

                '//////////////////// BASE SECTION ////////////////
            Case "b_items"
                Call RepB_Items("Grid")
            Case "b_customers"
                Call RepB_Customers("Grid")
            Case "b_vendors"
                Call RepB_Vendors("Grid")
            Case "b_accounts"
                Call RepB_Accounts("Grid")
                '////////////////////// FIXEDASSETS ////////////////
            Case "fixedassets"
                Call Rep_FixedAssets("Grid")
        End Select
    End Sub

    Private Sub cmdClearFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClearFilter.Click
        ' Clears the filter by clicking mClearAll in code, so the same handler runs as for a user
        ' click.
        igMainFilter.mClearAll.PerformClick()
    End Sub
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        ' Each branch takes ReportName from column index 1 of comReportForm, then runs the routine
        ' in "Rep" mode; an unmatched job leaves ReportName unchanged.
        Select Case MyJob.ToLower
            Case "accmove"
                ReportName = comReportForm.Columns(1).Value
                Call RepAccMove("Rep")
            Case "acctotals"
                ReportName = comReportForm.Columns(1).Value
                Call RepAccTotals("Rep")
            Case "itemmove"
                ReportName = comReportForm.Columns(1).Value
                Call RepItemMove("Rep")
            Case "inv_acc"
                ReportName = comReportForm.Columns(1).Value
                Call RepInvAcc("Rep")
            Case "gard"
                ReportName = comReportForm.Columns(1).Value
                Call RepGard("Rep")

                '//////////////////// BASE SECTION ////////////////
            Case "b_items"
                ReportName = comReportForm.Columns(1).Value
                Call RepB_Items("Rep")
            Case "b_customers"
                ReportName = comReportForm.Columns(1).Value
                Call RepB_Customers("Rep")
            Case "b_vendors"
                ReportName = comReportForm.Columns(1).Value
                Call RepB_Vendors("Rep")
            Case "b_accounts"
                ReportName = comReportForm.Columns(1).Value
                Call RepB_Accounts("Rep")
                '/////////////////// FIXEDS ASSETS ///////////////////
            Case "fixedassets"
                ReportName = comReportForm.Columns(1).Value
                Call Rep_FixedAssets("Rep")
        End Select

    End Sub
#End Region
End Class

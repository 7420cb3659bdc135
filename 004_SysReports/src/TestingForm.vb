' Test form whose buttons open a new ReportFilter window set to a named job, or show the
' MainReportsList form.
Imports SolneRia
Imports CrystalDecisions.CrystalReports.Engine
Public Class TestingForm
    Private Sub cmdAccMove_Click(sender As Object, e As EventArgs) Handles cmdAccMove.Click
        Dim MyFrm As New ReportFilter
        ' The job name is set before Show so that it is already in place when the new window
        ' loads.
        MyFrm.MyJob = "AccMove"

        MyFrm.Show()
    End Sub
    Private Sub cmdAccTotals_Click(sender As Object, e As EventArgs) Handles cmdAccTotals.Click
        Dim xAppPath As String
        xAppPath = MySysPaths.AppPath
        ' Reads the DefaultData key from the Database section of DataInfo.ini in the application
        ' folder, with an empty default.
        GetIniValue("Database", "DefaultData", xAppPath & "\DataInfo.ini", "")
        Dim MyFrm As New ReportFilter
        MyFrm.MyJob = "AccTotals"

        MyFrm.Show()
    End Sub
    Private Sub TestTree_Click(sender As Object, e As EventArgs) Handles TestTree.Click
        MainReportsList.Show()
    End Sub

    Private Sub igMainFilter_Load(sender As Object, e As EventArgs)

    End Sub

    Private Sub TestingForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class

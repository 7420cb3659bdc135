' Shows only the main tab pages passed to ShowMainTabs and selects the first of them; the exit
' button closes the form.
Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

    Public Sub ShowMainTabs(ParamArray mTabs())
        Dim intI As Integer
        ' Hides every page first, so only the requested tabs stay visible.
        For intI = 0 To Me.tabMain.TabPages.Count - 1
            Me.tabMain.TabPages(intI).TabVisible = False
        Next
        For intI = 0 To UBound(mTabs)
            Me.tabMain.TabPages(mTabs(intI)).TabVisible = True
        Next
        ' At least one tab must be passed; with none, mTabs(0) is out of range.
        Me.tabMain.SelectedTab = Me.tabMain.TabPages(mTabs(0))
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Close()
    End Sub
End Class

''' <summary>
''' Loading form that clears the shared ExitProcess flag when it loads and sets it when the exit
''' button is clicked.
''' </summary>
Public Class Sys_Loading
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        ExitProcess = True
    End Sub
    Private Sub Sys_Loading_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Cleared on every load so that a value left from an earlier use does not carry over.
        ExitProcess = False
    End Sub

    Private Sub pbLoading_Click(sender As Object, e As EventArgs) Handles pbLoading.Click

    End Sub
End Class

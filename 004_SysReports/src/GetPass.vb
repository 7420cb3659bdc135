''' <summary>
''' Collects a password into the shared MyPass field, which callers read after the form closes.
''' </summary>
Public Class GetPass

    Public Shared MyPass As String = ""
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        MyPass = txtPass.Text
        Me.Close()
    End Sub

    Private Sub GetPass_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Escape stores a non-empty marker, so a cancel differs from an empty Ok entry.
            MyPass = "‚"
            Me.Close()
        End If
    End Sub

    Private Sub GetPass_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        txtPass.Text = ""
        ' MyPass is shared across form instances, so each load clears the value left from the
        ' previous showing.
        MyPass = ""
    End Sub
End Class

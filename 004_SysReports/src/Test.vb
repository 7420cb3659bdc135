''' <summary>
''' Form with an empty load handler, so it has no behavior of its own.
''' </summary>
Public Class Test

    Private Sub Test_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class

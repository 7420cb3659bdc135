''' <summary>
''' On load, sets the report icon and shows MyID in the label.
''' </summary>
Public Class Ch_Holder
    Public MyID As Long
    Private Sub Ch_Holder_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.Reports
        lID.Text = MyID
    End Sub
End Class

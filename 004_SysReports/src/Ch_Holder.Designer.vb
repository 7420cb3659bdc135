<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Ch_Holder
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lID = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lID
        '
        Me.lID.Font = New System.Drawing.Font("Tahoma", 30.0!)
        Me.lID.ForeColor = System.Drawing.Color.Maroon
        Me.lID.Location = New System.Drawing.Point(114, 9)
        Me.lID.Name = "lID"
        Me.lID.Size = New System.Drawing.Size(176, 58)
        Me.lID.TabIndex = 3
        Me.lID.Text = "0"
        Me.lID.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 30.0!)
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 58)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Ch"
        '
        'Ch_Holder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(964, 439)
        Me.Controls.Add(Me.lID)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Ch_Holder"
        Me.Text = "Ch_Holder"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lID As Label
    Friend WithEvents Label1 As Label
End Class

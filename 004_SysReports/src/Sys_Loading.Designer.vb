<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Sys_Loading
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
        Me.lPercent = New System.Windows.Forms.Label()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        Me.pbLoading = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lPercent
        '
        Me.lPercent.BackColor = System.Drawing.Color.Transparent
        Me.lPercent.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lPercent.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lPercent.Location = New System.Drawing.Point(632, 3)
        Me.lPercent.Name = "lPercent"
        Me.lPercent.Size = New System.Drawing.Size(63, 32)
        Me.lPercent.TabIndex = 4
        Me.lPercent.Text = "-"
        Me.lPercent.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdExit
        '
        Me.cmdExit.Image = My.Resources.Resources.Exit_24
        Me.cmdExit.Location = New System.Drawing.Point(2, 2)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(48, 34)
        Me.cmdExit.TabIndex = 6
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'pbLoading
        '
        Me.pbLoading.Location = New System.Drawing.Point(50, 3)
        Me.pbLoading.Name = "pbLoading"
        Me.pbLoading.Size = New System.Drawing.Size(576, 32)
        Me.pbLoading.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Label1.Location = New System.Drawing.Point(634, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 19)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "%"
        '
        'Sys_Loading
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(700, 38)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lPercent)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.pbLoading)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Sys_Loading"
        Me.Text = "Loading Data"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Maroon
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lPercent As Label
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents pbLoading As ProgressBar
    Friend WithEvents Label1 As Label
End Class

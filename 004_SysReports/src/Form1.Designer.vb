Imports C1.Win.C1SplitContainer

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.C1SplitContainer1 = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.panRight = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.panLeft = New C1.Win.C1SplitContainer.C1SplitterPanel()
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'C1SplitContainer1
        '
        Me.C1SplitContainer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.C1SplitContainer1.BorderWidth = 1
        Me.C1SplitContainer1.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.C1SplitContainer1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.C1SplitContainer1.Location = New System.Drawing.Point(263, 188)
        Me.C1SplitContainer1.Name = "C1SplitContainer1"
        Me.C1SplitContainer1.Panels.Add(Me.panRight)
        Me.C1SplitContainer1.Panels.Add(Me.panLeft)
        Me.C1SplitContainer1.Size = New System.Drawing.Size(495, 363)
        Me.C1SplitContainer1.TabIndex = 0
        '
        'panRight
        '
        Me.panRight.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.panRight.Location = New System.Drawing.Point(370, 1)
        Me.panRight.Name = "panRight"
        Me.panRight.Size = New System.Drawing.Size(124, 361)
        Me.panRight.SizeRatio = 25.358R
        Me.panRight.TabIndex = 0
        Me.panRight.Width = 124
        '
        'panLeft
        '
        Me.panLeft.Height = 100
        Me.panLeft.Location = New System.Drawing.Point(1, 1)
        Me.panLeft.Name = "panLeft"
        Me.panLeft.Size = New System.Drawing.Size(365, 361)
        Me.panLeft.TabIndex = 1
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1353, 730)
        Me.Controls.Add(Me.C1SplitContainer1)
        Me.Name = "Form1"
        Me.Text = "Form1"
        CType(Me.C1SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents panRight As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents panLeft As C1.Win.C1SplitContainer.C1SplitterPanel
End Class

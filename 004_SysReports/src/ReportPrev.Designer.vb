<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportPrev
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportPrev))
        Me.fgUsers = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.panControls = New System.Windows.Forms.Panel()
        Me.cmdOk = New C1.Win.C1Input.C1Button()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        CType(Me.fgUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'fgUsers
        '
        Me.fgUsers.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Columns
        Me.fgUsers.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgUsers.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes
        Me.fgUsers.ColumnInfo = resources.GetString("fgUsers.ColumnInfo")
        Me.fgUsers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgUsers.ExtendLastCol = True
        Me.fgUsers.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.fgUsers.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.fgUsers.Location = New System.Drawing.Point(0, 0)
        Me.fgUsers.Name = "fgUsers"
        Me.fgUsers.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgUsers.Rows.Count = 5
        Me.fgUsers.Rows.DefaultSize = 23
        Me.fgUsers.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgUsers.Size = New System.Drawing.Size(410, 317)
        Me.fgUsers.StyleInfo = resources.GetString("fgUsers.StyleInfo")
        Me.fgUsers.TabIndex = 26
        Me.fgUsers.Tag = "n"
        Me.fgUsers.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.cmdOk)
        Me.panControls.Controls.Add(Me.cmdExit)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 317)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(410, 35)
        Me.panControls.TabIndex = 27
        Me.panControls.Tag = "p"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Image = My.Resources.Ok2_24
        Me.cmdOk.Location = New System.Drawing.Point(175, 2)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(233, 32)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Image = My.Resources.Exit_24
        Me.cmdExit.Location = New System.Drawing.Point(2, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(40, 32)
        Me.cmdExit.TabIndex = 3
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'ReportPrev
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(410, 352)
        Me.Controls.Add(Me.fgUsers)
        Me.Controls.Add(Me.panControls)
        Me.Name = "ReportPrev"
        Me.Text = "ReportPrev"
        CType(Me.fgUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents fgUsers As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents panControls As Panel
    Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
End Class

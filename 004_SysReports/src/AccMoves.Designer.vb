<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AccMoves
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccMoves))
        Me.panControls = New System.Windows.Forms.Panel()
        Me.cmdExport = New C1.Win.C1Input.C1Button()
        Me.cmdOpen = New C1.Win.C1Input.C1Button()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        Me.fgMain = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.panControls.SuspendLayout()
        CType(Me.fgMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.cmdExport)
        Me.panControls.Controls.Add(Me.cmdOpen)
        Me.panControls.Controls.Add(Me.cmdExit)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 484)
        Me.panControls.Margin = New System.Windows.Forms.Padding(4)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(1089, 39)
        Me.panControls.TabIndex = 20
        Me.panControls.Tag = "p"
        '
        'cmdExport
        '
        Me.cmdExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExport.Image = My.Resources.Resources.Excel_24
        Me.cmdExport.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExport.Location = New System.Drawing.Point(856, 3)
        Me.cmdExport.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(71, 34)
        Me.cmdExport.TabIndex = 4
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdOpen
        '
        Me.cmdOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOpen.Image = My.Resources.Resources.OpenDoc_24
        Me.cmdOpen.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOpen.Location = New System.Drawing.Point(928, 3)
        Me.cmdOpen.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOpen.Name = "cmdOpen"
        Me.cmdOpen.Size = New System.Drawing.Size(158, 34)
        Me.cmdOpen.TabIndex = 3
        Me.cmdOpen.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Image = My.Resources.Resources.Exit_24
        Me.cmdExit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExit.Location = New System.Drawing.Point(3, 3)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(53, 34)
        Me.cmdExit.TabIndex = 0
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'fgMain
        '
        Me.fgMain.AllowEditing = False
        Me.fgMain.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Columns
        Me.fgMain.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgMain.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes
        Me.fgMain.ColumnInfo = resources.GetString("fgMain.ColumnInfo")
        Me.fgMain.Cursor = System.Windows.Forms.Cursors.Default
        Me.fgMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgMain.ExtendLastCol = True
        Me.fgMain.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.fgMain.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgMain.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.fgMain.Location = New System.Drawing.Point(0, 0)
        Me.fgMain.Margin = New System.Windows.Forms.Padding(4)
        Me.fgMain.Name = "fgMain"
        Me.fgMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgMain.Rows.Count = 5
        Me.fgMain.Rows.DefaultSize = 25
        Me.fgMain.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgMain.Size = New System.Drawing.Size(1089, 484)
        Me.fgMain.StyleInfo = resources.GetString("fgMain.StyleInfo")
        Me.fgMain.TabIndex = 21
        Me.fgMain.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'AccMoves
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1089, 523)
        Me.Controls.Add(Me.fgMain)
        Me.Controls.Add(Me.panControls)
        Me.Name = "AccMoves"
        Me.Text = "AccMoves"
        Me.panControls.ResumeLayout(False)
        CType(Me.fgMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents panControls As Panel
    Friend WithEvents cmdExport As C1.Win.C1Input.C1Button
    Friend WithEvents cmdOpen As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents fgMain As C1.Win.C1FlexGrid.C1FlexGrid
End Class

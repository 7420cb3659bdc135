<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class St_Inv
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(St_Inv))
        Me.panControls = New System.Windows.Forms.Panel()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        Me.spltMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.fgInfo = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1SplitterPanel2 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.fgMain = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.igFilter = New SysReports.InputGrid()
        Me.panControls.SuspendLayout()
        CType(Me.spltMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltMain.SuspendLayout()
        Me.C1SplitterPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.fgInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitterPanel2.SuspendLayout()
        CType(Me.fgMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.cmdExit)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 761)
        Me.panControls.Margin = New System.Windows.Forms.Padding(4)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(1383, 39)
        Me.panControls.TabIndex = 92
        Me.panControls.Tag = "p"
        '
        'cmdExit
        '
        Me.cmdExit.Image = Global.SysReports.My.Resources.Resources.Exit_24
        Me.cmdExit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExit.Location = New System.Drawing.Point(3, 3)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(53, 34)
        Me.cmdExit.TabIndex = 0
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'spltMain
        '
        Me.spltMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.spltMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.spltMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.spltMain.HeaderHeight = 0
        Me.spltMain.Location = New System.Drawing.Point(0, 0)
        Me.spltMain.Name = "spltMain"
        Me.spltMain.Panels.Add(Me.C1SplitterPanel1)
        Me.spltMain.Panels.Add(Me.C1SplitterPanel2)
        Me.spltMain.Size = New System.Drawing.Size(1383, 761)
        Me.spltMain.TabIndex = 93
        '
        'C1SplitterPanel1
        '
        Me.C1SplitterPanel1.Controls.Add(Me.Panel1)
        Me.C1SplitterPanel1.Height = 347
        Me.C1SplitterPanel1.Location = New System.Drawing.Point(0, 0)
        Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
        Me.C1SplitterPanel1.Size = New System.Drawing.Size(1383, 347)
        Me.C1SplitterPanel1.SizeRatio = 45.82R
        Me.C1SplitterPanel1.TabIndex = 0
        Me.C1SplitterPanel1.Text = "Panel 1"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.fgInfo)
        Me.Panel1.Controls.Add(Me.igFilter)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1383, 347)
        Me.Panel1.TabIndex = 88
        '
        'fgInfo
        '
        Me.fgInfo.AllowEditing = False
        Me.fgInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fgInfo.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgInfo.ColumnInfo = "2,1,0,0,0,120,Columns:0{Width:118;}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:86;Style:""TextAlign:CenterCenter;"";StyleFixed:""TextA" & _
            "lign:CenterCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fgInfo.ExtendLastCol = True
        Me.fgInfo.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgInfo.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fgInfo.Location = New System.Drawing.Point(3, 3)
        Me.fgInfo.Name = "fgInfo"
        Me.fgInfo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgInfo.Rows.Count = 8
        Me.fgInfo.Rows.DefaultSize = 24
        Me.fgInfo.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgInfo.Size = New System.Drawing.Size(282, 340)
        Me.fgInfo.StyleInfo = resources.GetString("fgInfo.StyleInfo")
        Me.fgInfo.TabIndex = 94
        '
        'C1SplitterPanel2
        '
        Me.C1SplitterPanel2.Controls.Add(Me.fgMain)
        Me.C1SplitterPanel2.Height = 100
        Me.C1SplitterPanel2.Location = New System.Drawing.Point(0, 351)
        Me.C1SplitterPanel2.Name = "C1SplitterPanel2"
        Me.C1SplitterPanel2.Size = New System.Drawing.Size(1383, 410)
        Me.C1SplitterPanel2.TabIndex = 1
        Me.C1SplitterPanel2.Text = "Panel 2"
        '
        'fgMain
        '
        Me.fgMain.AllowEditing = False
        Me.fgMain.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Columns
        Me.fgMain.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgMain.AutoSearchDelay = 3.0R
        Me.fgMain.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes
        Me.fgMain.ColumnInfo = resources.GetString("fgMain.ColumnInfo")
        Me.fgMain.Cursor = System.Windows.Forms.Cursors.Default
        Me.fgMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgMain.ExtendLastCol = True
        Me.fgMain.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgMain.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.fgMain.Location = New System.Drawing.Point(0, 0)
        Me.fgMain.Margin = New System.Windows.Forms.Padding(4)
        Me.fgMain.Name = "fgMain"
        Me.fgMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgMain.Rows.Count = 5
        Me.fgMain.Rows.DefaultSize = 25
        Me.fgMain.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgMain.Size = New System.Drawing.Size(1383, 410)
        Me.fgMain.StyleInfo = resources.GetString("fgMain.StyleInfo")
        Me.fgMain.TabIndex = 88
        Me.fgMain.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'igFilter
        '
        Me.igFilter.AllowEditing = False
        Me.igFilter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.igFilter.GridBackColor1 = System.Drawing.SystemColors.Control
        Me.igFilter.GridBackColor2 = System.Drawing.SystemColors.ControlLight
        Me.igFilter.Location = New System.Drawing.Point(291, 3)
        Me.igFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.igFilter.Name = "igFilter"
        Me.igFilter.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.igFilter.SideColWidth1 = 120
        Me.igFilter.SideColWidth2 = 80
        Me.igFilter.Size = New System.Drawing.Size(1089, 340)
        Me.igFilter.TabIndex = 93
        '
        'St_Inv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1383, 800)
        Me.Controls.Add(Me.spltMain)
        Me.Controls.Add(Me.panControls)
        Me.Name = "St_Inv"
        Me.Text = "Inv"
        Me.panControls.ResumeLayout(False)
        CType(Me.spltMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltMain.ResumeLayout(False)
        Me.C1SplitterPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        CType(Me.fgInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitterPanel2.ResumeLayout(False)
        CType(Me.fgMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents panControls As System.Windows.Forms.Panel
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents spltMain As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents Panel1 As Windows.Forms.Panel
    Friend WithEvents fgInfo As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents igFilter As InputGrid
    Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents fgMain As C1.Win.C1FlexGrid.C1FlexGrid
End Class

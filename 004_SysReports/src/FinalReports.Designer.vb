<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FinalReports
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FinalReports))
        Me.panControls = New System.Windows.Forms.Panel()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        Me.spltT = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.C1SplitterPanel1 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cmdExportLfg = New C1.Win.C1Input.C1Button()
        Me.lLNet = New System.Windows.Forms.Label()
        Me.lLTotal = New System.Windows.Forms.Label()
        Me.cmdLCollapse = New C1.Win.C1Input.C1Button()
        Me.lLHeader = New System.Windows.Forms.Label()
        Me.fgLTree = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1SplitterPanel3 = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.cmdPrintRfg = New C1.Win.C1Input.C1Button()
        Me.cmdExportRfg = New C1.Win.C1Input.C1Button()
        Me.fgRTree = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmdRCollapse = New C1.Win.C1Input.C1Button()
        Me.lRNet = New System.Windows.Forms.Label()
        Me.lRTotal = New System.Windows.Forms.Label()
        Me.lRHeader = New System.Windows.Forms.Label()
        Me.cmdShow = New C1.Win.C1Input.C1Button()
        Me.spltMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.panRight = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.igFilter = New InputGrid()
        Me.panLeft = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.tbData = New C1.Win.C1Command.C1DockingTab()
        Me.C1DockingTabPage2 = New C1.Win.C1Command.C1DockingTabPage()
        Me.cmdExportIfg = New C1.Win.C1Input.C1Button()
        Me.C1Button1 = New C1.Win.C1Input.C1Button()
        Me.fgITree = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1DockingTabPage1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.cmdPrintLfg = New C1.Win.C1Input.C1Button()
        Me.cmdPrintIfg = New C1.Win.C1Input.C1Button()
        Me.panControls.SuspendLayout()
        CType(Me.spltT, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltT.SuspendLayout()
        Me.C1SplitterPanel1.SuspendLayout()
        CType(Me.fgLTree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1SplitterPanel3.SuspendLayout()
        CType(Me.fgRTree, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spltMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.spltMain.SuspendLayout()
        Me.panRight.SuspendLayout()
        Me.panLeft.SuspendLayout()
        CType(Me.tbData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbData.SuspendLayout()
        Me.C1DockingTabPage2.SuspendLayout()
        CType(Me.fgITree, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.C1DockingTabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.cmdExit)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 739)
        Me.panControls.Margin = New System.Windows.Forms.Padding(4)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(1410, 39)
        Me.panControls.TabIndex = 23
        Me.panControls.Tag = "p"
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
        'spltT
        '
        Me.spltT.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.spltT.BorderWidth = 1
        Me.spltT.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.spltT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltT.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.spltT.HeaderHeight = 0
        Me.spltT.Location = New System.Drawing.Point(0, 0)
        Me.spltT.Name = "spltT"
        Me.spltT.Panels.Add(Me.C1SplitterPanel1)
        Me.spltT.Panels.Add(Me.C1SplitterPanel3)
        Me.spltT.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.spltT.Size = New System.Drawing.Size(1032, 708)
        Me.spltT.TabIndex = 24
        '
        'C1SplitterPanel1
        '
        Me.C1SplitterPanel1.Controls.Add(Me.cmdPrintLfg)
        Me.C1SplitterPanel1.Controls.Add(Me.cmdExportLfg)
        Me.C1SplitterPanel1.Controls.Add(Me.lLNet)
        Me.C1SplitterPanel1.Controls.Add(Me.lLTotal)
        Me.C1SplitterPanel1.Controls.Add(Me.cmdLCollapse)
        Me.C1SplitterPanel1.Controls.Add(Me.lLHeader)
        Me.C1SplitterPanel1.Controls.Add(Me.fgLTree)
        Me.C1SplitterPanel1.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.C1SplitterPanel1.Location = New System.Drawing.Point(1, 1)
        Me.C1SplitterPanel1.Name = "C1SplitterPanel1"
        Me.C1SplitterPanel1.Size = New System.Drawing.Size(547, 706)
        Me.C1SplitterPanel1.SizeRatio = 53.353R
        Me.C1SplitterPanel1.TabIndex = 0
        Me.C1SplitterPanel1.Text = "Panel 1"
        Me.C1SplitterPanel1.Width = 547
        '
        'cmdExportLfg
        '
        Me.cmdExportLfg.Image = My.Resources.Resources.Excel_24
        Me.cmdExportLfg.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExportLfg.Location = New System.Drawing.Point(57, 0)
        Me.cmdExportLfg.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExportLfg.Name = "cmdExportLfg"
        Me.cmdExportLfg.Size = New System.Drawing.Size(40, 38)
        Me.cmdExportLfg.TabIndex = 100
        Me.cmdExportLfg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExportLfg.UseVisualStyleBackColor = True
        '
        'lLNet
        '
        Me.lLNet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lLNet.BackColor = System.Drawing.Color.White
        Me.lLNet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lLNet.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lLNet.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lLNet.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lLNet.Location = New System.Drawing.Point(2, 628)
        Me.lLNet.Name = "lLNet"
        Me.lLNet.Size = New System.Drawing.Size(542, 36)
        Me.lLNet.TabIndex = 97
        Me.lLNet.Text = "صافي الخسارة :  "
        Me.lLNet.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lLTotal
        '
        Me.lLTotal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lLTotal.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(254, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.lLTotal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lLTotal.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lLTotal.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lLTotal.Location = New System.Drawing.Point(2, 668)
        Me.lLTotal.Name = "lLTotal"
        Me.lLTotal.Size = New System.Drawing.Size(542, 36)
        Me.lLTotal.TabIndex = 95
        Me.lLTotal.Text = "-"
        Me.lLTotal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdLCollapse
        '
        Me.cmdLCollapse.Image = My.Resources.Resources.TreeCollapse_24
        Me.cmdLCollapse.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdLCollapse.Location = New System.Drawing.Point(1, 0)
        Me.cmdLCollapse.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdLCollapse.Name = "cmdLCollapse"
        Me.cmdLCollapse.Size = New System.Drawing.Size(55, 38)
        Me.cmdLCollapse.TabIndex = 94
        Me.cmdLCollapse.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdLCollapse.UseVisualStyleBackColor = True
        '
        'lLHeader
        '
        Me.lLHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lLHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(254, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.lLHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lLHeader.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lLHeader.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lLHeader.Location = New System.Drawing.Point(145, 1)
        Me.lLHeader.Name = "lLHeader"
        Me.lLHeader.Size = New System.Drawing.Size(399, 36)
        Me.lLHeader.TabIndex = 93
        Me.lLHeader.Text = "ايرادات"
        Me.lLHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fgLTree
        '
        Me.fgLTree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.fgLTree.AllowEditing = False
        Me.fgLTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgLTree.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.fgLTree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgLTree.ColumnInfo = resources.GetString("fgLTree.ColumnInfo")
        Me.fgLTree.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.fgLTree.ExtendLastCol = True
        Me.fgLTree.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgLTree.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgLTree.Location = New System.Drawing.Point(2, 40)
        Me.fgLTree.Name = "fgLTree"
        Me.fgLTree.Rows.DefaultSize = 25
        Me.fgLTree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgLTree.Size = New System.Drawing.Size(542, 585)
        Me.fgLTree.StyleInfo = resources.GetString("fgLTree.StyleInfo")
        Me.fgLTree.TabIndex = 92
        Me.fgLTree.Tree.Column = 0
        Me.fgLTree.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
        '
        'C1SplitterPanel3
        '
        Me.C1SplitterPanel3.Controls.Add(Me.cmdPrintRfg)
        Me.C1SplitterPanel3.Controls.Add(Me.cmdExportRfg)
        Me.C1SplitterPanel3.Controls.Add(Me.fgRTree)
        Me.C1SplitterPanel3.Controls.Add(Me.cmdRCollapse)
        Me.C1SplitterPanel3.Controls.Add(Me.lRNet)
        Me.C1SplitterPanel3.Controls.Add(Me.lRTotal)
        Me.C1SplitterPanel3.Controls.Add(Me.lRHeader)
        Me.C1SplitterPanel3.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Left
        Me.C1SplitterPanel3.Location = New System.Drawing.Point(552, 1)
        Me.C1SplitterPanel3.Name = "C1SplitterPanel3"
        Me.C1SplitterPanel3.Size = New System.Drawing.Size(479, 706)
        Me.C1SplitterPanel3.TabIndex = 2
        Me.C1SplitterPanel3.Text = "Panel 3"
        Me.C1SplitterPanel3.Width = 200
        '
        'cmdPrintRfg
        '
        Me.cmdPrintRfg.Image = My.Resources.Resources.Print_24
        Me.cmdPrintRfg.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdPrintRfg.Location = New System.Drawing.Point(95, 0)
        Me.cmdPrintRfg.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPrintRfg.Name = "cmdPrintRfg"
        Me.cmdPrintRfg.Size = New System.Drawing.Size(40, 38)
        Me.cmdPrintRfg.TabIndex = 100
        Me.cmdPrintRfg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPrintRfg.UseVisualStyleBackColor = True
        '
        'cmdExportRfg
        '
        Me.cmdExportRfg.Image = My.Resources.Resources.Excel_24
        Me.cmdExportRfg.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExportRfg.Location = New System.Drawing.Point(56, 0)
        Me.cmdExportRfg.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExportRfg.Name = "cmdExportRfg"
        Me.cmdExportRfg.Size = New System.Drawing.Size(40, 38)
        Me.cmdExportRfg.TabIndex = 99
        Me.cmdExportRfg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExportRfg.UseVisualStyleBackColor = True
        '
        'fgRTree
        '
        Me.fgRTree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.fgRTree.AllowEditing = False
        Me.fgRTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgRTree.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.fgRTree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgRTree.ColumnInfo = resources.GetString("fgRTree.ColumnInfo")
        Me.fgRTree.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.fgRTree.ExtendLastCol = True
        Me.fgRTree.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgRTree.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgRTree.Location = New System.Drawing.Point(2, 40)
        Me.fgRTree.Name = "fgRTree"
        Me.fgRTree.Rows.DefaultSize = 25
        Me.fgRTree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgRTree.Size = New System.Drawing.Size(475, 585)
        Me.fgRTree.StyleInfo = resources.GetString("fgRTree.StyleInfo")
        Me.fgRTree.TabIndex = 94
        Me.fgRTree.Tree.Column = 0
        Me.fgRTree.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
        '
        'cmdRCollapse
        '
        Me.cmdRCollapse.Image = My.Resources.Resources.TreeCollapse_24
        Me.cmdRCollapse.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdRCollapse.Location = New System.Drawing.Point(1, 0)
        Me.cmdRCollapse.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdRCollapse.Name = "cmdRCollapse"
        Me.cmdRCollapse.Size = New System.Drawing.Size(55, 38)
        Me.cmdRCollapse.TabIndex = 96
        Me.cmdRCollapse.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdRCollapse.UseVisualStyleBackColor = True
        '
        'lRNet
        '
        Me.lRNet.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lRNet.BackColor = System.Drawing.Color.White
        Me.lRNet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lRNet.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lRNet.ForeColor = System.Drawing.Color.Green
        Me.lRNet.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lRNet.Location = New System.Drawing.Point(2, 628)
        Me.lRNet.Name = "lRNet"
        Me.lRNet.Size = New System.Drawing.Size(476, 36)
        Me.lRNet.TabIndex = 96
        Me.lRNet.Text = "صافي الربح : "
        Me.lRNet.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lRTotal
        '
        Me.lRTotal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lRTotal.BackColor = System.Drawing.Color.MistyRose
        Me.lRTotal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lRTotal.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lRTotal.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lRTotal.Location = New System.Drawing.Point(2, 668)
        Me.lRTotal.Name = "lRTotal"
        Me.lRTotal.Size = New System.Drawing.Size(476, 36)
        Me.lRTotal.TabIndex = 98
        Me.lRTotal.Text = "-"
        Me.lRTotal.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lRHeader
        '
        Me.lRHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lRHeader.BackColor = System.Drawing.Color.MistyRose
        Me.lRHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lRHeader.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold)
        Me.lRHeader.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lRHeader.Location = New System.Drawing.Point(145, 1)
        Me.lRHeader.Name = "lRHeader"
        Me.lRHeader.Size = New System.Drawing.Size(332, 36)
        Me.lRHeader.TabIndex = 95
        Me.lRHeader.Text = "مصروفات"
        Me.lRHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdShow
        '
        Me.cmdShow.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdShow.Font = New System.Drawing.Font("Arial", 11.25!)
        Me.cmdShow.Image = My.Resources.Resources.Enter
        Me.cmdShow.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdShow.Location = New System.Drawing.Point(2, 693)
        Me.cmdShow.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdShow.Name = "cmdShow"
        Me.cmdShow.Size = New System.Drawing.Size(366, 41)
        Me.cmdShow.TabIndex = 84
        Me.cmdShow.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdShow.UseVisualStyleBackColor = True
        '
        'spltMain
        '
        Me.spltMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.spltMain.BorderWidth = 1
        Me.spltMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.spltMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.spltMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.spltMain.Location = New System.Drawing.Point(0, 0)
        Me.spltMain.Name = "spltMain"
        Me.spltMain.Panels.Add(Me.panRight)
        Me.spltMain.Panels.Add(Me.panLeft)
        Me.spltMain.Size = New System.Drawing.Size(1410, 739)
        Me.spltMain.TabIndex = 25
        '
        'panRight
        '
        Me.panRight.Controls.Add(Me.cmdShow)
        Me.panRight.Controls.Add(Me.igFilter)
        Me.panRight.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Right
        Me.panRight.Location = New System.Drawing.Point(1039, 1)
        Me.panRight.Name = "panRight"
        Me.panRight.Size = New System.Drawing.Size(370, 737)
        Me.panRight.SizeRatio = 26.344R
        Me.panRight.TabIndex = 0
        Me.panRight.Width = 370
        '
        'igFilter
        '
        Me.igFilter.AllowEditing = True
        Me.igFilter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.igFilter.GridBackColor1 = System.Drawing.SystemColors.Control
        Me.igFilter.GridBackColor2 = System.Drawing.SystemColors.ControlLight
        Me.igFilter.Location = New System.Drawing.Point(2, 3)
        Me.igFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.igFilter.Name = "igFilter"
        Me.igFilter.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.igFilter.SideColWidth1 = 120
        Me.igFilter.SideColWidth2 = 80
        Me.igFilter.Size = New System.Drawing.Size(366, 686)
        Me.igFilter.TabIndex = 0
        '
        'panLeft
        '
        Me.panLeft.Controls.Add(Me.tbData)
        Me.panLeft.Height = 100
        Me.panLeft.Location = New System.Drawing.Point(1, 1)
        Me.panLeft.Name = "panLeft"
        Me.panLeft.Size = New System.Drawing.Size(1034, 737)
        Me.panLeft.TabIndex = 1
        '
        'tbData
        '
        Me.tbData.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.tbData.AlignTabs = System.Drawing.StringAlignment.Far
        Me.tbData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbData.Controls.Add(Me.C1DockingTabPage2)
        Me.tbData.Controls.Add(Me.C1DockingTabPage1)
        Me.tbData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbData.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbData.Location = New System.Drawing.Point(0, 0)
        Me.tbData.Name = "tbData"
        Me.tbData.SelectedIndex = 1
        Me.tbData.Size = New System.Drawing.Size(1034, 737)
        Me.tbData.TabIndex = 1
        Me.tbData.TabLayout = C1.Win.C1Command.ButtonLayoutEnum.KeepFixedWidths
        Me.tbData.TabsSpacing = 1
        Me.tbData.TabStyle = C1.Win.C1Command.TabStyleEnum.Office12
        Me.tbData.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        Me.tbData.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'C1DockingTabPage2
        '
        Me.C1DockingTabPage2.Controls.Add(Me.cmdPrintIfg)
        Me.C1DockingTabPage2.Controls.Add(Me.cmdExportIfg)
        Me.C1DockingTabPage2.Controls.Add(Me.C1Button1)
        Me.C1DockingTabPage2.Controls.Add(Me.fgITree)
        Me.C1DockingTabPage2.Location = New System.Drawing.Point(1, 1)
        Me.C1DockingTabPage2.Name = "C1DockingTabPage2"
        Me.C1DockingTabPage2.Size = New System.Drawing.Size(1032, 708)
        Me.C1DockingTabPage2.TabIndex = 1
        Me.C1DockingTabPage2.Text = " I "
        '
        'cmdExportIfg
        '
        Me.cmdExportIfg.Image = My.Resources.Resources.Excel_24
        Me.cmdExportIfg.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExportIfg.Location = New System.Drawing.Point(71, 2)
        Me.cmdExportIfg.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExportIfg.Name = "cmdExportIfg"
        Me.cmdExportIfg.Size = New System.Drawing.Size(39, 38)
        Me.cmdExportIfg.TabIndex = 101
        Me.cmdExportIfg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdExportIfg.UseVisualStyleBackColor = True
        '
        'C1Button1
        '
        Me.C1Button1.Image = My.Resources.Resources.TreeCollapse_24
        Me.C1Button1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.C1Button1.Location = New System.Drawing.Point(2, 2)
        Me.C1Button1.Margin = New System.Windows.Forms.Padding(4)
        Me.C1Button1.Name = "C1Button1"
        Me.C1Button1.Size = New System.Drawing.Size(67, 38)
        Me.C1Button1.TabIndex = 95
        Me.C1Button1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.C1Button1.UseVisualStyleBackColor = True
        '
        'fgITree
        '
        Me.fgITree.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.fgITree.AllowEditing = False
        Me.fgITree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgITree.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.fgITree.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgITree.ColumnInfo = resources.GetString("fgITree.ColumnInfo")
        Me.fgITree.DropMode = C1.Win.C1FlexGrid.DropModeEnum.Manual
        Me.fgITree.ExtendLastCol = True
        Me.fgITree.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.fgITree.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgITree.Location = New System.Drawing.Point(3, 42)
        Me.fgITree.Name = "fgITree"
        Me.fgITree.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgITree.Rows.DefaultSize = 25
        Me.fgITree.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgITree.Size = New System.Drawing.Size(1026, 663)
        Me.fgITree.StyleInfo = resources.GetString("fgITree.StyleInfo")
        Me.fgITree.TabIndex = 93
        Me.fgITree.Tree.Column = 0
        Me.fgITree.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
        '
        'C1DockingTabPage1
        '
        Me.C1DockingTabPage1.CausesValidation = False
        Me.C1DockingTabPage1.Controls.Add(Me.spltT)
        Me.C1DockingTabPage1.Font = New System.Drawing.Font("Modern No. 20", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1DockingTabPage1.Location = New System.Drawing.Point(1, 1)
        Me.C1DockingTabPage1.Name = "C1DockingTabPage1"
        Me.C1DockingTabPage1.Size = New System.Drawing.Size(1032, 708)
        Me.C1DockingTabPage1.TabIndex = 0
        Me.C1DockingTabPage1.Text = " T "
        '
        'cmdPrintLfg
        '
        Me.cmdPrintLfg.Image = My.Resources.Resources.Print_24
        Me.cmdPrintLfg.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdPrintLfg.Location = New System.Drawing.Point(96, 0)
        Me.cmdPrintLfg.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPrintLfg.Name = "cmdPrintLfg"
        Me.cmdPrintLfg.Size = New System.Drawing.Size(40, 38)
        Me.cmdPrintLfg.TabIndex = 101
        Me.cmdPrintLfg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPrintLfg.UseVisualStyleBackColor = True
        '
        'cmdPrintIfg
        '
        Me.cmdPrintIfg.Image = My.Resources.Resources.Print_24
        Me.cmdPrintIfg.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdPrintIfg.Location = New System.Drawing.Point(110, 2)
        Me.cmdPrintIfg.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPrintIfg.Name = "cmdPrintIfg"
        Me.cmdPrintIfg.Size = New System.Drawing.Size(39, 38)
        Me.cmdPrintIfg.TabIndex = 102
        Me.cmdPrintIfg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPrintIfg.UseVisualStyleBackColor = True
        '
        'FinalReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1410, 778)
        Me.Controls.Add(Me.spltMain)
        Me.Controls.Add(Me.panControls)
        Me.Name = "FinalReports"
        Me.Text = "FinalReports"
        Me.panControls.ResumeLayout(False)
        CType(Me.spltT, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltT.ResumeLayout(False)
        Me.C1SplitterPanel1.ResumeLayout(False)
        CType(Me.fgLTree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1SplitterPanel3.ResumeLayout(False)
        CType(Me.fgRTree, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spltMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.spltMain.ResumeLayout(False)
        Me.panRight.ResumeLayout(False)
        Me.panLeft.ResumeLayout(False)
        CType(Me.tbData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbData.ResumeLayout(False)
        Me.C1DockingTabPage2.ResumeLayout(False)
        CType(Me.fgITree, System.ComponentModel.ISupportInitialize).EndInit()
        Me.C1DockingTabPage1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents panControls As Panel
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents spltT As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents C1SplitterPanel3 As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents cmdShow As C1.Win.C1Input.C1Button
    Friend WithEvents igFilter As InputGrid
    Friend WithEvents lRNet As Label
    Friend WithEvents lLTotal As Label
    Friend WithEvents cmdLCollapse As C1.Win.C1Input.C1Button
    Friend WithEvents lLHeader As Label
    Friend WithEvents fgLTree As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents lRTotal As Label
    Friend WithEvents lLNet As Label
    Friend WithEvents cmdRCollapse As C1.Win.C1Input.C1Button
    Friend WithEvents lRHeader As Label
    Friend WithEvents fgRTree As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents spltMain As C1.Win.C1SplitContainer.C1SplitContainer
    Friend WithEvents panRight As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents panLeft As C1.Win.C1SplitContainer.C1SplitterPanel
    Friend WithEvents tbData As C1.Win.C1Command.C1DockingTab
    Friend WithEvents C1DockingTabPage1 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents C1DockingTabPage2 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents C1Button1 As C1.Win.C1Input.C1Button
    Friend WithEvents fgITree As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cmdExportRfg As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExportLfg As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExportIfg As C1.Win.C1Input.C1Button
    Friend WithEvents cmdPrintRfg As C1.Win.C1Input.C1Button
    Friend WithEvents cmdPrintLfg As C1.Win.C1Input.C1Button
    Friend WithEvents cmdPrintIfg As C1.Win.C1Input.C1Button
End Class

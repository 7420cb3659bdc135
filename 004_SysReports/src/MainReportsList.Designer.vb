<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainReportsList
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainReportsList))
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.cmdExpand = New C1.Win.C1Input.C1Button()
        Me.cmdCollapse = New C1.Win.C1Input.C1Button()
        Me.cmdPrev = New C1.Win.C1Input.C1Button()
        Me.cmdSave = New C1.Win.C1Input.C1Button()
        Me.cmdRun = New C1.Win.C1Input.C1Button()
        Me.cmdDesign = New C1.Win.C1Input.C1Button()
        Me.cmdImport = New C1.Win.C1Input.C1Button()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        Me.cmdExport = New C1.Win.C1Input.C1Button()
        Me.fgReports = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.panDesign = New System.Windows.Forms.Panel()
        Me.txtRepName = New System.Windows.Forms.TextBox()
        Me.gbRepCat = New System.Windows.Forms.GroupBox()
        Me.comRepCats = New C1.Win.C1List.C1Combo()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lSysBuild = New System.Windows.Forms.Label()
        Me.cmdNewGroup = New C1.Win.C1Input.C1Button()
        Me.cmdNewReport = New C1.Win.C1Input.C1Button()
        Me.cmdDel = New C1.Win.C1Input.C1Button()
        Me.cmdMoveFirst = New C1.Win.C1Input.C1Button()
        Me.cmdPast = New C1.Win.C1Input.C1Button()
        Me.cmdMoveLast = New C1.Win.C1Input.C1Button()
        Me.cmdCopy = New C1.Win.C1Input.C1Button()
        Me.cmdMoveDown = New C1.Win.C1Input.C1Button()
        Me.cmdMoveUp = New C1.Win.C1Input.C1Button()
        Me.tabMain = New C1.Win.C1Command.C1DockingTab()
        Me.c1tabReport = New C1.Win.C1Command.C1DockingTabPage()
        Me.fgReportForms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chCrOk = New System.Windows.Forms.CheckBox()
        Me.c1tabQuery = New C1.Win.C1Command.C1DockingTabPage()
        Me.fgQueryFields = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.lQueries = New System.Windows.Forms.Label()
        Me.chQrOk = New System.Windows.Forms.CheckBox()
        Me.panLoading = New System.Windows.Forms.Panel()
        Me.lLoading = New System.Windows.Forms.Label()
        Me.pbLoadingSub = New System.Windows.Forms.ProgressBar()
        Me.pbLoadingMain = New System.Windows.Forms.ProgressBar()
        Me.sfdGetFileToSave = New System.Windows.Forms.SaveFileDialog()
        Me.ofdGetFileToLoad = New System.Windows.Forms.OpenFileDialog()
        Me.cmsAction = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.pnlBottom.SuspendLayout()
        CType(Me.fgReports, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panDesign.SuspendLayout()
        Me.gbRepCat.SuspendLayout()
        CType(Me.comRepCats, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.c1tabReport.SuspendLayout()
        CType(Me.fgReportForms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.c1tabQuery.SuspendLayout()
        CType(Me.fgQueryFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panLoading.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.cmdExpand)
        Me.pnlBottom.Controls.Add(Me.cmdCollapse)
        Me.pnlBottom.Controls.Add(Me.cmdPrev)
        Me.pnlBottom.Controls.Add(Me.cmdSave)
        Me.pnlBottom.Controls.Add(Me.cmdRun)
        Me.pnlBottom.Controls.Add(Me.cmdDesign)
        Me.pnlBottom.Controls.Add(Me.cmdImport)
        Me.pnlBottom.Controls.Add(Me.cmdExit)
        Me.pnlBottom.Controls.Add(Me.cmdExport)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 520)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(718, 37)
        Me.pnlBottom.TabIndex = 8
        '
        'cmdExpand
        '
        Me.cmdExpand.Image = My.Resources.TreeExpand_24
        Me.cmdExpand.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExpand.Location = New System.Drawing.Point(83, 2)
        Me.cmdExpand.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExpand.Name = "cmdExpand"
        Me.cmdExpand.Size = New System.Drawing.Size(26, 34)
        Me.cmdExpand.TabIndex = 18
        Me.cmdExpand.UseVisualStyleBackColor = True
        '
        'cmdCollapse
        '
        Me.cmdCollapse.Image = My.Resources.TreeCollapse_24
        Me.cmdCollapse.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdCollapse.Location = New System.Drawing.Point(56, 2)
        Me.cmdCollapse.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdCollapse.Name = "cmdCollapse"
        Me.cmdCollapse.Size = New System.Drawing.Size(26, 34)
        Me.cmdCollapse.TabIndex = 17
        Me.cmdCollapse.UseVisualStyleBackColor = True
        '
        'cmdPrev
        '
        Me.cmdPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrev.Image = My.Resources.Prev_24
        Me.cmdPrev.Location = New System.Drawing.Point(540, 2)
        Me.cmdPrev.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPrev.Name = "cmdPrev"
        Me.cmdPrev.Size = New System.Drawing.Size(47, 33)
        Me.cmdPrev.TabIndex = 14
        Me.cmdPrev.UseVisualStyleBackColor = True
        Me.cmdPrev.Visible = False
        '
        'cmdSave
        '
        Me.cmdSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSave.Image = My.Resources.save_24
        Me.cmdSave.Location = New System.Drawing.Point(401, 2)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(42, 33)
        Me.cmdSave.TabIndex = 13
        Me.cmdSave.UseVisualStyleBackColor = True
        Me.cmdSave.Visible = False
        '
        'cmdRun
        '
        Me.cmdRun.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRun.Image = My.Resources.RunReport_24
        Me.cmdRun.Location = New System.Drawing.Point(586, 2)
        Me.cmdRun.Name = "cmdRun"
        Me.cmdRun.Size = New System.Drawing.Size(130, 33)
        Me.cmdRun.TabIndex = 0
        Me.cmdRun.UseVisualStyleBackColor = True
        '
        'cmdDesign
        '
        Me.cmdDesign.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDesign.Image = My.Resources.Design_24
        Me.cmdDesign.Location = New System.Drawing.Point(445, 2)
        Me.cmdDesign.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdDesign.Name = "cmdDesign"
        Me.cmdDesign.Size = New System.Drawing.Size(47, 33)
        Me.cmdDesign.TabIndex = 10
        Me.cmdDesign.UseVisualStyleBackColor = True
        Me.cmdDesign.Visible = False
        '
        'cmdImport
        '
        Me.cmdImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdImport.Image = My.Resources.Import_24
        Me.cmdImport.Location = New System.Drawing.Point(319, 2)
        Me.cmdImport.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(38, 33)
        Me.cmdImport.TabIndex = 11
        Me.cmdImport.UseVisualStyleBackColor = True
        Me.cmdImport.Visible = False
        '
        'cmdExit
        '
        Me.cmdExit.Image = My.Resources.Exit_24
        Me.cmdExit.Location = New System.Drawing.Point(1, 2)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(53, 34)
        Me.cmdExit.TabIndex = 1
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExport.Image = My.Resources.Export_24
        Me.cmdExport.Location = New System.Drawing.Point(358, 2)
        Me.cmdExport.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(38, 33)
        Me.cmdExport.TabIndex = 7
        Me.cmdExport.UseVisualStyleBackColor = True
        Me.cmdExport.Visible = False
        '
        'fgReports
        '
        Me.fgReports.AllowEditing = False
        Me.fgReports.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fgReports.ColumnInfo = resources.GetString("fgReports.ColumnInfo")
        Me.fgReports.ContextMenuStrip = Me.cmsAction
        Me.fgReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgReports.ExtendLastCol = True
        Me.fgReports.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.fgReports.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold)
        Me.fgReports.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.fgReports.Location = New System.Drawing.Point(0, 0)
        Me.fgReports.Name = "fgReports"
        Me.fgReports.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgReports.Rows.DefaultSize = 29
        Me.fgReports.Rows.Fixed = 0
        Me.fgReports.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgReports.Size = New System.Drawing.Size(718, 203)
        Me.fgReports.StyleInfo = resources.GetString("fgReports.StyleInfo")
        Me.fgReports.TabIndex = 9
        '
        'panDesign
        '
        Me.panDesign.Controls.Add(Me.txtRepName)
        Me.panDesign.Controls.Add(Me.gbRepCat)
        Me.panDesign.Controls.Add(Me.GroupBox1)
        Me.panDesign.Controls.Add(Me.tabMain)
        Me.panDesign.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panDesign.Location = New System.Drawing.Point(0, 203)
        Me.panDesign.Name = "panDesign"
        Me.panDesign.Size = New System.Drawing.Size(718, 317)
        Me.panDesign.TabIndex = 10
        Me.panDesign.Visible = False
        '
        'txtRepName
        '
        Me.txtRepName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRepName.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.txtRepName.Location = New System.Drawing.Point(4, 6)
        Me.txtRepName.Multiline = True
        Me.txtRepName.Name = "txtRepName"
        Me.txtRepName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.txtRepName.Size = New System.Drawing.Size(710, 25)
        Me.txtRepName.TabIndex = 38
        '
        'gbRepCat
        '
        Me.gbRepCat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbRepCat.Controls.Add(Me.comRepCats)
        Me.gbRepCat.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.gbRepCat.Location = New System.Drawing.Point(87, 33)
        Me.gbRepCat.Name = "gbRepCat"
        Me.gbRepCat.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.gbRepCat.Size = New System.Drawing.Size(627, 55)
        Me.gbRepCat.TabIndex = 37
        Me.gbRepCat.TabStop = False
        Me.gbRepCat.Text = " الفئة "
        '
        'comRepCats
        '
        Me.comRepCats.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.comRepCats.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comRepCats.AutoSize = False
        Me.comRepCats.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.comRepCats.Caption = ""
        Me.comRepCats.CaptionHeight = 20
        Me.comRepCats.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.comRepCats.ColumnCaptionHeight = 17
        Me.comRepCats.ColumnFooterHeight = 17
        Me.comRepCats.ContentHeight = 18
        Me.comRepCats.DataMode = C1.Win.C1List.DataModeEnum.[AddItem]
        Me.comRepCats.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.comRepCats.EditorBackColor = System.Drawing.SystemColors.Window
        Me.comRepCats.EditorFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.comRepCats.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.comRepCats.ExtendRightColumn = True
        Me.comRepCats.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.comRepCats.Images.Add(CType(resources.GetObject("comRepCats.Images"), System.Drawing.Image))
        Me.comRepCats.ItemHeight = 15
        Me.comRepCats.LimitToList = True
        Me.comRepCats.Location = New System.Drawing.Point(8, 24)
        Me.comRepCats.MatchEntryTimeout = CType(2000, Long)
        Me.comRepCats.MaxDropDownItems = CType(10, Short)
        Me.comRepCats.MaxLength = 32767
        Me.comRepCats.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.comRepCats.Name = "comRepCats"
        Me.comRepCats.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.comRepCats.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.comRepCats.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.comRepCats.Size = New System.Drawing.Size(612, 22)
        Me.comRepCats.TabIndex = 29
        Me.comRepCats.PropBag = resources.GetString("comRepCats.PropBag")
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lSysBuild)
        Me.GroupBox1.Controls.Add(Me.cmdNewGroup)
        Me.GroupBox1.Controls.Add(Me.cmdNewReport)
        Me.GroupBox1.Controls.Add(Me.cmdDel)
        Me.GroupBox1.Controls.Add(Me.cmdMoveFirst)
        Me.GroupBox1.Controls.Add(Me.cmdPast)
        Me.GroupBox1.Controls.Add(Me.cmdMoveLast)
        Me.GroupBox1.Controls.Add(Me.cmdCopy)
        Me.GroupBox1.Controls.Add(Me.cmdMoveDown)
        Me.GroupBox1.Controls.Add(Me.cmdMoveUp)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 34)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(77, 277)
        Me.GroupBox1.TabIndex = 36
        Me.GroupBox1.TabStop = False
        '
        'lSysBuild
        '
        Me.lSysBuild.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lSysBuild.Location = New System.Drawing.Point(5, 246)
        Me.lSysBuild.Name = "lSysBuild"
        Me.lSysBuild.Size = New System.Drawing.Size(68, 23)
        Me.lSysBuild.TabIndex = 22
        Me.lSysBuild.Text = "-"
        Me.lSysBuild.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdNewGroup
        '
        Me.cmdNewGroup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewGroup.Image = My.Resources.NewGroup_24
        Me.cmdNewGroup.Location = New System.Drawing.Point(5, 13)
        Me.cmdNewGroup.Name = "cmdNewGroup"
        Me.cmdNewGroup.Size = New System.Drawing.Size(67, 33)
        Me.cmdNewGroup.TabIndex = 8
        Me.cmdNewGroup.UseVisualStyleBackColor = True
        '
        'cmdNewReport
        '
        Me.cmdNewReport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewReport.Image = My.Resources.NewReport_24
        Me.cmdNewReport.Location = New System.Drawing.Point(5, 46)
        Me.cmdNewReport.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdNewReport.Name = "cmdNewReport"
        Me.cmdNewReport.Size = New System.Drawing.Size(67, 33)
        Me.cmdNewReport.TabIndex = 12
        Me.cmdNewReport.UseVisualStyleBackColor = True
        '
        'cmdDel
        '
        Me.cmdDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDel.Image = My.Resources.Del_24
        Me.cmdDel.Location = New System.Drawing.Point(5, 88)
        Me.cmdDel.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(67, 31)
        Me.cmdDel.TabIndex = 9
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'cmdMoveFirst
        '
        Me.cmdMoveFirst.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMoveFirst.Image = My.Resources.Arrow_Top_16
        Me.cmdMoveFirst.Location = New System.Drawing.Point(50, 211)
        Me.cmdMoveFirst.Name = "cmdMoveFirst"
        Me.cmdMoveFirst.Size = New System.Drawing.Size(23, 32)
        Me.cmdMoveFirst.TabIndex = 17
        Me.cmdMoveFirst.UseVisualStyleBackColor = True
        '
        'cmdPast
        '
        Me.cmdPast.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPast.Image = My.Resources.Past_24
        Me.cmdPast.Location = New System.Drawing.Point(6, 169)
        Me.cmdPast.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPast.Name = "cmdPast"
        Me.cmdPast.Size = New System.Drawing.Size(67, 33)
        Me.cmdPast.TabIndex = 21
        Me.cmdPast.UseVisualStyleBackColor = True
        '
        'cmdMoveLast
        '
        Me.cmdMoveLast.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMoveLast.Image = My.Resources.Arrow_Bottom_16
        Me.cmdMoveLast.Location = New System.Drawing.Point(6, 211)
        Me.cmdMoveLast.Name = "cmdMoveLast"
        Me.cmdMoveLast.Size = New System.Drawing.Size(23, 32)
        Me.cmdMoveLast.TabIndex = 16
        Me.cmdMoveLast.UseVisualStyleBackColor = True
        '
        'cmdCopy
        '
        Me.cmdCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCopy.Image = My.Resources.Copy_24
        Me.cmdCopy.Location = New System.Drawing.Point(6, 136)
        Me.cmdCopy.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdCopy.Name = "cmdCopy"
        Me.cmdCopy.Size = New System.Drawing.Size(67, 33)
        Me.cmdCopy.TabIndex = 20
        Me.cmdCopy.UseVisualStyleBackColor = True
        '
        'cmdMoveDown
        '
        Me.cmdMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMoveDown.Image = My.Resources.Arrow_Short_Down_16
        Me.cmdMoveDown.Location = New System.Drawing.Point(28, 227)
        Me.cmdMoveDown.Name = "cmdMoveDown"
        Me.cmdMoveDown.Size = New System.Drawing.Size(23, 16)
        Me.cmdMoveDown.TabIndex = 19
        Me.cmdMoveDown.UseVisualStyleBackColor = True
        '
        'cmdMoveUp
        '
        Me.cmdMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdMoveUp.Image = My.Resources.Arrow_Short_Up_16
        Me.cmdMoveUp.Location = New System.Drawing.Point(28, 211)
        Me.cmdMoveUp.Name = "cmdMoveUp"
        Me.cmdMoveUp.Size = New System.Drawing.Size(23, 16)
        Me.cmdMoveUp.TabIndex = 18
        Me.cmdMoveUp.UseVisualStyleBackColor = True
        '
        'tabMain
        '
        Me.tabMain.Alignment = System.Windows.Forms.TabAlignment.Right
        Me.tabMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tabMain.Controls.Add(Me.c1tabReport)
        Me.tabMain.Controls.Add(Me.c1tabQuery)
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMain.HotTrack = True
        Me.tabMain.Indent = 0
        Me.tabMain.Location = New System.Drawing.Point(87, 93)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Drawing.Point(8, 5)
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.Size = New System.Drawing.Size(627, 218)
        Me.tabMain.TabAreaSpacing = 0
        Me.tabMain.TabIndex = 35
        Me.tabMain.TabsSpacing = 1
        Me.tabMain.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2003
        Me.tabMain.TextDirection = C1.Win.C1Command.TabTextDirectionEnum.VerticalLeft
        Me.tabMain.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Black
        Me.tabMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Black
        '
        'c1tabReport
        '
        Me.c1tabReport.BackColor = System.Drawing.SystemColors.Control
        Me.c1tabReport.CaptionText = "تقارير"
        Me.c1tabReport.Controls.Add(Me.fgReportForms)
        Me.c1tabReport.Controls.Add(Me.Label2)
        Me.c1tabReport.Controls.Add(Me.chCrOk)
        Me.c1tabReport.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.c1tabReport.Image = My.Resources.Report_24
        Me.c1tabReport.Location = New System.Drawing.Point(1, 1)
        Me.c1tabReport.Name = "c1tabReport"
        Me.c1tabReport.Size = New System.Drawing.Size(591, 216)
        Me.c1tabReport.TabForeColorSelected = System.Drawing.Color.Maroon
        Me.c1tabReport.TabIndex = 0
        Me.c1tabReport.Text = "تقارير"
        '
        'fgReportForms
        '
        Me.fgReportForms.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Columns
        Me.fgReportForms.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgReportForms.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgReportForms.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.fgReportForms.ColumnInfo = resources.GetString("fgReportForms.ColumnInfo")
        Me.fgReportForms.Cursor = System.Windows.Forms.Cursors.Default
        Me.fgReportForms.ExtendLastCol = True
        Me.fgReportForms.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgReportForms.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.fgReportForms.Location = New System.Drawing.Point(4, 33)
        Me.fgReportForms.Margin = New System.Windows.Forms.Padding(4)
        Me.fgReportForms.Name = "fgReportForms"
        Me.fgReportForms.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgReportForms.Rows.Count = 5
        Me.fgReportForms.Rows.DefaultSize = 25
        Me.fgReportForms.Rows.Fixed = 0
        Me.fgReportForms.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgReportForms.Size = New System.Drawing.Size(583, 179)
        Me.fgReportForms.StyleInfo = resources.GetString("fgReportForms.StyleInfo")
        Me.fgReportForms.TabIndex = 31
        Me.fgReportForms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(7, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(119, 18)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "الاشكال المتاحة"
        '
        'chCrOk
        '
        Me.chCrOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chCrOk.AutoSize = True
        Me.chCrOk.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.chCrOk.Location = New System.Drawing.Point(517, 6)
        Me.chCrOk.Name = "chCrOk"
        Me.chCrOk.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chCrOk.Size = New System.Drawing.Size(70, 23)
        Me.chCrOk.TabIndex = 30
        Me.chCrOk.Text = "تفعيل"
        Me.chCrOk.UseVisualStyleBackColor = True
        '
        'c1tabQuery
        '
        Me.c1tabQuery.BackColor = System.Drawing.SystemColors.Control
        Me.c1tabQuery.CaptionText = "استعلام"
        Me.c1tabQuery.Controls.Add(Me.fgQueryFields)
        Me.c1tabQuery.Controls.Add(Me.lQueries)
        Me.c1tabQuery.Controls.Add(Me.chQrOk)
        Me.c1tabQuery.Image = My.Resources.Query_24
        Me.c1tabQuery.Location = New System.Drawing.Point(1, 1)
        Me.c1tabQuery.Name = "c1tabQuery"
        Me.c1tabQuery.Size = New System.Drawing.Size(591, 216)
        Me.c1tabQuery.TabIndex = 1
        Me.c1tabQuery.Text = "استعلام"
        '
        'fgQueryFields
        '
        Me.fgQueryFields.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Columns
        Me.fgQueryFields.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgQueryFields.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgQueryFields.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.fgQueryFields.ColumnInfo = resources.GetString("fgQueryFields.ColumnInfo")
        Me.fgQueryFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.fgQueryFields.ExtendLastCol = True
        Me.fgQueryFields.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgQueryFields.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.fgQueryFields.Location = New System.Drawing.Point(5, 33)
        Me.fgQueryFields.Margin = New System.Windows.Forms.Padding(4)
        Me.fgQueryFields.Name = "fgQueryFields"
        Me.fgQueryFields.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgQueryFields.Rows.Count = 5
        Me.fgQueryFields.Rows.DefaultSize = 25
        Me.fgQueryFields.Rows.Fixed = 0
        Me.fgQueryFields.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgQueryFields.ShowCellLabels = True
        Me.fgQueryFields.Size = New System.Drawing.Size(583, 181)
        Me.fgQueryFields.StyleInfo = resources.GetString("fgQueryFields.StyleInfo")
        Me.fgQueryFields.TabIndex = 32
        Me.fgQueryFields.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'lQueries
        '
        Me.lQueries.AutoSize = True
        Me.lQueries.BackColor = System.Drawing.Color.Transparent
        Me.lQueries.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lQueries.Location = New System.Drawing.Point(5, 11)
        Me.lQueries.Name = "lQueries"
        Me.lQueries.Size = New System.Drawing.Size(112, 18)
        Me.lQueries.TabIndex = 33
        Me.lQueries.Text = "الحقول المتاحة"
        '
        'chQrOk
        '
        Me.chQrOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chQrOk.AutoSize = True
        Me.chQrOk.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold)
        Me.chQrOk.Location = New System.Drawing.Point(518, 6)
        Me.chQrOk.Name = "chQrOk"
        Me.chQrOk.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chQrOk.Size = New System.Drawing.Size(70, 23)
        Me.chQrOk.TabIndex = 31
        Me.chQrOk.Text = "تفعيل"
        Me.chQrOk.UseVisualStyleBackColor = True
        '
        'panLoading
        '
        Me.panLoading.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panLoading.Controls.Add(Me.lLoading)
        Me.panLoading.Controls.Add(Me.pbLoadingSub)
        Me.panLoading.Controls.Add(Me.pbLoadingMain)
        Me.panLoading.Location = New System.Drawing.Point(12, 12)
        Me.panLoading.Name = "panLoading"
        Me.panLoading.Size = New System.Drawing.Size(80, 37)
        Me.panLoading.TabIndex = 14
        Me.panLoading.Visible = False
        '
        'lLoading
        '
        Me.lLoading.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lLoading.BackColor = System.Drawing.Color.Transparent
        Me.lLoading.Font = New System.Drawing.Font("Times New Roman", 14.0!)
        Me.lLoading.ForeColor = System.Drawing.Color.Crimson
        Me.lLoading.Location = New System.Drawing.Point(3, 5)
        Me.lLoading.Name = "lLoading"
        Me.lLoading.Size = New System.Drawing.Size(72, 22)
        Me.lLoading.TabIndex = 2
        Me.lLoading.Text = "Loading"
        Me.lLoading.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbLoadingSub
        '
        Me.pbLoadingSub.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbLoadingSub.ForeColor = System.Drawing.Color.Chartreuse
        Me.pbLoadingSub.Location = New System.Drawing.Point(3, 63)
        Me.pbLoadingSub.Name = "pbLoadingSub"
        Me.pbLoadingSub.Size = New System.Drawing.Size(72, 20)
        Me.pbLoadingSub.TabIndex = 1
        '
        'pbLoadingMain
        '
        Me.pbLoadingMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbLoadingMain.Location = New System.Drawing.Point(3, 37)
        Me.pbLoadingMain.Name = "pbLoadingMain"
        Me.pbLoadingMain.Size = New System.Drawing.Size(72, 20)
        Me.pbLoadingMain.TabIndex = 0
        '
        'ofdGetFileToLoad
        '
        Me.ofdGetFileToLoad.FileName = "OpenFileDialog1"
        '
        'cmsAction
        '
        Me.cmsAction.Name = "cmsMain"
        Me.cmsAction.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmsAction.Size = New System.Drawing.Size(61, 4)
        '
        'MainReportsList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(718, 557)
        Me.Controls.Add(Me.panLoading)
        Me.Controls.Add(Me.fgReports)
        Me.Controls.Add(Me.panDesign)
        Me.Controls.Add(Me.pnlBottom)
        Me.KeyPreview = True
        Me.Name = "MainReportsList"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.Text = "MainReportsList"
        Me.pnlBottom.ResumeLayout(False)
        CType(Me.fgReports, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panDesign.ResumeLayout(False)
        Me.panDesign.PerformLayout()
        Me.gbRepCat.ResumeLayout(False)
        CType(Me.comRepCats, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.c1tabReport.ResumeLayout(False)
        Me.c1tabReport.PerformLayout()
        CType(Me.fgReportForms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.c1tabQuery.ResumeLayout(False)
        Me.c1tabQuery.PerformLayout()
        CType(Me.fgQueryFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panLoading.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlBottom As Panel
    Friend WithEvents cmdRun As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExport As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents cmdNewGroup As C1.Win.C1Input.C1Button
    Friend WithEvents cmdNewReport As C1.Win.C1Input.C1Button
    Friend WithEvents cmdImport As C1.Win.C1Input.C1Button
    Friend WithEvents cmdDesign As C1.Win.C1Input.C1Button
    Friend WithEvents cmdDel As C1.Win.C1Input.C1Button
    Friend WithEvents fgReports As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents panDesign As Panel
    Friend WithEvents cmdSave As C1.Win.C1Input.C1Button
    Friend WithEvents cmdMoveDown As C1.Win.C1Input.C1Button
    Friend WithEvents cmdMoveUp As C1.Win.C1Input.C1Button
    Friend WithEvents cmdMoveFirst As C1.Win.C1Input.C1Button
    Friend WithEvents cmdMoveLast As C1.Win.C1Input.C1Button
    Friend WithEvents cmdPast As C1.Win.C1Input.C1Button
    Friend WithEvents cmdCopy As C1.Win.C1Input.C1Button
    Friend WithEvents comRepCats As C1.Win.C1List.C1Combo
    Friend WithEvents chCrOk As CheckBox
    Friend WithEvents chQrOk As CheckBox
    Friend WithEvents gbRepCat As GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents tabMain As C1.Win.C1Command.C1DockingTab
    Friend WithEvents c1tabReport As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents c1tabQuery As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents fgReportForms As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents fgQueryFields As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Label2 As Label
    Friend WithEvents lQueries As Label
    Friend WithEvents txtRepName As TextBox
    Friend WithEvents panLoading As Panel
    Friend WithEvents pbLoadingMain As ProgressBar
    Friend WithEvents pbLoadingSub As ProgressBar
    Friend WithEvents lLoading As Label
    Friend WithEvents sfdGetFileToSave As SaveFileDialog
    Friend WithEvents ofdGetFileToLoad As OpenFileDialog
    Friend WithEvents cmdPrev As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExpand As C1.Win.C1Input.C1Button
    Friend WithEvents cmdCollapse As C1.Win.C1Input.C1Button
    Friend WithEvents lSysBuild As Label
    Friend WithEvents cmsAction As ContextMenuStrip
End Class

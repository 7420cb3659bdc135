<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ReportGrid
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportGrid))
        Me.fgReport = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsAction = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmdExport = New C1.Win.C1Input.C1Button()
        Me.fgProp = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmdNewForm = New C1.Win.C1Input.C1Button()
        Me.cmdSaveForm = New C1.Win.C1Input.C1Button()
        Me.cmdDelForm = New C1.Win.C1Input.C1Button()
        Me.cmdSideList = New C1.Win.C1Command.C1CommandDock()
        Me.dtRightSide = New C1.Win.C1Command.C1DockingTab()
        Me.c1tpDesigner = New C1.Win.C1Command.C1DockingTabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.fgFileldsList = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.fgCustomForms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.c1tpDataInfo = New C1.Win.C1Command.C1DockingTabPage()
        Me.fgDataInfo = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.cmdPrint = New C1.Win.C1Input.C1Button()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        CType(Me.fgReport, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgProp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.cmdSideList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmdSideList.SuspendLayout()
        CType(Me.dtRightSide, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.dtRightSide.SuspendLayout()
        Me.c1tpDesigner.SuspendLayout()
        CType(Me.fgFileldsList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fgCustomForms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.c1tpDataInfo.SuspendLayout()
        CType(Me.fgDataInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'fgReport
        '
        Me.fgReport.AllowEditing = False
        Me.fgReport.AllowFiltering = True
        Me.fgReport.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Both
        Me.fgReport.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
        Me.fgReport.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.MultiColumn
        Me.fgReport.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.fgReport.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes
        Me.fgReport.ColumnInfo = "4,1,0,0,0,120,Columns:0{Width:15;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fgReport.ContextMenuStrip = Me.cmsAction
        Me.fgReport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgReport.ExtendLastCol = True
        Me.fgReport.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.Solid
        Me.fgReport.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.fgReport.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.fgReport.Location = New System.Drawing.Point(0, 0)
        Me.fgReport.Name = "fgReport"
        Me.fgReport.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgReport.Rows.Count = 10
        Me.fgReport.Rows.DefaultSize = 24
        Me.fgReport.Rows.Fixed = 2
        Me.fgReport.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgReport.Size = New System.Drawing.Size(1055, 652)
        Me.fgReport.StyleInfo = resources.GetString("fgReport.StyleInfo")
        Me.fgReport.TabIndex = 8
        Me.fgReport.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'cmsAction
        '
        Me.cmsAction.Name = "cmsMain"
        Me.cmsAction.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmsAction.Size = New System.Drawing.Size(61, 4)
        '
        'cmdExport
        '
        Me.cmdExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExport.Image = Global.SysReports.My.Resources.Resources.Excel_24
        Me.cmdExport.Location = New System.Drawing.Point(1147, 2)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(171, 33)
        Me.cmdExport.TabIndex = 0
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'fgProp
        '
        Me.fgProp.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgProp.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
        Me.fgProp.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgProp.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgProp.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes
        Me.fgProp.ColumnInfo = "4,0,0,0,0,120,Columns:0{Width:80;Name:""ItemName"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:76;Name:""ItemLabe" &
    "l"";Style:""TextAlign:GeneralCenter;ImageAlign:CenterCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Width" &
    ":94;Name:""ItemLabel2"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "3{Name:""ItemValue"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fgProp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgProp.ExtendLastCol = True
        Me.fgProp.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.fgProp.Location = New System.Drawing.Point(0, 339)
        Me.fgProp.Name = "fgProp"
        Me.fgProp.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgProp.Rows.Count = 3
        Me.fgProp.Rows.DefaultSize = 24
        Me.fgProp.Rows.Fixed = 0
        Me.fgProp.Size = New System.Drawing.Size(262, 255)
        Me.fgProp.StyleInfo = resources.GetString("fgProp.StyleInfo")
        Me.fgProp.TabIndex = 10
        Me.fgProp.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdNewForm)
        Me.Panel1.Controls.Add(Me.cmdSaveForm)
        Me.Panel1.Controls.Add(Me.cmdDelForm)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 594)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(262, 34)
        Me.Panel1.TabIndex = 11
        '
        'cmdNewForm
        '
        Me.cmdNewForm.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewForm.Image = Global.SysReports.My.Resources.Resources.New_24
        Me.cmdNewForm.Location = New System.Drawing.Point(196, 1)
        Me.cmdNewForm.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdNewForm.Name = "cmdNewForm"
        Me.cmdNewForm.Size = New System.Drawing.Size(64, 32)
        Me.cmdNewForm.TabIndex = 6
        Me.cmdNewForm.UseVisualStyleBackColor = True
        '
        'cmdSaveForm
        '
        Me.cmdSaveForm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveForm.Image = Global.SysReports.My.Resources.Resources.save_24
        Me.cmdSaveForm.Location = New System.Drawing.Point(38, 1)
        Me.cmdSaveForm.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdSaveForm.Name = "cmdSaveForm"
        Me.cmdSaveForm.Size = New System.Drawing.Size(157, 32)
        Me.cmdSaveForm.TabIndex = 5
        Me.cmdSaveForm.UseVisualStyleBackColor = True
        '
        'cmdDelForm
        '
        Me.cmdDelForm.Image = Global.SysReports.My.Resources.Resources.Del_24
        Me.cmdDelForm.Location = New System.Drawing.Point(1, 1)
        Me.cmdDelForm.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdDelForm.Name = "cmdDelForm"
        Me.cmdDelForm.Size = New System.Drawing.Size(37, 32)
        Me.cmdDelForm.TabIndex = 4
        Me.cmdDelForm.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDelForm.UseVisualStyleBackColor = True
        '
        'cmdSideList
        '
        Me.cmdSideList.AllowFloat = False
        Me.cmdSideList.AutoDockBottom = False
        Me.cmdSideList.AutoDockLeft = False
        Me.cmdSideList.AutoDockRight = False
        Me.cmdSideList.AutoDockTop = False
        Me.cmdSideList.Controls.Add(Me.dtRightSide)
        Me.cmdSideList.Dock = System.Windows.Forms.DockStyle.Right
        Me.cmdSideList.FloatHide = C1.Win.C1Command.FloatHide.Toolbar
        Me.cmdSideList.Id = 1
        Me.cmdSideList.Location = New System.Drawing.Point(1055, 0)
        Me.cmdSideList.Name = "cmdSideList"
        Me.cmdSideList.Size = New System.Drawing.Size(265, 652)
        '
        'dtRightSide
        '
        Me.dtRightSide.Alignment = System.Windows.Forms.TabAlignment.Bottom
        Me.dtRightSide.AlignTabs = System.Drawing.StringAlignment.Far
        Me.dtRightSide.AllowDrop = True
        Me.dtRightSide.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dtRightSide.CanAutoHide = True
        Me.dtRightSide.CanCloseTabs = True
        Me.dtRightSide.CanMoveTabs = True
        Me.dtRightSide.Controls.Add(Me.c1tpDesigner)
        Me.dtRightSide.Controls.Add(Me.c1tpDataInfo)
        Me.dtRightSide.HotTrack = True
        Me.dtRightSide.Location = New System.Drawing.Point(0, 0)
        Me.dtRightSide.Name = "dtRightSide"
        Me.dtRightSide.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.dtRightSide.SelectedIndex = 1
        Me.dtRightSide.ShowCaption = True
        Me.dtRightSide.ShowSingleTab = False
        Me.dtRightSide.ShowTabList = True
        Me.dtRightSide.Size = New System.Drawing.Size(265, 652)
        Me.dtRightSide.TabIndex = 2
        Me.dtRightSide.TabLook = C1.Win.C1Command.ButtonLookFlags.TextAndImage
        Me.dtRightSide.TabSizeMode = C1.Win.C1Command.TabSizeModeEnum.FillToRight
        Me.dtRightSide.TabsSpacing = 5
        '
        'c1tpDesigner
        '
        Me.c1tpDesigner.CaptionVisible = True
        Me.c1tpDesigner.Controls.Add(Me.fgProp)
        Me.c1tpDesigner.Controls.Add(Me.Panel1)
        Me.c1tpDesigner.Controls.Add(Me.Label3)
        Me.c1tpDesigner.Controls.Add(Me.fgFileldsList)
        Me.c1tpDesigner.Controls.Add(Me.Label2)
        Me.c1tpDesigner.Controls.Add(Me.fgCustomForms)
        Me.c1tpDesigner.Location = New System.Drawing.Point(3, 0)
        Me.c1tpDesigner.Margin = New System.Windows.Forms.Padding(4)
        Me.c1tpDesigner.Name = "c1tpDesigner"
        Me.c1tpDesigner.Size = New System.Drawing.Size(262, 628)
        Me.c1tpDesigner.TabIndex = 0
        Me.c1tpDesigner.Text = "نماذج محفوظة"
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(0, 318)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(262, 21)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "الخواص"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fgFileldsList
        '
        Me.fgFileldsList.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgFileldsList.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgFileldsList.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.fgFileldsList.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgFileldsList.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes
        Me.fgFileldsList.ColumnInfo = "3,0,0,0,0,120,Columns:0{Width:80;Name:""FieldName"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:30;Name:""FieldSele" &
    "ct"";Style:""DataType:System.Boolean;TextAlign:LeftCenter;ImageAlign:CenterCenter" &
    ";"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""FieldText"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fgFileldsList.Dock = System.Windows.Forms.DockStyle.Top
        Me.fgFileldsList.ExtendLastCol = True
        Me.fgFileldsList.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.fgFileldsList.Location = New System.Drawing.Point(0, 156)
        Me.fgFileldsList.Name = "fgFileldsList"
        Me.fgFileldsList.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgFileldsList.Rows.Count = 3
        Me.fgFileldsList.Rows.DefaultSize = 24
        Me.fgFileldsList.Rows.Fixed = 0
        Me.fgFileldsList.Size = New System.Drawing.Size(262, 162)
        Me.fgFileldsList.StyleInfo = resources.GetString("fgFileldsList.StyleInfo")
        Me.fgFileldsList.TabIndex = 7
        Me.fgFileldsList.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(0, 135)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(262, 21)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "الحقول"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'fgCustomForms
        '
        Me.fgCustomForms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgCustomForms.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgCustomForms.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes
        Me.fgCustomForms.ColumnInfo = "2,0,0,0,0,120,Columns:0{Name:""FormName"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Name:""FormData"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fgCustomForms.Dock = System.Windows.Forms.DockStyle.Top
        Me.fgCustomForms.ExtendLastCol = True
        Me.fgCustomForms.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.fgCustomForms.Location = New System.Drawing.Point(0, 20)
        Me.fgCustomForms.Name = "fgCustomForms"
        Me.fgCustomForms.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgCustomForms.Rows.Count = 3
        Me.fgCustomForms.Rows.DefaultSize = 24
        Me.fgCustomForms.Rows.Fixed = 0
        Me.fgCustomForms.Size = New System.Drawing.Size(262, 115)
        Me.fgCustomForms.StyleInfo = resources.GetString("fgCustomForms.StyleInfo")
        Me.fgCustomForms.TabIndex = 6
        Me.fgCustomForms.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'c1tpDataInfo
        '
        Me.c1tpDataInfo.CaptionVisible = True
        Me.c1tpDataInfo.Controls.Add(Me.fgDataInfo)
        Me.c1tpDataInfo.Location = New System.Drawing.Point(3, 0)
        Me.c1tpDataInfo.Name = "c1tpDataInfo"
        Me.c1tpDataInfo.Size = New System.Drawing.Size(262, 628)
        Me.c1tpDataInfo.TabIndex = 1
        Me.c1tpDataInfo.Text = "بيانات"
        '
        'fgDataInfo
        '
        Me.fgDataInfo.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgDataInfo.AllowEditing = False
        Me.fgDataInfo.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgDataInfo.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.XpThemes
        Me.fgDataInfo.ColumnInfo = "2,0,0,0,0,135,Columns:0{Width:160;Name:""FormName"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "1{Width:100;Name:""FormDa" &
    "ta"";}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fgDataInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgDataInfo.ExtendLastCol = True
        Me.fgDataInfo.Font = New System.Drawing.Font("Tahoma", 13.0!, System.Drawing.FontStyle.Bold)
        Me.fgDataInfo.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
        Me.fgDataInfo.Location = New System.Drawing.Point(0, 20)
        Me.fgDataInfo.Name = "fgDataInfo"
        Me.fgDataInfo.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgDataInfo.Rows.Count = 3
        Me.fgDataInfo.Rows.DefaultSize = 27
        Me.fgDataInfo.Rows.Fixed = 0
        Me.fgDataInfo.Size = New System.Drawing.Size(262, 608)
        Me.fgDataInfo.StyleInfo = resources.GetString("fgDataInfo.StyleInfo")
        Me.fgDataInfo.TabIndex = 7
        Me.fgDataInfo.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.cmdExport)
        Me.pnlBottom.Controls.Add(Me.cmdPrint)
        Me.pnlBottom.Controls.Add(Me.cmdExit)
        Me.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlBottom.Location = New System.Drawing.Point(0, 652)
        Me.pnlBottom.Name = "pnlBottom"
        Me.pnlBottom.Size = New System.Drawing.Size(1320, 37)
        Me.pnlBottom.TabIndex = 7
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrint.Image = Global.SysReports.My.Resources.Resources.Print_24
        Me.cmdPrint.Location = New System.Drawing.Point(1072, 2)
        Me.cmdPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(73, 33)
        Me.cmdPrint.TabIndex = 7
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Image = Global.SysReports.My.Resources.Resources.Exit_24
        Me.cmdExit.Location = New System.Drawing.Point(1, 1)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(53, 34)
        Me.cmdExit.TabIndex = 1
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'ReportGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1320, 689)
        Me.Controls.Add(Me.fgReport)
        Me.Controls.Add(Me.cmdSideList)
        Me.Controls.Add(Me.pnlBottom)
        Me.Name = "ReportGrid"
        Me.Text = "ReportGrid"
        CType(Me.fgReport, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgProp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        CType(Me.cmdSideList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmdSideList.ResumeLayout(False)
        CType(Me.dtRightSide, System.ComponentModel.ISupportInitialize).EndInit()
        Me.dtRightSide.ResumeLayout(False)
        Me.c1tpDesigner.ResumeLayout(False)
        CType(Me.fgFileldsList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fgCustomForms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.c1tpDataInfo.ResumeLayout(False)
        CType(Me.fgDataInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents fgReport As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cmdExport As C1.Win.C1Input.C1Button
    Friend WithEvents cmdPrint As C1.Win.C1Input.C1Button
    Friend WithEvents fgProp As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Panel1 As Panel
    Friend WithEvents cmdNewForm As C1.Win.C1Input.C1Button
    Friend WithEvents cmdSaveForm As C1.Win.C1Input.C1Button
    Friend WithEvents cmdDelForm As C1.Win.C1Input.C1Button
    Friend WithEvents cmdSideList As C1.Win.C1Command.C1CommandDock
    Private WithEvents dtRightSide As C1.Win.C1Command.C1DockingTab
    Private WithEvents c1tpDesigner As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents Label3 As Label
    Friend WithEvents fgFileldsList As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Label2 As Label
    Friend WithEvents fgCustomForms As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents pnlBottom As Panel
    Friend WithEvents cmsAction As ContextMenuStrip
    Friend WithEvents c1tpDataInfo As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents fgDataInfo As C1.Win.C1FlexGrid.C1FlexGrid
End Class

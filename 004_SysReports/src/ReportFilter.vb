Imports CrystalDecisions.CrystalReports.Engine
Imports C1.Win.C1FlexGrid
Imports SysReports.Items.ItemCls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ReportFilter
    Inherits System.Windows.Forms.Form

    '###################################################################################################################################
    '###################################################################################################################################
    '###################################################################################################################################
    ' Report Form Data
    '###################################################################################################################################
    '###################################################################################################################################
    Public MyJob As String  'Report Forms "ConsSales","IvnSales","OrdSales","ConsPur","IvnPur","OrdPur","ConsInvent","Inventory","ConsStores","IvnStores","ConsManufact"
    ''' <summary>
    ''' Public and never initialized here, so it holds Nothing until a caller assigns it; the same
    ''' holds for MyQrData.
    ''' </summary>
    Public MyCrData As String 'Cystal Reports Form Data
    Public MyQrData As String 'Query Form Data
    ''' <summary>
    ''' Defaults to True, so the Crystal Reports form counts as available unless set otherwise.
    ''' </summary>
    Private CrAvailable As Boolean = True ' True if report claiming in Cystal Reports Form exists normal mode false if not
    Private CrRepsAllowed As List(Of String) 'List Of Strings conataing allowed cystal report for current report page
    ''' <summary>
    ''' Starts True, like CrAvailable, so the Query form also counts as available until code sets
    ''' this to False.
    ''' </summary>
    Private QrAvailable As Boolean = True ' True if report claiming in Query  Form exists
    ''' <summary>
    ''' Not created here, so it stays Nothing until assigned; the same holds for CrRepsAllowed.
    ''' </summary>
    Private QrFieldsAllowed As List(Of String) 'List Of Strings conataing allowed Filds for current report page
    ''' <summary>
    ''' Field initializers run inside New before the InitializeComponent call, so this tooltip
    ''' exists before any control does.
    ''' </summary>
    Private ttpMain As New ToolTip
    Private ReportCat As String
    Private ReportName As String
    ''' <summary>
    ''' Nothing until an array is assigned, so reading Length or indexing it before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private ReportFormats() As String

    ''' <summary>
    ''' InitializeComponent must run first, since every control field is Nothing before it.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' InitializeComponent never assigns components, so here it stays Nothing and the If skips
        ' the inner Dispose unless other code sets the field.
        Try
            ' Components are released only on an explicit Dispose; on the finalizer path
            ' (disposing False) only the base class cleans up.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form is still disposed even when disposing the component
            ' container throws.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportFilter))
        Me.panControls = New System.Windows.Forms.Panel()
        Me.cmdClearFilter = New C1.Win.C1Input.C1Button()
        Me.cmdGridRep = New C1.Win.C1Input.C1Button()
        Me.cmdPrint = New C1.Win.C1Input.C1Button()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        Me.panRepForm = New System.Windows.Forms.Panel()
        Me.comReportForm = New C1.Win.C1List.C1Combo()
        Me.L1 = New System.Windows.Forms.Label()
        Me.tabMain = New C1.Win.C1Command.C1DockingTab()
        Me.C1DockingTabPage1 = New C1.Win.C1Command.C1DockingTabPage()
        Me.igMainFilter = New SysReports.InputGrid()
        Me.C1DockingTabPage2 = New C1.Win.C1Command.C1DockingTabPage()
        Me.fgMoveTypes = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.C1DockingTabPage3 = New C1.Win.C1Command.C1DockingTabPage()
        Me.panControls.SuspendLayout()
        Me.panRepForm.SuspendLayout()
        CType(Me.comReportForm, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.C1DockingTabPage1.SuspendLayout()
        Me.C1DockingTabPage2.SuspendLayout()
        CType(Me.fgMoveTypes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.cmdClearFilter)
        Me.panControls.Controls.Add(Me.cmdGridRep)
        Me.panControls.Controls.Add(Me.cmdPrint)
        Me.panControls.Controls.Add(Me.cmdExit)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 421)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(748, 35)
        Me.panControls.TabIndex = 31
        Me.panControls.Tag = "p"
        '
        'cmdClearFilter
        '
        Me.cmdClearFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClearFilter.Image = My.Resources.Resources.Del_24
        Me.cmdClearFilter.Location = New System.Drawing.Point(390, 2)
        Me.cmdClearFilter.Name = "cmdClearFilter"
        Me.cmdClearFilter.Size = New System.Drawing.Size(43, 32)
        Me.cmdClearFilter.TabIndex = 6
        Me.cmdClearFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdClearFilter.UseVisualStyleBackColor = True
        '
        'cmdGridRep
        '
        Me.cmdGridRep.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdGridRep.Image = My.Resources.Resources.ReportDesign_24
        Me.cmdGridRep.Location = New System.Drawing.Point(435, 2)
        Me.cmdGridRep.Name = "cmdGridRep"
        Me.cmdGridRep.Size = New System.Drawing.Size(118, 32)
        Me.cmdGridRep.TabIndex = 6
        Me.cmdGridRep.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdGridRep.UseVisualStyleBackColor = True
        '
        'cmdPrint
        '
        Me.cmdPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdPrint.Image = My.Resources.Resources.Print_24
        Me.cmdPrint.Location = New System.Drawing.Point(553, 2)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(193, 32)
        Me.cmdPrint.TabIndex = 5
        Me.cmdPrint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdPrint.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Image = My.Resources.Resources.Exit_24
        Me.cmdExit.Location = New System.Drawing.Point(2, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(40, 32)
        Me.cmdExit.TabIndex = 0
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'panRepForm
        '
        Me.panRepForm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panRepForm.Controls.Add(Me.comReportForm)
        Me.panRepForm.Controls.Add(Me.L1)
        Me.panRepForm.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panRepForm.Location = New System.Drawing.Point(0, 386)
        Me.panRepForm.Name = "panRepForm"
        Me.panRepForm.Size = New System.Drawing.Size(748, 35)
        Me.panRepForm.TabIndex = 32
        Me.panRepForm.Tag = ""
        '
        'comReportForm
        '
        Me.comReportForm.AddItemSeparator = Global.Microsoft.VisualBasic.ChrW(59)
        Me.comReportForm.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comReportForm.AutoSize = False
        Me.comReportForm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.comReportForm.Caption = ""
        Me.comReportForm.CaptionHeight = 20
        Me.comReportForm.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.comReportForm.ColumnCaptionHeight = 17
        Me.comReportForm.ColumnFooterHeight = 17
        Me.comReportForm.ContentHeight = 22
        Me.comReportForm.DataMode = C1.Win.C1List.DataModeEnum.AddItem
        Me.comReportForm.DeadAreaBackColor = System.Drawing.Color.Empty
        Me.comReportForm.EditorBackColor = System.Drawing.SystemColors.Window
        Me.comReportForm.EditorFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold)
        Me.comReportForm.EditorForeColor = System.Drawing.SystemColors.WindowText
        Me.comReportForm.ExtendRightColumn = True
        Me.comReportForm.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.comReportForm.Images.Add(CType(resources.GetObject("comReportForm.Images"), System.Drawing.Image))
        Me.comReportForm.ItemHeight = 15
        Me.comReportForm.LimitToList = True
        Me.comReportForm.Location = New System.Drawing.Point(4, 4)
        Me.comReportForm.MatchEntryTimeout = CType(2000, Long)
        Me.comReportForm.MaxDropDownItems = CType(10, Short)
        Me.comReportForm.MaxLength = 32767
        Me.comReportForm.MouseCursor = System.Windows.Forms.Cursors.Default
        Me.comReportForm.Name = "comReportForm"
        Me.comReportForm.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.comReportForm.RowDivider.Style = C1.Win.C1List.LineStyleEnum.None
        Me.comReportForm.RowSubDividerColor = System.Drawing.Color.DarkGray
        Me.comReportForm.Size = New System.Drawing.Size(605, 26)
        Me.comReportForm.TabIndex = 27
        Me.comReportForm.PropBag = resources.GetString("comReportForm.PropBag")
        '
        'L1
        '
        Me.L1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.L1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.L1.Location = New System.Drawing.Point(616, 5)
        Me.L1.Name = "L1"
        Me.L1.Size = New System.Drawing.Size(125, 23)
        Me.L1.TabIndex = 20
        Me.L1.Text = "شكل التقرير"
        Me.L1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabMain
        '
        Me.tabMain.Alignment = System.Windows.Forms.TabAlignment.Right
        Me.tabMain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tabMain.Controls.Add(Me.C1DockingTabPage1)
        Me.tabMain.Controls.Add(Me.C1DockingTabPage2)
        Me.tabMain.Controls.Add(Me.C1DockingTabPage3)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMain.HotTrack = True
        Me.tabMain.Indent = 0
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Drawing.Point(8, 5)
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.SelectedIndex = 8
        Me.tabMain.Size = New System.Drawing.Size(748, 386)
        Me.tabMain.TabAreaSpacing = 0
        Me.tabMain.TabIndex = 33
        Me.tabMain.TabsSpacing = 1
        Me.tabMain.TabStyle = CType(6, C1.Win.C1Command.TabStyleEnum)
        Me.tabMain.TextDirection = CType(2, C1.Win.C1Command.TabTextDirectionEnum)
        Me.tabMain.VisualStyle = CType(7, C1.Win.C1Command.VisualStyle)
        Me.tabMain.VisualStyleBase = CType(7, C1.Win.C1Command.VisualStyle)
        '
        'C1DockingTabPage1
        '
        Me.C1DockingTabPage1.CaptionText = "بيـــانات"
        Me.C1DockingTabPage1.Controls.Add(Me.igMainFilter)
        Me.C1DockingTabPage1.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.C1DockingTabPage1.Image = My.Resources.Resources.Info_24
        Me.C1DockingTabPage1.Location = New System.Drawing.Point(0, 0)
        Me.C1DockingTabPage1.Name = "C1DockingTabPage1"
        Me.C1DockingTabPage1.Size = New System.Drawing.Size(713, 386)
        Me.C1DockingTabPage1.TabForeColorSelected = System.Drawing.Color.Maroon
        Me.C1DockingTabPage1.TabIndex = 0
        Me.C1DockingTabPage1.Text = "بيانات"
        '
        'igMainFilter
        '
        Me.igMainFilter.AllowEditing = True
        Me.igMainFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.igMainFilter.GridBackColor1 = System.Drawing.SystemColors.Control
        Me.igMainFilter.GridBackColor2 = System.Drawing.SystemColors.ControlLight
        Me.igMainFilter.Location = New System.Drawing.Point(0, 0)
        Me.igMainFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.igMainFilter.Name = "igMainFilter"
        Me.igMainFilter.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.igMainFilter.SideColWidth1 = 120
        Me.igMainFilter.SideColWidth2 = 80
        Me.igMainFilter.Size = New System.Drawing.Size(713, 386)
        Me.igMainFilter.TabIndex = 0
        '
        'C1DockingTabPage2
        '
        Me.C1DockingTabPage2.CaptionText = "2"
        Me.C1DockingTabPage2.Controls.Add(Me.fgMoveTypes)
        Me.C1DockingTabPage2.Image = My.Resources.Resources.InOut_24
        Me.C1DockingTabPage2.Location = New System.Drawing.Point(0, 0)
        Me.C1DockingTabPage2.Name = "C1DockingTabPage2"
        Me.C1DockingTabPage2.Size = New System.Drawing.Size(713, 386)
        Me.C1DockingTabPage2.TabIndex = 1
        Me.C1DockingTabPage2.Text = " نوع الحركة "
        '
        'fgMoveTypes
        '
        Me.fgMoveTypes.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgMoveTypes.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
        Me.fgMoveTypes.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgMoveTypes.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.fgMoveTypes.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fgMoveTypes.BackColor = System.Drawing.SystemColors.Control
        Me.fgMoveTypes.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
        Me.fgMoveTypes.ColumnInfo = resources.GetString("fgMoveTypes.ColumnInfo")
        Me.fgMoveTypes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fgMoveTypes.ExtendLastCol = True
        Me.fgMoveTypes.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgMoveTypes.Location = New System.Drawing.Point(0, 0)
        Me.fgMoveTypes.Name = "fgMoveTypes"
        Me.fgMoveTypes.Rows.Count = 3
        Me.fgMoveTypes.Rows.DefaultSize = 25
        Me.fgMoveTypes.Rows.Fixed = 0
        Me.fgMoveTypes.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.fgMoveTypes.ShowCellLabels = True
        Me.fgMoveTypes.ShowSortPosition = C1.Win.C1FlexGrid.ShowSortPositionEnum.None
        Me.fgMoveTypes.ShowThemedHeaders = C1.Win.C1FlexGrid.ShowThemedHeadersEnum.Columns
        Me.fgMoveTypes.Size = New System.Drawing.Size(713, 386)
        Me.fgMoveTypes.StyleInfo = resources.GetString("fgMoveTypes.StyleInfo")
        Me.fgMoveTypes.TabIndex = 1
        '
        'C1DockingTabPage3
        '
        Me.C1DockingTabPage3.CaptionText = "3"
        Me.C1DockingTabPage3.Location = New System.Drawing.Point(0, 0)
        Me.C1DockingTabPage3.Name = "C1DockingTabPage3"
        Me.C1DockingTabPage3.Size = New System.Drawing.Size(713, 386)
        Me.C1DockingTabPage3.TabIndex = 2
        Me.C1DockingTabPage3.Text = "3"
        '
        'ReportFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(748, 456)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panRepForm)
        Me.Controls.Add(Me.panControls)
        Me.Name = "ReportFilter"
        Me.Text = "ReportFilter"
        Me.panControls.ResumeLayout(False)
        Me.panRepForm.ResumeLayout(False)
        CType(Me.comReportForm, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.C1DockingTabPage1.ResumeLayout(False)
        Me.C1DockingTabPage2.ResumeLayout(False)
        CType(Me.fgMoveTypes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls, and assigning another control to a
    ''' field moves its handlers to that control.
    ''' </summary>
    Friend WithEvents panControls As Panel
    ''' <summary>
    ''' Declaration order here has no effect on layout, which follows the Controls.Add order in
    ''' InitializeComponent.
    ''' </summary>
    Friend WithEvents cmdPrint As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents panRepForm As Panel
    ''' <summary>
    ''' Runs in AddItem mode with ChrW(59), a semicolon, as the separator, so each added string is
    ''' split into columns at semicolons; LimitToList rejects typed text that matches no item.
    ''' </summary>
    Friend WithEvents comReportForm As C1.Win.C1List.C1Combo
    Friend WithEvents L1 As Label
    ''' <summary>
    ''' Added to the form's Controls first, so it is docked last and its Fill takes the space left
    ''' after panControls and then panRepForm dock to the bottom.
    ''' </summary>
    Friend WithEvents tabMain As C1.Win.C1Command.C1DockingTab
    Friend WithEvents C1DockingTabPage1 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents C1DockingTabPage2 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents C1DockingTabPage3 As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents igMainFilter As InputGrid
    Friend WithEvents cmdGridRep As C1.Win.C1Input.C1Button
    ''' <summary>
    ''' Has three rows and zero fixed rows, so every row is a data row; its columns and styles load
    ''' from resource strings.
    ''' </summary>
    Friend WithEvents fgMoveTypes As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Anchored Top and Right like cmdGridRep and cmdPrint, so all three keep their distance from
    ''' the right edge when the form is resized.
    ''' </summary>
    Friend WithEvents cmdClearFilter As C1.Win.C1Input.C1Button
End Class

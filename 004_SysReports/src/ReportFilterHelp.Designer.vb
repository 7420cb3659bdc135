<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportFilterHelp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportFilterHelp))
        Me.cmdOk = New C1.Win.C1Input.C1Button()
        Me.cmdExit = New C1.Win.C1Input.C1Button()
        Me.tabMain = New C1.Win.C1Command.C1DockingTab()
        Me.tpSelect = New C1.Win.C1Command.C1DockingTabPage()
        Me.fgMain = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.tpSetting = New C1.Win.C1Command.C1DockingTabPage()
        Me.panControls = New System.Windows.Forms.Panel()
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.tpSelect.SuspendLayout()
        CType(Me.fgMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Image = Global.SysReports.My.Resources.Resources.Ok2_24
        Me.cmdOk.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOk.Location = New System.Drawing.Point(664, 2)
        Me.cmdOk.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(138, 34)
        Me.cmdOk.TabIndex = 4
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'cmdExit
        '
        Me.cmdExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdExit.Image = Global.SysReports.My.Resources.Resources.Exit_24
        Me.cmdExit.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdExit.Location = New System.Drawing.Point(3, 2)
        Me.cmdExit.Margin = New System.Windows.Forms.Padding(4)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(53, 34)
        Me.cmdExit.TabIndex = 5
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'tabMain
        '
        Me.tabMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tabMain.Controls.Add(Me.tpSelect)
        Me.tabMain.Controls.Add(Me.tpSetting)
        Me.tabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.25!)
        Me.tabMain.Indent = 0
        Me.tabMain.ItemSize = New System.Drawing.Size(80, 0)
        Me.tabMain.Location = New System.Drawing.Point(0, 0)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.RightToLeftLayout = True
        Me.tabMain.SelectedIndex = 2
        Me.tabMain.ShowSingleTab = False
        Me.tabMain.Size = New System.Drawing.Size(805, 434)
        Me.tabMain.TabAreaSpacing = 0
        Me.tabMain.TabIndex = 71
        Me.tabMain.TabStyle = C1.Win.C1Command.TabStyleEnum.OneNote
        Me.tabMain.VisualStyle = C1.Win.C1Command.VisualStyle.Office2007Blue
        Me.tabMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2007Blue
        '
        'tpSelect
        '
        Me.tpSelect.Controls.Add(Me.fgMain)
        Me.tpSelect.Controls.Add(Me.txtSearch)
        Me.tpSelect.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.tpSelect.Location = New System.Drawing.Point(1, 28)
        Me.tpSelect.Name = "tpSelect"
        Me.tpSelect.Size = New System.Drawing.Size(803, 405)
        Me.tpSelect.TabBackColor = System.Drawing.SystemColors.ActiveCaption
        Me.tpSelect.TabIndex = 0
        Me.tpSelect.Text = "Select"
        '
        'fgMain
        '
        Me.fgMain.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fgMain.AllowEditing = False
        Me.fgMain.AllowFiltering = True
        Me.fgMain.AllowFreezing = C1.Win.C1FlexGrid.AllowFreezingEnum.Columns
        Me.fgMain.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fgMain.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.MultiColumn
        Me.fgMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fgMain.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.[Single]
        Me.fgMain.ColumnInfo = resources.GetString("fgMain.ColumnInfo")
        Me.fgMain.Cursor = System.Windows.Forms.Cursors.Default
        Me.fgMain.ExtendLastCol = True
        Me.fgMain.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fgMain.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.fgMain.Location = New System.Drawing.Point(2, 34)
        Me.fgMain.Margin = New System.Windows.Forms.Padding(4)
        Me.fgMain.Name = "fgMain"
        Me.fgMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.fgMain.Rows.Count = 5
        Me.fgMain.Rows.DefaultSize = 25
        Me.fgMain.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.fgMain.Size = New System.Drawing.Size(799, 372)
        Me.fgMain.StyleInfo = resources.GetString("fgMain.StyleInfo")
        Me.fgMain.TabIndex = 1
        Me.fgMain.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.Font = New System.Drawing.Font("Tahoma", 11.25!)
        Me.txtSearch.Location = New System.Drawing.Point(2, 3)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.txtSearch.Size = New System.Drawing.Size(799, 26)
        Me.txtSearch.TabIndex = 0
        '
        'tpSetting
        '
        Me.tpSetting.Location = New System.Drawing.Point(1, 28)
        Me.tpSetting.Name = "tpSetting"
        Me.tpSetting.Size = New System.Drawing.Size(803, 405)
        Me.tpSetting.TabIndex = 1
        Me.tpSetting.Text = "Setting"
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.cmdOk)
        Me.panControls.Controls.Add(Me.cmdExit)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 434)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(805, 38)
        Me.panControls.TabIndex = 72
        '
        'ReportFilterHelp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(805, 472)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.panControls)
        Me.KeyPreview = True
        Me.Name = "ReportFilterHelp"
        Me.Text = "ReportFilterHelp"
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.tpSelect.ResumeLayout(False)
        Me.tpSelect.PerformLayout()
        CType(Me.fgMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents tabMain As C1.Win.C1Command.C1DockingTab
    Friend WithEvents tpSelect As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents fgMain As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents tpSetting As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents panControls As System.Windows.Forms.Panel
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InputGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(InputGrid))
        Me.cmsMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mShowAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mShowSelected = New System.Windows.Forms.ToolStripMenuItem()
        Me.mSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mClearRow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.fg = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.cmsMain.SuspendLayout()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmsMain
        '
        Me.cmsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mShowAll, Me.mShowSelected, Me.mSep1, Me.mClearRow, Me.mClearAll})
        Me.cmsMain.Name = "cmsMain"
        Me.cmsMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.cmsMain.Size = New System.Drawing.Size(163, 98)
        '
        'mShowAll
        '
        Me.mShowAll.Name = "mShowAll"
        Me.mShowAll.Size = New System.Drawing.Size(162, 22)
        Me.mShowAll.Text = "عرض الكل"
        '
        'mShowSelected
        '
        Me.mShowSelected.Name = "mShowSelected"
        Me.mShowSelected.Size = New System.Drawing.Size(162, 22)
        Me.mShowSelected.Text = "عرض المحدد فقط"
        '
        'mSep1
        '
        Me.mSep1.Name = "mSep1"
        Me.mSep1.Size = New System.Drawing.Size(159, 6)
        '
        'mClearRow
        '
        Me.mClearRow.Name = "mClearRow"
        Me.mClearRow.Size = New System.Drawing.Size(162, 22)
        Me.mClearRow.Text = "مسح"
        '
        'mClearAll
        '
        Me.mClearAll.Name = "mClearAll"
        Me.mClearAll.Size = New System.Drawing.Size(162, 22)
        Me.mClearAll.Text = "مسح الكل"
        '
        'fg
        '
        Me.fg.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.fg.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
        Me.fg.AllowMergingFixed = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Me.fg.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.fg.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.fg.BackColor = System.Drawing.SystemColors.Control
        Me.fg.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.fg.ColumnInfo = resources.GetString("fg.ColumnInfo")
        Me.fg.ContextMenuStrip = Me.cmsMain
        Me.fg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fg.ExtendLastCol = True
        Me.fg.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.fg.Location = New System.Drawing.Point(0, 0)
        Me.fg.Name = "fg"
        Me.fg.Rows.Count = 3
        Me.fg.Rows.DefaultSize = 25
        Me.fg.Rows.Fixed = 0
        Me.fg.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.fg.ShowCellLabels = True
        Me.fg.ShowSortPosition = C1.Win.C1FlexGrid.ShowSortPositionEnum.None
        Me.fg.ShowThemedHeaders = C1.Win.C1FlexGrid.ShowThemedHeadersEnum.Rows
        Me.fg.Size = New System.Drawing.Size(621, 261)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 0
        '
        'InputGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.fg)
        Me.Name = "InputGrid"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(621, 261)
        Me.cmsMain.ResumeLayout(False)
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmsMain As ContextMenuStrip
    Friend WithEvents mShowAll As ToolStripMenuItem
    Friend WithEvents mShowSelected As ToolStripMenuItem
    Friend WithEvents mSep1 As ToolStripSeparator
    Friend WithEvents mClearRow As ToolStripMenuItem
    Friend WithEvents mClearAll As ToolStripMenuItem
    Friend WithEvents fg As C1.Win.C1FlexGrid.C1FlexGrid
End Class

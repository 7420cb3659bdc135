<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TestingForm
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
        Me.cmdAccMove = New System.Windows.Forms.Button()
        Me.cmdAccTotals = New System.Windows.Forms.Button()
        Me.TestTree = New System.Windows.Forms.Button()
        Me.tabMain = New C1.Win.C1Command.C1DockingTab()
        Me.c1tabReport = New C1.Win.C1Command.C1DockingTabPage()
        Me.c1tabQuery = New C1.Win.C1Command.C1DockingTabPage()
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdAccMove
        '
        Me.cmdAccMove.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.cmdAccMove.Location = New System.Drawing.Point(509, 12)
        Me.cmdAccMove.Name = "cmdAccMove"
        Me.cmdAccMove.Size = New System.Drawing.Size(132, 31)
        Me.cmdAccMove.TabIndex = 0
        Me.cmdAccMove.Text = "Acc Move"
        Me.cmdAccMove.UseVisualStyleBackColor = True
        '
        'cmdAccTotals
        '
        Me.cmdAccTotals.Font = New System.Drawing.Font("Tahoma", 11.0!)
        Me.cmdAccTotals.Location = New System.Drawing.Point(509, 58)
        Me.cmdAccTotals.Name = "cmdAccTotals"
        Me.cmdAccTotals.Size = New System.Drawing.Size(132, 31)
        Me.cmdAccTotals.TabIndex = 1
        Me.cmdAccTotals.Text = "Acc Totals"
        Me.cmdAccTotals.UseVisualStyleBackColor = True
        '
        'TestTree
        '
        Me.TestTree.Font = New System.Drawing.Font("Tahoma", 12.0!)
        Me.TestTree.Location = New System.Drawing.Point(509, 119)
        Me.TestTree.Name = "TestTree"
        Me.TestTree.Size = New System.Drawing.Size(132, 28)
        Me.TestTree.TabIndex = 2
        Me.TestTree.Text = "Test Tree"
        Me.TestTree.UseVisualStyleBackColor = True
        '
        'tabMain
        '
        Me.tabMain.Alignment = System.Windows.Forms.TabAlignment.Right
        Me.tabMain.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tabMain.Controls.Add(Me.c1tabReport)
        Me.tabMain.Controls.Add(Me.c1tabQuery)
        Me.tabMain.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabMain.HotTrack = True
        Me.tabMain.Indent = 0
        Me.tabMain.Location = New System.Drawing.Point(185, 24)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.Padding = New System.Drawing.Point(8, 5)
        Me.tabMain.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.tabMain.SelectedIndex = 8
        Me.tabMain.Size = New System.Drawing.Size(271, 323)
        Me.tabMain.TabAreaSpacing = 0
        Me.tabMain.TabIndex = 34
        Me.tabMain.TabsSpacing = 1
        Me.tabMain.TabStyle = C1.Win.C1Command.TabStyleEnum.Office2007
        Me.tabMain.TextDirection = C1.Win.C1Command.TabTextDirectionEnum.Right
        Me.tabMain.VisualStyle = C1.Win.C1Command.VisualStyle.Office2010Blue
        Me.tabMain.VisualStyleBase = C1.Win.C1Command.VisualStyle.Office2010Blue
        '
        'c1tabReport
        '
        Me.c1tabReport.CaptionText = "تقارير"
        Me.c1tabReport.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.c1tabReport.Image = My.Resources.Resources.Report_24
        Me.c1tabReport.Location = New System.Drawing.Point(0, 0)
        Me.c1tabReport.Name = "c1tabReport"
        Me.c1tabReport.Size = New System.Drawing.Size(236, 323)
        Me.c1tabReport.TabForeColorSelected = System.Drawing.Color.Maroon
        Me.c1tabReport.TabIndex = 0
        Me.c1tabReport.Text = "تقارير"
        '
        'c1tabQuery
        '
        Me.c1tabQuery.CaptionText = "استعلام"
        Me.c1tabQuery.Image = My.Resources.Resources.Query_24
        Me.c1tabQuery.Location = New System.Drawing.Point(0, 0)
        Me.c1tabQuery.Name = "c1tabQuery"
        Me.c1tabQuery.Size = New System.Drawing.Size(236, 323)
        Me.c1tabQuery.TabIndex = 1
        Me.c1tabQuery.Text = "استعلام"
        '
        'TestingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(653, 385)
        Me.Controls.Add(Me.tabMain)
        Me.Controls.Add(Me.TestTree)
        Me.Controls.Add(Me.cmdAccTotals)
        Me.Controls.Add(Me.cmdAccMove)
        Me.Name = "TestingForm"
        Me.Text = "Tester"
        CType(Me.tabMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmdAccMove As Button
    Friend WithEvents cmdAccTotals As Button
    Friend WithEvents TestTree As Button
    Friend WithEvents tabMain As C1.Win.C1Command.C1DockingTab
    Friend WithEvents c1tabReport As C1.Win.C1Command.C1DockingTabPage
    Friend WithEvents c1tabQuery As C1.Win.C1Command.C1DockingTabPage
End Class

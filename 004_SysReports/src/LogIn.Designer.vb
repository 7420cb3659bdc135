Imports C1.Win.C1Input

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogIn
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
        Me.cmdOk = New C1.Win.C1Input.C1Button
        Me.panControls = New System.Windows.Forms.Panel
        Me.cmdExit = New C1.Win.C1Input.C1Button
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lUserName = New System.Windows.Forms.Label
        Me.panControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Image = My.Resources.Resources.Ok2_24
        Me.cmdOk.Location = New System.Drawing.Point(144, 2)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(233, 32)
        Me.cmdOk.TabIndex = 2
        Me.cmdOk.UseVisualStyleBackColor = True
        '
        'panControls
        '
        Me.panControls.Controls.Add(Me.cmdOk)
        Me.panControls.Controls.Add(Me.cmdExit)
        Me.panControls.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panControls.Location = New System.Drawing.Point(0, 69)
        Me.panControls.Name = "panControls"
        Me.panControls.Size = New System.Drawing.Size(379, 35)
        Me.panControls.TabIndex = 13
        Me.panControls.Tag = "p"
        '
        'cmdExit
        '
        Me.cmdExit.Image = My.Resources.Resources.Exit_24
        Me.cmdExit.Location = New System.Drawing.Point(2, 2)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(40, 32)
        Me.cmdExit.TabIndex = 3
        Me.cmdExit.UseVisualStyleBackColor = True
        '
        'txtPassword
        '
        Me.txtPassword.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtPassword.Location = New System.Drawing.Point(6, 36)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.txtPassword.Size = New System.Drawing.Size(223, 24)
        Me.txtPassword.TabIndex = 12
        '
        'txtUserName
        '
        Me.txtUserName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.txtUserName.Location = New System.Drawing.Point(6, 6)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.txtUserName.Size = New System.Drawing.Size(223, 24)
        Me.txtUserName.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label1.Location = New System.Drawing.Point(228, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Label1.Size = New System.Drawing.Size(132, 21)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "كلمة المرور"
        '
        'lUserName
        '
        Me.lUserName.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lUserName.Location = New System.Drawing.Point(235, 7)
        Me.lUserName.Name = "lUserName"
        Me.lUserName.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.lUserName.Size = New System.Drawing.Size(125, 21)
        Me.lUserName.TabIndex = 14
        Me.lUserName.Text = "اسم المستخدم"
        '
        'LogIn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(379, 104)
        Me.Controls.Add(Me.panControls)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lUserName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "LogIn"
        Me.Text = "تسجيل الدخول"
        Me.panControls.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdOk As C1.Win.C1Input.C1Button
    Friend WithEvents panControls As System.Windows.Forms.Panel
    Friend WithEvents cmdExit As C1.Win.C1Input.C1Button
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lUserName As System.Windows.Forms.Label
End Class

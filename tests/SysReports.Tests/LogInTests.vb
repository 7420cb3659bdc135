<Collection("Db")>
Public Class LogInTests
    Inherits SysTest

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
    End Sub

    Private Shared Function Attempts(ByVal F As LogIn) As Integer
        ' cmdOk_Click's Static Loops counter
        Return GetType(LogIn).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .First(Function(x) x.Name.EndsWith("Loops")).GetValue(F)
    End Function

    ' A wrong password is refused with the message and counted; the right one sets the user, the admin flag and
    ' LogInSuccess, and keeps the name as LastUserName, which fills the name box at the next start.
    <Fact>
    Public Sub LogIn()
        Exec("Insert Into Users (ID, Name, Password, UserIsSupervisor) Values (@p0, @p1, @p2, @p3)", 7, "Sara", "pw7", True)
        Dim F As New LogIn
        F.Show()
        Assert.Equal("", F.txtUserName.Text)
        F.txtUserName.Text = "Sara"
        F.txtPassword.Text = "pw8"
        F.cmdOk.PerformClick()
        Assert.Equal({"خطأ في اسم المستخدم أو كلمة المرور "}, Boxes)
        Assert.Equal(1, Attempts(F))
        Assert.NotEqual(1357, LogInSuccess)
        Assert.Null(MySysUser.UserName)
        Assert.True(F.Visible)

        F.txtPassword.Text = "pw7"
        F.cmdOk.PerformClick()
        Assert.Equal(1357, LogInSuccess)
        Assert.Equal("7", MySysUser.UserID)
        Assert.Equal("Sara", MySysUser.UserName)
        Assert.True(MySysUser.IsAdmin)
        Assert.Equal(MySysUser.SysUserType.Admin, MySysUser.UserType)
        Assert.True(F.IsDisposed)
        Assert.Equal("Sara", SettingAtt(MySysPaths.SysSettings, "//General/SysLogIn", "LastUserName"))
        Assert.Single(Boxes)

        Dim F2 As New LogIn
        F2.Show()
        Assert.Equal("Sara", F2.txtUserName.Text)
    End Sub

    ' The name and password are taken trimmed; a user without the supervisor flag logs in as a plain user.
    <Fact>
    Public Sub LogIn_TrimmedInput_PlainUser()
        Exec("Insert Into Users (ID, Name, Password, UserIsSupervisor) Values (@p0, @p1, @p2, @p3)", 8, "Huda", "pw8", False)
        Dim F As New LogIn
        F.Show()
        F.txtUserName.Text = " Huda  "
        F.txtPassword.Text = "pw8 "
        F.cmdOk.PerformClick()
        Assert.Equal(1357, LogInSuccess)
        Assert.Equal("Huda", MySysUser.UserName)
        Assert.False(MySysUser.IsAdmin)
        Assert.Equal(MySysUser.SysUserType.User, MySysUser.UserType)
        Assert.Empty(Boxes)
    End Sub

End Class

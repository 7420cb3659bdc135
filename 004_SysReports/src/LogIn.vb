Imports System.Xml

Public Class LogIn
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Dim Con As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Dim Cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim DR As SqlClient.SqlDataReader = Nothing
        ' Static, so the failed-attempt count persists across clicks for this form instance;
        ' because it is checked before being incremented, the first five failures only show an
        ' error, and AppEnd is called on the sixth.
        Static Loops As Byte = 0

        ' A blank or whitespace-only user name calls AppEnd instead of showing an error.
        If txtUserName.Text.Trim = "" Then AppEnd()
        Try
            Con.ConnectionString = SysDbConnection
            Con.Open()

            Cmd.Connection = Con

            ' The trimmed name and password are bound as parameters, and only the first matching
            ' row is read.
            Cmd.CommandText = "Select ID, UserIsSupervisor From Users Where Name=@Name" _
                            & " And Password=@Password "
            Cmd.Parameters.AddWithValue("@Name", txtUserName.Text.Trim)
            Cmd.Parameters.AddWithValue("@Password", txtPassword.Text.Trim)
            DR = Cmd.ExecuteReader
            If DR.Read Then
                MySysUser.UserID = DR("ID")
                MySysUser.UserName = txtUserName.Text.Trim
                MySysUser.IsAdmin = DR("UserIsSupervisor")
                ' IIf evaluates both branches and returns Object, hence the CByte; a true IsAdmin
                ' gives Admin and anything else gives User.
                MySysUser.UserType = CByte(IIf(MySysUser.IsAdmin, MySysUser.SysUserType.Admin, MySysUser.SysUserType.User))
                ' The name is saved before the form closes, so the next Load pre-fills it.
                SaveLastUserName()
                LogInSuccess = 1357
                MySysUser.InitializePrev()
                Me.Close()

            Else
                If Loops >= 5 Then
                    AppEnd()
                End If
                SayErr(Trans("خطأ في اسم المستخدم أو كلمة المرور "))
                Loops += 1
            End If
        Catch Ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & Ex.Message)
        Finally
            ' Runs on success, failure and exceptions alike, closing the reader before its
            ' connection.
            If DR IsNot Nothing Then DR.Close()
            Cmd.Dispose()
            Con.Close()
        End Try

    End Sub

    Private Sub LogIn_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            AppEnd()
        End If
    End Sub

    Private Sub LogIn_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Trans("تسجيل الدخول")
        Me.KeyPreview = True
        SetFormlanguage(Me)
        Dim Doc As XmlDocument = New XmlDocument
        Dim Node As XmlNode
        Try
            Doc.Load(MySysPaths.SysSettings)
            Node = Doc.SelectSingleNode("//General/SysLogIn")
            ' Needs a General/SysLogIn node with a LastUserName attribute; if either is missing,
            ' the exception is reported through SayErr and the field keeps its current text.
            txtUserName.Text = Node.Attributes("LastUserName").Value
        Catch Ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & Ex.Message)
        End Try

    End Sub

    Private Sub SaveLastUserName()
        Dim Doc As XmlDocument = New XmlDocument
        Dim Node As XmlNode
        Try
            Doc.Load(MySysPaths.SysSettings)
            Node = Doc.SelectSingleNode("//General/SysLogIn")
            ' Stores the text as typed, without the trimming used by the query.
            Node.Attributes("LastUserName").Value = txtUserName.Text
            Doc.Save(MySysPaths.SysSettings)

        Catch Ex As Exception
            SayErr(MyMsgs.Err & vbCrLf & Ex.Message)
        End Try
    End Sub

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.Close()
        AppEnd()
    End Sub

    Private Sub txtUserName_KeyDown(sender As Object, e As KeyEventArgs) Handles txtUserName.KeyDown
        If e.KeyCode = Keys.Enter Then
            txtPassword.Select()
        End If
    End Sub

    Private Sub txtPassword_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPassword.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Enter in the password box submits the form, just as clicking OK does.
            txtPassword.Select()
            cmdOk.PerformClick()

        End If
    End Sub

End Class

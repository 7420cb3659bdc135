Imports System.Diagnostics
Imports System.Globalization
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The SQL Server stand-in (stubs/SqlServer) on a port of its own choosing (0: a free one), with a fresh data folder;
''' every database a login names new gets 004_SysReports/db/schema.sql. Stopped and its folder removed on Dispose.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot()
    Public ReadOnly Port As Integer
    Public ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "sysrep-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Proc As Process

    Public Sub New()
        Me.New(0)
    End Sub

    Friend Sub New(ByVal WantedPort As Integer)
        Directory.CreateDirectory(DataDir)
        Dim Psi As New ProcessStartInfo("dotnet", String.Format("""{0}"" --port {1} --data ""{2}"" --schema ""{3}""",
            Path.Combine(Root, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServerStandIn.dll"), WantedPort, DataDir,
            Path.Combine(Root, "004_SysReports", "db", "schema.sql")))
        Psi.UseShellExecute = False
        Psi.RedirectStandardOutput = True
        Proc = Process.Start(Psi)
        ' Its first line: "SQL Server stand-in listening on 127.0.0.1:<port>, data in ..."
        Dim FirstLine = Proc.StandardOutput.ReadLineAsync()
        If Not FirstLine.Wait(60000) OrElse FirstLine.Result Is Nothing Then
            Dispose()
            Throw New InvalidOperationException("The SQL Server stand-in did not start (port " & WantedPort & ").")
        End If
        Port = CInt(Text.RegularExpressions.Regex.Match(FirstLine.Result, "127\.0\.0\.1:(\d+)").Groups(1).Value)
    End Sub

    Public Function Connection(ByVal DbName As String) As String
        Return "Server=127.0.0.1," & Port & ";Database=" & DbName & ";User Id=sa;Password=x;Encrypt=False;"
    End Function

    Private Shared Function FindRoot() As String
        Dim D = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(D.FullName, "EnterpriseApplications.sln"))
            D = D.Parent
        Loop
        Return D.FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Proc.HasExited Then Proc.Kill()
        Proc.WaitForExit(10000)
        Try
            Directory.Delete(DataDir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

<CollectionDefinition("Db")>
Public Class DbCollection
    Implements ICollectionFixture(Of StandIn)
End Class

''' <summary>
''' What every test starts from, as the program's start leaves it before its jobs: culture en-GB; a new database
''' (schema only) in SysDbConnection; the program's Settings files (copied to the test's output by the 004 project)
''' copied to a fresh folder that MySysPaths points at, as MySysPaths.Initialize does beside the exe; the language
''' loaded; no user. Message boxes the program shows are closed at once and their texts kept in Boxes, so that no
''' test waits on one.
''' </summary>
Public MustInherit Class SysTest
    Implements IDisposable

    Protected ReadOnly Db As StandIn
    Protected ReadOnly DbName As String = "T" & Guid.NewGuid().ToString("N")
    Protected ReadOnly AppDir As String = Path.Combine(Path.GetTempPath(), "sysrep-app-" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly Boxes As New List(Of String)
    Private WithEvents BoxWatch As New Windows.Forms.Timer With {.Interval = 50}

    Protected Sub New(ByVal Db As StandIn)
        Me.Db = Db
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-GB")
        Dim Bin = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(AppDir, "Settings"))
        For Each F In Directory.GetFiles(Path.Combine(Bin, "Settings"))
            File.Copy(F, Path.Combine(AppDir, "Settings", Path.GetFileName(F)))
        Next
        MySysPaths.AppPath = AppDir
        MySysPaths.SysSettings = Path.Combine(AppDir, "Settings", "Settings.xml")
        MySysPaths.LangsPath = Path.Combine(AppDir, "Settings")
        MySysPaths.DimsInfo = Path.Combine(AppDir, "Settings", "DimsInfo.xml")
        MySysPaths.ReportsSettings = Path.Combine(AppDir, "Settings", "Reports.xml")
        MySysPaths.ReportsPath = Path.Combine(Bin, "Reports")
        SysDbConnection = Db.Connection(DbName)
        SysDbType = dbTypes.SqlServer
        LogInSuccess = 0
        MySysUser.UserID = Nothing : MySysUser.UserName = Nothing : MySysUser.IsAdmin = False : MySysUser.UserType = 0
        LoadLanguageInfo()
        BoxWatch.Start()
    End Sub

    ''' <summary>Runs one statement on the test's database, values as parameters @p0, @p1, ...</summary>
    Protected Function Exec(ByVal Sql As String, ParamArray Values() As Object) As Object
        Using Con As New SqlConnection(SysDbConnection), Cmd As New SqlCommand(Sql, Con)
            For I = 0 To Values.Length - 1
                Cmd.Parameters.AddWithValue("@p" & I, Values(I))
            Next
            Con.Open()
            Return Cmd.ExecuteScalar()
        End Using
    End Function

    Protected Function SettingAtt(ByVal FileName As String, ByVal XPath As String, ByVal Att As String) As String
        Dim Doc As New XmlDocument
        Doc.Load(FileName)
        Dim Node = Doc.SelectSingleNode(XPath)
        Return If(Node Is Nothing, Nothing, Node.Attributes(Att)?.Value)
    End Function

    Private Sub BoxWatch_Tick(sender As Object, e As EventArgs) Handles BoxWatch.Tick
        For Each F In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
            ' Mono keeps the text of a message box in msgbox_text; its caption is Text.
            Dim Fi = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Boxes.Add(If(Fi Is Nothing, F.Text, CStr(Fi.GetValue(F))))
            F.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        BoxWatch.Stop()
        For Each F In Application.OpenForms.Cast(Of Form).ToList()
            F.Dispose()
        Next
        Try
            Directory.Delete(AppDir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

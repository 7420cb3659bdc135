Imports System.Diagnostics
Imports System.Threading.Tasks

<Collection("Db")>
Public Class StartTests
    Inherits SysTest

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
    End Sub

    ''' <summary>
    ''' Runs the built SysReports.exe from a copy of the test's output under Mono, as a parent program starts it, and
    ''' returns what Mono's trace prints of LogIn, GetDataS and MainReportsList_Load: until a line holds StopAt, or the
    ''' program ends. The program is then ended; EndedByItself tells whether it had ended first.
    ''' </summary>
    Private Function RunProgram(ByVal Arg As String, ByVal StopAt As String, ByRef EndedByItself As Boolean) As List(Of String)
        For Each F In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(F, Path.Combine(AppDir, Path.GetFileName(F)), True)
        Next
        Dim Psi As New ProcessStartInfo("mono", "--trace=T:SysReports.LogIn,M:SysReports.SysMain:GetDataS," &
            "M:SysReports.MainReportsList:MainReportsList_Load SysReports.exe """ & Arg & """")
        Psi.WorkingDirectory = AppDir
        Psi.UseShellExecute = False
        Psi.RedirectStandardOutput = True
        Dim Lines As New List(Of String)
        Using P = Process.Start(Psi)
            Dim Reading = Task.Run(Sub()
                                       Dim L = P.StandardOutput.ReadLine()
                                       Do Until L Is Nothing
                                           SyncLock Lines
                                               Lines.Add(L)
                                           End SyncLock
                                           If StopAt IsNot Nothing AndAlso L.Contains(StopAt) Then Exit Do
                                           L = P.StandardOutput.ReadLine()
                                       Loop
                                   End Sub)
            Reading.Wait(90000)
            EndedByItself = P.WaitForExit(3000)
            If Not EndedByItself Then P.Kill()
            P.WaitForExit(10000)
        End Using
        SyncLock Lines
            Return Lines.ToList()
        End SyncLock
    End Function

    ' "SysReports.exe 1357,<db>,<connection>,<user id>/<admin>" skips the login, reads the user's name from Users,
    ' runs the start-up updates on that database and opens the reports list; a first field other than 1357 ends the
    ' program. The connection field can carry no port (fields are split on commas), so this test starts a stand-in of
    ' its own on SQL Server's default port.
    <Fact>
    Public Sub StartFromParentProgram()
        Using Srv As New StandIn(1433)
            SysDbConnection = Srv.Connection(DbName)
            Exec("Insert Into Users (ID, Name, Password) Values (@p0, @p1, @p2)", 4, "Omar", "secret")
            Dim Con = "Data Source=127.0.0.1;Initial Catalog=" & DbName & ";User ID=sa;Password=x"
            Dim Ended As Boolean

            Dim Trace = RunProgram("1357," & DbName & "," & Con & ",4/0", "ENTER: SysReports.MainReportsList:MainReportsList_Load", Ended)
            Assert.Contains(Trace, Function(L) L.Contains("ENTER: SysReports.MainReportsList:MainReportsList_Load"))
            Assert.Contains(Trace, Function(L) L.Contains("LEAVE: SysReports.SysMain:GetDataS") AndAlso L.EndsWith(":Omar]"))
            Assert.DoesNotContain(Trace, Function(L) L.Contains("SysReports.LogIn:"))
            Assert.False(Ended)
            Assert.Equal(0, Exec("Select Count(*) From Reports"))

            RunProgram("1358," & DbName & "," & Con & ",4/0", Nothing, Ended)
            Assert.True(Ended)
        End Using
    End Sub

    ' CheckSettingsItems adds the Settings.xml and DimsInfo.xml nodes, UpdateDbFields creates Reports,
    ' UsersReportsPrev and the five views on a new database; a second start changes nothing. MyMsgs and MySysAccounts
    ' load: currencies 1 to 5 and the main-code lists of level-1 accounts (FOR XML query).
    <Fact>
    Public Sub StartupUpdates()
        CheckSettingsItems()
        Assert.Equal("", SettingAtt(MySysPaths.SysSettings, "//DefAcc/BankAcc", "AccID"))
        Assert.Equal("", SettingAtt(MySysPaths.SysSettings, "//DefAcc/BankComAcc", "AccID"))
        Assert.Equal("0", SettingAtt(MySysPaths.SysSettings, "//DefAcc/BankComAcc", "BankRate"))
        Dim Dims As New XmlDocument
        Dims.Load(MySysPaths.DimsInfo)
        Assert.NotNull(Dims.SelectSingleNode("//DimsInfo/Splits"))

        UpdateDbFields()
        For Each V In {"StMovesSumType", "ItemsGroups", "CustsGroups", "VendsGroups", "PriceLists"}
            Assert.IsNotType(Of DBNull)(Exec("Select OBJECT_ID(@p0, 'V')", V))
        Next
        Exec("Insert Into Reports (RepName) Values (@p0)", "R1")
        Exec("Insert Into UsersReportsPrev (UserID, ReportID) Values (@p0, @p1)", 2, 1)
        Assert.Equal(StrDup(200, "0"), Exec("Select Prev From Reports Where RepName=@p0 And RepCat='' And TreeLevel=0", "R1"))
        Assert.Equal(0, Exec("Select Prev From UsersReportsPrev"))

        Dim Settings = File.ReadAllText(MySysPaths.SysSettings), DimsText = File.ReadAllText(MySysPaths.DimsInfo)
        CheckSettingsItems()
        UpdateDbFields()
        Assert.Equal(Settings, File.ReadAllText(MySysPaths.SysSettings))
        Assert.Equal(DimsText, File.ReadAllText(MySysPaths.DimsInfo))
        Assert.Equal(1, Exec("Select Count(*) From Reports"))
        Assert.Equal(1, Exec("Select Count(*) From UsersReportsPrev"))

        Exec("Update Curency Set Name=@p1, Sign=@p2, Rate=@p3, CurFraction=@p4 Where ID=@p0", 2, "Dollar", "$", 3.75, "Cent")
        Dim Accs = {({1, 0, 1, 3}), ({2, 0, 2, 3}), ({3, 0, 1, 2}), ({4, 0, 2, 2}), ({1, 5, 1, 2})}
        For I = 0 To Accs.Length - 1
            Exec("Insert Into Accounts (ID, Code1, Code2, AccType, FinalAcc) Values (@p0, @p1, @p2, @p3, @p4)", I + 1, Accs(I)(0), Accs(I)(1), Accs(I)(2), Accs(I)(3))
        Next
        MyMsgs.Initialize()
        MySysAccounts.Initialize()
        Assert.Equal(" اليسير ", MyMsgs.SysName)
        Assert.Equal("خطأ", MyMsgs.Err)
        Dim Dollar = MySysAccounts.SysCurencies(2)
        Assert.Equal({"Dollar", "$", "3.75", "Cent"}, {Dollar.Name, Dollar.Sign, Dollar.Rate.ToString(), Dollar.Fraction})
        Assert.NotNull(MySysAccounts.SysCurencies(5))
        Assert.Equal("1,3", MySysAccounts.CreditMainCodes)
        Assert.Equal("2,4", MySysAccounts.DebitMainCodes)
        Assert.Equal("3,4", MySysAccounts.GainMainCodes)
        Assert.Equal("1,2", MySysAccounts.BalanceMainCodes)
        Assert.Empty(Boxes)
    End Sub

    ' Fewer than five currencies: the program says so and goes on; the slots past the last row stay empty and the
    ' code lists are not read.
    <Fact>
    Public Sub Accounts_FewerThanFiveCurrencies()
        Exec("Delete From Curency Where ID > @p0", 3)
        Array.Clear(MySysAccounts.SysCurencies, 0, MySysAccounts.SysCurencies.Length)
        MySysAccounts.CreditMainCodes = Nothing
        MySysAccounts.Initialize()
        Assert.Single(Boxes)
        Assert.NotNull(MySysAccounts.SysCurencies(3))
        Assert.Null(MySysAccounts.SysCurencies(4))
        Assert.Null(MySysAccounts.CreditMainCodes)
    End Sub

End Class

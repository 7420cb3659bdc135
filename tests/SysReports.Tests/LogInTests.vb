<Collection("Db")>
Public Class LogInTests
    Inherits SysTest

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
    End Sub

    <Fact>
    Public Sub Probe()
        Console.WriteLine("StartupPath=" & Application.StartupPath & " thread=" & Threading.Thread.CurrentThread.ManagedThreadId)
        Console.WriteLine("Bin=" & AppDomain.CurrentDomain.BaseDirectory)
        Console.WriteLine(String.Join(",", Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.so")))
        Console.WriteLine(Exec("Select Count(*) From Users"))
        MessageBox.Show("hello")
        Console.WriteLine(String.Join("|", Boxes))
    End Sub
End Class

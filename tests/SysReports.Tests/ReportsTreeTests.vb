<Collection("Db")>
Public Class ReportsTreeTests
    Inherits SysTest

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
        UpdateDbFields()
    End Sub

    Private Function AddRep(ByVal Name As String, ByVal Cat As String, ByVal Level As Integer) As Long
        Exec("Insert Into Reports (RepName, RepCat, TreeLevel) Values (@p0, @p1, @p2)", Name, Cat, Level)
        Return Exec("Select Max(ID) From Reports")
    End Function

    Private Sub Grant(ByVal UserID As Integer, ByVal RepID As Long, Optional ByVal Prev As Integer = 1)
        Exec("Insert Into UsersReportsPrev (UserID, ReportID, Prev) Values (@p0, @p1, @p2)", UserID, RepID, Prev)
    End Sub

    ''' <summary>Opens the reports list as the program does and gives its tree: "level:name" per row, "+" when expanded.</summary>
    Private Function OpenedTree() As String
        Dim F As New MainReportsList
        F.Show()
        Dim L As New List(Of String)
        For I = 0 To F.fgReports.Rows.Count - 1
            L.Add(F.fgReports.Rows(I).Node.Level & ":" & F.fgReports(I, "RepName") & If(F.fgReports.Rows(I).Node.Collapsed, "", "+"))
        Next
        F.Close()
        Return String.Join(" ", L)
    End Function

    ' The tree is built from the Reports rows by TreeLevel, with the saved expand state; a user who is not an
    ' admin sees only the reports UsersReportsPrev gives them (Prev=1), a group they may not see gone with all under it.
    <Fact>
    Public Sub ReportsList()
        Dim G1 = AddRep("G1", "node", 1), R1 = AddRep("R1", "AccMove", 2), R2 = AddRep("R2", "Gain", 2)
        Dim G2 = AddRep("G2", "node", 1), R3 = AddRep("R3", "ItemMove", 2), R4 = AddRep("R4", "Gard", 1)
        Global.SysReports.My.MySettings.Default.ReportsTreeState = "101"
        MySysUser.UserID = "3"
        MySysUser.IsAdmin = True
        Assert.Equal("0:التقارير+ 1:G1 2:R1+ 2:R2 1:G2 2:R3 1:R4", OpenedTree())

        MySysUser.IsAdmin = False
        Grant(3, G1) : Grant(3, R1) : Grant(3, R3) : Grant(3, R4) : Grant(3, R2, 0) : Grant(5, G2)
        Assert.Equal("0:التقارير+ 1:G1 2:R1+ 1:R4", OpenedTree())
        Assert.Empty(Boxes)
    End Sub

    ' A group the user may not see takes only the rows under it: a later group and its reports that the user may
    ' see stay.
    <Fact>
    Public Sub NonAdmin_HiddenGroupTakesOnlyItsOwnRows()
        Dim G1 = AddRep("G1", "node", 1), R1 = AddRep("R1", "AccMove", 2)
        Dim G2 = AddRep("G2", "node", 1), R2 = AddRep("R2", "Gard", 2)
        Global.SysReports.My.MySettings.Default.ReportsTreeState = ""
        MySysUser.UserID = "3"
        Grant(3, R1) : Grant(3, G2) : Grant(3, R2)
        Assert.Equal("0:التقارير 1:G2 2:R2", OpenedTree())
    End Sub

End Class

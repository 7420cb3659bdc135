Imports System.ComponentModel
Imports System.Reflection

''' <summary>
''' The reports list's jobs after it opens, driven as a user does: buttons, keys and the
''' grid; the modal dialogs the list opens (GetPass, ReportPrev, the file dialogs) are filled from a timer.
''' </summary>
<Collection("Db")>
Public Class ReportsListTests
    Inherits SysTest

    Const Sep As String = "‚" ' U+201A, the separator of CrData and QrData

    Public Sub New(ByVal Db As StandIn)
        MyBase.New(Db)
        UpdateDbFields() ' the program's start creates Reports and UsersReportsPrev
        Global.SysReports.My.Settings.ReportsTreeState = ""
        MySysUser.UserID = "1"
    End Sub

    Private Sub AddRep(ByVal Name As String, ByVal Cat As String, ByVal Level As Integer, Optional ByVal Cr As String = "", Optional ByVal Qr As String = "")
        Exec("Insert Into Reports (RepName, RepCat, CrData, QrData, TreeLevel) Values (@p0, @p1, @p2, @p3, @p4)", Name, Cat, Cr, Qr, Level)
    End Sub

    Private Function Open(Optional ByVal Admin As Boolean = True) As MainReportsList
        MySysUser.IsAdmin = Admin
        Dim F As New MainReportsList
        F.Show()
        Return F
    End Function

    ''' <summary>The rows under the root as "level name cat cr qr".</summary>
    Private Shared Function Shown(ByVal F As MainReportsList) As String()
        Return Enumerable.Range(1, F.fgReports.Rows.Count - 1).Select(Function(i) String.Join(" ", F.fgReports.Rows(i).Node.Level,
            F.fgReports(i, "RepName"), F.fgReports(i, "RepCat"), F.fgReports(i, "RepCrData"), F.fgReports(i, "RepQrData")).Trim()).ToArray()
    End Function

    ''' <summary>The Reports table in ID order, as Shown gives rows.</summary>
    Private Function Stored() As String()
        Dim L As New List(Of String)
        Using Con As New SqlConnection(SysDbConnection), Cmd As New SqlCommand("Select TreeLevel, RepName, RepCat, CrData, QrData From Reports Order By ID", Con)
            Con.Open()
            Using R = Cmd.ExecuteReader()
                While R.Read()
                    L.Add(String.Join(" ", R(0), R(1), R(2), R(3), R(4)).Trim())
                End While
            End Using
        End Using
        Return L.ToArray()
    End Function

    Private Shared Sub Raise(ByVal C As Object, ByVal Method As String, ByVal e As EventArgs)
        C.GetType().GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {e})
    End Sub

    Private Shared Sub Press(ByVal C As Control, ByVal Key As Keys)
        Raise(C, "OnKeyDown", New KeyEventArgs(Key))
    End Sub

    ''' <summary>While a test step runs, fills the first visible form Find gives (a modal dialog the step opens) with Fill.</summary>
    Private Shared Sub WithDialog(ByVal Find As Func(Of Form), ByVal Fill As Action(Of Form), ByVal Stepp As Action)
        Dim T As New Windows.Forms.Timer With {.Interval = 30}
        AddHandler T.Tick, Sub()
                               Dim D = Find()
                               If D IsNot Nothing AndAlso D.Visible Then
                                   T.Stop()
                                   Fill(D)
                               End If
                           End Sub
        T.Start()
        Stepp()
        T.Stop()
    End Sub

    Private Shared Function OpenOf(Of T As Form)() As Func(Of Form)
        Return Function() Application.OpenForms.OfType(Of T)().FirstOrDefault()
    End Function

    ''' <summary>Ctrl+D on the list; GetPass, when it opens, gets Key (default: the design key as the code computes it). True when it opened.</summary>
    Private Shared Function CtrlD(ByVal F As MainReportsList, Optional ByVal Key As String = Nothing) As Boolean
        Dim Asked = False
        WithDialog(OpenOf(Of GetPass)(), Sub(D)
                                           Asked = True
                                           DirectCast(D, GetPass).txtPass.Text = If(Key, "abc" & "DESIGN_KEY_PLACEHOLDER" & (Now.Minute + 2))
                                           DirectCast(D, GetPass).cmdOk.PerformClick()
                                       End Sub, Sub() Press(F, Keys.Control Or Keys.D))
        Return Asked
    End Function

    ''' <summary>Runs Stepp; the file dialog Dlg it opens gets FileName typed and its Open/Save button pressed (Mono's dialog).</summary>
    Private Shared Sub WithFile(ByVal Dlg As FileDialog, ByVal FileName As String, ByVal Stepp As Action)
        Dim Field = Function(N As String, T As Type) T.GetField(N, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dlg)
        WithDialog(Function() CType(Field("form", GetType(CommonDialog)), Form),
                   Sub(D)
                       CType(Field("fileNameComboBox", GetType(FileDialog)), ComboBox).Text = FileName
                       CType(Field("openSaveButton", GetType(FileDialog)), Button).PerformClick()
                   End Sub, Stepp)
    End Sub

    ''' <summary>Opens ReportPrev from the list's permissions button, ticks (clicks) the users Click, returns the users ticked on opening.</summary>
    Private Shared Function Prev(ByVal F As MainReportsList, ParamArray Click() As Integer) As Integer()
        Dim Ticked As New List(Of Integer)
        WithDialog(OpenOf(Of ReportPrev)(), Sub(D)
                                              Dim P = DirectCast(D, ReportPrev), C = P.fgUsers.Cols("Prev").Index
                                              For r = 1 To P.fgUsers.Rows.Count - 1
                                                  If P.fgUsers.GetCellCheck(r, C) = C1.Win.C1FlexGrid.CheckEnum.Checked Then Ticked.Add(CInt(P.fgUsers(r, "ID")))
                                                  If Click.Contains(CInt(P.fgUsers(r, "ID"))) Then P.fgUsers.StartEditing(r, C)
                                              Next
                                              If Click.Length > 0 Then P.cmdOk.PerformClick() Else P.cmdExit.PerformClick()
                                          End Sub, Sub() F.cmdPrev.PerformClick())
        Return Ticked.ToArray()
    End Function

    Private Sub LogInAs(ByVal Name As String, ByVal Pass As String)
        Dim L As New LogIn
        L.Show()
        L.txtUserName.Text = Name
        L.txtPassword.Text = Pass
        L.cmdOk.PerformClick()
        Assert.Equal(1357, LogInSuccess)
    End Sub

    Private Shared Function Opened() As Form()
        Return Application.OpenForms.Cast(Of Form)().Where(Function(x) TypeOf x Is ReportFilter OrElse TypeOf x Is FinalReports).ToArray()
    End Function

    ' Run, Enter and a double-click run the row's report: ReportFilter with the row's category and data strings, or
    ' FinalReports for the special categories; a group row or a report without a category runs nothing.
    <Fact>
    Public Sub RunReport()
        AddRep("G", "node", 1)
        AddRep("Moves", "AccMove", 2, "1" & Sep & "AccMove.rpt", "1" & Sep & "AccName")
        AddRep("Profit", "Gain", 2)
        AddRep("Draft", "", 2)
        Dim F = Open()
        F.fgReports.Row = 2
        F.cmdRun.PerformClick()
        Dim RF = DirectCast(Opened().Single(), ReportFilter)
        Assert.Equal({"AccMove", "1‚AccMove.rpt", "1‚AccName"}, {RF.MyJob, RF.MyCrData, RF.MyQrData})
        RF.Close()
        F.fgReports.Row = 3
        Press(F.fgReports, Keys.Enter)
        Assert.Equal("Gain", DirectCast(Opened().Single(), FinalReports).ReportType)
        Opened().Single().Close()
        F.fgReports.Row = 2
        Raise(F.fgReports, "OnDoubleClick", EventArgs.Empty)
        Assert.Equal("AccMove", DirectCast(Opened().Single(), ReportFilter).MyJob)
        Opened().Single().Close()
        For Each R In {1, 4}
            F.fgReports.Row = R
            F.cmdRun.PerformClick()
            Press(F.fgReports, Keys.Enter)
            Raise(F.fgReports, "OnDoubleClick", EventArgs.Empty)
            Assert.Empty(Opened())
        Next
    End Sub

    ' Expand and collapse all; Exit keeps the window size in DimsInfo.xml and the expand state in My.Settings, and the
    ' next opening restores both.
    <Fact>
    Public Sub ExpandCollapseExit()
        AddRep("G1", "node", 1)
        AddRep("A", "AccMove", 2)
        AddRep("G2", "node", 1)
        AddRep("B", "Gard", 2)
        Dim F = Open()
        Dim States = Function(X As MainReportsList) Enumerable.Range(0, 5).Select(Function(i) X.fgReports.Rows(i).Node.Collapsed).ToArray()
        F.cmdExpand.PerformClick()
        Assert.Equal({False, False, False, False}, States(F).Skip(1))
        F.cmdCollapse.PerformClick()
        Assert.Equal({True, True, True, True}, States(F).Skip(1))
        F.fgReports.Rows(1).Node.Collapsed = False
        F.Size = New Drawing.Size(640, 480)
        F.cmdExit.PerformClick()
        Assert.True(F.IsDisposed)
        Assert.Equal("640", SettingAtt(MySysPaths.DimsInfo, "//Forms/form[@name='MainReportsList'][@job='']", "w"))
        Assert.Equal("01000", Global.SysReports.My.Settings.ReportsTreeState)
        Dim F2 = Open()
        Assert.Equal(New Drawing.Size(640, 480), F2.Size)
        Assert.Equal({True, False, True, True, True}, States(F2))
    End Sub

    ' Ctrl+D asks an admin for the design key; the right key shows the design buttons and turns in-place renaming on
    ' (not on the root), a wrong key does nothing, Ctrl+D again leaves design mode without asking; a non-admin is not asked.
    <Fact>
    Public Sub DesignMode()
        AddRep("G", "node", 1)
        AddRep("A", "AccMove", 2)
        Dim F = Open()
        Dim Design = Function() {F.cmdSave.Visible, F.cmdDesign.Visible, F.cmdExport.Visible, F.cmdImport.Visible, F.fgReports.AllowEditing}
        Assert.True(CtrlD(F, "abcDESIGN_KEY_PLACEHOLDER"))
        Assert.Equal({False, False, False, False, False}, Design())
        Assert.True(CtrlD(F))
        Assert.Equal({True, True, True, True, True}, Design())
        F.fgReports.Row = 2
        Assert.True(F.fgReports.StartEditing(2, 0))
        F.fgReports.Editor.Text = "Moves"
        F.fgReports.FinishEditing()
        Assert.Equal({"Moves", "Moves"}, {F.fgReports(2, "RepName"), F.txtRepName.Text})
        Assert.False(F.fgReports.StartEditing(0, 0))
        Assert.False(CtrlD(F))
        Assert.Equal({False, False, False, False, False}, Design())
        F.Close()
        Dim F2 = Open(False)
        Assert.False(CtrlD(F2))
        Assert.False(F2.cmdDesign.Visible)
    End Sub

    ' The design panel lists the categories, for the chosen one the report files "<category>.*" under ReportsPath (with
    ' their titles) and its field list; ticks and the two boxes write the row's CrData and QrData, and show again.
    <Fact>
    Public Sub DesignPanel()
        Dim RepDir = Path.Combine(AppDir, "Reports")
        Directory.CreateDirectory(Path.Combine(RepDir, "Sub"))
        File.WriteAllText(Path.Combine(RepDir, "AccMove.rpt"), "Moves A" & vbLf & "SqlCat:AccMove")
        File.WriteAllText(Path.Combine(RepDir, "Sub", "AccMove.Wide.rpt"), "Moves B")
        File.WriteAllText(Path.Combine(RepDir, "AccMoveX.rpt"), "Other")
        File.WriteAllText(Path.Combine(RepDir, "Gard.rpt"), "Count")
        MySysPaths.ReportsPath = RepDir
        AddRep("G", "node", 1)
        AddRep("R", "", 2)
        Dim F = Open()
        CtrlD(F)
        F.fgReports.Row = 2
        F.cmdDesign.PerformClick()
        Assert.True(F.panDesign.Visible)
        Assert.Equal(14, F.comRepCats.ListCount)
        F.comRepCats.SelectedIndex = 1
        Assert.Equal("AccMove", F.fgReports(2, "RepCat"))
        Dim Forms = Enumerable.Range(0, F.fgReportForms.Rows.Count).Select(Function(i) F.fgReportForms(i, "RepLabel") & "|" & F.fgReportForms(i, "RepName")).OrderBy(Function(x) x).ToArray()
        Assert.Equal({"Moves A|AccMove.rpt", "Moves B|Sub/AccMove.Wide.rpt"}, Forms)
        Dim Fields = New ReportFilter().Get_Q_fieldsList("AccMove").Select(Function(x) x.ColName).ToArray()
        Assert.Equal(Fields, Enumerable.Range(0, F.fgQueryFields.Rows.Count).Select(Function(i) CStr(F.fgQueryFields(i, "FieldName"))))
        Dim Wide = Enumerable.Range(0, 2).Single(Function(i) F.fgReportForms(i, "RepName") = "Sub/AccMove.Wide.rpt")
        F.fgReportForms.StartEditing(Wide, 0)
        Assert.Equal("0‚Sub/AccMove.Wide.rpt", F.fgReports(2, "RepCrData"))
        F.chCrOk.Checked = True
        F.fgQueryFields.StartEditing(0, 0)
        F.fgQueryFields.StartEditing(2, 0)
        F.chQrOk.Checked = True
        Assert.Equal({"1‚Sub/AccMove.Wide.rpt", "1‚" & Fields(0) & "‚" & Fields(2)}, {F.fgReports(2, "RepCrData"), F.fgReports(2, "RepQrData")})
        F.fgReports.Row = 1
        Assert.False(F.gbRepCat.Visible)
        F.fgReports.Row = 2
        Assert.Equal({True, True}, {F.chCrOk.Checked, F.chQrOk.Checked})
        Assert.Equal({Wide}, Enumerable.Range(0, 2).Where(Function(i) F.fgReportForms.GetCellCheck(i, 0) = C1.Win.C1FlexGrid.CheckEnum.Checked))
        F.comRepCats.SelectedIndex = 11
        Assert.Equal("Gain", F.fgReports(2, "RepCat"))
        Assert.False(F.tabMain.Visible)
    End Sub

    ' New group (one level deeper), new report (child of a group, sibling of a report), delete (a group with children
    ' refused), move first/down/last/up among siblings, copy and paste a report's settings, rename.
    <Fact>
    Public Sub EditTree()
        AddRep("G", "node", 1)
        AddRep("A", "AccMove", 2, "1‚AccMove.rpt", "0‚AccName")
        AddRep("B", "Gard", 2)
        AddRep("C", "B_Items", 2)
        Dim F = Open()
        CtrlD(F)
        F.cmdDesign.PerformClick()
        F.fgReports.Row = 1
        F.cmdNewGroup.PerformClick()
        F.fgReports.Row = 2
        F.cmdNewReport.PerformClick()
        F.fgReports.Row = 4
        F.cmdNewGroup.PerformClick()
        F.cmdNewReport.PerformClick()
        Assert.Equal({"1 G node", "2 مجموعة جديدة node", "3 تقرير جديد", "2 A AccMove 1‚AccMove.rpt 0‚AccName", "2 تقرير جديد", "2 B Gard", "2 C B_Items"}, Shown(F))
        Dim Before = Shown(F)
        F.fgReports.Row = 2
        F.cmdDel.PerformClick()
        Assert.Equal(Before, Shown(F))
        F.fgReports.Row = 3
        F.cmdDel.PerformClick()
        F.fgReports.Row = 2
        F.cmdDel.PerformClick()
        Dim Names = Function() String.Join(",", Enumerable.Range(1, F.fgReports.Rows.Count - 1).Select(Function(i) F.fgReports(i, "RepName")))
        Assert.Equal("G,A,تقرير جديد,B,C", Names())
        F.fgReports.Row = 5
        F.cmdMoveFirst.PerformClick()
        Assert.Equal("G,C,A,تقرير جديد,B", Names())
        F.cmdMoveDown.PerformClick()
        Assert.Equal("G,A,C,تقرير جديد,B", Names())
        F.cmdMoveLast.PerformClick()
        Assert.Equal("G,A,تقرير جديد,B,C", Names())
        F.cmdMoveUp.PerformClick()
        Assert.Equal("G,A,تقرير جديد,C,B", Names())
        F.fgReports.Row = 2
        F.cmdCopy.PerformClick()
        F.fgReports.Row = 3
        F.cmdPast.PerformClick()
        F.txtRepName.Text = "D"
        Assert.Equal("2 D AccMove 1‚AccMove.rpt 0‚AccName", Shown(F)(2))
    End Sub

    ' Save empties Reports and writes the rows again in tree order with their levels; the list read back is the same.
    <Fact>
    Public Sub Save()
        AddRep("G", "node", 1)
        AddRep("A", "AccMove", 2, "1‚AccMove.rpt", "1‚AccName")
        AddRep("B", "Gard", 2)
        AddRep("T", "TrialBalance", 1)
        Exec("Insert Into UsersReportsPrev (UserID, ReportID, Prev) Values (2, 3, 1), (3, 4, 1)")
        Dim F = Open()
        CtrlD(F)
        F.cmdDesign.PerformClick()
        F.fgReports.Row = 3
        F.cmdMoveUp.PerformClick()
        F.fgReports.Row = 1
        F.cmdNewGroup.PerformClick()
        F.fgReports.Row = 2
        F.txtRepName.Text = "H"
        F.cmdSave.PerformClick()
        Assert.Empty(Boxes)
        Dim OnScreen = Shown(F)
        Assert.Equal({"1 G node", "2 H node", "2 B Gard", "2 A AccMove 1‚AccMove.rpt 1‚AccName", "1 T TrialBalance"}, OnScreen)
        Assert.Equal(OnScreen, Stored())
        Assert.Equal({"1", "2", "3", "4", "5"}, Enumerable.Range(1, 5).Select(Function(i) CStr(F.fgReports(i, "RepID"))))
        ' B keeps ID 3; T, renumbered from 4 to 5, keeps its user.
        Assert.Equal({"3", "5"}, {CStr(Exec("Select ReportID From UsersReportsPrev Where UserID=2")), CStr(Exec("Select ReportID From UsersReportsPrev Where UserID=3"))})
        F.Close()
        Assert.Equal(OnScreen, Shown(Open()))
    End Sub

    ' Export writes one line a Reports row, fields split by "–"; Import into an empty database gives the same tree.
    <Fact>
    Public Sub ExportImport()
        AddRep("G", "node", 1)
        AddRep("A", "AccMove", 2, "1‚AccMove.rpt", "1‚AccName‚Debit")
        AddRep("P", "Balance", 1)
        Dim F = Open()
        CtrlD(F)
        Dim FileName = Path.Combine(AppDir, "reports.txt")
        WithFile(F.sfdGetFileToSave, FileName, Sub() F.cmdExport.PerformClick())
        Assert.Equal({"G–node–––1", "A–AccMove–1‚AccMove.rpt–1‚AccName‚Debit–2", "P–Balance–––1"}, File.ReadAllLines(FileName))
        Dim Before = Shown(F)
        F.Close()
        SysDbConnection = Db.Connection(DbName & "b")
        UpdateDbFields()
        Dim F2 = Open()
        Assert.Empty(Shown(F2))
        CtrlD(F2)
        WithFile(F2.ofdGetFileToLoad, FileName, Sub() F2.cmdImport.PerformClick())
        Assert.Empty(Boxes)
        Assert.Equal(Before, Shown(F2))
        Assert.Equal(Before, Stored())
    End Sub

    ' An admin ticks users in ReportPrev, OK writes UsersReportsPrev, reopening shows the ticks; the context menu copies
    ' one report's users onto another and onto a group's direct children; a user who logs in then sees those reports.
    <Fact>
    Public Sub Permissions()
        Exec("Insert Into Users (ID, Name, Password, UserIsSupervisor) Values (1, 'Admin', 'a', 1), (2, 'Sara', 's', 0), (3, 'Omar', 'o', 0)")
        AddRep("G", "node", 1)
        AddRep("A", "AccMove", 2)
        AddRep("B", "Gard", 2)
        AddRep("C", "Gard", 1)
        LogInAs("Admin", "a")
        Dim F = Open(MySysUser.IsAdmin)
        Assert.True(F.cmdPrev.Visible)
        F.fgReports.Row = 2
        Assert.Empty(Prev(F, 2))
        Assert.Equal("2", CStr(Exec("Select UserID From UsersReportsPrev Where ReportID=2 And Prev=1")))
        F.fgReports.Row = 3
        Assert.Empty(Prev(F))
        F.fgReports.Row = 2
        Assert.Equal({2}, Prev(F))
        F.cmsAction.Items("CopyPrev").PerformClick()
        F.fgReports.Row = 1
        F.cmsAction.Items("PastPrev").PerformClick()
        F.cmsAction.Items("ApplyPrevToChildren").PerformClick()
        F.fgReports.Row = 3
        Assert.Equal({2}, Prev(F))
        F.Close()
        LogInAs("Sara", "s")
        Assert.Equal({"1 G node", "2 A AccMove", "2 B Gard"}, Shown(Open(MySysUser.IsAdmin)))
        LogInAs("Omar", "o")
        Assert.Empty(Shown(Open(MySysUser.IsAdmin)))
    End Sub

    ' The "flag‚name‚name" strings: the panel shows the flag in its box and ticks the names it lists (names not offered are
    ' dropped), viewing a row writes nothing back, and the first change writes the string anew; an empty string ticks nothing.
    <Fact>
    Public Sub Rules_DataStrings()
        Dim Fields = New ReportFilter().Get_Q_fieldsList("AccMove").Select(Function(x) x.ColName).ToArray()
        AddRep("A", "AccMove", 1, "1‚Gone.rpt‚AccMove.rpt", "0‚" & Fields(1))
        AddRep("B", "AccMove", 1)
        Dim F = Open()
        CtrlD(F)
        F.fgReports.Row = 1
        F.cmdDesign.PerformClick()
        Dim Ticks = Function(G As C1.Win.C1FlexGrid.C1FlexGrid) Enumerable.Range(0, G.Rows.Count).Where(Function(i) G.GetCellCheck(i, 0) = C1.Win.C1FlexGrid.CheckEnum.Checked).ToArray()
        Assert.Equal({True, False}, {F.chCrOk.Checked, F.chQrOk.Checked})
        Assert.Equal({0}, Ticks(F.fgReportForms))
        Assert.Equal({1}, Ticks(F.fgQueryFields))
        Assert.Equal({"1‚Gone.rpt‚AccMove.rpt", "0‚" & Fields(1)}, {F.fgReports(1, "RepCrData"), F.fgReports(1, "RepQrData")})
        F.fgReportForms.StartEditing(0, 0)
        Assert.Equal({"1", "0‚" & Fields(1)}, {F.fgReports(1, "RepCrData"), F.fgReports(1, "RepQrData")})
        F.fgReports.Row = 2
        Assert.Equal({False, False}, {F.chCrOk.Checked, F.chQrOk.Checked})
        Assert.Empty(Ticks(F.fgReportForms))
        Assert.Empty(Ticks(F.fgQueryFields))
    End Sub

    ' Tree levels: each row sits under the nearest shallower row above it (level 0 beside the root); what may be done
    ' follows the row: nothing on the root, no Run or copy on a group, no delete of a group with children, no new group
    ' under a report, no Run without a category.
    <Fact>
    Public Sub Rules_TreeLevels()
        AddRep("G", "node", 1)
        AddRep("H", "node", 2)
        AddRep("A", "AccMove", 3)
        AddRep("E", "node", 1)
        AddRep("Z", "", 0)
        Dim F = Open()
        Dim Parents = Enumerable.Range(1, 5).Select(Function(i) F.fgReports.Rows(i).Node.Parent?.Row.Index).ToArray()
        Assert.Equal(New Integer?() {0, 1, 2, 0, Nothing}, Parents)
        Dim Actions = Function(R As Integer)
                          F.fgReports.Row = R
                          Return String.Join("", {F.cmdRun, F.cmdDel, F.cmdNewGroup, F.cmdCopy, F.cmdPast, F.cmdMoveUp}.Select(Function(b) If(b.Enabled, "1", "0")))
                      End Function
        Assert.Equal({"001000", "001001", "001001", "110111", "011001", "010111"}, Enumerable.Range(0, 6).Select(Actions))
    End Sub

    ' A user who is not an admin gets no permissions button and no context menu, even on a report granted to him.
    <Fact>
    Public Sub Rules_NonAdmin()
        AddRep("A", "AccMove", 1)
        Exec("Insert Into UsersReportsPrev (UserID, ReportID, Prev) Values (1, 1, 1)")
        Dim F = Open(False)
        Assert.Equal({"1 A AccMove"}, Shown(F))
        Assert.False(F.cmdPrev.Visible)
        F.fgReports.Row = 1
        Dim e As New CancelEventArgs
        Raise(F.cmsAction, "OnOpening", e)
        Assert.True(e.Cancel)
    End Sub
End Class

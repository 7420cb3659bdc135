' Lets the user choose which users may access the report whose ID is in the shared MyReportID, so
' that field must be set before the form loads. On load, FillUsers puts every row of the Users
' table into fgUsers, unchecked, then checks the rows whose IDs SysMain.GetReportPrev returns. OK
' collects the IDs of the checked rows and passes them to SysMain.SaveReportPrev. Exit stores the
' form and grid sizes but not the choices.
Imports C1.Win.C1FlexGrid
Imports System.Data.SqlClient

Public Class ReportPrev

    Public Shared MyReportID As Integer
    Public Shared MyReportPrev As String

    Dim ttpMain As New ToolTip

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click

        SysMain.SaveFormDims(Me, "")
        SysMain.SaveGridDims(fgUsers, Me.Name, "")

        Me.Close()

    End Sub

    Private Sub Prev_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = TranslationLib.Trans("صلاحيات المستخدمين", Nothing)
        Me.Icon = My.Resources.Reports

        TranslationLib.SetFormlanguage(Me)
        FillUsers()

        ttpMain.SetToolTip(cmdExit, TranslationLib.Trans("خروج", Nothing))
        ttpMain.SetToolTip(cmdOk, TranslationLib.Trans("تحديد", Nothing))

    End Sub

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click

        Dim myAllowedUsers As New List(Of Integer)

        ' Row 0 is the header, so user rows start at 1.
        For lRow As Integer = 1 To fgUsers.Rows.Count - 1
            If fgUsers.GetCellCheck(lRow, fgUsers.Cols("Prev").Index) = C1.Win.C1FlexGrid.CheckEnum.Checked Then
                ' Val turns the ID cell text into a number, so non-numeric text becomes 0.
                myAllowedUsers.Add(CInt(Val(fgUsers(lRow, "ID"))))
            End If
        Next

        SysMain.SaveReportPrev(myAllowedUsers, MyReportID)

        Me.Close()

    End Sub

    Private Sub FillUsers()
        Dim Conn As New SqlConnection
        Dim Cmd As New SqlCommand

        ' Cutting the grid back to its header row stops a reload from adding every user a second
        ' time.
        fgUsers.Rows.Count = 1

        ' Only the Prev check column stays editable, so the ID and name shown for each row match
        ' the database.
        fgUsers.Cols("ID").AllowEditing = False
        fgUsers.Cols("User").AllowEditing = False

        Try
            Conn.ConnectionString = SysMain.SysDbConnection
            Conn.Open()
            Cmd.Connection = Conn

            Cmd.CommandText = "Select ID, Name FROM Users Order By ID "

            Dim dr As SqlDataReader = Cmd.ExecuteReader
            While dr.Read
                ' Each item joins a column name and its value with the same separator character,
                ' and Prev starts False so only allowed users end up checked.
                SysMain.fgAddItem(fgUsers, New String() {"ID" & ChrW(8218) & dr("ID"),
                                          "User" & ChrW(8218) & dr("Name"),
                                          "Prev" & ChrW(8218) & False})
            End While
            dr.Close()

            Dim myAllowedUsers As New List(Of Integer)
            myAllowedUsers = SysMain.GetReportPrev(MyReportID)

            For idx As Integer = 0 To myAllowedUsers.Count - 1
                For lRow As Integer = 1 To fgUsers.Rows.Count - 1
                    ' For each allowed ID the rows are scanned until the first match, then Exit
                    ' For moves on; an allowed ID with no user row is ignored.
                    If Val(fgUsers(lRow, "ID")) = myAllowedUsers(idx) Then
                        fgUsers.SetCellCheck(lRow, fgUsers.Cols("Prev").Index, C1.Win.C1FlexGrid.CheckEnum.Checked)
                        Exit For
                    End If
                Next
            Next

        Catch ex As Exception
            ' On failure the message is shown and the grid keeps whatever rows were added before
            ' the error.
            SysMain.SayErr(ex.Message)
        Finally
            ' The Finally block releases the command and connection whether the load succeeded or
            ' failed.
            Cmd.Dispose()
            Conn.Close()
            Conn.Dispose()
        End Try

    End Sub
End Class

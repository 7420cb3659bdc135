' Shows a lookup grid filled from a SQL query and returns values from the row the user picks. The
' caller sets MyJob, MySQL, MyListInfo, MyRetFlds and MyDefaultCol before the form loads. On load,
' LoadHelpData builds one column per MyListInfo entry and then reads the query rows into those
' columns by field name. The search box looks in whichever grid column is current. OK or Enter
' adds the MyRetFlds values to MyRetValues, while Exit or Escape sets MyExitType to "Cancel"
' instead, and both paths save the layout under MyJob.
Imports CrystalDecisions.CrystalReports.Engine
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1List
Imports CrystalDecisions.Shared
Imports C1.Win.C1Input
Imports C1.Win.C1Command

Public Class ReportFilterHelp
    Public Class ColInfo
        Public Field As String
        Public Header As String
        Public Type As String
        Public IsVisible As Boolean

        Public Sub New(fField As String,
                       fHeader As String,
                       fType As String,
                       fIsVisible As Boolean)
            Field = fField
            Header = fHeader
            Type = fType
            IsVisible = fIsVisible
        End Sub

    End Class

    Public MyJob As String
    Public MySQL As String
    Public MyListInfo As String
    Public MyRetFlds As String
    Public MyDefaultCol As String
    ''' <summary>
    ''' Only the Exit path changes this, so after OK it is still empty.
    ''' </summary>
    Public MyExitType As String = ""
    Public MyRetValues As New List(Of String)

    Dim ttpMain As ToolTip = New ToolTip

    'Exit without value
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        'Save form layout
        SaveFormDims(Me, MyJob)
        SaveGridDims(fgMain, Me.Name, MyJob)

        MyExitType = "Cancel"
        Me.Close()
    End Sub

    Private Sub ReportFilterHelp_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'Call translation method
        Me.Text = TranslationLib.Trans("Help")

        LoadHelpData()
        'Load form layout
        LoadFormDims(Me, MyJob)
        LoadGridDims(fgMain, Me.Name, MyJob)
        ' The second tab is hidden and the tab strip is turned off, so only the grid page is ever
        ' shown.
        tabMain.TabPages(1).TabVisible = False
        tabMain.SelectedIndex = 0
        tabMain.ShowTabs = False
        ttpMain.SetToolTip(cmdOk, "OK")
        ttpMain.SetToolTip(cmdExit, "Exit")
    End Sub

    Private Sub LoadHelpData()
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim colInfos As New List(Of ColInfo)
        Dim fldSplit As List(Of String)
        Dim r As Integer
        Dim c As Integer
        Dim defaultColIndex As Integer = -1

        ' Each "="-separated entry is one column; StrPart pieces 1, 2, 3 and 4 give the field,
        ' header, visibility and type.
        fldSplit = MyListInfo.Split("=").ToList
        For c = 0 To fldSplit.Count - 1
            colInfos.Add(New ColInfo(StrPart(fldSplit(c), 1, ",").Trim,
                                    StrPart(fldSplit(c), 2, ",").Trim,
                                    StrPart(fldSplit(c), 4, ",").Trim,
                                    IIf(StrPart(fldSplit(c), 3, ",").Trim = "", True, Val(StrPart(fldSplit(c), 3, ",").Trim) <> 0)))
        Next

        'Create columns
        fgMain.Cols.Count = colInfos.Count
        For c = 0 To fgMain.Cols.Count - 1
            ' Rows are later written by this column name, so each field must also be a column
            ' returned by MySQL.
            fgMain.Cols(c).Name = colInfos(c).Field
            fgMain.Cols(c).Visible = colInfos(c).IsVisible
            fgMain.Cols(c).TextAlignFixed = 4
            fgMain(0, c) = colInfos(c).Header
            ' Only type "n" is numeric; any other type, including blank, is stored as text.
            If colInfos(c).Type = "n" Then
                fgMain.Cols(c).DataType = GetType(Double)
                fgMain.Cols(c).TextAlign = 4
            Else
                fgMain.Cols(c).DataType = GetType(String)
            End If

            If colInfos(c).Field = MyDefaultCol Then defaultColIndex = c
        Next

        ' Row 0 holds the headers, so data rows start at 1.
        fgMain.Rows.Count = 1
        fgMain.BeginUpdate()

        Try
            cn.ConnectionString = SysDbConnection
            cn.Open()
            cmd.Connection = cn
            cmd.CommandText = MySQL
            dr = cmd.ExecuteReader

            'Read Items
            While dr.Read()
                fgMain.AddItem("")
                r = fgMain.Rows.Count - 1

                For c = 0 To colInfos.Count - 1
                    If colInfos(c).Type = "n" Then
                        fgMain(r, colInfos(c).Field) = SafeN(dr(colInfos(c).Field))
                    Else
                        fgMain(r, colInfos(c).Field) = SafeS(dr(colInfos(c).Field))
                    End If
                Next
            End While

            dr.Close()
            cmd.Dispose()
            cn.Close()

            fgMain.Select()
            fgMain.Select()
            ' If MyDefaultCol matches no field, column 0 becomes the search column.
            fgMain.Col = IIf(defaultColIndex = -1, 0, defaultColIndex)
            txtSearch.Select()
        Catch ex As Exception
            SayErr(ex.Message)
        Finally
            ' The grid redraw resumes and the reader and connection are closed even when the query
            ' fails.
            fgMain.EndUpdate()
            If dr IsNot Nothing Then dr.Close()
            cmd.Dispose()
            cn.Close()
        End Try
    End Sub

    'Exit with values
    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        ' Row 0 is the header row, so nothing is returned unless a data row is selected.
        If fgMain.Row <= 0 Then Exit Sub

        Dim flds As New List(Of String)
        flds = MyRetFlds.Split("=").ToList
        For i As Integer = 0 To flds.Count - 1
            ' Values are appended in MyRetFlds order, using only the first comma piece of each
            ' entry as the column name.
            MyRetValues.Add(fgMain(fgMain.Row, StrPart(flds(i), 1, ",").Trim))
        Next

        'Save form layout
        SaveFormDims(Me, MyJob)
        SaveGridDims(fgMain, Me.Name, MyJob)
        Me.Close()
    End Sub

    Private Sub fgMain_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles fgMain.AfterRowColChange
        ' The header cell of the current column is highlighted, which shows the user which column
        ' the search box will search.
        fgMain.SetCellStyle(0, e.OldRange.c1, fgMain.Styles.Normal)
        fgMain.SetCellStyle(0, e.NewRange.c1, fgMain.Styles.Highlight)
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As EventArgs) Handles txtSearch.TextChanged
        GeneralLib.FindGridItem(fgMain, fgMain.Col, txtSearch.Text)
    End Sub

    Private Sub fgMain_KeyDown(sender As Object, e As KeyEventArgs) Handles fgMain.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                cmdOk.PerformClick()

            Case Keys.Up
                ' Pressing Up on the first data row moves focus back to the search box, and Down
                ' there returns to the grid.
                If fgMain.Row = 1 Then txtSearch.Select()

        End Select
    End Sub

    Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
        If e.KeyCode = Keys.Down Then fgMain.Select()
    End Sub

    Private Sub ReportFilterHelp_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Escape follows the same path as the Exit button, including saving the layout and setting
        ' the cancel flag.
        If e.KeyCode = Keys.Escape Then cmdExit.PerformClick()

    End Sub

End Class

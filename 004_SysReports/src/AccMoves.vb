Imports C1.Win.C1FlexGrid
Imports System.Data.SqlClient

Public Class AccMoves
    Public MyAccID As Integer
    Public MyFilter As String
    Private ttpMain As ToolTip = New ToolTip
    Dim FormIsEditable As Boolean

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Persists the window size and grid column layout, which Form_Load restores through
    ''' LoadFormDims and LoadGridDims before the data is filled.
    ''' </summary>
    Private Sub B_Branches_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveFormDims(Me, "")
        SaveGridDims(fgMain, Me.Name, "")
    End Sub

    Private Sub cmdExport_Click(sender As Object, e As EventArgs) Handles cmdExport.Click
        ExportGridToExcel(fgMain)
    End Sub

    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Trans("حركة الحساب", Nothing)

        ' These ID columns stay hidden but keep their values in each row; OpenVoucher_Click reads
        ' BatchID from the selected row.
        fgMain.Cols("MasterID").Visible = False
        fgMain.Cols("BatchID").Visible = False
        fgMain.Cols("CurID").Visible = False

        ' Only the fixed header rows may merge, so repeated values in data rows stay in separate
        ' cells.
        fgMain.AllowMerging = AllowMergingEnum.FixedOnly
        fgMain.AllowMergingFixed = AllowMergingEnum.FixedOnly
        fgMain.Rows(0).AllowMerging = True

        LoadFormDims(Me, "")
        LoadGridDims(fgMain, Me.Name, "")

        InitData()

        'Tool Tip
        ttpMain.SetToolTip(cmdOpen, _Open)
        ttpMain.SetToolTip(cmdExport, _Export)
        ttpMain.SetToolTip(cmdExit, _Exit)

    End Sub

    ''' <summary>
    ''' Resets the grid to its single header row and then adds one row per movement of MyAccID,
    ''' keeping a running balance along the sort order.
    ''' </summary>
    Private Sub InitData()
        Dim myConnection As New SqlConnection
        Dim myCommand As New SqlCommand
        Dim myReader As SqlDataReader

        Dim MyBalance As Double = 0
        fgMain.Rows.Count = 1
        ' Takes AccType from the parent account, the row whose Code1 matches and whose Code2 is 0,
        ' not from the account itself.
        Dim MyActType As Long = GetData("Select ACT.AccType From Accounts Left Join (Select Code1 As C1, AccType From Accounts Where Code2=0) As ACT On Accounts.Code1=ACT.C1 Where ID=" & MyAccID)
        Dim MyOrder As String = " Order By MoveDate"
        ' For type 1, credits sort before debits on the same date; for any other type, debits sort
        ' first, so the running balance follows that order.
        If MyActType = 1 Then
            MyOrder = " Order By MoveDate, Credit Desc, Debit Desc"
        Else
            MyOrder = " Order By MoveDate, Debit Desc, Credit Desc"
        End If
        Try
            myConnection.ConnectionString = SysDbConnection
            myConnection.Open()
            myCommand.Connection = myConnection
            ' MyFilter is pasted directly after the account condition, so it must begin with a
            ' connective such as And.
            myCommand.CommandText = "Select AccMoveMaster.ID As MasterID, IsNull(AccMoveBatch.ID,0) As BatchID, AccMoveInfo.MoveDate, Debit, Credit, Round(Debit*CurRate,2) As EqDebit, Round(Credit*CurRate,2) As EqCredit,        IsNull(DocNo,'') As DocNo, CurID, CurRate, IsNull(AccMoveMaster.Note,'') As MasterNote, Curency.[Sign] As CurSign, Curency.[Name] As CurName     FROM AccMoveMaster          Left JOIN AccMoveInfo ON AccMoveInfo.ID = AccMoveMaster.MoveInfoID          Left JOIN AccMoveBatch ON AccMoveInfo.BatchID = AccMoveBatch.ID          Left JOIN Curency ON AccMoveMaster.CurID = Curency.ID          Left Join Accounts On AccMoveMaster.AccID = Accounts.ID " & _
                String.Format("    Where (AccMoveMaster.AccID={0}) {1} ", MyAccID, MyFilter) & MyOrder

            myReader = myCommand.ExecuteReader()
            Do While myReader.Read
                ' For type 2 the balance grows by the rounded debit minus credit, both multiplied
                ' by CurRate; otherwise by credit minus debit. For example, Debit 100 at rate 1.5
                ' adds 150 for type 2 and subtracts 150 for other types.
                MyBalance += IIf(MyActType = 2, Math.Round(myReader("Debit") * myReader("CurRate"), 2) - Math.Round(myReader("Credit") * myReader("CurRate"), 2), Math.Round(myReader("Credit") * myReader("CurRate"), 2) - Math.Round(myReader("Debit") * myReader("CurRate"), 2))
                ' Each argument is a column name and its value joined by the separator character
                ' ‚, and Balance stores the running total after this row.
                fgAddItem(fgMain, "MasterID‚" & myReader("MasterID"), "BatchID‚" & myReader("BatchID"), "Date‚" & SafeDate(myReader("MoveDate"), "", "yyyy/MM/dd"), "Debit‚" & Math.Round(myReader("Debit"), 2), "Credit‚" & Math.Round(myReader("Credit"), 2), "CurID‚" & myReader("CurID"), "CurSign‚" & myReader("CurSign"), "CurRate‚" & myReader("CurRate"), "EqDebit‚" & Math.Round(myReader("Debit") * myReader("CurRate"), 2), "EqCredit‚" & Math.Round(myReader("Credit") * myReader("CurRate"), 2), "Balance‚" & MyBalance, "DocNo‚" & myReader("DocNo"), "Desc‚" & myReader("MasterNote"))

            Loop
            myReader.Close()
            myCommand.Dispose()
            myConnection.Close()
        Catch ex As Exception
            SayErr(ex.Message)
        Finally
            ' The reader is checked for Nothing because an error before ExecuteReader leaves it
            ' unset.
            If myReader IsNot Nothing Then myReader.Close()
            myCommand.Dispose()
            myConnection.Close()
        End Try

    End Sub

    Private Sub OpenVoucher_Click(sender As Object, e As EventArgs) Handles cmdOpen.Click, fgMain.DoubleClick
        ' Row 0 is the header row, so the action needs a selected data row.
        If fgMain.Row < 1 Then Exit Sub

        Dim BatchID As Integer = fgMain(fgMain.Row, "BatchID")
        ' Movements without a batch have BatchID 0 because of the IsNull in the query, so no
        ' voucher is opened for them.
        If BatchID > 0 Then
            OpenVoucher(BatchID)
        End If

    End Sub

End Class

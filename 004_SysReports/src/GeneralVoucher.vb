' Edits one accounting batch voucher: a header of date, document number, serial type, serial and
' note above a grid of debit and credit lines. Form_Load builds the header and grid combos,
' restores saved layout, then LoadVoucher either seeds a blank entry (MyID 0) or reads the batch
' head and its lines from the database. CalcRow converts each line to equivalent amounts, ValidRow
' decides which lines count, and ShowCounts totals them into the fgInfo summary grid. Row
' navigation and FixSerials carry serial numbers down from earlier lines so that consecutive lines
' group into one entry.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Public Class GeneralVoucher
    Public MyID As Integer      ' Batch ID to edit or default 0 to add
    Public IsReadOnly As Boolean
    Dim ttpMain As New ToolTip
    Dim FormIsLoading As Boolean = True

    ''' <summary>
    ''' Saves the same four layouts that Form_Load restores, keyed by the form name, so the next
    ''' opening reopens with the same sizes.
    ''' </summary>
    Private Sub Form_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveFormDims(Me, "")
        SaveGridDims(fgMain, Me.Name, "")
        SaveSplitDims(spltMain, Me.Name, "")
        SaveIgDims(igFilter, Me.Name, "")
    End Sub
    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub
    Private Sub Form_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = Trans(" قيد حسابات ", Nothing)
        fgMain.Cols("ID").Visible = False
        fgMain.Cols("AccID").Visible = False
        ' Row 0 is the fixed header, so a new voucher starts with 50 editable lines; LoadVoucher
        ' cuts this back to the header when it reads an existing batch.
        fgMain.Rows.Count = 51
        fgMain.AllowMerging = AllowMergingEnum.FixedOnly
        fgMain.AllowMergingFixed = AllowMergingEnum.FixedOnly
        fgMain.Rows(0).AllowMerging = True
        ' Both combo queries alias the key as fID and the text as fName; LoadVoucher puts the raw
        ' ID into AccName and CurSign, and these lists supply the matching name or sign.
        SetFgComboListDB(fgMain.Cols("AccName"), "SELECT ID As fID, [Name] As fName FROM Accounts Order By [Name] ", Nothing, 0)
        SetFgComboListDB(fgMain.Cols("CurSign"), "SELECT ID As fID, [Sign] As fName FROM Curency Where ID<=5 ", Nothing, 0)

        ' The header rows must exist before LoadIgDims restores their layout and before
        ' LoadVoucher writes values into them.
        InitHeader()
        LoadFormDims(Me, "")
        LoadGridDims(fgMain, Me.Name, "")
        LoadSplitDims(spltMain, Me.Name, "")
        LoadIgDims(igFilter, Me.Name, "")
        ' A negative MyID skips loading, which leaves the header and grid empty.
        If MyID >= 0 Then
            LoadVoucher()
        End If
        FormIsLoading = False
        ShowCounts()
        ttpMain.SetToolTip(cmdPrint, _Print)
        ttpMain.SetToolTip(cmdExit, _Exit)

    End Sub
    Private Sub InitHeader()

        igFilter.SideColWidth1 = 90
        igFilter.SideColWidth2 = 70
        igFilter.AddRow("id", "", "x", Trans("معرف", Nothing), "", "", "New", "", "", "")
        igFilter.AddRow("date", "date", "d", Trans("التاريخ", Nothing), "", "", "New", "", "", "")
        igFilter.AddRow("doc_no", "", "s", Trans("ر. مستند", Nothing), "", "", "New", "", "", "")
        igFilter.AddRow("ser_type", "", "ser_type", Trans("المسلسل", Nothing), Trans("النوع", Nothing), "", "New", "", "", "")
        ' The serial type is fixed once a saved batch is opened (MyID above 0) and can be edited
        ' only on a new voucher.
        igFilter.SetRowReadOnly("ser_type", MyID > 0)

        igFilter.AddRow("ser", "", "x", Trans("المسلسل", Nothing), Trans("القيمة", Nothing), "", "New", "", "", "")
        igFilter.AddRow("desc", "", "s", Trans("ملاحظات", Nothing), "", "", "New", "", "", "")

    End Sub
    Private Sub LoadVoucher()

        Dim Conn As New SqlClient.SqlConnection
        Dim cmd As New SqlClient.SqlCommand
        Dim MyReader As SqlClient.SqlDataReader = Nothing
        Dim OldInfoID As Integer = 0
        Dim BatchNo As Short

        ' A new voucher gets today's date in the header and serial 1 with today's date on the
        ' first two lines, ready for one debit and one credit line.
        If MyID = 0 Then
            igFilter.SetRowValue("id", "New Voucher", True)
            igFilter.SetRowValue("date", SafeDate(Now.Date, "", "yyyy/MM/dd"), True)
            fgMain(1, "Ser") = 1
            fgMain(1, "Date") = SafeDate(Now.Date, "", "yyyy/MM/dd")
            fgMain(2, "Ser") = 1
            fgMain(2, "Date") = SafeDate(Now.Date, "", "yyyy/MM/dd")
            Return
        End If
        ' GetData2 returns the selected columns in order, so index 0 is Date through index 4 is
        ' Note.
        Dim BatchHead = GetData2(String.Format("SELECT [Date], BatchNo, SerialType, Serial, Note FROM AccMoveBatch Where ID={0} ", MyID))
        igFilter.SetRowValue("id", MyID, True)
        igFilter.SetRowValue("date", SafeDate(BatchHead(0), Now.Date, "yyyy/MM/dd"), True)
        igFilter.SetRowValue("doc_no", BatchHead(1), True)
        igFilter.SetRowValue("ser_type", BatchHead(2), True)
        igFilter.SetRowValue("ser", BatchHead(3), True)
        igFilter.SetRowValue("desc", BatchHead(4), True)
        ' fill header as data not loaded yet
        fgMain.Rows.Count = 1
        fgMain.BeginUpdate()
        Try
            Conn.ConnectionString = SysDbConnection
            Conn.Open()
            cmd.Connection = Conn

            cmd.CommandText = "SELECT AccMoveMaster.ID, MoveInfoID, AccID, IsNull(Accounts.Sign,'') As AccSign" & _
                                ", Debit, Credit, DocNo, CurID, CurRate, Note" & _
                                ", AccMoveInfo.MoveDate" & _
                                "     FROM AccMoveMaster" & _
                                "          Left Join AccMoveInfo ON AccMoveMaster.MoveInfoID=AccMoveInfo.ID" & _
                                "          Left Join Accounts ON AccMoveMaster.AccID=Accounts.ID " & _
                                String.Format("Where AccMoveInfo.BatchID={0} ", MyID)

            MyReader = cmd.ExecuteReader
            Do While MyReader.Read
                ' BatchNo starts at 0 and rises only when MoveInfoID changes from the previous
                ' row, so consecutive lines of one movement share a serial; for MoveInfoIDs 7, 7,
                ' 9 the Ser column becomes 1, 1, 2.
                If MyReader("MoveInfoID") <> OldInfoID Then
                    OldInfoID = MyReader("MoveInfoID")
                    BatchNo += 1                      ' increment only when master detail change
                End If
                ' Each string holds a column name, then the separator character, then the value
                ' for that column of the new row.
                fgAddItem(fgMain, New String() {"ID‚" & MyReader("ID") _
                                  , "Date‚" & SafeDate(MyReader("MoveDate"), "", "dd/MM/yyyy") _
                                  , "Ser‚" & BatchNo _
                                  , "AccID‚" & MyReader("AccID") _
                                  , "AccSign‚" & MyReader("AccSign") _
                                  , "AccName‚" & MyReader("AccID") _
                                  , "Debit‚" & MyReader("Debit") _
                                  , "Credit‚" & MyReader("Credit") _
                                  , "CurID‚" & MyReader("CurID") _
                                  , "CurSign‚" & MyReader("CurID") _
                                  , "CurRate‚" & MyReader("CurRate") _
                                  , "DocNo‚" & MyReader("DocNo") _
                                  , "Desc‚" & MyReader("Note")})
                ' The row just added is the last one, so its equivalent amounts and colour are set
                ' before the next row is read.
                CalcRow(fgMain.Rows.Count - 1)
            Loop
            fgMain.EndUpdate()
            MyReader.Close()
            cmd.Dispose()
            Conn.Close()
            ShowCounts()
        Catch ex As Exception
            SayErr(ex.Message)
            fgMain.EndUpdate()
        Finally
            If MyReader IsNot Nothing Then MyReader.Close()
            cmd.Dispose()
            Conn.Close()
        End Try

    End Sub

    Private Sub fgMain_AfterRowColChange(sender As Object, e As RangeEventArgs) Handles fgMain.AfterRowColChange
        If e.NewRange.r1 <> e.OldRange.r1 Then
            ' first move to a valid raw , if new AccCode and old Serial is still empty, then copy old Serial to new
            ' make serial the same as its predecessor 
            If e.NewRange.r1 > 1 Then
                ' Values are copied down only when the line above is itself usable, with an
                ' account, a positive serial and a valid date.
                If Val(fgMain(e.NewRange.r1 - 1, "AccID")) > 0 And
                    Val(fgMain(e.NewRange.r1 - 1, "Ser")) > 0 And
                    IsDate(fgMain(e.NewRange.r1 - 1, "Date")) Then

                    ' Only empty fields are filled, so a serial or date the user has already typed
                    ' is kept.
                    If Val(fgMain(e.NewRange.r1, "Ser")) = 0 Then fgMain(e.NewRange.r1, "Ser") = Val(fgMain(e.NewRange.r1 - 1, "Ser"))
                    If fgMain(e.NewRange.r1, "Date") = "" Then fgMain(e.NewRange.r1, "Date") = fgMain(e.NewRange.r1 - 1, "Date")
                End If
            End If
            ' Refreshed on every row change, because the per-entry totals follow the serial of the
            ' current row.
            ShowCounts()
        End If
    End Sub

    Private Sub FixSerials() ' called before saving data
        ' Valid lines with no serial take the last positive serial seen above them, or 1 if there
        ' is none; serials 0, 2, 0 become 1, 2, 2.
        Dim Ser As Short = 1
        For R = 1 To fgMain.Rows.Count - 1
            If ValidRow(R) Then
                If Val(fgMain(R, "Ser")) > 0 Then ' Serial>0 make this serial the new active
                    Ser = Val(fgMain(R, "Ser"))
                Else                              ' if current serial = 0 then force it to the active serial
                    fgMain(R, "Ser") = Ser
                End If
            End If
        Next
        Dim FixRows = fgMain.Rows.Count     ' causes final verification of data
        fgMain.Rows.Count = FixRows
    End Sub
    Private Sub CalcRow(ByVal r As Integer)

        ' Amounts are converted at the line's rate and rounded to two places; a debit of 10 at
        ' rate 3.75 gives 37.5. An empty rate counts as 0, so the equivalent is 0.
        fgMain(r, "EqDebit") = Math.Round(Val(fgMain(r, "Debit")) * Val(fgMain(r, "CurRate")), 2)
        fgMain(r, "EqCredit") = Math.Round(Val(fgMain(r, "Credit")) * Val(fgMain(r, "CurRate")), 2)
        ' A line with an account, a nonzero currency and a debit or credit gets the normal style
        ' again; any other line gets red text.
        If (Val(fgMain(r, "AccID")) > 0 And (Val(fgMain(r, "Debit")) > 0 Or Val(fgMain(r, "Credit")) > 0) And Val(fgMain(r, "CurID"))) Then
            fgMain.Rows(r).Style = fgMain.Styles.Normal
        Else
            fgMain.Rows(r).StyleNew.ForeColor = Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Makes the drop-down act as a single choice: only the clicked item stays checked, and the
    ''' button shows its text.
    ''' </summary>
    Private Sub cmdPrint_DropDownItemClicked(sender As Object, e As DropDownItemClickedEventArgs) Handles cmdPrint.DropDownItemClicked
        ' uncheck all other items
        For I = 0 To cmdPrint.Items.Count - 1
            If cmdPrint.Items(I) IsNot e.ClickedItem Then cmdPrint.Items(I).Checked = False
        Next
        cmdPrint.Text = e.ClickedItem.Text
    End Sub
    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click

    End Sub

    ''' <summary>
    ''' Shared rule for which lines count in totals and serial fixing: a valid date, an account, a
    ''' currency and a positive debit or credit. Lines that fail it are ignored, not rejected.
    ''' </summary>
    Private Function ValidRow(ByVal r As Integer) As Boolean

        Return IsDate(fgMain(r, "Date")) And Val(fgMain(r, "AccID")) > 0 And Val(fgMain(r, "CurID")) > 0 _
               And (Val(fgMain(r, "Debit")) > 0 Or Val(fgMain(r, "Credit")) > 0)

    End Function
    Private Sub ShowCounts()

        ' Static keeps this flag between calls, so the fixed label column of fgInfo is written
        ' only on the first call.
        Static InIt As Boolean = False
        Dim TtlDebit As Double = 0
        Dim TtlCredit As Double = 0
        Dim FromSerDebit As Double = 0
        Dim FromSerCredit As Double = 0
        Dim Ser As Integer
        Dim Ttls As Integer = 0
        Dim Sers As Integer = 0
        If Not InIt Then                              ' init once
            InIt = True
            fgInfo.Cols.Fixed = 0
            fgInfo.Rows.Fixed = 0
            fgInfo(0, 0) = "الاجمالي - العدد"
            fgInfo(1, 0) = "الاجمالي - مدين"
            fgInfo(2, 0) = "الاجمالي - دائن"
            ' Row 3 is a thin grey spacer between the voucher totals (rows 0 to 2) and the current
            ' entry totals (rows 4 to 6).
            fgInfo.Rows(3).Height = 8
            fgInfo.Rows(3).StyleNew.BackColor = Color.Gray
            fgInfo(4, 0) = "القيد - العدد"
            fgInfo(5, 0) = "القيد - مدين"
            fgInfo(6, 0) = "القيد - دائن"
        End If
        ' Totals use the equivalent columns set by CalcRow, so lines in different currencies are
        ' summed on one scale.
        For R = 1 To fgMain.Rows.Count - 1
            If ValidRow(R) Then
                TtlDebit += Val(fgMain(R, "EqDebit"))
                TtlCredit += Val(fgMain(R, "EqCredit"))
                Ttls += 1
                If Val(fgMain(R, "Ser")) > 0 Then               ' Count serials only once
                    ' An entry is counted each time the serial differs from the row above; serials
                    ' 1, 1, 2 count as 2 entries.
                    If Val(fgMain(R, "Ser")) <> Val(fgMain(R - 1, "Ser")) Then Sers += 1
                End If
            End If
        Next

        ' The current entry is every valid line whose serial matches the selected row, even lines
        ' that are not next to it.
        If fgMain.Row > 0 Then
            Ser = Val(fgMain(fgMain.Row, "Ser"))
            For R = 1 To fgMain.Rows.Count - 1
                If ValidRow(R) And Val(fgMain(R, "Ser")) = Ser Then
                    FromSerDebit += Val(fgMain(R, "EqDebit"))
                    FromSerCredit += Val(fgMain(R, "EqCredit"))
                End If
            Next
        End If


        fgInfo(0, 1) = IIf(Ttls > 0, Ttls, "-")
        ' When debit and credit match, plain totals are shown, or "-" when they are zero;
        ' otherwise both rows turn red.
        If TtlDebit = TtlCredit Then
            fgInfo.Rows(1).StyleNew.ForeColor = Color.Black
            fgInfo(1, 1) = IIf(TtlDebit > 0, Math.Round(TtlDebit, 2), "-")
            fgInfo.Rows(2).StyleNew.ForeColor = Color.Black
            fgInfo(2, 1) = IIf(TtlCredit > 0, Math.Round(TtlCredit, 2), "-")
        Else
            fgInfo.Rows(1).StyleNew.ForeColor = Color.Red
            ' Each side also shows what it needs to balance: debit 100 against credit 80 shows
            ' "100   (-20)" and "80   (20)".
            fgInfo(1, 1) = TtlDebit & String.Format("   ({0})", Math.Round(TtlCredit - TtlDebit, 2))
            fgInfo.Rows(2).StyleNew.ForeColor = Color.Red
            fgInfo(2, 1) = TtlCredit & String.Format("   ({0})", Math.Round(TtlDebit - TtlCredit, 2))
        End If
        fgInfo(4, 1) = IIf(Sers > 0, Sers, "-")

        ' Same balance display for the current entry, using coral instead of red for the
        ' difference.
        If FromSerDebit = FromSerCredit Then
            fgInfo.Rows(5).StyleNew.ForeColor = Color.Black
            fgInfo(5, 1) = IIf(FromSerDebit > 0, Math.Round(FromSerDebit, 2), "-")
            fgInfo.Rows(6).StyleNew.ForeColor = Color.Black
            fgInfo(6, 1) = IIf(FromSerCredit > 0, Math.Round(FromSerCredit, 2), "-")
        Else
            fgInfo.Rows(5).StyleNew.ForeColor = Color.Coral
            fgInfo(5, 1) = FromSerDebit & String.Format("   ({0})", Math.Round(FromSerCredit - FromSerDebit, 2))
            fgInfo.Rows(6).StyleNew.ForeColor = Color.Coral
            fgInfo(6, 1) = FromSerCredit & String.Format("   ({0})", Math.Round(FromSerDebit - FromSerCredit, 2))
        End If

    End Sub
End Class

' Shows a report as a grid and lets the user keep named layouts for it, each recording which
' columns are visible and in what order, their widths, up to three subtotal levels, up to ten
' merged columns and print settings. On load, the field list and data rows are cut down to the
' allowed fields, the report and list grids are built, the rows are filled, and the property grid
' and context menu are created before the first saved layout is applied. Each layout is one
' pipe-delimited string in the hidden FormData column of fgCustomForms. SaveForm writes the
' current grid state into that string, ApplyForm reads it back into the report and property grids,
' and SaveFormsDataToFile rewrites the XML settings node named by MyRepCat from every row.
' FormIsLoading keeps ApplyForm and the column statistics idle until loading has finished.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports C1.Win.C1Input
Imports System.Xml
Imports System.Collections.Specialized
''' <summary>
''' The caller must set the public fields before the form loads, because the Load handler reads them
''' straight away and closes the form when MyRepAllowedFields is missing or empty.
''' </summary>
Public Class ReportGrid
    ''' <summary>
    ''' Rows of String arrays, with the column names in the first entry; loading replaces it with a
    ''' filtered copy.
    ''' </summary>
    Public MyRepData As ArrayList
    ''' <summary>
    ''' Column definitions; loading replaces them with copies that hold only the allowed fields, so
    ''' changes made here do not reach the caller's objects.
    ''' </summary>
    Public MyRepFields As List(Of MySysReportField)
    ''' <summary>
    ''' Key used both for the saved window size and for the XML node that holds this report's
    ''' layouts.
    ''' </summary>
    Public MyRepCat As String
    ''' <summary>
    ''' Each entry is split on ";": part 1 is the menu item name, part 2 is the report column whose
    ''' value is passed along, and part 3 is the menu text.
    ''' </summary>
    Public MyRepActions() As String
    Public MyRepActionsInfo() As Object 'Array holding [Form, Method name]
    ''' <summary>
    ''' Only these column names are shown, used by actions or accepted in a saved layout.
    ''' </summary>
    Public MyRepAllowedFields As List(Of String)
    Private ttpMain As New ToolTip
    ''' <summary>
    ''' Row selection events fire while the grids are being filled, so this flag makes ApplyForm and
    ''' UpdateColInfoGrid do nothing until Load has built everything.
    ''' </summary>
    Private FormIsLoading As Boolean = True

    Private Sub ReportGrid_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveFormDims(Me, MyRepCat)
    End Sub
    Private Sub ReportGrid_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without any allowed field there would be no columns to build, so the form reports an
        ' error and closes.
        If IsNothing(MyRepAllowedFields) OrElse MyRepAllowedFields.Count = 0 Then
            SayErr("الاستعلام لا يحتوي على أي حقول")
            Me.Close()
            Exit Sub
        End If
        Me.Icon = My.Resources.Reports
        Me.Text = Trans("عرض جدولي")
        LoadFormDims(Me, MyRepCat)
        ' Order matters: the fields are filtered first so the grid columns built by
        ' InitGridsFormat match the filtered data columns that FillReportData writes.
        MyRepFields = Filter_FieldsList(MyRepFields)
        MyRepData = Filter_DataList(MyRepData)
        InitGridsFormat()
        FillReportData()
        InitPropGrid()
        initContextMenu()
        ' The flag is cleared before the first layout is selected, because ApplyForm exits while
        ' it is still set.
        FormIsLoading = False


        dtRightSide.SelectedTab = dtRightSide.TabPages(0)
        ' The first stored layout is applied on opening; with no layouts the grid keeps the column
        ' order and widths from InitGridsFormat.
        If fgCustomForms.Rows.Count > 0 Then
            fgCustomForms.Row = 0
            ApplyForm(0)
        End If
        ' Column 0 holds no data and serves as the subtotal tree column, so it stays narrow.
        fgReport.Cols(0).Width = 18
        
        ttpMain.SetToolTip(cmdSaveForm, Trans("تسجيل النموذج"))
        ttpMain.SetToolTip(cmdNewForm, Trans("نموذج جديد"))
        ttpMain.SetToolTip(cmdDelForm, Trans("حذف نموذج"))

        ttpMain.SetToolTip(cmdExport, Trans("تصدير ل اكسل"))
        ttpMain.SetToolTip(cmdPrint, Trans("طباعة"))
        ttpMain.SetToolTip(cmdExit, Trans("خروج"))


    End Sub

    ''' <summary>
    ''' Builds the layout editor as rows of four tab-separated cells: ItemName (hidden key),
    ''' ItemLabel, ItemLabel2 and ItemValue. The keys are what GetRowValue, SetRowValue and the edit
    ''' handlers look up. Section rows use the fixed style, cannot be edited and span every column,
    ''' and dropdown choices come from DataMaps set on single cells.
    ''' </summary>
    Private Sub InitPropGrid()
        ' rowIndex follows the index of the row most recently added; it is raised after each
        ' AddItem except the first, which lands at 0.
        Dim rowIndex As Integer = 0
        Dim DictFields As New ListDictionary
        Dim DictAggr As New ListDictionary
        Dim DictSide As New ListDictionary
        Dim cRange As CellRange

        ' The empty entry lets the user clear a choice; an empty field ends up as an empty part in
        ' the saved layout string.
        DictFields.Add("", "")
        For Each fld As MySysReportField In MyRepFields
            ' The key is the column name that gets stored, and the shown text joins both header
            ' labels, e.g. "Total - Net".
            DictFields.Add(fld.ColName, fld.ColLabel1 & If(fld.ColLabel2 = "", "", " - " & fld.ColLabel2))
        Next
        DictAggr.Add("", "")
        DictAggr.Add("Sum", "مجموع")
        DictAggr.Add("Count", "عدد")
        DictAggr.Add("Average", "متوسط")
        DictSide.Add("v", "رأسي")
        DictSide.Add("h", "أفقي")

        ' With Custom merging, only the ranges added to MergedRanges below are merged.
        fgProp.AllowMerging = AllowMergingEnum.Custom
        fgProp.Rows.Count = 0
        fgProp.Cols("ItemLabel").Width = 20
        fgProp.Cols("ItemName").Visible = False

        fgProp.AddItem("GrFields" & vbTab & "تجميع" & vbTab & "تجميع" & vbTab & "تجميع")
        fgProp.Rows(rowIndex).Style = fgProp.Styles.Fixed
        fgProp.Rows(rowIndex).AllowEditing = False
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, 0, rowIndex, fgProp.Cols.Count - 1))
        fgProp.AddItem("Gr1Field" & vbTab & "1" & vbTab & "حقل التجميع" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictFields
        fgProp.AddItem("Gr1CalcField" & vbTab & "1" & vbTab & "حقل الحساب" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictFields
        fgProp.AddItem("Gr1CalcType" & vbTab & "1" & vbTab & "نوع الحساب" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictAggr
        ' Merges the group number cell over the three rows of group 1, so the number shows once
        ' beside field, total field and type.
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex - 2, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel").Index))

        fgProp.AddItem("Gr2Field" & vbTab & "2" & vbTab & "حقل التجميع" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictFields
        fgProp.AddItem("Gr2CalcField" & vbTab & "2" & vbTab & "حقل الحساب" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictFields
        fgProp.AddItem("Gr2CalcType" & vbTab & "2" & vbTab & "نوع الحساب" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictAggr
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex - 2, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel").Index))

        fgProp.AddItem("Gr3Field" & vbTab & "3" & vbTab & "حقل التجميع" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictFields
        fgProp.AddItem("Gr3CalcField" & vbTab & "3" & vbTab & "حقل الحساب" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictFields
        fgProp.AddItem("Gr3CalcType" & vbTab & "3" & vbTab & "نوع الحساب" & vbTab)
        rowIndex += 1
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.DataMap = DictAggr
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex - 2, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel").Index))

        fgProp.AddItem("MergeFields" & vbTab & "دمج" & vbTab & "دمج" & vbTab & "دمج")
        rowIndex += 1
        fgProp.Rows(rowIndex).Style = fgProp.Styles.Fixed
        fgProp.Rows(rowIndex).AllowEditing = False
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, 0, rowIndex, fgProp.Cols.Count - 1))

        ' Each merge row joins its label and value cells into one dropdown of fields; SetRowValue2
        ' fills all three cells so the joined cell shows the chosen field.
        For i As Integer = 1 To 10
            fgProp.AddItem("Merge" & i & vbTab & vbTab & vbTab & "")
            rowIndex += 1
            cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemValue").Index)
            cRange.StyleNew.DataMap = DictFields
            fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemValue").Index))
        Next

        fgProp.AddItem("Print" & vbTab & "طباعة" & vbTab & "طباعة" & vbTab & "طباعة")
        rowIndex += 1
        fgProp.Rows(rowIndex).Style = fgProp.Styles.Fixed
        fgProp.Rows(rowIndex).AllowEditing = False
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, 0, rowIndex, fgProp.Cols.Count - 1))

        fgProp.AddItem("PrintPageCols" & vbTab & "أعمدة / صفحة" & vbTab & "أعمدة / صفحة" & vbTab & "")
        rowIndex += 1
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel2").Index))
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
        ' The columns-per-page and rows-per-page rows are hidden, but SaveForm and ApplyForm still
        ' read and write them.
        fgProp.Rows(rowIndex).Visible = False

        fgProp.AddItem("PrintPageRows" & vbTab & "صفوف / صفحة" & vbTab & "صفوف / صفحة" & vbTab & "")
        rowIndex += 1
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel2").Index))
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
        fgProp.Rows(rowIndex).Visible = False

        fgProp.AddItem("PrintPageOrientaion" & vbTab & "اتجاه الطباعة" & vbTab & "اتجاه الطباعة" & vbTab & "")
        rowIndex += 1
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel2").Index))
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        ' The stored value is "v" or "h"; cmdPrint_Click switches to landscape only for "h".
        cRange.StyleNew.DataMap = DictSide


        fgProp.AddItem("PrintPageMarginTop" & vbTab & "هامش علوي" & vbTab & "هامش علوي" & vbTab & "")
        rowIndex += 1
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel2").Index))
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
        fgProp.AddItem("PrintPageMarginBottom" & vbTab & "هامش سفلي" & vbTab & "هامش سفلي" & vbTab & "")
        rowIndex += 1
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel2").Index))
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
        fgProp.AddItem("PrintPageMarginRight" & vbTab & "هامش يمين" & vbTab & "هامش يمين" & vbTab & "")
        rowIndex += 1
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel2").Index))
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter
        fgProp.AddItem("PrintPageMarginLeft" & vbTab & "هامش يسار" & vbTab & "هامش يسار" & vbTab & "")
        rowIndex += 1
        fgProp.MergedRanges.Add(fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemLabel").Index, rowIndex, fgProp.Cols("ItemLabel2").Index))
        cRange = fgProp.GetCellRange(rowIndex, fgProp.Cols("ItemValue").Index)
        cRange.StyleNew.TextAlign = TextAlignEnum.CenterCenter


    End Sub
    ''' <summary>
    ''' Finds the first row whose ItemName equals RowKey and returns its value trimmed, or "" for an
    ''' empty cell. A key that matches no row returns Nothing, which adds nothing when the results
    ''' are joined in SaveForm.
    ''' </summary>
    Function GetRowValue(ByVal RowKey As String) As String
        For i As Integer = 0 To fgProp.Rows.Count - 1
            If fgProp(i, "ItemName") = RowKey Then
                If fgProp(i, "ItemValue") = Nothing Then
                    GetRowValue = ""
                Else
                    GetRowValue = fgProp(i, "ItemValue").ToString.Trim
                End If
                Exit Function
            End If
        Next
    End Function
    ''' <summary>
    ''' Writes only to ItemValue, in the first matching row.
    ''' </summary>
    Sub SetRowValue(ByVal RowKey As String, ByVal RowValue As String)
        For i As Integer = 0 To fgProp.Rows.Count - 1
            If fgProp(i, "ItemName") = RowKey Then
                fgProp(i, "ItemValue") = RowValue
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the value into the label, second label and value cells of every matching row, which
    ''' the merged Merge rows need to show the choice.
    ''' </summary>
    Sub SetRowValue2(ByVal RowKey As String, ByVal RowValue As String)
        For i As Integer = 0 To fgProp.Rows.Count - 1
            If fgProp(i, "ItemName") = RowKey Then
                fgProp(i, "ItemLabel") = RowValue
                fgProp(i, "ItemLabel2") = RowValue
                fgProp(i, "ItemValue") = RowValue
            End If
        Next
    End Sub


    ''' <summary>
    ''' Item names come from part 1 of each action, so cmsAction_Opening can find items through
    ''' cmsAction.Items by that name; every item shares one click handler.
    ''' </summary>
    Private Sub initContextMenu()
        For i As Int16 = 0 To MyRepActions.Count - 1
            Dim ABtn As New ToolStripMenuItem
            ABtn.Text = StrPart(MyRepActions(i), 3, ";")
            ABtn.Name = StrPart(MyRepActions(i), 1, ";")
            AddHandler ABtn.Click, AddressOf cmsAction_Click
            cmsAction.Items.Add(ABtn)
        Next
    End Sub
    Private Sub cmsAction_Opening(sender As Object, e As CancelEventArgs) Handles cmsAction.Opening
        ' Header rows are not records, so the menu does not open for them.
        If fgReport.Row < fgReport.Rows.Fixed Then
            e.Cancel = True
            Exit Sub
        End If
        Dim bByName As String
        Dim bByField As String
        Dim tFieldValue As String
        For i As Int16 = 0 To MyRepActions.Count - 1
            bByName = StrPart(MyRepActions(i), 1, ";")
            bByField = StrPart(MyRepActions(i), 2, ";")
            ' An action is enabled only when its column is allowed and the current row holds a
            ' value other than empty or "0".
            If MyRepAllowedFields.Contains(bByField) Then
                tFieldValue = "" & fgReport(fgReport.Row, bByField) ' a subtotal row holds Nothing
                If tFieldValue = "" Or tFieldValue.Trim = "0" Then
                    cmsAction.Items(bByName).Enabled = False
                Else
                    cmsAction.Items(bByName).Enabled = True
                End If
            Else
                cmsAction.Items(bByName).Enabled = False
            End If
        Next
    End Sub
    Private Sub cmsAction_Click(sender As Object, e As EventArgs)
        Dim Vmeth As String = ""
        Dim vFld As String = ""
        For i As Int16 = 0 To MyRepActions.Count - 1
            ' Matches the clicked item by name; part 2 of the action is the report column whose
            ' value goes to the handler.
            If sender.name = StrPart(MyRepActions(i), 1, ";") Then
                Vmeth = StrPart(MyRepActions(i), 2, ";")
            End If
        Next
        ' A menu item with no matching action entry does nothing.
        If Vmeth = "" Then Exit Sub
        'Call the function
        vFld = fgReport(fgReport.Row, Vmeth).ToString
        ' Calls, by late binding, the method named in MyRepActionsInfo(1) on the object in
        ' MyRepActionsInfo(0), passing the action name and the cell value from the current row.
        CallByName(MyRepActionsInfo(0), MyRepActionsInfo(1), vbMethod, sender.name, vFld)

    End Sub
    ''' <summary>
    ''' Creates one report column per field, after column 0, and names each column after its field,
    ''' so cells can be addressed by field name. It then fills the column chooser and loads the
    ''' saved layouts that fit the allowed fields.
    ''' </summary>
    Private Sub InitGridsFormat()
        '**** Start report flexgrid Format ****
        Dim colIndex As Integer = 0
        ' The two rows here are the two header label rows; data rows begin at index 2.
        fgReport.Rows.Count = 2
        fgReport.Cols.Count = MyRepFields.Count + 1
        fgReport.Cols(0).Width = -1

        fgReport.AllowMergingFixed = AllowMergingEnum.Custom
        fgReport.AllowMerging = AllowMergingEnum.Free
        For Each ColFormat As MySysReportField In MyRepFields
            colIndex += 1
            fgReport.Cols(colIndex).Name = ColFormat.ColName
            fgReport(0, colIndex) = ColFormat.ColLabel1
            ' An empty second label repeats the first, so ManageHeaderMerge merges both header
            ' cells of that column vertically.
            fgReport(1, colIndex) = If(ColFormat.ColLabel2 = "", ColFormat.ColLabel1, ColFormat.ColLabel2)

            fgReport.Cols(colIndex).TextAlignFixed = TextAlignEnum.CenterCenter
            ' In a right-to-left grid, left and right alignment are swapped so the text keeps its
            ' intended side; a centered alignment is left unchanged.
            If fgReport.RightToLeft <> System.Windows.Forms.RightToLeft.No Then
                If ColFormat.ColAlign = TextAlignEnum.LeftCenter Then
                    ColFormat.ColAlign = TextAlignEnum.RightCenter
                ElseIf ColFormat.ColAlign = TextAlignEnum.RightCenter Then
                    ColFormat.ColAlign = TextAlignEnum.LeftCenter
                End If
            End If

            Select Case ColFormat.DataType
                Case "s"
                    ' A ColAlign of -1 means the field has no alignment of its own, so the
                    ' per-type default applies.
                    If ColFormat.ColAlign = -1 Then
                        fgReport.Cols(colIndex).TextAlign = TextAlignEnum.GeneralCenter
                    Else
                        fgReport.Cols(colIndex).TextAlign = ColFormat.ColAlign
                    End If

                Case "n"
                    ' Only numeric columns get the Double data type; cells are still filled with
                    ' text by FillReportData.
                    fgReport.Cols(colIndex).DataType = GetType(Double)
                    If ColFormat.ColAlign = -1 Then
                        fgReport.Cols(colIndex).TextAlign = TextAlignEnum.CenterCenter
                    Else
                        fgReport.Cols(colIndex).TextAlign = ColFormat.ColAlign
                    End If
                Case "d"
                    If ColFormat.ColAlign = -1 Then
                        fgReport.Cols(colIndex).TextAlign = TextAlignEnum.CenterCenter
                    Else
                        fgReport.Cols(colIndex).TextAlign = ColFormat.ColAlign
                    End If
                Case "b"
                    fgReport.Cols(colIndex).TextAlign = TextAlignEnum.CenterCenter
            End Select
        Next

        'Manage Header Merge 
        ManageHeaderMerge()
        '**** End report flexgrid Format ****

        '**** Start fgMainFields Format ****
        fgFileldsList.Rows.Count = 0
        fgFileldsList.Cols("FieldText").AllowEditing = False
        fgFileldsList.Cols("FieldName").Visible = False
        fgFileldsList.BeginUpdate()
        For Each ColFormat As MySysReportField In MyRepFields
            ' The three tab-separated cells are the hidden field name, the checkbox (checked,
            ' since every column starts visible) and the shown labels.
            fgFileldsList.AddItem(ColFormat.ColName & vbTab & True & vbTab & ColFormat.ColLabel1 & If(ColFormat.ColLabel2 = "", "", " / " & ColFormat.ColLabel2))
        Next
        fgFileldsList.EndUpdate()
        '**** End fgMainFields Format ****

        '***** Load Custom Forms *****
        Dim doc As New XmlDocument
        fgCustomForms.Rows.Count = 0
        fgCustomForms.Cols("FormData").Visible = False

        Try
            ' The settings file holds one node per report category under QueryForms, with one Form
            ' child per layout: the name as an attribute and the layout string as inner text.
            doc.Load(ReportsSettings)
            Dim GroupsList As XmlNode = doc.SelectSingleNode("//QueryForms/" & MyRepCat)
            If Not IsNothing(GroupsList) Then
                For Each GrpSnapNode As XmlNode In GroupsList.ChildNodes
                    Dim FormName As String = GrpSnapNode.Attributes("FormName").Value
                    Dim FormData As String = GrpSnapNode.InnerText
                    ' A layout that lists any column outside the allowed fields is not shown.
                    ' Because SaveFormsDataToFile rebuilds the node only from the shown rows, such
                    ' layouts are dropped from the file at the next save.
                    If IsFormFieldsAllowed(FormData) Then
                        fgCustomForms.AddItem(FormName & vbTab & FormData)
                    End If

                Next
            End If
        Catch ex As Exception
            ' Read errors are reported and loading goes on with the layouts added so far.
            SayErr(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Checks only part 1 of the layout string (the visible columns); widths, groups and merges are
    ''' not checked.
    ''' </summary>
    Private Function IsFormFieldsAllowed(FormData As String) As Boolean
        Dim FormVisCols As List(Of String) = StrPart(FormData, 1, "|").Split(",").ToList
        For Each strCol As String In FormVisCols
            If Not MyRepAllowedFields.Contains(strCol) Then
                IsFormFieldsAllowed = False
                Exit Function
            End If
        Next
        IsFormFieldsAllowed = True
    End Function
    ''' <summary>
    ''' Rebuilds the header merges for the current column order, so it runs again after ApplyForm
    ''' moves columns.
    ''' </summary>
    Private Sub ManageHeaderMerge()
        '**** Start Set Header merge fgReport ****

        fgReport.MergedRanges.Clear()
        ' A column whose two header rows hold the same text becomes one cell spanning both rows.
        For i As Integer = 1 To fgReport.Cols.Count - 1
            If fgReport(0, i) = fgReport(1, i) Then
                fgReport.MergedRanges.Add(fgReport.GetCellRange(0, i, 1, i))
            End If
        Next
        ' Adjacent columns with the same first-row label share one header cell across two or three
        ' columns; e.g. labels "Qty","Qty","Qty" in columns 1 to 3 give a range from column 1 to
        ' column 3. The loop stops at Cols.Count - 3 so that i + 2 stays inside the grid.
        For i As Integer = 1 To fgReport.Cols.Count - 3
            If fgReport(0, i) = fgReport(0, i + 1) Then

                If fgReport(0, i) = fgReport(0, i + 2) Then
                    fgReport.MergedRanges.Add(fgReport.GetCellRange(0, i, 0, i + 2))
                Else
                    fgReport.MergedRanges.Add(fgReport.GetCellRange(0, i, 0, i + 1))
                End If
            End If
        Next
        '**** End Set Header merge fgReport ****

    End Sub
    ''' <summary>
    ''' Writes every data row into the grid by column name, formatting each cell by its field type,
    ''' while a loading window shows progress and can stop the fill early.
    ''' </summary>
    Private Sub FillReportData()

        SysReports.Sys_Loading.Show()
        ' Entry 0 holds the column names, which Filter_DataList put back at the head; the loop
        ' below may only see data rows.
        Dim FieldNames() As String = MyRepData(0)
        MyRepData.RemoveAt(0) 'Remove the header colNames
        Dim RowArray() As String
        Dim count As Integer = MyRepData.Count
        SysReports.Sys_Loading.pbLoading.Maximum = count
        ' Progress is shown about 200 times in all; e.g. 1000 rows give mStep 5. Under about 100
        ' rows the rounding gives 0, so progress, cancelling and DoEvents are skipped.
        Dim mStep As Integer = Math.Round(count / 200)

        fgReport.BeginUpdate()
        For Each RowArray In MyRepData

            fgReport.AddItem("")
            Dim Rix As Integer = fgReport.Rows.Count - 1
            ' Grid column i matches data position i - 1 because of the extra column 0; each cell
            ' is written by field name, so it lands in that field's column.
            For i As Integer = 1 To fgReport.Cols.Count - 1
                Dim tField As String = FieldNames(i - 1)
                Dim tData As String = RowArray(i - 1)
                Dim ColField As MySysReportField = MyRepFields.Find(Function(column) column.ColName = tField)
                Dim Col_Format As String = ColField.DataFormat
                Dim ColDt As String = ColField.DataType
                Select Case ColDt
                    Case "s"
                        fgReport(Rix, tField) = tData
                    Case "n"
                        If Col_Format = "" Then
                            fgReport(Rix, tField) = tData
                        Else
                            ' Val reads the leading number, so text that is not numeric is shown
                            ' as 0 in the given format.
                            fgReport(Rix, tField) = Format(Val(tData), Col_Format)
                        End If
                    Case "d"
                        ' Dates with no format of their own use year/month/day, and values that
                        ' are not dates become empty cells.
                        If Col_Format = "" Then Col_Format = "yyyy/MM/dd"
                        If IsDate(tData) Then
                            fgReport(Rix, tField) = Format(CDate(tData), Col_Format)
                        Else
                            fgReport(Rix, tField) = ""
                        End If
                    Case "b"
                        ' True values are shown as "X", which UpdateColInfoGrid counts.
                        If CBool(tData) Then
                            fgReport(Rix, tField) = "X"
                        Else
                            fgReport(Rix, tField) = ""
                        End If
                End Select
            Next

            If mStep > 0 Then ' every mStep-th row: progress, and the loading window's cancel
                If Rix Mod mStep = 0 Then
                    ' Rix counts from the first data row at index 2, so Rix - 1 is about the
                    ' number of rows written; e.g. Rix 501 of 1000 shows 50.
                    SysReports.Sys_Loading.lPercent.Text = Int((Rix - 1) / count * 100)
                    SysReports.Sys_Loading.pbLoading.Value = Rix - 1
                    ' The loading window sets this flag to cancel; it is reset here so the next
                    ' report starts clear, and the rows written so far stay in the grid.
                    If SysMain.ExitProcess Then
                        SysMain.ExitProcess = False
                        Exit For
                    End If
                End If
                Application.DoEvents()
            End If
        Next
        SysReports.Sys_Loading.Close()
        fgReport.EndUpdate()
    End Sub
    ''' <summary>
    ''' Keeps only the allowed columns, in their original order, and returns a new list with the
    ''' filtered names at index 0. The header entry is taken out of the list passed in.
    ''' </summary>
    Private Function Filter_DataList(RepData As ArrayList) As ArrayList
        Dim ColNames() As String = RepData(0)
        Dim colIndexes() As Integer
        Dim ucolIndex As Integer = -1
        RepData.RemoveAt(0)

        ' colIndexes maps each kept position to its source position; e.g. names A,B,C with only A
        ' and C allowed give colIndexes {0,2}.
        For x As Integer = 0 To ColNames.Length - 1
            If MyRepAllowedFields.Contains(ColNames(x)) Then
                ucolIndex += 1
                ReDim Preserve colIndexes(ucolIndex)
                colIndexes(ucolIndex) = x
            End If
        Next

        Dim vColNames(ucolIndex), RowArray(ucolIndex), vRowArray(ucolIndex) As String
        Dim vDataList As New ArrayList
        For i As Integer = 0 To ucolIndex
            vColNames(i) = ColNames(colIndexes(i))
        Next

        For Each vRowArray In RepData
            For i As Integer = 0 To ucolIndex
                RowArray(i) = vRowArray(colIndexes(i))
            Next
            ' RowArray is one buffer used for every row, so each row is stored as a clone; without
            ' it, every entry would show the last row's values.
            vDataList.Add(RowArray.Clone)
        Next
        vDataList.Insert(0, vColNames)
        Return vDataList
    End Function

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub
    Private Sub fgFileldsList_AfterEdit(sender As Object, e As RowColEventArgs) Handles fgFileldsList.AfterEdit
        Dim FieldName As String = fgFileldsList(e.Row, "FieldName")
        ' Ticking a field in the list shows or hides its report column at once; the change reaches
        ' the file only when a layout is saved.
        Dim aVisble As Boolean = (fgFileldsList.GetCellCheck(e.Row, fgFileldsList.Cols("FieldSelect").Index) = CheckEnum.Checked)
        fgReport.Cols(FieldName).Visible = aVisble
    End Sub
    Private Sub cmdSaveForm_Click(sender As Object, e As EventArgs) Handles cmdSaveForm.Click
        ' SaveForm updates only the current layout row, and the file is then rewritten from every
        ' row.
        SaveForm()
        SaveFormsDataToFile()
    End Sub
    ''' <summary>
    ''' Encodes the current report state into the selected layout row in the format ApplyForm reads.
    ''' Visible columns are taken in their current grid order, so moved columns keep their order;
    ''' e.g. visible Name then Qty at widths 200 and 80 give "Name,Qty|200,80|...".
    ''' </summary>
    Private Sub SaveForm()
        ' With no layout selected nothing is recorded.
        If fgCustomForms.Row < 0 Then Exit Sub
        Dim FormData As String = ""

        'Fields Visiblity
        For i As Integer = 1 To fgReport.Cols.Count - 1
            If fgReport.Cols(i).Visible Then
                FormData += fgReport.Cols(i).Name & ","
            End If
        Next
        If FormData.EndsWith(",") Then
            FormData = FormData.Substring(0, FormData.Length - 1)
        End If
        FormData += "|"

        ' Fields Width
        For i As Integer = 1 To fgReport.Cols.Count - 1
            If fgReport.Cols(i).Visible Then
                ' Widths are written in the same order as the names in part 1, which ApplyForm
                ' relies on to pair them.
                FormData += fgReport.Cols(i).WidthDisplay & ","
            End If
        Next
        If FormData.EndsWith(",") Then
            FormData = FormData.Substring(0, FormData.Length - 1)
        End If

        FormData += "|"
        'Group Data
        FormData += GetRowValue("Gr1Field") & "," & GetRowValue("Gr1CalcField") & "," & GetRowValue("Gr1CalcType") & "," & GetRowValue("Gr2Field") & "," & GetRowValue("Gr2CalcField") & "," & GetRowValue("Gr2CalcType") & "," & GetRowValue("Gr3Field") & "," & GetRowValue("Gr3CalcField") & "," & GetRowValue("Gr3CalcType")
        FormData += "|"
        'Merge Fields
        FormData += GetRowValue("Merge1") & "," & GetRowValue("Merge2") & "," & GetRowValue("Merge3") & "," & GetRowValue("Merge4") & "," & GetRowValue("Merge5") & "," & GetRowValue("Merge6") & "," & GetRowValue("Merge7") & "," & GetRowValue("Merge8") & "," & GetRowValue("Merge9") & "," & GetRowValue("Merge10")
        FormData += "|"

        FormData += GetRowValue("PrintPageCols") & "," & GetRowValue("PrintPageRows") & "," & GetRowValue("PrintPageOrientaion") & "," & GetRowValue("PrintPageMarginTop") & "," & GetRowValue("PrintPageMarginBottom") & "," & GetRowValue("PrintPageMarginRight") & "," & GetRowValue("PrintPageMarginLeft")
        ' The string stays only in the grid until SaveFormsDataToFile writes it.
        fgCustomForms(fgCustomForms.Row, "FormData") = FormData

    End Sub
    ''' <summary>
    ''' Replaces every stored layout for this category with the rows of fgCustomForms, in grid
    ''' order, creating the category node if it does not exist yet.
    ''' </summary>
    Private Sub SaveFormsDataToFile()
        Dim doc As New XmlDocument
        Try
            doc.Load(ReportsSettings)
            Dim GroupsList As XmlNode = doc.SelectSingleNode("//QueryForms/" & MyRepCat)

            If IsNothing(GroupsList) Then
                InsertNodeElement(doc.SelectSingleNode("//QueryForms"), MyRepCat, "")
                doc.Save(ReportsSettings)
                ' The node is selected again after being created, so the code below works on the
                ' element inside the loaded document.
                GroupsList = doc.SelectSingleNode("//QueryForms/" & MyRepCat)
            End If

            ' XmlNode.RemoveAll drops the old children and the node's attributes before the grid
            ' rows are written back.
            GroupsList.RemoveAll()

            For i As Int32 = 0 To fgCustomForms.Rows.Count - 1
                Dim FormName As String = fgCustomForms(i, "FormName")
                Dim FormData As String = fgCustomForms(i, "FormData")

                'Add new form
                Dim newSnap As XmlNode = doc.CreateElement("Form")
                newSnap.InnerText = FormData
                Dim nAttr As XmlAttribute = doc.CreateAttribute("FormName")
                nAttr.Value = FormName
                newSnap.Attributes.Append(nAttr)
                GroupsList.AppendChild(newSnap)
            Next
            doc.Save(ReportsSettings)
        Catch ex As Exception
            SayErr(ex.Message)
        End Try
    End Sub
    Private Sub cmdNewForm_Click(sender As Object, e As EventArgs) Handles cmdNewForm.Click
        ' The new row has only a name, so selecting it runs ApplyForm, which exits because
        ' FormData is empty.
        fgCustomForms.AddItem("نموذج جديد")
        fgCustomForms.Row = fgCustomForms.Rows.Count - 1
        ' The new layout starts from the original field order with width 200, but keeps the
        ' columns that are visible at that moment.
        ResetFieldsOrder()
        SaveForm()
        SaveFormsDataToFile()
    End Sub
    ''' <summary>
    ''' fgFileldsList rows stay in the original field order, so moving each field to position i + 1
    ''' restores the column order from loading.
    ''' </summary>
    Private Sub ResetFieldsOrder()
        Dim FieldName As String
        For i As Integer = 0 To fgFileldsList.Rows.Count - 1
            FieldName = fgFileldsList(i, "FieldName")
            fgReport.Cols(FieldName).Move(i + 1)
            fgReport.Cols(FieldName).Width = 200
        Next
    End Sub

    ''' <summary>
    ''' Editing a layout name also stores the current grid state in that row, so the rename writes
    ''' the present layout to the file.
    ''' </summary>
    Private Sub fgCustomForms_AfterEdit(sender As Object, e As RowColEventArgs) Handles fgCustomForms.AfterEdit
        SaveForm()
        SaveFormsDataToFile()
    End Sub

    Private Sub cmdDelForm_Click(sender As Object, e As EventArgs) Handles cmdDelForm.Click
        If fgCustomForms.Row < 0 Then Exit Sub

        ' After the removal the last layout becomes current, and ApplyForm runs through the row
        ' change event.
        fgCustomForms.RemoveItem(fgCustomForms.Row)
        If fgCustomForms.Rows.Count > 0 Then
            fgCustomForms.Row = fgCustomForms.Rows.Count - 1
        End If
        SaveFormsDataToFile()
    End Sub

    Private Sub fgCustomForms_AfterRowColChange(sender As Object, e As RangeEventArgs) Handles fgCustomForms.AfterRowColChange
        ' r1 is the new current row; it is -1 when no row is current, and ApplyForm then exits.
        ApplyForm(e.NewRange.r1)

    End Sub
    ''' <summary>
    ''' Applies the layout stored in row r of fgCustomForms. FormData has five parts split by "|":
    ''' the visible columns in order, their widths in the same order, nine grouping values (field,
    ''' total field and type for three levels), ten merge columns, and seven print values. Example:
    ''' "Name,Qty|200,80|Name,Qty,Sum,,,,,,|Name,,,,,,,,,|,,h,1,1,0.5,0.5". Nothing happens while
    ''' the form is loading, when no row is current, or when the row holds no layout yet (a new row).
    ''' </summary>
    Private Sub ApplyForm(ByVal r As Integer)
        ' The ApplyForm summary above gives the string format; each part is applied in turn to the
        ' column list, the report grid and the property grid.
        If FormIsLoading OrElse r < 0 OrElse IsNothing(fgCustomForms(r, "FormData")) Then Exit Sub


        Dim FormData As String = fgCustomForms(r, "FormData")

        'FieldsList , Report Visibility + Order
        Dim FieldName As String
        Dim fieldVisStr As String = StrPart(FormData, 1, "|")
        ' The name list is wrapped in commas so only whole names match; e.g. ",Name,QtyTotal,"
        ' does not match ",Qty,".
        Dim FldList As String = "," & fieldVisStr & ","
        For i As Integer = 0 To fgFileldsList.Rows.Count - 1
            FieldName = fgFileldsList(i, "FieldName")
            If FldList.Contains("," & FieldName & ",") Then
                fgFileldsList.SetCellCheck(i, fgFileldsList.Cols("FieldSelect").Index, CheckEnum.Checked)
                fgReport.Cols(FieldName).Visible = True
            Else
                fgFileldsList.SetCellCheck(i, fgFileldsList.Cols("FieldSelect").Index, CheckEnum.Unchecked)
                fgReport.Cols(FieldName).Visible = False
            End If
        Next

        If Not IsNothing(FormData) AndAlso fieldVisStr.Trim <> "" Then
            Dim sList() As String = fieldVisStr.Split(",")
            For i As Integer = 0 To sList.Length - 1
                ' Columns move in list order to positions 1, 2, and so on after the tree column;
                ' columns not listed stay hidden to their right.
                fgReport.Cols.Item(sList(i)).Move(i + 1)
            Next

        End If

        'Apply Header Merge
        ManageHeaderMerge()

        'Apply widths
        Dim colsWidthStr As String = StrPart(FormData, 2, "|").Trim
        If colsWidthStr <> "" AndAlso Not IsNothing(FormData) Then
            Dim fList() As String = StrPart(FormData, 1, "|").Trim.Split(",")
            For i As Integer = 0 To fList.Length - 1
                ' Widths are paired with part 1 by position, and zero or missing widths leave the
                ' column's width unchanged.
                If CInt(Val(StrPart(colsWidthStr, i + 1, ","))) > 0 Then
                    fgReport.Cols(fList(i)).WidthDisplay = Val(StrPart(colsWidthStr, i + 1, ","))
                End If

            Next

        End If

        Dim R1 As String = StrPart(FormData, 3, "|")
        Dim Gr1F As String = StrPart(R1, 1, ",")
        Dim Gr1CF As String = StrPart(R1, 2, ",")
        Dim Gr1CT As AggregateEnum = CalcType(StrPart(R1, 3, ","))
        Dim Gr2F As String = StrPart(R1, 4, ",")
        Dim Gr2CF As String = StrPart(R1, 5, ",")
        Dim Gr2CT As AggregateEnum = CalcType(StrPart(R1, 6, ","))
        Dim Gr3F As String = StrPart(R1, 7, ",")
        Dim Gr3CF As String = StrPart(R1, 8, ",")
        Dim Gr3CT As AggregateEnum = CalcType(StrPart(R1, 9, ","))

        SetRowValue("Gr1Field", Gr1F)
        SetRowValue("Gr1CalcField", Gr1CF)
        ' The raw type text ("Sum", "Count", "Average") is stored because it is the key in the
        ' aggregate dropdown.
        SetRowValue("Gr1CalcType", StrPart(R1, 3, ","))
        SetRowValue("Gr2Field", Gr2F)
        SetRowValue("Gr2CalcField", Gr2CF)
        SetRowValue("Gr2CalcType", StrPart(R1, 6, ","))
        SetRowValue("Gr3Field", Gr3F)
        SetRowValue("Gr3CalcField", Gr3CF)
        SetRowValue("Gr3CalcType", StrPart(R1, 9, ","))

        ' Subtotal rows from the previous layout are cleared first, so applying a layout again
        ' never stacks them.
        fgReport.Subtotal(AggregateEnum.Clear)
        If Gr1F <> "" Or Gr2F <> "" Or Gr3F <> "" Then
            fgReport.Tree.Style = TreeStyleFlags.Simple
            fgReport.Tree.Column = 0
            fgReport.AllowMerging = AllowMergingEnum.Nodes
            ' Levels are packed: when only group 2 has a field, it becomes level 0.
            Dim sRow As Integer = 0
            If Gr1F <> "" Then
                fgReport.Subtotal(Gr1CT, sRow, Gr1F, Gr1CF)
                sRow += 1
            End If

            If Gr2F <> "" Then
                fgReport.Subtotal(Gr2CT, sRow, Gr2F, Gr2CF)
                sRow += 1
            End If

            If Gr3F <> "" Then
                fgReport.Subtotal(Gr3CT, sRow, Gr3F, Gr3CF)
            End If
        End If

        'Merge columns
        Dim R2 As String = StrPart(FormData, 4, "|")
        ' Merging is switched off on every column first, so only the columns named in this layout
        ' merge equal cells next to each other.
        For i As Integer = 1 To fgReport.Cols.Count - 1
            fgReport.Cols(i).AllowMerging = False
        Next
        fgReport.AllowMerging = AllowMergingEnum.Free
        For i As Integer = 1 To 10
            Dim F1 As String = StrPart(R2, i, ",")
            SetRowValue2("Merge" & i, F1)
            If F1 <> "" Then
                fgReport.Cols(F1).AllowMerging = True
            End If

        Next

        ' Print values are only placed in the property grid; cmdPrint_Click reads them from the
        ' saved string itself.
        Dim R3 As String = StrPart(FormData, 5, "|")
        SetRowValue("PrintPageCols", StrPart(R3, 1, ","))
        SetRowValue("PrintPageRows", StrPart(R3, 2, ","))
        SetRowValue("PrintPageOrientaion", StrPart(R3, 3, ","))
        SetRowValue("PrintPageMarginTop", StrPart(R3, 4, ","))
        SetRowValue("PrintPageMarginBottom", StrPart(R3, 5, ","))
        SetRowValue("PrintPageMarginRight", StrPart(R3, 6, ","))
        SetRowValue("PrintPageMarginLeft", StrPart(R3, 7, ","))


    End Sub
    ''' <summary>
    ''' Any text other than the three known names, including empty, gives no aggregate.
    ''' </summary>
    Private Function CalcType(ByVal s As String) As AggregateEnum
        Select Case s
            Case "Sum"
                CalcType = AggregateEnum.Sum
            Case "Count"
                CalcType = AggregateEnum.Count
            Case "Average"
                CalcType = AggregateEnum.Average
            Case Else
                CalcType = AggregateEnum.None
        End Select

    End Function


    Private Sub cmdExport_Click(sender As Object, e As EventArgs) Handles cmdExport.Click
        ExportGridToExcel(fgReport)
    End Sub

    ''' <summary>
    ''' Prints with settings taken from the saved string of the current layout. With no layout
    ''' selected, every value is 0 or empty and the printer defaults stay in place.
    ''' </summary>
    Private Sub cmdPrint_Click(sender As Object, e As EventArgs) Handles cmdPrint.Click
        Dim FormName As String = ""
        Dim FormData As String = ""
        If fgCustomForms.Row >= 0 Then
            FormName = fgCustomForms(fgCustomForms.Row, "FormName")
            FormData = fgCustomForms(fgCustomForms.Row, "FormData")
        End If

        Dim R3 As String = StrPart(FormData, 5, "|")
        Dim PrintPageCols As Integer = Val(StrPart(R3, 1, ","))
        Dim PrintPageRows As Integer = Val(StrPart(R3, 2, ","))
        Dim PrintPageOrientaion As String = StrPart(R3, 3, ",")
        Dim PrintPageMarginTop As Double = Val(StrPart(R3, 4, ","))
        Dim PrintPageMarginBottom As Double = Val(StrPart(R3, 5, ","))
        Dim PrintPageMarginRight As Double = Val(StrPart(R3, 6, ","))
        Dim PrintPageMarginLeft As Double = Val(StrPart(R3, 7, ","))
        Dim myPageSetup = fgReport.PrintParameters.PrintDocument

        If PrintPageOrientaion = "h" Then myPageSetup.DefaultPageSettings.Landscape = True

        ' Margins in the layout are in inches, and page margins use hundredths of an inch, so 0.5
        ' becomes 50. Zero or empty values leave a margin unchanged.
        If PrintPageMarginTop > 0 Then myPageSetup.DefaultPageSettings.Margins.Top = PrintPageMarginTop * 100
        If PrintPageMarginBottom > 0 Then myPageSetup.DefaultPageSettings.Margins.Bottom = PrintPageMarginBottom * 100
        If PrintPageMarginRight > 0 Then myPageSetup.DefaultPageSettings.Margins.Right = PrintPageMarginRight * 100
        If PrintPageMarginLeft > 0 Then myPageSetup.DefaultPageSettings.Margins.Left = PrintPageMarginLeft * 100

        fgReport.PrintParameters.HeaderFont = New System.Drawing.Font("Arial Black", 11, FontStyle.Bold)
        fgReport.PrintParameters.FooterFont = New System.Drawing.Font("Arial Narrow", 8, FontStyle.Italic)
        ' The header and footer texts are split into sections by tabs, and the grid fills in the
        ' page placeholders.
        fgReport.PrintGrid("fgReport", PrintGridFlags.FitToPageWidth Or PrintGridFlags.ShowPreviewDialog Or PrintGridFlags.ShowPrintDialog,
                           Format(Date.Now, "d") & vbTab & vbTab & FormName, vbTab & vbTab & "Page {0} of {1}")
    End Sub

    Private Sub fgReport_Click(sender As Object, e As EventArgs) Handles fgReport.Click

    End Sub

    ''' <summary>
    ''' Every edit is stored in the current layout row; only grouping and merge edits are applied to
    ''' the report at once, because print values affect only printing.
    ''' </summary>
    Private Sub fgProp_AfterEdit(sender As Object, e As RowColEventArgs) Handles fgProp.AfterEdit
        SaveForm()
        If fgProp(e.Row, 0).ToString.StartsWith("Gr") Or fgProp(e.Row, 0).ToString.StartsWith("Merge") Then

            ApplyForm(fgCustomForms.Row)
        End If

    End Sub

    Private Sub fgProp_BeforeEdit(sender As Object, e As RowColEventArgs) Handles fgProp.BeforeEdit
        ' For grouping and print rows, the label columns 1 and 2 are read-only; merge rows are not
        ' blocked, since there the label and value form one dropdown cell.
        If (fgProp(e.Row, 0).ToString.StartsWith("Gr") Or fgProp(e.Row, 0).ToString.StartsWith("Print")) AndAlso (e.Col = 1 Or e.Col = 2) Then e.Cancel = True
    End Sub
    Private Sub fgProp_ValidateEdit(sender As Object, e As ValidateEditEventArgs) Handles fgProp.ValidateEdit
        Select Case CStr(fgProp(e.Row, 0))
            Case "PrintPageMarginTop", "PrintPageMarginBottom", "PrintPageMarginRight", "PrintPageMarginLeft"
                ' A margin of 0 is stored as empty, which cmdPrint_Click treats as "leave
                ' unchanged". Values outside 0 to 10 are rejected and the editor stays open.
                If Val(fgProp.Editor.Text) = 0 Then fgProp.Editor.Text = ""
                If Val(fgProp.Editor.Text) > 10 Or Val(fgProp.Editor.Text) < 0 Then
                    SayErr("قيمة غير مقبولة")
                    e.Cancel = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Keeps the allowed fields in their given order, as new instances, so later changes such as
    ''' the right-to-left alignment swap do not reach the caller's list.
    ''' </summary>
    Private Function Filter_FieldsList(FieldsList As List(Of MySysReportField)) As List(Of MySysReportField)
        Dim vMyRepFields As New List(Of MySysReportField)
        For Each mrf As MySysReportField In FieldsList
            If MyRepAllowedFields.Contains(mrf.ColName) Then
                vMyRepFields.Add(New MySysReportField(mrf.ColName, mrf.ColLabel1, mrf.ColLabel2, mrf.DataType, mrf.DataFormat, mrf.ColAlign))
            End If
        Next
        Return vMyRepFields
    End Function

    ''' <summary>
    ''' Shows statistics for the current column, computed only while the data tab is selected. fIx
    ''' counts the data rows below the two fixed header rows; subtotal rows (nodes) are left out.
    ''' </summary>
    Private Sub UpdateColInfoGrid()
        If FormIsLoading Then Exit Sub
        fgDataInfo.Rows.Count = 0
        If Not c1tpDataInfo.IsSelected Then
            Exit Sub
        End If

        ' The range covers rows 2 to Rows.Count - 1; e.g. 12 rows holding 2 subtotal nodes give
        ' fIx 8.
        Dim DataRows = Enumerable.Range(2, fgReport.Rows.Count - 2).Where(Function(r) Not fgReport.Rows(r).IsNode).ToList()
        Dim fIx As Integer = DataRows.Count
        fgDataInfo.AddItem("العدد" & vbTab & fIx)
        Dim CIx As Integer = fgReport.Col
        Dim FdName As String = fgReport.Cols(CIx).Name
        Dim FdType As String = MyRepFields.Find(Function(column) column.ColName = FdName).DataType

        Select Case FdType

            Case "n"
                Dim Fmin As Double, Fmax As Double, fTotal As Double
                If fIx > 0 Then
                    ' Minimum and maximum start from the first data row, so a column of only
                    ' positive or only negative values does not report 0.
                    Fmin = Val(fgReport(DataRows(0), CIx))
                    Fmax = Val(fgReport(DataRows(0), CIx))
                End If
                For Each i As Integer In DataRows
                    fTotal += Val(fgReport(i, CIx))
                    Fmax = Math.Max(Fmax, Val(fgReport(i, CIx)))
                    Fmin = Math.Min(Fmin, Val(fgReport(i, CIx)))
                Next
                Dim Favr As Double = Math.Round(fTotal / fIx, 2)

                fgDataInfo.AddItem("المجموع" & vbTab & Math.Round(fTotal, 2))
                fgDataInfo.AddItem("المتوسط" & vbTab & Favr)
                fgDataInfo.AddItem("أعلى قيمة" & vbTab & Fmax)
                fgDataInfo.AddItem("أقل قيمة" & vbTab & Fmin)

            Case "s"

            Case "d"
                Dim Dmin As String, Dmax As String
                Dim Strvar As String
                If fIx > 0 Then
                    Dmin = fgReport(DataRows(0), CIx)
                    Dmax = fgReport(DataRows(0), CIx)
                End If
                For Each i As Integer In DataRows
                    Strvar = fgReport(i, CIx)
                    ' Cells that are not dates, such as the empty cells left for bad dates, are
                    ' skipped in the date range.
                    If IsDate(Strvar) Then
                        If IsDate(Dmax) Then
                            If CDate(Strvar) > Dmax Then Dmax = Strvar
                        Else
                            Dmax = Strvar
                        End If
                        If IsDate(Dmin) Then
                            If CDate(Strvar) < Dmin Then Dmin = Strvar
                        Else
                            Dmin = Strvar
                        End If
                    End If
                Next
                Dim Drange As String

                If IsDate(Dmin) AndAlso IsDate(Dmax) Then
                    ' The span is the whole number of days from the earliest to the latest date
                    ' shown.
                    Drange = CDate(Dmax).Subtract(CDate(Dmin)).TotalDays
                End If
                fgDataInfo.AddItem("أقل تاريخ" & vbTab & Dmin)
                fgDataInfo.AddItem("أعلى تاريخ" & vbTab & Dmax)
                fgDataInfo.AddItem("المجال - يوم" & vbTab & Drange)
            Case "b"
                Dim fYes As Integer
                For Each i As Integer In DataRows
                    ' FillReportData shows a true value as "X".
                    If fgReport(i, CIx) = "X" Then fYes += 1
                Next
                fgDataInfo.AddItem("عدد - نعم" & vbTab & fYes)
                fgDataInfo.AddItem("عدد - لا" & vbTab & fIx - fYes)
        End Select
    End Sub

    Private Sub c1tpDataInfo_GotFocus(sender As Object, e As EventArgs) Handles c1tpDataInfo.GotFocus
        ' Statistics are worked out only when the tab is shown, since UpdateColInfoGrid does
        ' nothing while the tab is not selected.
        UpdateColInfoGrid()
    End Sub

    Private Sub fgReport_AfterRowColChange(sender As Object, e As RangeEventArgs) Handles fgReport.AfterRowColChange
        ' Statistics depend only on the column, so moving between rows does not recompute them.
        If Not e.OldRange.c1 = e.NewRange.c1 Then
            UpdateColInfoGrid()
        End If
    End Sub

End Class

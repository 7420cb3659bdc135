' Sets up the report filter form when it loads. It first reads two option strings that decide
' whether printed reports and grid reports are offered, and which ones. It then uses the job name
' in MyJob to set the title, the visible tabs, the report category and the report formats, and
' fills the igMainFilter grid with filter rows. Each row is added through igMainFilter.AddRow with
' a key, a group shared by related rows (from/to dates, code/name pairs), a type code, captions
' and an optional partner spec. CrRepsAllowed is passed into SetReportFormats, so the option
' parsing must stay ahead of the Select Case.
Imports C1.Win.C1FlexGrid
Imports DataAcessLib
Imports SolneRia
Partial Public Class ReportFilter
    Inherits Form

    ''' <summary>
    ''' Runs on the form's Load event. MyJob, MyCrData and MyQrData must already hold their values
    ''' when the form is shown, because this handler reads them to decide everything below.
    ''' </summary>
    Private Sub Form_Load() Handles MyBase.Load
        Call SetFormlanguage(Me)
        Me.Icon = My.Resources.Reports

        ' This is the default title. Every branch except b_customers, b_vendors and b_accounts
        ' overwrites it, and a job name that matches no branch keeps it.
        Me.Text = Trans("معاملات التصفية")

        ' Column 1 of the move-types grid is hidden for every job, before any branch runs.
        Dim itmCol = fgMoveTypes.Cols(1)
        itmCol.Visible = False

        ' When the print option string is empty, this whole block is skipped. CrAvailable,
        ' CrRepsAllowed and the print controls then keep whatever state they already had.
        If SysMain.SafeS(MyCrData) <> "" Then
            ' Val reads the leading number of the first part. A part of "0", "" or non-numeric
            ' text gives 0 and turns printed reports off; any other number turns them on.
            CrAvailable = (Val(StrPart(MyCrData, 1, "‚")) <> 0)
            If MyCrData.Contains("‚") Then
                ' Everything after the first separator becomes the allowed list, one entry per
                ' part. For example, "1‚R1‚R2" gives CrAvailable True and the list R1, R2, while a
                ' trailing separator adds an empty entry. Without any separator, the list is not
                ' assigned here.
                CrRepsAllowed = MyCrData.Substring(MyCrData.IndexOf("‚") + 1).Split("‚"c).ToList
            End If

            ' With printing off, the format panel and print button are hidden. The grid-report
            ' button then takes the print button's left edge and width, so it fills the freed slot
            ' instead of leaving a gap.
            If CrAvailable = False Then
                panRepForm.Visible = False
                cmdPrint.Visible = False
                cmdGridRep.Left = cmdPrint.Left
                cmdGridRep.Width = cmdPrint.Width
            End If

        End If

        ' The query option string uses the same layout as the print string: an on/off number
        ' first, then the allowed field names after each separator.
        If SysMain.SafeS(MyQrData) <> "" Then
            QrAvailable = (Val(StrPart(MyQrData, 1, "‚")) <> 0)
            If MyQrData.Contains("‚") Then
                QrFieldsAllowed = MyQrData.Substring(MyQrData.IndexOf("‚") + 1).Split("‚"c).ToList
            End If

            ' Only the grid-report button depends on this flag; the print button and format panel
            ' are left as the print settings made them.
            If QrAvailable = False Then
                cmdGridRep.Visible = False
            End If
        End If

        ' ToLower makes the match case-insensitive, so "AccMove" and "accmove" pick the same
        ' branch. An unmatched name adds no filter rows and sets no category, but the tooltips
        ' below are still set.
        Select Case MyJob.ToLower
            Case "accmove"
                Me.Text = Trans("حركة حساب")
                ' ShowMainTabs gets the indices of the tabs to show: this branch shows only tab 0,
                ' while itemmove and inv_acc also show tab 1.
                Call ShowMainTabs(0)
                ReportCat = "AccMove"
                ' The format combo is filled for this category using the allowed list parsed
                ' above.
                Call SetReportFormats(comReportForm, ReportCat, CrRepsAllowed)
                ' The side column widths are set before any AddRow call for this job.
                igMainFilter.SideColWidth1 = 100
                igMainFilter.SideColWidth2 = 100

                ' A date range is two rows sharing one group, here "batch date", with type "d" and
                ' the captions "from" and "to". The keys differ only in their trailing f or t.
                Call igMainFilter.AddRow("batch date f", "batch date", "d", Trans("ت الصفحة"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("batch date t", "batch date", "d", Trans("ت الصفحة"), Trans("الى"), "", "New", "", "", "")

                Call igMainFilter.AddRow("move date f", "move date", "d", Trans("ت القيد"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("move date t", "move date", "d", Trans("ت القيد"), Trans("الى"), "", "New", "", "", "")

                ' A row with an empty group stands alone, and its type code repeats its key.
                Call igMainFilter.AddRow("book", "", "book", Trans("الدفتر"), "", "", "New", "", "", "")

                ' The lookup spec is semicolon-separated: a table, a column marked with *, another
                ' column, and the key of the partner row. This sign row points at "acc", and the
                ' "acc" row below points back at "acc sign".
                Call igMainFilter.AddRow("acc sign", "acc", "s", Trans("الحساب"), Trans("الرمز"), "", "New", "Accounts;*Sign;ID;acc", "", "acc sign")
                ' This spec mirrors the one above with the two columns swapped and without the *
                ' marker. Changing one key means updating the partner spec as well.
                Call igMainFilter.AddRow("acc", "acc", "acc", Trans("الحساب"), Trans("الاسم"), "", "New", "Accounts;ID;Sign;acc sign", "", "")

                Call igMainFilter.AddRow("curency", "", "curency", Trans("العملة"), "", "", "New", "", "", "")

                Call igMainFilter.AddRow("batch state", "", "batch state", Trans("حالة الصفحة"), "", "", "New", "", "", "")

                Call igMainFilter.AddRow("batch source", "", "batch source", Trans("مصدر القيود"), "", "", "New", "", "", "")

                Call igMainFilter.AddRow("user", "", "user", Trans("المستخدم"), "", "", "New", "", "", "")

                ' Each cost center uses three rows in one group: a group row, a sign row and a
                ' name row. Only the sign and name rows carry specs, and those specs point at each
                ' other.
                Call igMainFilter.AddRow("cc1 group", "cc1", "cc group", Trans("مركز تكلفة 1"), Trans("المجموعة"), "", "New", "", "", "")
                Call igMainFilter.AddRow("cc1 sign", "cc1", "s", Trans("مركز تكلفة 1"), Trans("الرمز"), "", "New", "CostCenter;*Sign;ID;cc1", "", "")
                Call igMainFilter.AddRow("cc1", "cc1", "cc", Trans("مركز تكلفة 1"), Trans("الاسم"), "", "New", "CostCenter;ID;Sign;cc1 sign", "", "")

                Call igMainFilter.AddRow("cc2 group", "cc2", "cc group", Trans("مركز تكلفة 2"), Trans("المجموعة"), "", "New", "", "", "")
                Call igMainFilter.AddRow("cc2 sign", "cc2", "s", Trans("مركز تكلفة 2"), Trans("الرمز"), "", "New", "CostCenter;*Sign;ID;cc2", "", "")
                Call igMainFilter.AddRow("cc2", "cc2", "cc", Trans("مركز تكلفة 2"), Trans("الاسم"), "", "New", "CostCenter;ID;Sign;cc2 sign", "", "")

                Call igMainFilter.AddRow("cc def sign", "cc def", "s", Trans("مركز تكلفة افتراضي"), Trans("الرمز"), "", "New", "CostCenter;*Sign;ID;cc def", "", "")
                Call igMainFilter.AddRow("cc def", "cc def", "cc", Trans("مركز تكلفة افتراضي"), Trans("الاسم"), "", "New", "CostCenter;ID;Sign;cc def sign", "", "")

                ' Type "n" rows have no lookup spec and no partner.
                Call igMainFilter.AddRow("inv id", "", "n", Trans("مرجع فاتورة مبيعات"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("pur inv id", "", "n", Trans("مرجع فاتورة مشتريات"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("shift", "", "n", Trans("الفترة"), "", "", "New", "", "", "")

                ' This builds a SQL expression that joins Code1 to Code10 with slashes. Code1 is
                ' always written, and any later code that equals 0 is dropped. For example, codes
                ' 2, 5, 0, 7 and the rest 0 give "2/5/7". LTrim removes the leading spaces that
                ' Str pads onto each number.
                Dim accBrSign = "( LTrim(Str(Code1)) + (Case When Code2= 0 Then '' Else '/' + LTrim(Str(Code2)) End) " & _
                    " + (Case When Code3=0 Then '' Else '/' + LTrim(Str(Code3)) End) " & _
                    " + (Case When Code4=0 Then '' Else '/' + LTrim(Str(Code4)) End) " & _
                    " + (Case When Code5=0 Then '' Else '/' + LTrim(Str(Code5)) End) " & _
                    " + (Case When Code6=0 Then '' Else '/' + LTrim(Str(Code6)) End) " & _
                    " + (Case When Code7=0 Then '' Else '/' + LTrim(Str(Code7)) End) " & _
                    " + (Case When Code8=0 Then '' Else '/' + LTrim(Str(Code8)) End) " & _
                    " + (Case When Code9=0 Then '' Else '/' + LTrim(Str(Code9)) End) " & _
                    " + (Case When Code10=0 Then '' Else '/' + LTrim(Str(Code10)) End) )"

                ' The expression takes the place of the *-marked column in the spec, so this row's
                ' code column is computed from Code1 to Code10 rather than read as a single field.
                Call igMainFilter.AddRow("acc br code", "acc br", "s", Trans("فرع دليل الحسابات"), Trans("الكود"), "", "New", "Accounts;*" & accBrSign & ";ID;acc br", "", "acc sign")
                Call igMainFilter.AddRow("acc br", "acc br", "acc", Trans("فرع دليل الحسابات"), Trans("الاسم"), "", "New", "Accounts;ID;" & accBrSign & ";acc br code", "", "")


            Case "acctotals"
                Me.Text = Trans("اجماليات الحسابات")
                Call ShowMainTabs(0)
                ReportCat = "AccTotals"
                ' Unlike the other branches, this call passes no allowed list, so SetReportFormats
                ' runs without the CrRepsAllowed restriction as an argument.
                Call SetReportFormats(comReportForm, ReportCat)
                igMainFilter.SideColWidth1 = 100
                igMainFilter.SideColWidth2 = 100

                Call igMainFilter.AddRow("batch date f", "batch date", "d", Trans("ت الصفحة"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("batch date t", "batch date", "d", Trans("ت الصفحة"), Trans("الى"), "", "New", "", "", "")

                Call igMainFilter.AddRow("move date f", "move date", "d", Trans("ت القيد"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("move date t", "move date", "d", Trans("ت القيد"), Trans("الى"), "", "New", "", "", "")

                Call igMainFilter.AddRow("book", "", "book", Trans("الدفتر"), "", "", "New", "", "", "")

                ' Here the account sign row uses the type code "acc sign", while accmove uses "s"
                ' for the same key.
                Call igMainFilter.AddRow("acc sign", "acc", "acc sign", Trans("الحساب"), Trans("الرمز"), "", "New", "Accounts;*Sign;ID;acc", "", "acc sign")
                Call igMainFilter.AddRow("acc", "acc", "acc", Trans("الحساب"), Trans("الاسم"), "", "New", "Accounts;ID;Sign;acc sign", "", "")

                Call igMainFilter.AddRow("curency", "", "curency", Trans("العملة"), "", "", "New", "", "", "")

                Call igMainFilter.AddRow("batch state", "", "batch state", Trans("حالة الصفحة"), "", "", "New", "", "", "")

                Call igMainFilter.AddRow("batch source", "", "batch source", Trans("مصدر القيود"), "", "", "New", "", "", "")

                Call igMainFilter.AddRow("user", "", "user", Trans("المستخدم"), "", "", "New", "", "", "")

                Call igMainFilter.AddRow("cc1 group", "cc1", "cc group", Trans("مركز تكلفة 1"), Trans("المجموعة"), "", "New", "", "", "")
                Call igMainFilter.AddRow("cc1 sign", "cc1", "s", Trans("مركز تكلفة 1"), Trans("الرمز"), "", "New", "CostCenter;*Sign;ID;cc1", "", "")
                Call igMainFilter.AddRow("cc1", "cc1", "cc", Trans("مركز تكلفة 1"), Trans("الاسم"), "", "New", "CostCenter;ID;Sign;cc1 sign", "", "")

                Call igMainFilter.AddRow("cc2 group", "cc2", "cc group", Trans("مركز تكلفة 2"), Trans("المجموعة"), "", "New", "", "", "")
                Call igMainFilter.AddRow("cc2 sign", "cc2", "s", Trans("مركز تكلفة 2"), Trans("الرمز"), "", "New", "CostCenter;*Sign;ID;cc2", "", "")
                Call igMainFilter.AddRow("cc2", "cc2", "cc", Trans("مركز تكلفة 2"), Trans("الاسم"), "", "New", "CostCenter;ID;Sign;cc2 sign", "", "")

                Call igMainFilter.AddRow("cc def sign", "cc def", "s", Trans("مركز تكلفة افتراضي"), Trans("الرمز"), "", "New", "CostCenter;*Sign;ID;cc def", "", "")
                Call igMainFilter.AddRow("cc def", "cc def", "cc", Trans("مركز تكلفة افتراضي"), Trans("الاسم"), "", "New", "CostCenter;ID;Sign;cc def sign", "", "")

                Call igMainFilter.AddRow("inv id", "", "n", Trans("مرجع فاتورة مبيعات"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("pur inv id", "", "n", Trans("مرجع فاتورة مشتريات"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("shift", "", "n", Trans("الفترة"), "", "", "New", "", "", "")

                ' This is the same code-path expression as in accmove. Each branch declares its
                ' own local copy, so editing one does not change the others.
                Dim AccBrSign = "( LTrim(Str(Code1)) + (Case When Code2=0 Then '' Else '/' + LTrim(Str(Code2)) End) " & _
                    " + (Case When Code3=0 Then '' Else '/' + LTrim(Str(Code3)) End) " & _
                    " + (Case When Code4=0 Then '' Else '/' + LTrim(Str(Code4)) End) " & _
                    " + (Case When Code5=0 Then '' Else '/' + LTrim(Str(Code5)) End) " & _
                    " + (Case When Code6=0 Then '' Else '/' + LTrim(Str(Code6)) End) " & _
                    " + (Case When Code7=0 Then '' Else '/' + LTrim(Str(Code7)) End) " & _
                    " + (Case When Code8=0 Then '' Else '/' + LTrim(Str(Code8)) End) " & _
                    " + (Case When Code9=0 Then '' Else '/' + LTrim(Str(Code9)) End) " & _
                    " + (Case When Code10=0 Then '' Else '/' + LTrim(Str(Code10)) End) )"

                Call igMainFilter.AddRow("acc br code", "acc br", "s", Trans("فرع دليل الحسابات"), Trans("الكود"), "", "New", "Accounts;*" & AccBrSign & ";ID;acc br", "", "acc sign")
                Call igMainFilter.AddRow("acc br", "acc br", "acc", Trans("فرع دليل الحسابات"), Trans("الاسم"), "", "New", "Accounts;ID;" & AccBrSign & ";acc br code", "", "")


            Case "itemmove"
                Me.Text = Trans("حركة صنف")
                ' Item movement shows tab 1 next to the main filter tab, and it widens both side
                ' columns to 150.
                Call ShowMainTabs(0, 1)
                ReportCat = "ItemMove"
                Call SetReportFormats(comReportForm, ReportCat, CrRepsAllowed)
                igMainFilter.SideColWidth1 = 150
                igMainFilter.SideColWidth2 = 150


                Call igMainFilter.AddRow("move date f", "move date", "d", Trans("ت الحركة"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("move date t", "move date", "d", Trans("ت الحركة"), Trans("الى"), "", "New", "", "", "")


                ' A spec that begins with @ names the partner row by key and gives no table or
                ' columns. Customer id and customer name point at each other this way.
                Call igMainFilter.AddRow("customer id", "customer", "n", Trans("العميل"), Trans("الكود"), "", "New", "@customer name", "", "cust id")
                Call igMainFilter.AddRow("customer name", "customer", "customer", Trans("العميل"), Trans("الاسم"), "", "New", "@customer id", "", "")

                Call igMainFilter.AddRow("vendor id", "vendor", "n", Trans("المورد"), Trans("الكود"), "", "New", "@vendor name", "", "vend id")
                Call igMainFilter.AddRow("vendor name", "vendor", "vendor", Trans("المورد"), Trans("الاسم"), "", "New", "@vendor id", "", "")

                ' The salesperson group rows and salesperson rows leave the last argument empty,
                ' while the customer and vendor id rows pass "cust id" and "vend id".
                Call igMainFilter.AddRow("sales person group id", "sales person group", "n", Trans("مجموعة المندوبين"), Trans("الكود"), "", "New", "@sales person group name", "", "")
                Call igMainFilter.AddRow("sales person group name", "sales person group", "sales person group", Trans("مجموعة المندوبين"), Trans("الاسم"), "", "New", "@sales person group id", "", "")

                Call igMainFilter.AddRow("sales person id", "sales person", "n", Trans("المندوب"), Trans("الكود"), "", "New", "@sales person name", "", "")
                Call igMainFilter.AddRow("sales person name", "sales person", "sales person", Trans("المندوب"), Trans("الاسم"), "", "New", "@sales person id", "", "")

                Call igMainFilter.AddRow("item class", "item", "item class", Trans("التصنيف"), "", "", "New", "", "", "")
                ' The item sign row's partner is "item name", and the item name spec points back
                ' at "item sign".
                Call igMainFilter.AddRow("item sign", "item", "s", Trans("الصنف"), Trans("الرمز"), "", "New", "Items;*Sign;ID;item name", "", "item sign")
                Call igMainFilter.AddRow("item name", "item", "item", Trans("الصنف"), Trans("الاسم"), "", "New", "Items;ID;Sign;item sign", "", "")

                Call igMainFilter.AddRow("store group", "store", "store group", Trans("مجموعة المخازن"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("store id", "store", "n", Trans("المخزن"), Trans("الكود"), "", "New", "@store name", "", "")
                Call igMainFilter.AddRow("store name", "store", "store", Trans("المخزن"), Trans("الاسم"), "", "New", "@store id", "", "")

                Call igMainFilter.AddRow("inv id", "inv", "n", Trans("فاتورة"), Trans("مرجع"), "", "New", "", "", "")
                Call igMainFilter.AddRow("inv doc", "inv", "s", Trans("فاتورة"), Trans("مستند"), "", "New", "", "", "")
                Call igMainFilter.AddRow("inv ezn", "inv", "s", Trans("فاتورة"), Trans("اذن"), "", "New", "", "", "")

                ' For production orders the id row comes first, and the sign row carries the *
                ' marker and points back at "po id".
                Call igMainFilter.AddRow("po id", "po", "n", Trans("اذن انتاج"), Trans("مرجع"), "", "New", "Po;ID;Sign;po sign", "", "")
                Call igMainFilter.AddRow("po sign", "po", "s", Trans("اذن انتاج"), Trans("رمز"), "", "New", "Po;*Sign;ID;po id", "", "")

                ' These rows filter on the movement that matches a purchase invoice, kept apart
                ' from the plain move dates by their own group "pur move date".
                Call igMainFilter.AddRow("pur move date f", "pur move date", "d", Trans("ت الحركة المقابلة لفاتورة مشتريات"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("pur move date t", "pur move date", "d", Trans("ت الحركة المقابلة لفاتورة مشتريات"), Trans("الى"), "", "New", "", "", "")

                Call igMainFilter.AddRow("pur inv id", "pur inv", "n", Trans("فاتورة مشتريات"), Trans("مرجع"), "", "New", "", "", "")
                Call igMainFilter.AddRow("pur inv doc", "pur inv", "s", Trans("فاتورة مشتريات"), Trans("مستند"), "", "New", "", "", "")
                Call igMainFilter.AddRow("pur inv ezn", "pur inv", "s", Trans("فاتورة مشتريات"), Trans("اذن"), "", "New", "", "", "")
                Call igMainFilter.AddRow("pur customer id", "pur customer", "n", Trans("العميل المقابل لفاتورة مشتريات"), Trans("الكود"), "", "New", "@pur customer name", "", "")
                Call igMainFilter.AddRow("pur customer name", "pur customer", "customer", Trans("العميل المقابل لفاتورة مشتريات"), Trans("الاسم"), "", "New", "@pur customer id", "", "")

                ' The four "other info" rows have no group and no captions; each one's type code
                ' repeats its key.
                Call igMainFilter.AddRow("cust other info", "", "cust other info", "", "", "", "New", "", "", "")
                Call igMainFilter.AddRow("vend other info", "", "vend other info", "", "", "", "New", "", "", "")
                Call igMainFilter.AddRow("inv other info", "", "inv other info", "", "", "", "New", "", "", "")
                Call igMainFilter.AddRow("pur inv other info", "", "pur inv other info", "", "", "", "New", "", "", "")

                ' FillStoreInvTypes runs only in the itemmove and inv_acc branches, after their
                ' rows have been added.
                Call FillStoreInvTypes()

            Case "inv_acc"
                Me.Text = Trans("قيود المخازن - الفواتير")
                Call ShowMainTabs(0, 1)
                ReportCat = "Inv_Acc"
                Call SetReportFormats(comReportForm, ReportCat, CrRepsAllowed)
                igMainFilter.SideColWidth1 = 150
                ' This branch narrows the second side column to 80 while the first stays at 150.
                igMainFilter.SideColWidth2 = 80


                Call igMainFilter.AddRow("move date f", "move date", "d", Trans("ت الحركة"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("move date t", "move date", "d", Trans("ت الحركة"), Trans("الى"), "", "New", "", "", "")

                Call igMainFilter.AddRow("customer id", "customer", "n", Trans("العميل"), Trans("الكود"), "", "New", "@customer name", "", "cust id")
                Call igMainFilter.AddRow("customer name", "customer", "customer", Trans("العميل"), Trans("الاسم"), "", "New", "@customer id", "", "")

                Call igMainFilter.AddRow("vendor id", "vendor", "n", Trans("المورد"), Trans("الكود"), "", "New", "@vendor name", "", "vend id")
                Call igMainFilter.AddRow("vendor name", "vendor", "vendor", Trans("المورد"), Trans("الاسم"), "", "New", "@vendor id", "", "")

                Call igMainFilter.AddRow("sales person group id", "sales person group", "n", Trans("مجموعة المندوبين"), Trans("الكود"), "", "New", "@sales person group name", "", "")
                Call igMainFilter.AddRow("sales person group name", "sales person group", "sales person group", Trans("مجموعة المندوبين"), Trans("الاسم"), "", "New", "@sales person group id", "", "")

                Call igMainFilter.AddRow("sales person id", "sales person", "n", Trans("المندوب"), Trans("الكود"), "", "New", "@sales person name", "", "")
                Call igMainFilter.AddRow("sales person name", "sales person", "sales person", Trans("المندوب"), Trans("الاسم"), "", "New", "@sales person id", "", "")

                Call igMainFilter.AddRow("store group", "store", "store group", Trans("مجموعة المخازن"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("store id", "store", "n", Trans("المخزن"), Trans("الكود"), "", "New", "@store name", "", "")
                Call igMainFilter.AddRow("store name", "store", "store", Trans("المخزن"), Trans("الاسم"), "", "New", "@store id", "", "")

                Call igMainFilter.AddRow("inv id", "inv", "n", Trans("فاتورة"), Trans("مرجع"), "", "New", "", "", "")
                Call igMainFilter.AddRow("inv doc", "inv", "s", Trans("فاتورة"), Trans("مستند"), "", "New", "", "", "")
                Call igMainFilter.AddRow("inv ezn", "inv", "s", Trans("فاتورة"), Trans("اذن"), "", "New", "", "", "")


                Call FillStoreInvTypes()
            ' The inventory count branch uses only the main tab. It adds item and store filters,
            ' twenty category rows, and spec rows read from the database.
            Case "gard"
                Me.Text = Trans("جرد")
                Call ShowMainTabs(0)
                ReportCat = "Gard"
                Call SetReportFormats(comReportForm, ReportCat, CrRepsAllowed)
                igMainFilter.SideColWidth1 = 150
                igMainFilter.SideColWidth2 = 80

                Call igMainFilter.AddRow("move date f", "move date", "d", Trans("ت الحركة"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("move date t", "move date", "d", Trans("ت الحركة"), Trans("الى"), "", "New", "", "", "")

                Call igMainFilter.AddRow("item class", "item", "item class", Trans("التصنيف"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("item sign", "item", "s", Trans("الصنف"), Trans("الرمز"), "", "New", "Items;*Sign;ID;item name", "", "")
                Call igMainFilter.AddRow("item name", "item", "item", Trans("الصنف"), Trans("الاسم"), "", "New", "Items;ID;Sign;item sign", "", "")

                Call igMainFilter.AddRow("store group", "store", "store group", Trans("مجموعة المخازن"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("store id", "store", "n", Trans("المخزن"), Trans("الكود"), "", "New", "@store name", "", "")
                Call igMainFilter.AddRow("store name", "store", "store", Trans("المخزن"), Trans("الاسم"), "", "New", "@store id", "", "")

                ' This adds twenty category rows, keyed "item cat 1" to "item cat 20", that share
                ' the group "item cat" and have empty captions.
                For i = 1 To 20
                    Call igMainFilter.AddRow("item cat " & i, "item cat", "item cat " & i, "", "", "", "New", "", "", "")
                Next

                ' The query returns spec names and units ordered by ID. Each row is then read by
                ' position: column 0 is the name and column 1 is the unit.
                Dim SpecList = GetData3("Select [Name], SpecUnit From FixedGroups Where GroupType=11 Order By ID")

                ' The loop reads rows 0 to 9 by index, so it relies on the query returning at
                ' least ten rows.
                For i = 1 To 10
                    If SpecList(i - 1)(0).ToString.Trim <> "" Then
                        ' The caption is the name alone, or the name, " - " and the unit when a
                        ' unit is set; for example "Width" with "mm" gives "Width - mm". A blank
                        ' name skips its row but keeps the numbering, so blank row 3 leaves no
                        ' "item spec 3" while "item spec 4" still appears.
                        Call igMainFilter.AddRow("item spec " & i, "item spec", "s", SpecList(i - 1)(0).ToString.Trim & IIf(SpecList(i - 1)(1).ToString.Trim = "", "", " - " & SpecList(i - 1)(1).ToString.Trim), "", "", "New", "", "", "")
                    End If
                Next
            ' Item data uses the same item, category and spec rows as the count branch, without
            ' the date and store rows.
            Case "b_items"
                Me.Text = Trans("بيانات الأصناف")
                Call ShowMainTabs(0)
                ReportCat = "B_Items"
                Call SetReportFormats(comReportForm, ReportCat, CrRepsAllowed)
                igMainFilter.SideColWidth1 = 150
                igMainFilter.SideColWidth2 = 80

                Call igMainFilter.AddRow("item class", "item", "item class", Trans("التصنيف"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("item sign", "item", "s", Trans("الصنف"), Trans("الرمز"), "", "New", "Items;*Sign;ID;item name", "", "")
                Call igMainFilter.AddRow("item name", "item", "item", Trans("الصنف"), Trans("الاسم"), "", "New", "Items;ID;Sign;item sign", "", "")

                For i = 1 To 20
                    Call igMainFilter.AddRow("item cat " & i, "item cat", "item cat " & i, "", "", "", "New", "", "", "")
                Next

                Dim SpecList = GetData3("Select [Name], SpecUnit From FixedGroups Where GroupType=11 Order By ID")

                For i = 1 To 10
                    If SpecList(i - 1)(0).ToString.Trim <> "" Then
                        Call igMainFilter.AddRow("item spec " & i, "item spec", "s", SpecList(i - 1)(0).ToString.Trim & IIf(SpecList(i - 1)(1).ToString.Trim = "", "", " - " & SpecList(i - 1)(1).ToString.Trim), "", "", "New", "", "", "")
                    End If
                Next


            ' This branch sets no title, so the default from the top of the handler stays. It adds
            ' the customer pair and twenty "cust cat" rows.
            Case "b_customers"
                Call ShowMainTabs(0)
                ReportCat = "B_Customers"
                Call SetReportFormats(comReportForm, ReportCat, CrRepsAllowed)
                igMainFilter.SideColWidth1 = 150
                igMainFilter.SideColWidth2 = 80

                Call igMainFilter.AddRow("customer id", "customer", "n", Trans("العميل"), Trans("الكود"), "", "New", "@customer name", "", "cust id")
                Call igMainFilter.AddRow("customer name", "customer", "customer", Trans("العميل"), Trans("الاسم"), "", "New", "@customer id", "", "")

                For i = 1 To 20
                    Call igMainFilter.AddRow("cust cat " & i, "cust cat", "cust cat " & i, "", "", "", "New", "", "", "")
                Next


            ' This branch only adds rows. The title, tabs, report category, formats and column
            ' widths keep the values they had before the Select Case.
            Case "b_vendors"
                Call igMainFilter.AddRow("vendor id", "vendor", "n", Trans("المورد"), Trans("الكود"), "", "New", "@vendor name", "", "vend id")
                Call igMainFilter.AddRow("vendor name", "vendor", "vendor", Trans("المورد"), Trans("الاسم"), "", "New", "@vendor id", "", "")

                For i = 1 To 20
                    Call igMainFilter.AddRow("vend cat " & i, "vend cat", "vend cat " & i, "", "", "", "New", "", "", "")
                Next
            ' Like b_vendors, this branch only adds rows: the account pair and the branch-code
            ' pair.
            Case "b_accounts"
                Call igMainFilter.AddRow("acc sign", "acc", "acc sign", Trans("الحساب"), Trans("الرمز"), "", "New", "Accounts;*Sign;ID;acc", "", "acc sign")
                Call igMainFilter.AddRow("acc", "acc", "acc", Trans("الحساب"), Trans("الاسم"), "", "New", "Accounts;ID;Sign;acc sign", "", "")

                Dim accBrSign = "( LTrim(Str(Code1)) + (Case When Code2=0 Then '' Else '/' + LTrim(Str(Code2)) End) " & _
                    " + (Case When Code3=0 Then '' Else '/' + LTrim(Str(Code3)) End) " & _
                    " + (Case When Code4=0 Then '' Else '/' + LTrim(Str(Code4)) End) " & _
                    " + (Case When Code5=0 Then '' Else '/' + LTrim(Str(Code5)) End) " & _
                    " + (Case When Code6=0 Then '' Else '/' + LTrim(Str(Code6)) End) " & _
                    " + (Case When Code7=0 Then '' Else '/' + LTrim(Str(Code7)) End) " & _
                    " + (Case When Code8=0 Then '' Else '/' + LTrim(Str(Code8)) End) " & _
                    " + (Case When Code9=0 Then '' Else '/' + LTrim(Str(Code9)) End) " & _
                    " + (Case When Code10=0 Then '' Else '/' + LTrim(Str(Code10)) End) )"

                ' Here the last argument of the branch-code row is empty, while accmove and
                ' acctotals pass "acc sign".
                Call igMainFilter.AddRow("acc br code", "acc br", "s", Trans("فرع دليل الحسابات"), Trans("الكود"), "", "New", "Accounts;*" & accBrSign & ";ID;acc br", "", "")
                Call igMainFilter.AddRow("acc br", "acc br", "acc", Trans("فرع دليل الحسابات"), Trans("الاسم"), "", "New", "Accounts;ID;" & accBrSign & ";acc br code", "", "")

            ' The fixed assets branch adds a sign/name pair from the FixedAssets table, three
            ' standalone attribute rows and a period range.
            Case "fixedassets"

                Me.Text = Trans("الاصول الثابتة")
                Call ShowMainTabs(0)
                ReportCat = "FixedAssets"
                Call SetReportFormats(comReportForm, ReportCat, CrRepsAllowed)
                igMainFilter.SideColWidth1 = 150
                igMainFilter.SideColWidth2 = 80

                ' The asset's code column is FaSign, so both specs name FaSign in place of Sign.
                Call igMainFilter.AddRow("asset sign", "asset", "s", Trans("الأصل"), Trans("الرمز"), "", "New", "FixedAssets;*FaSign;ID;asset name", "", "asset sign")
                Call igMainFilter.AddRow("asset name", "asset", "asset name", Trans("الأصل"), Trans("الاسم"), "", "New", "FixedAssets;ID;FaSign;asset sign", "", "")
                Call igMainFilter.AddRow("asset type", "", "asset type", Trans("النوع"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("asset place", "", "asset place", Trans("المكان"), "", "", "New", "", "", "")
                Call igMainFilter.AddRow("asset state", "", "asset state", Trans("الحالة"), "", "", "New", "", "", "")

                ' The period range uses the plain group "date" with from and to rows, like the
                ' other date ranges.
                Call igMainFilter.AddRow("date f", "date", "d", Trans("الفترة"), Trans("من"), "", "New", "", "", "")
                Call igMainFilter.AddRow("date t", "date", "d", Trans("الفترة"), Trans("الى"), "", "New", "", "", "")


        End Select
        ' Both tooltips are set after the Select Case, so every job gets them, including an
        ' unmatched one.
        ttpMain.SetToolTip(cmdPrint, Trans("طباعة"))
        ttpMain.SetToolTip(cmdExit, Trans("خروج"))

    End Sub
End Class

' Builds, for a report category code, the ordered list of MySysReportField entries that
' ReportFilter offers for that category's query. A single Select Case over the category string
' picks one block, and each block appends entries in a fixed order. Each entry is given a field
' name, an Arabic caption, an optional sub-caption, a one-letter type code ("n", "d", "s" or "b")
' and sometimes a date-time pattern. Some blocks take captions from the database at call time,
' through SysMain.GetData3 queries on FixedGroups filtered by GroupType and through
' SysMain.GetCustGroups and SysMain.GetVendGroups. No state is kept between calls, so each call
' runs those lookups again.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine.ReportDocument
Imports System.Security.Cryptography
Imports C1.Win.C1List
Imports System.ComponentModel

Partial Public Class ReportFilter
    Inherits Form

    ''' <summary>
    ''' Returns a new list on every call, filled only from the Case block whose label equals RepCat;
    ''' a category with no matching label falls through the Select with nothing added and gets an
    ''' empty list back. The order of the Add calls is the order of the returned list, so moving a
    ''' line moves that field's position for whatever consumes the list. AccMove, AccTotals and
    ''' FixedAssets use only literal values. ItemMove, Inv_Acc, Gard, B_Items and B_Customers also
    ''' read captions from the database, so they depend on those rows existing in the numbers the
    ''' loops expect.
    ''' </summary>
    Public Function Get_Q_fieldsList(ByVal RepCat As String) As List(Of MySysReportField)
        ' The list is created here and handed to the caller on return; nothing else in the method
        ' keeps a reference to it, so the caller may change it freely.
        Dim Q_fieldsList As New List(Of MySysReportField)
        ' Case labels are plain string literals compared under the project's Option Compare
        ' setting, which is Binary unless changed, so the match is case-sensitive by default:
        ' "accmove" would reach no block and would return an empty list. There is no Case Else,
        ' which is why an unknown category gives an empty result rather than an error.
        Select Case RepCat
            ' Per-line detail for a movement category. These are all literal entries, so this
            ' block never touches the database. It produces fifty-three fields in the order
            ' written, covering the move, its batch and book, the account and its counterpart
            ' account, amounts, currency, two cost-centre levels, invoice links and the recording
            ' user.
            Case "AccMove"
                Q_fieldsList.Add(New MySysReportField("MoveName", "اسم الحركة"))
                ' Where only a type code is needed, the third argument is skipped with an empty
                ' comma slot so that the constructor's default applies. "d" marks date fields
                ' here, while "n" is used for IDs, numeric codes and amounts.
                Q_fieldsList.Add(New MySysReportField("MoveDate", "تاريخ القيد", , "d"))
                Q_fieldsList.Add(New MySysReportField("BatchID", "معرف الصفحة", , "n"))
                Q_fieldsList.Add(New MySysReportField("BatchNo", "رقم الصفحة", , "n"))
                Q_fieldsList.Add(New MySysReportField("BatchSerialFormat", "مسلسل الصفحة"))
                Q_fieldsList.Add(New MySysReportField("BatchType", "نوع الصفحة", , "n"))
                Q_fieldsList.Add(New MySysReportField("BatchDate", "تاريخ الصفحة", , "d"))
                Q_fieldsList.Add(New MySysReportField("BatchState", "حالة الصفحة", , "n"))
                Q_fieldsList.Add(New MySysReportField("BatchNote", "بيان الصفحة"))
                Q_fieldsList.Add(New MySysReportField("BookID", "معرف الدفتر", , "n"))
                Q_fieldsList.Add(New MySysReportField("BookName", "الدفتر"))
                Q_fieldsList.Add(New MySysReportField("DocNo", "رقم المستند"))
                Q_fieldsList.Add(New MySysReportField("DocNo1", "رقم المستند اضافي"))
                Q_fieldsList.Add(New MySysReportField("Shift", "الفترة", , "n"))
                ' Unlike the AccID entry in the AccTotals block, this one passes a single space as
                ' the third argument rather than leaving it to the default, so the two entries
                ' with the same name are not built identically.
                Q_fieldsList.Add(New MySysReportField("AccID", "معرف الحساب", " ", "n"))
                Q_fieldsList.Add(New MySysReportField("AccSign", "رمز الحساب"))
                Q_fieldsList.Add(New MySysReportField("TreeCode", "كود الحساب"))
                Q_fieldsList.Add(New MySysReportField("AccName", "اسم الحساب"))
                ' Field names are used exactly as spelled, including "Describtion"; the same
                ' spelling recurs in the AccTotals and FixedAssets blocks, so renaming it in one
                ' place would make those blocks disagree.
                Q_fieldsList.Add(New MySysReportField("Describtion", "وصف الحساب"))
                Q_fieldsList.Add(New MySysReportField("DefCC", "معرف مركز تكلفة الحساب الافتراضي", , "n"))
                Q_fieldsList.Add(New MySysReportField("OtherSideAccName", "الحساب المقابل"))
                Q_fieldsList.Add(New MySysReportField("DividType", "نوع التنسيب", , "n"))
                Q_fieldsList.Add(New MySysReportField("MainAccName", "التوجيه المالى"))
                Q_fieldsList.Add(New MySysReportField("SubAccName", "التوجيه الفرعي"))
                Q_fieldsList.Add(New MySysReportField("OMainAccName", "التوجيه المالى للحساب المقابل"))
                Q_fieldsList.Add(New MySysReportField("OSubAccName", "التوجيه الفرعي للحساب المقابل"))
                Q_fieldsList.Add(New MySysReportField("MasterID", "معرف السجل", , "n"))
                Q_fieldsList.Add(New MySysReportField("MasterNote", "بيان السجل"))
                ' Debit and Credit are followed by their EqDebit and EqCredit counterparts and
                ' then the currency fields, so each amount pair appears beside the rate and sign
                ' needed to read it.
                Q_fieldsList.Add(New MySysReportField("Debit", "مدين", , "n"))
                Q_fieldsList.Add(New MySysReportField("Credit", "دائن", , "n"))
                Q_fieldsList.Add(New MySysReportField("EqDebit", "مكافئ مدين", , "n"))
                Q_fieldsList.Add(New MySysReportField("EqCredit", "مكافئ دائن", , "n"))
                Q_fieldsList.Add(New MySysReportField("CurID", "معرف العملة", , "n"))
                Q_fieldsList.Add(New MySysReportField("CurRate", "سعر العملة", , "n"))
                Q_fieldsList.Add(New MySysReportField("CurSign", "رمز العملة"))
                ' The two cost-centre levels are written as matching groups of four fields (group
                ' ID, group name, centre ID, centre name), with level 1 and level 2 following the
                ' same pattern.
                Q_fieldsList.Add(New MySysReportField("CCGroupID1", "معرف مجموعة مركز تكلفة 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("CCGroupName1", "مجموعة مركز تكلفة 1"))
                Q_fieldsList.Add(New MySysReportField("Cc1", "معرف مركز تكلفة 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("CC1Name", "مركز تكلفة 1"))
                Q_fieldsList.Add(New MySysReportField("CCGroupID2", "معرف مجموعة مركز تكلفة 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("CCGroupName2", "مجموعة مركز تكلفة 2"))
                Q_fieldsList.Add(New MySysReportField("Cc2", "معرف مركز تكلفة 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("CC2Name", "مركز تكلفة 2"))
                Q_fieldsList.Add(New MySysReportField("InvID", "معرف الفاتورة", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvSer", "مسلسل الفاتورة"))
                Q_fieldsList.Add(New MySysReportField("InvType", "نوع الفاتورة", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvRef", "مرجع سداد المبيعات", , "n"))
                Q_fieldsList.Add(New MySysReportField("PurInvRef", "مرجع سداد المشتريات", , "n"))
                Q_fieldsList.Add(New MySysReportField("HolderType", "نوع حافظة الاوراق التجارية", , "n"))
                Q_fieldsList.Add(New MySysReportField("HolderID", "معرف حافظة الاوراق التجارية", , "n"))
                Q_fieldsList.Add(New MySysReportField("UserID", "معرف المستخدم", , "n"))
                Q_fieldsList.Add(New MySysReportField("UserName", "اسم المستخدم"))
                ' The fifth argument is a .NET-style custom date-time pattern. HH is the 24-hour
                ' hour and MM is the zero-padded month, so a time of 14:05 shows as 14:05 with the
                ' month as two digits; the ItemMove and Inv_Acc timestamp entries use a different
                ' pattern.
                Q_fieldsList.Add(New MySysReportField("LastDatetime", "تاريخ اخر تسجيل", , "d", "yyyy/MM/dd  HH:mm"))
            ' Totals category: twenty-five literal fields and no database lookups. It shares field
            ' names such as AccID, TreeCode, Debit and CurRate with the AccMove block, but some of
            ' its captions and arguments differ.
            Case "AccTotals"
                Q_fieldsList.Add(New MySysReportField("AccID", "معرف الحساب", , "n"))
                Q_fieldsList.Add(New MySysReportField("AccName", "اسم الحساب"))
                Q_fieldsList.Add(New MySysReportField("AccSign", "رمز الحساب"))
                Q_fieldsList.Add(New MySysReportField("TreeCode", "كود الحساب"))
                Q_fieldsList.Add(New MySysReportField("Describtion", "وصف الحساب"))



                ' The name is written DefCc here, while AccMove uses DefCC. Whether the consumer
                ' treats names case-sensitively is decided outside this method, so both spellings
                ' are kept exactly as they are.
                Q_fieldsList.Add(New MySysReportField("DefCc", "معرف مركز تكلفة الحساب الافتراضي", , "n"))
                Q_fieldsList.Add(New MySysReportField("DefCcName", "اسم مركز تكلفة الحساب الافتراضي"))



                Q_fieldsList.Add(New MySysReportField("DividType", "نوع التنسيب", , "n"))
                Q_fieldsList.Add(New MySysReportField("Debit", "مدين", , "n"))
                Q_fieldsList.Add(New MySysReportField("Credit", "دائن", , "n"))
                Q_fieldsList.Add(New MySysReportField("EqDebit", "مكافئ مدين", , "n"))
                Q_fieldsList.Add(New MySysReportField("EqCredit", "مكافئ دائن", , "n"))

                ' CurRate keeps the same field name as in AccMove but gets a different caption
                ' here, which shows that captions are set per category and not per field name.
                Q_fieldsList.Add(New MySysReportField("CurRate", "متوسط سعر العملة", , "n"))

                Q_fieldsList.Add(New MySysReportField("MainAccName", "التوجيه المالى"))
                Q_fieldsList.Add(New MySysReportField("SubAccName", "التوجيه الفرعي"))

                ' Code1 to Code10 are written out one by one rather than in a loop; all ten are
                ' numeric, and their suffixes run from 1 to 10 in list order.
                Q_fieldsList.Add(New MySysReportField("Code1", "كود 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code2", "كود 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code3", "كود 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code4", "كود 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code5", "كود 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code6", "كود 6", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code7", "كود 7", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code8", "كود 8", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code9", "كود 9", , "n"))
                Q_fieldsList.Add(New MySysReportField("Code10", "كود 10", , "n"))

            ' Largest block. It mixes literal fields with captions read from FixedGroups and from
            ' the customer and vendor group lists. One call runs five GetData3 queries plus
            ' GetCustGroups and GetVendGroups, and each of the loops below needs enough returned
            ' rows for its fixed range.
            Case "ItemMove"
                Q_fieldsList.Add(New MySysReportField("InvID", "معرف الفاتورة", , "n"))
                Q_fieldsList.Add(New MySysReportField("DocNo", "رقم المستند"))
                Q_fieldsList.Add(New MySysReportField("EznNo", "رقم الاذن"))
                Q_fieldsList.Add(New MySysReportField("InvTypeName", "نوع الفاتورة"))
                Q_fieldsList.Add(New MySysReportField("InvTypeSign", "نوع الجهة"))
                Q_fieldsList.Add(New MySysReportField("MoveType", "طبيعة الحركة", , "n"))
                Q_fieldsList.Add(New MySysReportField("MoveOrder", "ترتيب الحركة", , "n"))
                Q_fieldsList.Add(New MySysReportField("VendName", "المورد"))
                Q_fieldsList.Add(New MySysReportField("CustName", "العميل"))
                Q_fieldsList.Add(New MySysReportField("SumSign", "معامل الترصيد", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvType", "كود طبيعة الحركة", , "n"))
                Q_fieldsList.Add(New MySysReportField("CurName", "العملة"))
                Q_fieldsList.Add(New MySysReportField("CurSign", "رمز العملة"))
                Q_fieldsList.Add(New MySysReportField("CurRate", "سعر العملة", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvDiscountCash", "خصم الفاتورة نقدي", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvDiscountPer", "خصم الفاتورة نسبة", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvDate", "التاريخ", , "d"))
                Q_fieldsList.Add(New MySysReportField("CashValue", "القيمة النقدية", , "n"))
                Q_fieldsList.Add(New MySysReportField("SalesPersonName", "مندوب المبيعات"))
                Q_fieldsList.Add(New MySysReportField("DepName", "الادارة"))
                Q_fieldsList.Add(New MySysReportField("SerialFormat", "المسلسل"))
                Q_fieldsList.Add(New MySysReportField("OtherTaxPer", "نسبة ضريبة 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("OrderID", "معرف الطلبية", , "n"))
                ' Four lookups, for GroupType 16, 17, 23 and 24, each ordered by ID. Row k of
                ' every result feeds slot k + 1 of the OtherInfo fields below, so the loops need
                ' at least ten rows from each query; with fewer, the index i - 1 goes out of range
                ' partway through.
                Dim FInfo = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=16 Order By ID")
                Dim FItem = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=17 Order By ID")
                Dim SInfo = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=23 Order By ID")
                Dim SItem = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=24 Order By ID")
                ' One caption shared by all ten OtherInfo entries. Individual entries are told
                ' apart only by the sub-caption built in the loop.
                Dim FTitle As String = "بيانات اخرى الفاتورة - مبيعات / مشتريات / اذون مخصصة / عروض"
                Dim FName As String
                ' Joins column 0 of the same row index from the four lookups with "/". For
                ' example, if the first rows of the four results read A, B, C and D, OtherInfo1
                ' gets the sub-caption "A/B/C/D". FName is overwritten on every pass and is used
                ' only inside the loop.
                For i As Integer = 1 To 10
                    FName = FInfo(i - 1)(0) & "/" & FItem(i - 1)(0) & "/" & SInfo(i - 1)(0) & "/" & SItem(i - 1)(0)
                    ' "OtherInfo" & i gives the names OtherInfo1 to OtherInfo10; the integer is
                    ' turned into text by the concatenation operator, and every entry here is
                    ' typed as text with "s".
                    Q_fieldsList.Add(New MySysReportField("OtherInfo" & i, FTitle, FName, "s"))
                Next
                ' A second set of ten entries named OtherInfo1Pur to OtherInfo10Pur. These take
                ' their sub-caption only from the GroupType 17 rows in FItem, not from the joined
                ' name, so they run in parallel to the first set with a different caption.
                For i As Integer = 1 To 10
                    Q_fieldsList.Add(New MySysReportField("OtherInfo" & i & "Pur", "فاتورة المشتريات المتعلقة - بيانات اخرى", FItem(i - 1)(0), "s"))
                Next
                Q_fieldsList.Add(New MySysReportField("InvCnt", "عدد عناصر الفاتورة", , "n"))
                ' From here the item fields start. The trailing comments on several lines name a
                ' table and column, but the field name passed in is what goes into the list.
                Q_fieldsList.Add(New MySysReportField("ItemUsed", "مستخدم", , "n")) 'B_ITEMS.Used
                Q_fieldsList.Add(New MySysReportField("ItemType", "طبيعة الصنف", , "n"))
                Q_fieldsList.Add(New MySysReportField("ItemID", "معرف الصنف", , "n"))
                Q_fieldsList.Add(New MySysReportField("ItemName", "اسم الصنف"))
                Q_fieldsList.Add(New MySysReportField("ItemLName", "اسم الصنف لاتيني"))
                Q_fieldsList.Add(New MySysReportField("ItemSign", "رمز الصنف"))
                Q_fieldsList.Add(New MySysReportField("ItemBarCode", "باركود"))
                ' Interpolation builds ItemSellPrice1 to ItemSellPrice10, and the caption adds the
                ' same j on the end. For example, j = 3 gives the name "ItemSellPrice3" and a
                ' caption ending in " 3". All ten are numeric.
                For j As Integer = 1 To 10
                    Q_fieldsList.Add(New MySysReportField($"ItemSellPrice{j}", "سعر بيع " & j, , "n"))
                Next
                Q_fieldsList.Add(New MySysReportField("QFirst", "كمية أول المدة", , "n"))
                ' The opening-quantity fields share one caption and differ by sub-caption: Qf1,
                ' Qf2 and Qf3 are numeric, and QfText is typed "s". The same pattern is repeated
                ' just below for Q1, Q2, Q3 and QText.
                Q_fieldsList.Add(New MySysReportField("Qf1", "كمية أول المدة", "رئيسية", "n"))
                Q_fieldsList.Add(New MySysReportField("Qf2", "كمية أول المدة", "فرعية", "n"))
                Q_fieldsList.Add(New MySysReportField("Qf3", "كمية أول المدة", "صغرى", "n"))
                Q_fieldsList.Add(New MySysReportField("QfText", "كمية أول المدة", "مجمعة", "s"))
                Q_fieldsList.Add(New MySysReportField("QFirstAvValue", "متوسط سعر أول المدة", , "n"))
                Q_fieldsList.Add(New MySysReportField("Qty", "الكمية", , "n"))
                Q_fieldsList.Add(New MySysReportField("Q1", "كمية", "رئيسية", "n"))
                Q_fieldsList.Add(New MySysReportField("Q2", "كمية", "فرعية", "n"))
                Q_fieldsList.Add(New MySysReportField("Q3", "كمية", "صغرى", "n"))
                ' Vat sits between Q3 and QText only because of where it was added. Since list
                ' order is insertion order, moving this line would change where it appears next to
                ' the quantity fields.
                Q_fieldsList.Add(New MySysReportField("Vat", "الضريبة", , "n"))
                Q_fieldsList.Add(New MySysReportField("QText", "كمية", "مجمعة", "s"))
                Q_fieldsList.Add(New MySysReportField("ItemMainUnit", "وحدة رئيسية"))            'B_ITEMS.MainUnit
                Q_fieldsList.Add(New MySysReportField("ItemSubUnit", "وحدة فرعية"))            'B_ITEMS.SubUnit
                Q_fieldsList.Add(New MySysReportField("ItemSmallUnit", "وحدة صغرى"))          'B_ITEMS.SmallUnit
                Q_fieldsList.Add(New MySysReportField("ItemMainUnitPack", "عبوة فرعية", , "n"))  'B_ITEMS.MainUnitPack
                Q_fieldsList.Add(New MySysReportField("ItemSubUnitPack", "عبوة صغرى", , "n"))   'B_ITEMS.SmallUnitPack
                ' Both fQFirst and FQty are kept exactly as spelled, including the lowercase
                ' leading f on the first one.
                Q_fieldsList.Add(New MySysReportField("fQFirst", "كمية معادلة اول المدة", , "n"))
                Q_fieldsList.Add(New MySysReportField("FQty", "الكمية المعادلة", , "n"))
                Q_fieldsList.Add(New MySysReportField("FUnit", "وحدة معادلة"))           'INV.FUnit
                ' Price and discount fields follow the unit fields. They are all numeric and read
                ' no lookups, so their order here is the only thing that sets their position.
                Q_fieldsList.Add(New MySysReportField("Price", "السعر", , "n"))
                Q_fieldsList.Add(New MySysReportField("SaleTaxPer", "نسبة ض م ", , "n"))
                Q_fieldsList.Add(New MySysReportField("DiscountCash", "خصم فاتورة نقدي", , "n"))
                Q_fieldsList.Add(New MySysReportField("DiscountPer", "خصم فاتورة نسبي", , "n"))
                Q_fieldsList.Add(New MySysReportField("ItemDiscountCash", "خصم صنف نقدي", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice", "متوسط السعر", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvCostPrice", "سعر التكلفة", , "n"))
                Q_fieldsList.Add(New MySysReportField("OverCost", "فوق التكلفة", , "n"))
                ' Store and side identity fields come next; StoreID2 is a second numeric store
                ' reference listed directly after StoreID.
                Q_fieldsList.Add(New MySysReportField("StoreID", "معرف المخزن", , "n"))
                Q_fieldsList.Add(New MySysReportField("StoreID2", "معرف مخزن 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("StoreName", "اسم المخزن"))
                Q_fieldsList.Add(New MySysReportField("StoreTypeName", "نوع المخزن"))
                Q_fieldsList.Add(New MySysReportField("StoreGroupName", "مجموعة المخزن"))
                Q_fieldsList.Add(New MySysReportField("SideName", "اسم الجهة"))
                Q_fieldsList.Add(New MySysReportField("SideSign", "رمز الجهة"))
                Q_fieldsList.Add(New MySysReportField("ItemClassName", "مجموعة الصنف"))
                Q_fieldsList.Add(New MySysReportField("ItemTreeIndex", "كود الشجرة"))
                ' Reads two columns, name and SpecUnit, for GroupType 11 ordered by ID, and the
                ' loop below needs at least ten rows. In the caption, the unit is added in
                ' parentheses only when its trimmed text is not blank: name "Weight" with unit
                ' "kg" gives "Weight (kg)", and a blank unit gives just "Weight". IIf evaluates
                ' both branches before choosing, so the bracketed string is built even when it is
                ' not used.
                Dim SpecInfoX = SysMain.GetData3("Select [Name], SpecUnit From FixedGroups Where GroupType=11 Order By ID")
                For j As Integer = 1 To 10
                    ' Fields are named ItemSpec1 to ItemSpec10 in this category. The Gard and
                    ' B_Items blocks build the same captions under the names Spec1 to Spec10.
                    Q_fieldsList.Add(New MySysReportField($"ItemSpec{j}", SpecInfoX(j - 1)(0) & IIf(SpecInfoX(j - 1)(1).ToString().Trim = "", "", " (" & SpecInfoX(j - 1)(1) & ")"), , "s"))
                Next
                ' Lists of SysItem whose ItemName gives the captions. The customer loop reads
                ' entries 0 to 19 and the vendor loop reads entries 0 to 9, so the lists must hold
                ' at least twenty and ten entries respectively.
                Dim CustGroupList As List(Of SysItem) = SysMain.GetCustGroups()
                Dim VendGroupList As List(Of SysItem) = SysMain.GetVendGroups()
                ' Each pass adds two entries, a numeric ID and its text value, so the output
                ' alternates: CustInfo1ID, CustInfo1, CustInfo2ID, CustInfo2, and so on. The ID
                ' entry's sub-caption is the group name with a fixed prefix placed in front of it.
                For i As Integer = 1 To 20
                    Q_fieldsList.Add(New MySysReportField($"CustInfo{i}ID", "بيانات أخرى العميل", "معرف " & CustGroupList(i - 1).ItemName, "n"))
                    Q_fieldsList.Add(New MySysReportField($"CustInfo{i}", "بيانات أخرى العميل", CustGroupList(i - 1).ItemName, "s"))
                Next
                ' Same paired pattern for vendors, with ten groups giving twenty entries from
                ' VendInfo1ID and VendInfo1 through VendInfo10ID and VendInfo10.
                For j As Integer = 1 To 10
                    Q_fieldsList.Add(New MySysReportField($"VendInfo{j}ID", "بيانات أخرى المورد", "معرف " & VendGroupList(j - 1).ItemName, "n"))
                    Q_fieldsList.Add(New MySysReportField($"VendInfo{j}", "بيانات أخرى المورد", VendGroupList(j - 1).ItemName, "s"))
                Next
                ' Fields for a related order follow. PoDate is the only one typed as a date here,
                ' and PoID is the only numeric one.
                Q_fieldsList.Add(New MySysReportField("PoID", "معرف امر الشغل", , "n"))            'W_PO.ID
                Q_fieldsList.Add(New MySysReportField("PoSign", "رمز امر الشغل"))          'W_PO.DocNo
                Q_fieldsList.Add(New MySysReportField("PoDate", "تاريخ امر الشغل", , "d"))           'W_PO.Date
                Q_fieldsList.Add(New MySysReportField("PoDescription", "وصف امر الشغل"))    'W_PO.Description
                Q_fieldsList.Add(New MySysReportField("PoCustName", "عميل امر الشغل"))          'B_Customers.Name
                ' The purchase-invoice fields all share one caption and use the third argument for
                ' the specific label. Their names end in "Pur" or begin with "InvPur", which keeps
                ' them apart from the invoice fields of the same meaning earlier in the block.
                Q_fieldsList.Add(New MySysReportField("InvDatePur", "فاتورة المشتريات", "التاريخ", "d"))          'INV.InvDate
                Q_fieldsList.Add(New MySysReportField("DocNoPur", "فاتورة المشتريات", "رقم مستند"))          'INV.DocNo
                Q_fieldsList.Add(New MySysReportField("CurRatePur", "فاتورة المشتريات", "سعر العملة", "n")) 'INV.CurRate
                Q_fieldsList.Add(New MySysReportField("EznNoPur", "فاتورة المشتريات", "رقم الاذن")) 'INV.EznNo
                Q_fieldsList.Add(New MySysReportField("InvPurTypeName", "فاتورة المشتريات", "نوع الفاتورة")) 'INV.InvPurTypeName
                Q_fieldsList.Add(New MySysReportField("InvPurSign", "فاتورة المشتريات", "")) 'INV.InvPurSign
                Q_fieldsList.Add(New MySysReportField("InvPurMoveType", "فاتورة المشتريات", "نوع الحركة", "n")) 'INV.InvPurMoveType
                Q_fieldsList.Add(New MySysReportField("InvPurMoveOrder", "فاتورة المشتريات", "ترتيب الحركة", "n")) 'INV.InvPurMoveOrder
                Q_fieldsList.Add(New MySysReportField("InvPurSumSign", "فاتورة المشتريات", "معامل الترصيد", "n")) 'INV.InvPurSumSign
                Q_fieldsList.Add(New MySysReportField("InvPurCurName", "فاتورة المشتريات", "العملة")) 'INV.InvPurCurName
                Q_fieldsList.Add(New MySysReportField("InvPurCurSign", "فاتورة المشتريات", "رمز العملة")) 'INV.InvPurCurSign
                Q_fieldsList.Add(New MySysReportField("SideNamePur", "فاتورة المشتريات", "اسم الجهة")) 'INV.SideName
                Q_fieldsList.Add(New MySysReportField("CustNamePur", "فاتورة المشتريات", "العميل")) 'INV.CustName
                Q_fieldsList.Add(New MySysReportField("VendNamePur", "فاتورة المشتريات", "المورد")) 'INV.VendName
                ' Unit and user audit fields without a type code take the constructor's default;
                ' only UnPostUnitID is explicitly numeric.
                Q_fieldsList.Add(New MySysReportField("UnitID", "وحدة الادخال")) 'INV.UnitID
                Q_fieldsList.Add(New MySysReportField("LastUnitID", "اخر وحدة ادخال")) 'INV.LastUnitID
                Q_fieldsList.Add(New MySysReportField("PostUnitID", "اخر وحدة ترحيل")) 'INV.PostUnitID
                Q_fieldsList.Add(New MySysReportField("UserName", "المستخدم")) 'INV.UserName
                Q_fieldsList.Add(New MySysReportField("LastUserName", "اخر مستخدم")) 'INV.LastUserName
                Q_fieldsList.Add(New MySysReportField("PostUserName", "اخر مستخدم ترحيل")) 'INV.PostUserName
                Q_fieldsList.Add(New MySysReportField("UnPostUserName", "مستخدم الغاء الترحيل")) 'INV.UnPostUserName
                Q_fieldsList.Add(New MySysReportField("UnPostUnitID", "وحدة حذف الترحيل", , "n")) 'INV.UnPostUnitID
                ' Timestamp pattern: in .NET custom formats hh is the 12-hour hour and M has no
                ' leading zero, so 14:05:09 on a day in month 3 renders the hour as 02 and the
                ' month as 3. The AccMove timestamp uses HH instead, so the two categories show
                ' times differently.
                Q_fieldsList.Add(New MySysReportField("InvDateTime", "تاريخ ووقت التسجيل", , "d", "yyyy/M/dd hh:mm:ss")) 'INV.InvDateTime
                Q_fieldsList.Add(New MySysReportField("LastDateTime", "اخر تاريخ ووقت تسجيل", , "d", "yyyy/M/dd hh:mm:ss")) 'INV.LastDateTime
                Q_fieldsList.Add(New MySysReportField("PostDateTime", "تاريخ ووقت الترحيل", , "d", "yyyy/M/dd hh:mm:ss")) ' INV.PostDateTime
                Q_fieldsList.Add(New MySysReportField("UnPostDateTime", "تاريخ ووقت الغاء الترحيل", , "d", "yyyy/M/dd hh:mm:ss")) 'INV.UnPostDateTime
            ' Invoice-with-amounts category. It repeats the header and audit fields of ItemMove,
            ' adds Debit and Credit, then ten OtherInfo fields whose sub-captions come from a
            ' GroupType 16 lookup. There are no item, quantity or purchase-invoice fields.
            Case "Inv_Acc"
                'Invoice Header
                Q_fieldsList.Add(New MySysReportField("InvID", "معرف الفاتورة", , "n"))
                Q_fieldsList.Add(New MySysReportField("DocNo", "رقم المستند"))
                Q_fieldsList.Add(New MySysReportField("EznNo", "رقم الاذن"))
                ' The header fields are the same as in ItemMove but in a different order, with
                ' ItemValue, Discount and SaleTax added as numeric totals.
                Q_fieldsList.Add(New MySysReportField("SerialFormat", "المسلسل"))
                Q_fieldsList.Add(New MySysReportField("InvDate", "التاريخ", , "d"))
                Q_fieldsList.Add(New MySysReportField("InvTypeName", "نوع الفاتورة"))
                Q_fieldsList.Add(New MySysReportField("InvTypeSign", "نوع الحركة"))
                Q_fieldsList.Add(New MySysReportField("InvType", "كود طبيعة الحركة", , "n"))
                Q_fieldsList.Add(New MySysReportField("MoveType", "طبيعة الحركة", , "n"))
                Q_fieldsList.Add(New MySysReportField("MoveOrder", "ترتيب الحركة", , "n"))
                Q_fieldsList.Add(New MySysReportField("SumSign", "معامل الترصيد", , "n"))
                Q_fieldsList.Add(New MySysReportField("VendName", "المورد"))
                Q_fieldsList.Add(New MySysReportField("CustName", "العميل"))
                Q_fieldsList.Add(New MySysReportField("CurName", "العملة"))
                Q_fieldsList.Add(New MySysReportField("CurSign", "رمز العملة"))
                Q_fieldsList.Add(New MySysReportField("CurRate", "سعر العملة", , "n"))
                Q_fieldsList.Add(New MySysReportField("ItemValue", "القيمة", , "n"))
                Q_fieldsList.Add(New MySysReportField("Discount", "الخصم", , "n"))
                Q_fieldsList.Add(New MySysReportField("SaleTax", "الضريبة", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvDiscountCash", "خصم الفاتورة نقدي", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvDiscountPer", "خصم الفاتورة نسبة", , "n"))
                Q_fieldsList.Add(New MySysReportField("CashValue", "القيمة النقدية", , "n"))
                Q_fieldsList.Add(New MySysReportField("StoreID", "معرف المخزن", , "n"))
                Q_fieldsList.Add(New MySysReportField("StoreName", "اسم المخزن"))
                Q_fieldsList.Add(New MySysReportField("StoreTypeName", "نوع المخزن"))
                Q_fieldsList.Add(New MySysReportField("StoreGroupName", "مجموعة المخزن"))
                Q_fieldsList.Add(New MySysReportField("SideName", "اسم الجهة"))
                Q_fieldsList.Add(New MySysReportField("SideSign", "رمز الجهة"))
                Q_fieldsList.Add(New MySysReportField("SalesPersonName", "مندوب المبيعات"))
                Q_fieldsList.Add(New MySysReportField("DepName", "الادارة"))

                ' The audit block matches ItemMove entry for entry, including the 12-hour
                ' timestamp patterns.
                Q_fieldsList.Add(New MySysReportField("UnitID", "وحدة الادخال"))
                Q_fieldsList.Add(New MySysReportField("LastUnitID", "اخر وحدة ادخال"))
                Q_fieldsList.Add(New MySysReportField("PostUnitID", "اخر وحدة ترحيل"))
                Q_fieldsList.Add(New MySysReportField("UserName", "المستخدم"))
                Q_fieldsList.Add(New MySysReportField("LastUserName", "اخر مستخدم"))
                Q_fieldsList.Add(New MySysReportField("PostUserName", "اخر مستخدم ترحيل"))
                Q_fieldsList.Add(New MySysReportField("UnPostUserName", "مستخدم الغاء الترحيل"))
                Q_fieldsList.Add(New MySysReportField("UnPostUnitID", "وحدة حذف الترحيل", , "n"))
                Q_fieldsList.Add(New MySysReportField("InvDateTime", "تاريخ ووقت التسجيل", , "d", "yyyy/M/dd hh:mm:ss"))
                Q_fieldsList.Add(New MySysReportField("LastDateTime", "اخر تاريخ ووقت تسجيل", , "d", "yyyy/M/dd hh:mm:ss"))
                Q_fieldsList.Add(New MySysReportField("PostDateTime", "تاريخ ووقت الترحيل", , "d", "yyyy/M/dd hh:mm:ss"))
                Q_fieldsList.Add(New MySysReportField("UnPostDateTime", "تاريخ ووقت الغاء الترحيل", , "d", "yyyy/M/dd hh:mm:ss"))

                '-------------------------------------------    
                'Invoice Master 
                Q_fieldsList.Add(New MySysReportField("Debit", "مدين", , "n"))
                Q_fieldsList.Add(New MySysReportField("Credit", "دائن", , "n"))

                '-----------------------------------------
                'Invoice Info

                Dim InvInfo = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=16 Order By ID")
                Dim InvInfoItem = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=23 Order By ID")

                ' FTitle and FName can be declared again here because each Case body is its own
                ' block scope in Visual Basic; these are separate variables from the ItemMove
                ' ones, with a different title value.
                Dim FTitle As String = "بيانات اخرى"
                Dim FName As String
                ' Uses column 0 of InvInfo row i - 1 directly as the sub-caption, with no joining.
                ' The GroupType 16 query must return at least ten rows, and the names OtherInfo1
                ' to OtherInfo10 are the same as in ItemMove but carry different sub-captions.
                For i As Integer = 1 To 10
                    FName = InvInfo(i - 1)(0)
                    Q_fieldsList.Add(New MySysReportField("OtherInfo" & i, FTitle, FName, "s"))
                Next

            ' Item category with quantity and store. It repeats almost all of the B_Items block
            ' and adds Q, Q1 to Q3, QText, StoreID and StoreName at the start. Each call runs two
            ' GetData3 lookups, for GroupType 11 and GroupType 3.
            Case "Gard"

                ' The quantity here is named Q, where ItemMove uses Qty, and QText has its own
                ' full caption rather than a shared caption with a sub-caption.
                Q_fieldsList.Add(New MySysReportField("Q", "الكمية", , "n"))
                Q_fieldsList.Add(New MySysReportField("Q1", "كمية", "رئيسية", "n"))
                Q_fieldsList.Add(New MySysReportField("Q2", "كمية", "فرعية", "n"))
                Q_fieldsList.Add(New MySysReportField("Q3", "كمية", "صغرى", "n"))
                Q_fieldsList.Add(New MySysReportField("QText", "كمية مجمعة", , "s"))
                Q_fieldsList.Add(New MySysReportField("StoreID", "معرف المخزن", , "n"))
                Q_fieldsList.Add(New MySysReportField("StoreName", "المخزن"))
                Q_fieldsList.Add(New MySysReportField("ItemID", "معرف الصنف", , "n"))
                ' TreeIndex and TreeCode1 to TreeCode5 are numeric in this block, while B_Items
                ' types the same TreeCode names as "s". Each block keeps its own type codes.
                Q_fieldsList.Add(New MySysReportField("TreeIndex", "كود الفرع", , "n"))
                Q_fieldsList.Add(New MySysReportField("TreeName", "مسمى الفرع", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode1", "كود الفرع 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("TreeCode2", "كود الفرع 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("TreeCode3", "كود الفرع 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("TreeCode4", "كود الفرع 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("TreeCode5", "كود الفرع 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("TreeName1", "مسمى الفرع 1"))
                Q_fieldsList.Add(New MySysReportField("TreeName2", "مسمى الفرع 2"))
                Q_fieldsList.Add(New MySysReportField("TreeName3", "مسمى الفرع 3"))
                Q_fieldsList.Add(New MySysReportField("TreeName4", "مسمى الفرع 4"))
                Q_fieldsList.Add(New MySysReportField("TreeName5", "مسمى الفرع 5"))
                Q_fieldsList.Add(New MySysReportField("ItemName", "اسم الصنف"))
                Q_fieldsList.Add(New MySysReportField("ItemSign", "رمز الصنف"))
                Q_fieldsList.Add(New MySysReportField("ItemClassID", "معرف الفرع", , "n"))
                Q_fieldsList.Add(New MySysReportField("BarCode", "الباركود"))
                Q_fieldsList.Add(New MySysReportField("MainUnit", "وحدة رئيسية"))
                Q_fieldsList.Add(New MySysReportField("SubUnit", "وحدة فرعية"))
                Q_fieldsList.Add(New MySysReportField("SmallUnit", "وحدة صغرى"))
                Q_fieldsList.Add(New MySysReportField("MainUnitPack", "عبوة فرعية", , "n"))
                Q_fieldsList.Add(New MySysReportField("SubUnitPack", "عبوة صغرى", , "n"))
                Q_fieldsList.Add(New MySysReportField("PhotoPath", "مسار الصورة", , "s"))
                Q_fieldsList.Add(New MySysReportField("SaleTaxPer", "نسبة ضريبة المبيعات", , "n"))
                ' SellPrice1 to SellPrice10 are written out by hand here, and B_Items does the
                ' same, while ItemMove builds ItemSellPrice names in a loop.
                Q_fieldsList.Add(New MySysReportField("SellPrice1", "سعر بيع 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice2", "سعر بيع 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice3", "سعر بيع 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice4", "سعر بيع 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice5", "سعر بيع 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice6", "سعر بيع 6", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice7", "سعر بيع 7", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice8", "سعر بيع 8", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice9", "سعر بيع 9", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice10", "سعر بيع 10", , "n"))

                ' Purchase-price statistics come in four sets of five (minimum, maximum, last,
                ' average), followed by a single StandardPrice. The matching MinDate, MaxDate and
                ' LastDate sets after the spec loop also run from 1 to 5.
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice1", "اقل سعر شراء 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice2", "اقل سعر شراء 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice3", "اقل سعر شراء 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice4", "اقل سعر شراء 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice5", "اقل سعر شراء 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice1", "اعلى سعر شراء 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice2", "اعلى سعر شراء 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice3", "اعلى سعر شراء 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice4", "اعلى سعر شراء 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice5", "اعلى سعر شراء 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice1", "اخر سعر شراء 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice2", "اخر سعر شراء 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice3", "اخر سعر شراء 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice4", "اخر سعر شراء 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice5", "اخر سعر شراء 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice1", "متوسط سعر 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice2", "متوسط سعر 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice3", "متوسط سعر 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice4", "متوسط سعر 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice5", "متوسط سعر 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("StandardPrice", "سعر قياسي", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinQty", "حد أدنى لكمية الصنف", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxQty", "حد أعلى لكمية الصنف", , "n"))
                Q_fieldsList.Add(New MySysReportField("ReOrderQty", "حد الطلب", , "n"))
                Q_fieldsList.Add(New MySysReportField("Commissionable", "حساب عمولة", , "n"))
                Q_fieldsList.Add(New MySysReportField("SerialNo", "رقم مسلسل", , "n"))
                Q_fieldsList.Add(New MySysReportField("Used", "مستخدم", , "n"))
                Q_fieldsList.Add(New MySysReportField("Notes", "ملاحظات", , "n"))
                ' The same GroupType 11 query and caption rule as in ItemMove, reusing the
                ' variable name SpecInfoX in this Case scope. Again at least ten rows are needed,
                ' and the names produced are Spec1 to Spec10.
                Dim SpecInfoX = SysMain.GetData3("Select [Name], SpecUnit From FixedGroups Where GroupType=11 Order By ID")
                For j As Integer = 1 To 10
                    Q_fieldsList.Add(New MySysReportField($"Spec{j}", SpecInfoX(j - 1)(0) & IIf(SpecInfoX(j - 1)(1).ToString().Trim = "", "", " (" & SpecInfoX(j - 1)(1) & ")"), , "s"))
                Next
                ' Dates of the minimum, maximum and last prices, each set numbered 1 to 5 to match
                ' the price sets above.
                Q_fieldsList.Add(New MySysReportField("MinDate1", "تاريخ أقل سعر 1", , "d"))
                Q_fieldsList.Add(New MySysReportField("MinDate2", "تاريخ أقل سعر 2", , "d"))
                Q_fieldsList.Add(New MySysReportField("MinDate3", "تاريخ أقل سعر 3", , "d"))
                Q_fieldsList.Add(New MySysReportField("MinDate4", "تاريخ أقل سعر 4", , "d"))
                Q_fieldsList.Add(New MySysReportField("MinDate5", "تاريخ أقل سعر 5", , "d"))

                Q_fieldsList.Add(New MySysReportField("MaxDate1", "تاريخ أعلى سعر 1", , "d"))
                Q_fieldsList.Add(New MySysReportField("MaxDate2", "تاريخ أعلى سعر 2", , "d"))
                Q_fieldsList.Add(New MySysReportField("MaxDate3", "تاريخ أعلى سعر 3", , "d"))
                Q_fieldsList.Add(New MySysReportField("MaxDate4", "تاريخ أعلى سعر 4", , "d"))
                Q_fieldsList.Add(New MySysReportField("MaxDate5", "تاريخ أعلى سعر 5", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate1", "تاريخ اخر سعر 1", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate2", "تاريخ اخر سعر 2", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate3", "تاريخ اخر سعر 3", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate4", "تاريخ اخر سعر 4", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate5", "تاريخ اخر سعر 5", , "d"))
                Q_fieldsList.Add(New MySysReportField("PriceType", "نوع السعر", , "n"))
                Q_fieldsList.Add(New MySysReportField("ReCalDate", "تاريخ اخر حساب متوسط السعر", , "n"))
                Q_fieldsList.Add(New MySysReportField("SubPrice", "سعر الوحدة الفرعية", , "n"))
                Q_fieldsList.Add(New MySysReportField("SmallPrice", "سعر الوحدة الصغرى", , "n"))
                Q_fieldsList.Add(New MySysReportField("SubBarcode", "باركود الوحدة الفرعية", , "n"))
                Q_fieldsList.Add(New MySysReportField("SmallBarcode", "باركود الوحدة الصغرى", , "n"))
                Q_fieldsList.Add(New MySysReportField("DaysBeforeExpire", "فترة تنبيه قبل انتهاء الصلاحة / يوم", , "n"))
                ' The Latin-name and unit entries are typed "n" here. FUnit sits between LMainUnit
                ' and LSubUnit because of where it was added.
                Q_fieldsList.Add(New MySysReportField("LName", "الاسم لاتيني", , "n"))
                Q_fieldsList.Add(New MySysReportField("LMainUnit", "وحدة رئيسية لاتيني", , "n"))

                Q_fieldsList.Add(New MySysReportField("FUnit", "وحدة اضافية", , "n")) 'B_ITEMS.FUnit
                Q_fieldsList.Add(New MySysReportField("LSubUnit", "وحدة فرعية لاتيني", , "n"))
                Q_fieldsList.Add(New MySysReportField("LSmallUnit", "وحدة صغرى لاتيني", , "n"))
                ' GroupType 3 names, ordered by ID; the loop reads rows 0 to 19, so at least
                ' twenty rows are needed. Each pass adds GroupIDj, whose caption is the group name
                ' with a fixed prefix in front, and then Groupj; both are typed "s" in this block.
                Dim GroupValueInfo = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=3 Order By ID")
                For j As Integer = 1 To 20
                    ' Row j - 1 supplies the name for both entries of pass j. For example, pass 1
                    ' uses row 0 for GroupID1 and for Group1.
                    Q_fieldsList.Add(New MySysReportField("GroupID" & j, "مرجع " & GroupValueInfo(j - 1)(0), , "s"))
                    Q_fieldsList.Add(New MySysReportField("Group" & j, GroupValueInfo(j - 1)(0), , "s"))
                Next

            ' Item-master category: the Gard field list without the leading quantity and store
            ' fields, and with TreeCode1 to TreeCode5 typed "s". It runs the same two lookups, for
            ' GroupType 11 and GroupType 3.
            Case "B_Items"

                Q_fieldsList.Add(New MySysReportField("ItemID", "معرف الصنف", , "n"))
                Q_fieldsList.Add(New MySysReportField("TreeIndex", "كود الفرع", , "n"))
                Q_fieldsList.Add(New MySysReportField("TreeName", "مسمى الفرع", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode1", "كود الفرع 1", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode2", "كود الفرع 2", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode3", "كود الفرع 3", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode4", "كود الفرع 4", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode5", "كود الفرع 5", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeName1", "مسمى الفرع 1"))
                Q_fieldsList.Add(New MySysReportField("TreeName2", "مسمى الفرع 2"))
                Q_fieldsList.Add(New MySysReportField("TreeName3", "مسمى الفرع 3"))
                Q_fieldsList.Add(New MySysReportField("TreeName4", "مسمى الفرع 4"))
                Q_fieldsList.Add(New MySysReportField("TreeName5", "مسمى الفرع 5"))
                Q_fieldsList.Add(New MySysReportField("ItemName", "اسم الصنف"))
                Q_fieldsList.Add(New MySysReportField("ItemSign", "رمز الصنف"))
                Q_fieldsList.Add(New MySysReportField("ItemClassID", "معرف الفرع", , "n"))
                Q_fieldsList.Add(New MySysReportField("BarCode", "الباركود"))
                Q_fieldsList.Add(New MySysReportField("MainUnit", "وحدة رئيسية"))
                Q_fieldsList.Add(New MySysReportField("SubUnit", "وحدة فرعية"))
                Q_fieldsList.Add(New MySysReportField("SmallUnit", "وحدة صغرى"))
                Q_fieldsList.Add(New MySysReportField("MainUnitPack", "عبوة فرعية", , "n"))
                Q_fieldsList.Add(New MySysReportField("SubUnitPack", "عبوة صغرى", , "n"))
                Q_fieldsList.Add(New MySysReportField("PhotoPath", "مسار الصورة", , "s"))
                Q_fieldsList.Add(New MySysReportField("SaleTaxPer", "نسبة ضريبة المبيعات", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice1", "سعر بيع 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice2", "سعر بيع 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice3", "سعر بيع 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice4", "سعر بيع 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice5", "سعر بيع 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice6", "سعر بيع 6", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice7", "سعر بيع 7", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice8", "سعر بيع 8", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice9", "سعر بيع 9", , "n"))
                Q_fieldsList.Add(New MySysReportField("SellPrice10", "سعر بيع 10", , "n"))

                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice1", "اقل سعر شراء 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice2", "اقل سعر شراء 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice3", "اقل سعر شراء 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice4", "اقل سعر شراء 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinPurchasePrice5", "اقل سعر شراء 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice1", "اعلى سعر شراء 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice2", "اعلى سعر شراء 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice3", "اعلى سعر شراء 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice4", "اعلى سعر شراء 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxPurchasePrice5", "اعلى سعر شراء 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice1", "اخر سعر شراء 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice2", "اخر سعر شراء 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice3", "اخر سعر شراء 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice4", "اخر سعر شراء 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("LastPurchasePrice5", "اخر سعر شراء 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice1", "متوسط سعر 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice2", "متوسط سعر 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice3", "متوسط سعر 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice4", "متوسط سعر 4", , "n"))
                Q_fieldsList.Add(New MySysReportField("AveragePrice5", "متوسط سعر 5", , "n"))
                Q_fieldsList.Add(New MySysReportField("StandardPrice", "سعر قياسي", , "n"))
                Q_fieldsList.Add(New MySysReportField("MinQty", "حد أدنى لكمية الصنف", , "n"))
                Q_fieldsList.Add(New MySysReportField("MaxQty", "حد أعلى لكمية الصنف", , "n"))
                Q_fieldsList.Add(New MySysReportField("ReOrderQty", "حد الطلب", , "n"))
                Q_fieldsList.Add(New MySysReportField("Commissionable", "حساب عمولة", , "n"))
                Q_fieldsList.Add(New MySysReportField("SerialNo", "رقم مسلسل", , "n"))
                Q_fieldsList.Add(New MySysReportField("Used", "مستخدم", , "n"))
                Q_fieldsList.Add(New MySysReportField("Notes", "ملاحظات", , "n"))
                ' SpecInfoY runs the same GroupType 11 query again; each Case that needs spec
                ' captions queries on its own, so changing the caption rule means editing every
                ' copy.
                Dim SpecInfoY = SysMain.GetData3("Select [Name], SpecUnit From FixedGroups Where GroupType=11 Order By ID")
                For j As Integer = 1 To 10
                    Q_fieldsList.Add(New MySysReportField($"Spec{j}", SpecInfoY(j - 1)(0) & IIf(SpecInfoY(j - 1)(1).ToString().Trim = "", "", " (" & SpecInfoY(j - 1)(1) & ")"), , "s"))
                Next
                Q_fieldsList.Add(New MySysReportField("MinDate1", "تاريخ أقل سعر 1", , "d"))
                Q_fieldsList.Add(New MySysReportField("MinDate2", "تاريخ أقل سعر 2", , "d"))
                Q_fieldsList.Add(New MySysReportField("MinDate3", "تاريخ أقل سعر 3", , "d"))
                Q_fieldsList.Add(New MySysReportField("MinDate4", "تاريخ أقل سعر 4", , "d"))
                Q_fieldsList.Add(New MySysReportField("MinDate5", "تاريخ أقل سعر 5", , "d"))

                Q_fieldsList.Add(New MySysReportField("MaxDate1", "تاريخ أعلى سعر 1", , "d"))
                Q_fieldsList.Add(New MySysReportField("MaxDate2", "تاريخ أعلى سعر 2", , "d"))
                Q_fieldsList.Add(New MySysReportField("MaxDate3", "تاريخ أعلى سعر 3", , "d"))
                Q_fieldsList.Add(New MySysReportField("MaxDate4", "تاريخ أعلى سعر 4", , "d"))
                Q_fieldsList.Add(New MySysReportField("MaxDate5", "تاريخ أعلى سعر 5", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate1", "تاريخ اخر سعر 1", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate2", "تاريخ اخر سعر 2", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate3", "تاريخ اخر سعر 3", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate4", "تاريخ اخر سعر 4", , "d"))
                Q_fieldsList.Add(New MySysReportField("LastDate5", "تاريخ اخر سعر 5", , "d"))
                Q_fieldsList.Add(New MySysReportField("PriceType", "نوع السعر", , "n"))
                Q_fieldsList.Add(New MySysReportField("ReCalDate", "تاريخ اخر حساب متوسط السعر", , "n"))
                Q_fieldsList.Add(New MySysReportField("SubPrice", "سعر الوحدة الفرعية", , "n"))
                Q_fieldsList.Add(New MySysReportField("SmallPrice", "سعر الوحدة الصغرى", , "n"))
                Q_fieldsList.Add(New MySysReportField("SubBarcode", "باركود الوحدة الفرعية", , "n"))
                Q_fieldsList.Add(New MySysReportField("SmallBarcode", "باركود الوحدة الصغرى", , "n"))
                Q_fieldsList.Add(New MySysReportField("DaysBeforeExpire", "فترة تنبيه قبل انتهاء الصلاحة / يوم", , "n"))
                Q_fieldsList.Add(New MySysReportField("LName", "الاسم لاتيني", , "n"))
                Q_fieldsList.Add(New MySysReportField("LMainUnit", "وحدة رئيسية لاتيني", , "n"))

                Q_fieldsList.Add(New MySysReportField("FUnit", "وحدة اضافية", , "n"))
                Q_fieldsList.Add(New MySysReportField("LSubUnit", "وحدة فرعية لاتيني", , "n"))
                Q_fieldsList.Add(New MySysReportField("LSmallUnit", "وحدة صغرى لاتيني", , "n"))
                ' Same twenty-row GroupType 3 loop as in Gard, except that GroupIDj is typed "n"
                ' here. Groupj stays "s".
                Dim GroupValueInfo = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=3 Order By ID")
                For j As Integer = 1 To 20
                    Q_fieldsList.Add(New MySysReportField("GroupID" & j, "مرجع " & GroupValueInfo(j - 1)(0), , "n"))
                    Q_fieldsList.Add(New MySysReportField("Group" & j, GroupValueInfo(j - 1)(0), , "s"))
                Next

            ' Customer-master category. It holds contact details, tree codes, credit limits and
            ' flags, three discount triples, twenty reference groups from GroupType 1, default
            ' account, price list and salesperson pairs, and thirty OtherInfo fields from
            ' GroupType 15.
            Case "B_Customers"

                Q_fieldsList.Add(New MySysReportField("CustID", "معرف العميل", , "n"))
                Q_fieldsList.Add(New MySysReportField("CustName", "اسم العميل"))
                Q_fieldsList.Add(New MySysReportField("CustLName", "اسم العميل - لاتيني"))
                Q_fieldsList.Add(New MySysReportField("CustSign", "رمز العميل", , "s"))
                Q_fieldsList.Add(New MySysReportField("CustAddress", "العنوان", , "s"))
                Q_fieldsList.Add(New MySysReportField("ContactPerson", "الشخص المسئول", , "s"))
                Q_fieldsList.Add(New MySysReportField("WorkPhone1", "هاتف عمل 1", , "s"))
                Q_fieldsList.Add(New MySysReportField("WorkPhone2", "هاتف عمل 2", , "s"))
                Q_fieldsList.Add(New MySysReportField("WorkPhone3", "هاتف عمل 3", , "s"))
                Q_fieldsList.Add(New MySysReportField("HomePhone", "هاتف منزل", , "s"))
                Q_fieldsList.Add(New MySysReportField("Fax", "فاكس", , "s"))
                Q_fieldsList.Add(New MySysReportField("Mobile", "هاتف محمول", , "s"))
                Q_fieldsList.Add(New MySysReportField("Email", "بريد الكتروني", , "s"))
                Q_fieldsList.Add(New MySysReportField("WebSite", "الموقع الالكروني", , "s"))
                ' The "b" type code appears only in this block, for Used and the three payment
                ' flags; the other categories use only "n", "d" and "s".
                Q_fieldsList.Add(New MySysReportField("Used", "مستخدم", , "b"))
                Q_fieldsList.Add(New MySysReportField("TreeCode1", "كود الفرع 1", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode2", "كود الفرع 2", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode3", "كود الفرع 3", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode4", "كود الفرع 4", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeCode5", "كود الفرع 5", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeName1", "مسمى الفرع 1", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeName2", "مسمى الفرع 2", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeName3", "مسمى الفرع 3", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeName4", "مسمى الفرع 4", , "s"))
                Q_fieldsList.Add(New MySysReportField("TreeName5", "مسمى الفرع 5", , "s"))
                ' The three credit limits and the percentage limits are numeric; the flags between
                ' them use "b".
                Q_fieldsList.Add(New MySysReportField("CashLimit", "حد الاتمان النقدي", , "n"))
                Q_fieldsList.Add(New MySysReportField("PayPaperLimit", "حد الاتمان بشيكات", , "n"))
                Q_fieldsList.Add(New MySysReportField("TotalLimit", "حد الاتمان الكلي", , "n"))
                Q_fieldsList.Add(New MySysReportField("PayCashFlag", "سداد نقدي", , "b"))
                Q_fieldsList.Add(New MySysReportField("PayCreditFlag", "سداد آجل", , "b"))
                Q_fieldsList.Add(New MySysReportField("PayDiscountFlag", "السماح بخصم", , "b"))
                Q_fieldsList.Add(New MySysReportField("CreditSellPercent", "النسبة المسموحة للآجل - أصناف", , "n"))
                Q_fieldsList.Add(New MySysReportField("CreditServicePercent", "النسبة المسموحة للآجل - خدمات", , "n"))
                Q_fieldsList.Add(New MySysReportField("DiscountSellPercent", "أعلى نسبة خصم - أصناف", , "n"))
                Q_fieldsList.Add(New MySysReportField("DiscountServicePercent", "أعلى نسبة خصم - خدمات", , "n"))
                ' The three discounts are written as triples of name ("s"), percentage ("n") and
                ' date ("d"), numbered 1 to 3 in that order.
                Q_fieldsList.Add(New MySysReportField("DiscName1", "مسمى خصم 1", , "s"))
                Q_fieldsList.Add(New MySysReportField("DiscPer1", "نسبة خصم 1", , "n"))
                Q_fieldsList.Add(New MySysReportField("DiscDate1", "تاريخ خصم 1", , "d"))
                Q_fieldsList.Add(New MySysReportField("DiscName2", "مسمى خصم 2", , "s"))
                Q_fieldsList.Add(New MySysReportField("DiscPer2", "نسبة خصم 2", , "n"))
                Q_fieldsList.Add(New MySysReportField("DiscDate2", "تاريخ خصم 2", , "d"))
                Q_fieldsList.Add(New MySysReportField("DiscName3", "مسمى خصم 3", , "s"))
                Q_fieldsList.Add(New MySysReportField("DiscPer3", "نسبة خصم 3", , "n"))
                Q_fieldsList.Add(New MySysReportField("DiscDate3", "تاريخ خصم 3", , "d"))
                Q_fieldsList.Add(New MySysReportField("LimitDays", "حد فترة الاتمان - يوم", , "n"))
                ' GroupType 1 names ordered by ID; the loop reads twenty rows and adds GroupIDj as
                ' "n" and Groupj as "s" for each one, in the same alternating order as the item
                ' blocks.
                Dim GroupValue1 = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=1 Order By ID")
                For j As Integer = 1 To 20
                    Q_fieldsList.Add(New MySysReportField("GroupID" & j, "مرجع " & GroupValue1(j - 1)(0), , "n"))
                    Q_fieldsList.Add(New MySysReportField("Group" & j, GroupValue1(j - 1)(0), , "s"))
                Next
                ' The default-reference fields come in ID and name pairs: a numeric ID entry and
                ' then the text entry beside it, for the account, payment term, custom price list,
                ' the two default price lists and the salesperson.
                Q_fieldsList.Add(New MySysReportField("AccID", "معرف الحساب الافتراضي", , "n"))        'B_CUSTOMERS.ACCID
                Q_fieldsList.Add(New MySysReportField("CustAccName", "الحساب الافتراضي"))   'B_CUSTOMERS.CUSTACCNAME
                Q_fieldsList.Add(New MySysReportField("CustPayTermID", "معرف لائحة التعاقد", , "n"))    'B_CUSTOMERS.CUSTPAYTERMID
                Q_fieldsList.Add(New MySysReportField("CustPayTerm", "لائحة التعاقد"))  'B_CUSTOMERS.CUSTPAYTERM
                Q_fieldsList.Add(New MySysReportField("CplID", "معرف قائمة الأسعار المخصصة", , "n"))    'B_CUSTADDITIONALPRICES.CPLID
                Q_fieldsList.Add(New MySysReportField("CplName", "قائمة الأسعار المخصصة"))  'B_CUSTADDITIONALPRICES.CPLNAME
                Q_fieldsList.Add(New MySysReportField("DefaultPriceList_Items", "معرف قائمة الأسعار الافتراضية للأصناف", , "n"))  'B_CUSTOMERS.DEFAULTPRICELIST_ITEMS
                Q_fieldsList.Add(New MySysReportField("DefPriceListName_Items", "قائمة الأسعار الافتراضية للأصناف"))    'B_PRICELISTS_Items.DEFPRICELISTNAME
                Q_fieldsList.Add(New MySysReportField("DefaultPriceList_Services", "معرف قائمة الأسعار الافتراضية للخدمات", , "n"))  'B_CUSTOMERS.DEFAULTPRICELIST_SERVICES
                Q_fieldsList.Add(New MySysReportField("DefPriceListName_Services", "قائمة الأسعار الافتراضية للخدمات")) 'B_PRICELISTS_SERVICES.DEFPRICELISTNAME
                Q_fieldsList.Add(New MySysReportField("DefaultSalesPerson", "معرف المندوب الافتراضي", , "n"))        'B_CUSTOMERS.DEFAULTSALESPERSON
                Q_fieldsList.Add(New MySysReportField("CustDefSalesPerson", "اسم المندوب الافتراضي"))   'B_SALESPERSON.CUSTDEFSALESPERSON
                Q_fieldsList.Add(New MySysReportField("CustClassID", "معرف الفرع", , "n"))          'B_CLASS.CustClassID
                ' GroupType 15 must supply at least thirty rows, because this loop runs to 30,
                ' more than any other loop in the method. Each caption here is the row's name
                ' itself, with no sub-caption, so OtherInfo1 to OtherInfo30 carry different
                ' captions than the ItemMove and Inv_Acc fields of the same names.
                Dim OtherInfoCust = SysMain.GetData3("Select [Name] From FixedGroups Where GroupType=15 Order By ID")
                For j As Integer = 1 To 30
                    Q_fieldsList.Add(New MySysReportField("OtherInfo" & j, OtherInfoCust(j - 1)(0), , "s"))
                Next

            ' Fixed-asset category: twenty-one literal fields with no lookups. It covers the
            ' asset, its three accounts as sign and name pairs, dates, life and values, and
            ' descriptive names.
            Case "FixedAssets"

                Q_fieldsList.Add(New MySysReportField("FaSign", "رمز الأصل"))     'FIXEDASSET.PARENTID
                Q_fieldsList.Add(New MySysReportField("Describtion", "الوصف"))   'FIXEDASSET.DESCRIBTION
                Q_fieldsList.Add(New MySysReportField("FaAccSign", "رمز حساب الأصل"))    'FIXEDASSET.FAACCSIGN
                Q_fieldsList.Add(New MySysReportField("FaAccName", "اسم حساب الأصل"))    'FIXEDASSET.FAACCNAME
                Q_fieldsList.Add(New MySysReportField("DepAccSign", "رمز حساب الاهلاك"))  'FIXEDASSET.DEPACCSIGN
                Q_fieldsList.Add(New MySysReportField("DepAccName", "اسم حساب الاهلاك"))  'FIXEDASSET.DEPACCNAME
                Q_fieldsList.Add(New MySysReportField("ADepAccSign", "رمز حساب مجمع الاهلاك")) 'FIXEDASSET.ADEPACCSIGN
                Q_fieldsList.Add(New MySysReportField("ADepAccName", "اسم حساب مجمع الاهلاك")) 'FIXEDASSET.ADEPACCNAME
                ' PurDate, FirstUseDate and LastDeprDate are the dates; AssetLife, the value
                ' fields and Instrument are numeric; all the rest take the default type.
                Q_fieldsList.Add(New MySysReportField("PurDate", "ت الشراء", , "d")) 'FIXEDASSET.PURDATE
                Q_fieldsList.Add(New MySysReportField("FirstUseDate", "ت الاستخدام", , "d")) 'FIXEDASSET.FIRSTUSEDATE
                Q_fieldsList.Add(New MySysReportField("AssetLife", "عمر الاصل", , "n")) 'FIXEDASSET.ASSETLIFE
                Q_fieldsList.Add(New MySysReportField("OriginalValue", "القيمة الاصلية", , "n")) 'FIXEDASSET.ORIGINALVALUE
                Q_fieldsList.Add(New MySysReportField("AccDepVal1", "مجمع الاهلاك 1", , "n")) 'FIXEDASSET.ACCDEPVAL1
                Q_fieldsList.Add(New MySysReportField("AccDepVal2", "مجمع الاهلاك 2", , "n")) 'FIXEDASSET.ACCDEPVAL2
                Q_fieldsList.Add(New MySysReportField("OpenAccDepr", "مجمع الاهلاك الافتتاحى", , "n")) 'FIXEDASSET.OPENACCDEPR
                Q_fieldsList.Add(New MySysReportField("LastDeprDate", "ت اخر اهلاك", , "d")) 'FIXEDASSET.LASTDEPRDATE
                Q_fieldsList.Add(New MySysReportField("Instrument", "جهاز", , "n")) 'FIXEDASSET.INSTRUMENT
                Q_fieldsList.Add(New MySysReportField("TypeName", "النوع")) 'FIXEDASSET.TYPENAME
                Q_fieldsList.Add(New MySysReportField("PlaceName", "المكان")) 'FIXEDASSET.PLACENAME
                Q_fieldsList.Add(New MySysReportField("ClassName", "الفئة")) 'FIXEDASSET.CLASSNAME
                Q_fieldsList.Add(New MySysReportField("AssetState", "الحالة")) 'FIXEDASSET.ASSETSTATE

        End Select
        ' Returns whatever the matched block added. For an unmatched category this is the empty
        ' list created at the start, never Nothing.
        Return Q_fieldsList
    End Function

End Class

' Holds shared UI captions and message texts, which stay Nothing until Initialize runs. Initialize
' fills each of them from Trans. The product name depends on MySysLanguage.Direction, so the
' language settings must be set before Initialize is called.
Imports System
Public Class MyMsgs

    Public Shared SysName As String
    Public Shared Err As String
    Public Shared Warning As String
    Public Shared AreYouSure As String
    Public Shared NotSaved_IgnoreChange As String
    Public Shared RecNotSaved As String
    Public Shared RecNotChanged As String
    Public Shared RecNotDeleted As String
    Public Shared RecNotAdded As String
    Public Shared InvalidValue As String
    Public Shared DataNotSaved As String
    Public Shared _Exit As String
    Public Shared _New As String
    Public Shared _Delete As String
    Public Shared _OK As String
    Public Shared _Save As String
    Public Shared _Print As String
    Public Shared _Open As String
    Public Shared _Export As String
    Public Shared _Edit As String
    Public Shared _NewRecord As String
    Public Shared InvalidDate As String

    Public Shared Sub Initialize()
        ' Direction is Right by default because Right is the enum's zero value, so the Arabic name
        ' is chosen unless Direction was assigned.
        SysName = IIf(MySysLanguage.Direction = MySysLanguage.LangDir.Right, " اليسير ", "AL-Yaseer ")
        Err = Trans("خطأ") : Warning = Trans("تحذير") : AreYouSure = Trans("هل أنت متأكد ؟")
        NotSaved_IgnoreChange = Trans("لم يتم الحفظ. هل تريد اهمال التعديل ؟")
        RecNotSaved = Trans("لم يتم حفظ السجل")
        RecNotChanged = Trans("لم يتم تعديل السجل")
        RecNotDeleted = Trans("لم يتم حذف السجل")
        RecNotAdded = Trans("لم يتم اضافة السجل")
        InvalidDate = Trans("تاريخ غير صالح")
        InvalidValue = Trans("قيمة غير صالحة")
        DataNotSaved = Trans("لم يتم الحفظ")
        _Exit = Trans("خروج")
        _New = Trans("جديد")
        _Delete = Trans("حذف")
        ' Unlike the other captions, the OK text passes an English literal to Trans.
        _OK = Trans("OK")
        _Save = Trans("حفظ")
        _Print = Trans("طباعة")
        _Open = Trans("فتح")
        _Export = Trans("تصدير")
        _NewRecord = Trans("سجل جديد")
        _Edit = Trans("تحرير")
    End Sub


End Class

' Converts between Gregorian and Hijri dates; each shared method hands the Date constructor a
' HijriCalendar, so Hijri year, month and day map to a Gregorian day.
Imports System
Imports System.Globalization
Imports System.Windows.Forms
Public Class MyDateClass


    Public Shared Function ConvertDateJ_to_H(ByVal JD As DateTime, ByVal Ad As Integer) As String
        Dim Txt As String
        Dim DateFormat As System.Globalization.DateTimeFormatInfo = New CultureInfo("ar-JO", False).DateTimeFormat
        Dim c As New HijriCalendar
        DateFormat.Calendar = New HijriCalendar
        DateFormat.ShortDatePattern = "dd/MM/yyyy"
        DateFormat.MonthDayPattern = "MMMM"
        Dim Dd As String
        Dim Mm As String
        Dim Yy As String

        '-------------------------
        Dd = Mid(JD.ToString("d", DateFormat), 1, 2)
        Mm = Mid(JD.ToString("d", DateFormat), 4, 2)
        Yy = Mid(JD.ToString("d", DateFormat), 7, 4)
        ' Hd is built before HijriAdjustment is set, so it is JD's own day; setting the adjustment
        ' first would make building and reading back cancel out.
        Dim Hd As New Date(Yy, Mm, Dd, c)
        c.HijriAdjustment = Ad
        Yy = c.GetYear(Hd)
        Mm = c.GetMonth(Hd)
        Dd = c.GetDayOfMonth(Hd)

        ' Pads day and month to two digits: day 5, month 9, year 1445 gives 05/09/1445.
        Txt = IIf(Dd < 10, "0", "") & Dd & "/" & IIf(Mm < 10, "0", "") & Mm & "/" & Yy

        Return Txt
    End Function

    Public Shared Function ConvertDateH_to_J(ByVal JD As DateTime) As String
        Dim Txt As String
        Dim c As New HijriCalendar
        Dim Yy As String
        Dim Mm As String
        Dim Dd As String
        Dd = JD.Day
        Mm = JD.Month
        Yy = JD.Year
        ' JD's fields are read as Hijri numbers, so a day that does not exist in that Hijri month
        ' throws.
        Dim DH As New Date(Yy, Mm, Dd, c)
        Txt = DH.Date
        Return Txt
    End Function
End Class

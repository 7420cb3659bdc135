' Loads currency definitions and top-level account code lists from the database into shared
' fields. Initialize reads five currency rows into SysCurencies, then builds four comma-separated
' code lists, choosing the query form by SqlVer. Any failure is reported through SayErr and stops
' the remaining loads.
Imports System

Public Class MySysAccounts
    Public Class CurrencyInfo
        Public Name As String
        Public Sign As String
        Public Rate As Double
        Public Fraction As String
        Public Sub New(ByVal _Name As String, ByVal _Sign As String, ByVal _Rate As Double, ByVal _Fraction As String)
            Name = _Name : Sign = _Sign : Rate = _Rate : Fraction = _Fraction
        End Sub
    End Class
    ''' <summary>
    ''' Slots 1 to 5 are filled; slots 0 and 6 stay Nothing.
    ''' </summary>
    Public Shared SysCurencies(6) As CurrencyInfo
    Public Shared UseOneCurrency As Boolean
    Public Shared CreditMainCodes As String
    Public Shared DebitMainCodes As String

    Public Shared GainMainCodes As String
    Public Shared BalanceMainCodes As String
    Public Shared Sub Initialize()
        Try
            Dim Data As Array = GetData3("Select [Name], Sign, Rate, CurFraction From Curency Where ID In (1,2,3,4,5) Order By ID")
            For I As Integer = 1 To 5
                SysCurencies(I) = New CurrencyInfo(Data(I - 1)(0), Data(I - 1)(1), Data(I - 1)(2), Data(I - 1)(3))
            Next
            'Get main codes of GL
            If SqlVer >= 2017 Then
                ' IsNull yields '-1' when no account matches, so each list is never empty; codes 1
                ' and 3 give '1,3'.
                CreditMainCodes = GetDataS("SELECT IsNull(STRING_AGG(Code1, ','),'-1') FROM Accounts Where AccType=1 And Code2=0")
                DebitMainCodes = GetDataS("SELECT IsNull(STRING_AGG(Code1, ','),'-1') FROM Accounts Where AccType=2 And Code2=0")
                GainMainCodes = GetDataS("SELECT IsNull(STRING_AGG (Code1, ','),'-1') FROM Accounts Where FinalAcc=2 And Code2=0")
                BalanceMainCodes = GetDataS("SELECT IsNull(STRING_AGG (Code1, ','),'-1') FROM Accounts Where FinalAcc=3 And Code2=0")
            Else
                ' T-SQL Str pads numbers with spaces, hence the trims; every code gets a trailing
                ' comma, so the result goes to FixStringEnds with ','.
                CreditMainCodes = GetDataS("SELECT IsNull((SELECT RTrim(LTrim(Str(Code1)))+',' FROM Accounts WHERE AccType=1 And Code2=0 FOR XML PATH('')),'-1')")
                FixStringEnds(CreditMainCodes, ",")
                DebitMainCodes = GetDataS("SELECT IsNull((SELECT RTrim(LTrim(Str(Code1)))+',' FROM Accounts WHERE AccType=2 And Code2=0 FOR XML PATH('')),'-1')")
                FixStringEnds(DebitMainCodes, ",")
                GainMainCodes = GetDataS("SELECT IsNull((SELECT RTrim(LTrim(Str(Code1)))+',' FROM Accounts WHERE FinalAcc=2 And Code2=0 FOR XML PATH('')),'-1')")
                FixStringEnds(GainMainCodes, ",")
                BalanceMainCodes = GetDataS("SELECT IsNull((SELECT RTrim(LTrim(Str(Code1)))+',' FROM Accounts WHERE FinalAcc=3 And Code2=0 FOR XML PATH('')),'-1')")
                FixStringEnds(BalanceMainCodes, ",")
            End If
        Catch Ex As Exception : SayErr(Ex.Message) : End Try

    End Sub

End Class

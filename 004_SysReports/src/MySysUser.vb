' Keeps the signed-in user and a shared privilege list, and looks privileges up by name through
' Prev.
Imports System

Public Class MySysUser
    Public Enum SysUserType As Byte
        Admin = 1
        User = 2
    End Enum

    Public Class PrevInfo
        Public Name As String
        Public Text As String
        Public Value As PervType
        Public TreeIndex As Int32
        Public TreeLevel As Byte
        Public Sub New(ByVal fName As String, ByVal fText As String, ByVal fValue As PervType, ByVal fTreeIndex As Int32, ByVal fTreeLevel As Byte)
            Name = fName
            Text = fText
            Value = fValue
            TreeIndex = fTreeIndex
            TreeLevel = fTreeLevel
        End Sub
    End Class
    Public Enum PervType As Byte
        Allow = 1
        Deny = 0
        ShowOnly = 2
    End Enum
    Public Shared UserID As String
    Public Shared UserName As String
    Public Shared UserType As SysUserType
    Public Shared IsAdmin As Boolean
    Public Shared UserPrevs As New List(Of PrevInfo)
    ''' <summary>
    ''' Searches the list in order on Name, so the first match wins when names repeat. An unknown
    ''' name or an empty list returns a new Deny entry, so callers never get Nothing.
    ''' </summary>
    Public Shared Function Prev(ByVal PrevName As String) As PrevInfo
        For Each PrevInst As PrevInfo In UserPrevs
            If PrevInst.Name = PrevName Then Return PrevInst
        Next
        Return New PrevInfo("", "", PervType.Deny, 0, 0)
    End Function
    ''' <summary>
    ''' Does nothing; until UserPrevs is filled, every Prev call returns Deny.
    ''' </summary>
    Public Shared Sub InitializePrev()
    End Sub

End Class

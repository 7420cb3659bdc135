Public Class SysItem
    Public ItemID As Integer
    Public ItemName As String
    ''' <summary>
    ''' An ID and its name, as the group lists of SysMain (GetCustGroups...) return them.
    ''' </summary>
    Public Sub New(ByVal fItemID As Integer, ByVal fItemName As String)
        ItemID = fItemID : ItemName = fItemName
    End Sub
End Class

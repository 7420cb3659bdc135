' Describes one report category with its two availability flags; the constructor never creates
' CrList or QrList, so both stay Nothing until assigned.
Imports System
Public Class RepCatInfo
    Public CatName As String
    Public CatLabel As String
    Public CrList As List(Of String)
    Public QrList As List(Of String)
    Public QrAvailable, CrAvailable As Boolean
    Public Sub New(ByVal fCatName As String, ByVal fCatLabel As String, ByVal fQrAvailable As Boolean, ByVal fCrAvailable As Boolean)
        CatName = fCatName : CatLabel = fCatLabel
        QrAvailable = fQrAvailable : CrAvailable = fCrAvailable
    End Sub
End Class

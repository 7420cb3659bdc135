Imports System
Imports C1.Win.C1FlexGrid
Public Class MySysReportField
    Public ColName As String
    Public ColLabel1 As String
    Public ColLabel2 As String
    Public DataType As String
    Public DataFormat As String
    Public ColAlign As C1.Win.C1FlexGrid.TextAlignEnum
    ''' <summary>
    ''' Only the name and caption are required. ColLabel2 defaults to empty, DataType to "s",
    ''' DataFormat to empty and ColAlign to the raw value -1.
    ''' </summary>
    Public Sub New(ByVal fColName As String, ByVal fColLabel1 As String, Optional ByVal fColLabel2 As String = "", Optional ByVal fDataType As String = "s", Optional ByVal fDataFormat As String = "", Optional ByVal fColAlign As C1.Win.C1FlexGrid.TextAlignEnum = -1)
        ColName = fColName
        ColLabel1 = fColLabel1
        ColLabel2 = fColLabel2
        DataType = fDataType
        DataFormat = fDataFormat
        ColAlign = fColAlign
    End Sub
End Class

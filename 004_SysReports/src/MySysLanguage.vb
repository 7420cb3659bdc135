' Shared language settings; Initialize is empty, so Direction stays Right, the enum's zero value,
' unless it is set elsewhere.
Imports System
Imports System.Drawing

Public Class MySysLanguage

    Public Enum LangDir As Byte
        Right = 0
        Left = 1
    End Enum
    Public Shared Name As String
    Public Shared Direction As LangDir
    Public Shared NormalFont As Font
    Public Shared File As String

    Public Shared Sub Initialize()

    End Sub
End Class

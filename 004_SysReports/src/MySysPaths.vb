' Derives the settings file paths from the startup folder, then reads the reports folder from the
' settings XML, falling back to a Reports folder under AppPath.
Imports System.Xml

Public Class MySysPaths

    Public Shared LangsPath As String
    Public Shared ReportsPath As String
    Public Shared ReportsSettings As String

    Public Shared SysSettings As String
    Public Shared DimsInfo As String
    Public Shared AppPath As String
    Public Shared Sub Initialize()
        Dim sAppPath As String = Application.StartupPath
        ' Removes the 10 characters of \bin\Debug, so a debug run at X\bin\Debug uses X as
        ' AppPath.
        If sAppPath.EndsWith("\bin\Debug") Then
            sAppPath = sAppPath.Remove(sAppPath.Length - 10)
        End If
        AppPath = sAppPath
        SysSettings = sAppPath & "\Settings\Settings.xml"
        LangsPath = sAppPath & "\Settings"
        DimsInfo = sAppPath & "\Settings\DimsInfo.xml"
        ReportsSettings = sAppPath & "\Settings\Reports.xml"

        Dim Doc As New XmlDocument
        Doc.Load(SysSettings)
        ReportsPath = Doc.SelectSingleNode("//Reports/ReportsPath").Attributes("Path").Value
        If ReportsPath = "" Then
            ReportsPath = AppPath & "\Reports"
        End If

    End Sub
End Class

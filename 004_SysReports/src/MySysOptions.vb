' Reads report settings from the settings XML into the nested SysReports class.
' MySysPaths.Initialize must run first to set SysSettings, and a missing node or attribute throws.
Imports System.Xml

Public Class MySysOptions

    Public Shared Sub Initialize()

        Dim Doc As New XmlDocument
        Doc.Load(MySysPaths.SysSettings)

        'Reports
        SysReports.ReportsPath = Doc.SelectSingleNode("//Reports/ReportsPath").Attributes("Path").Value
        ' An empty Path attribute falls back to the Reports folder under AppPath.
        If SysReports.ReportsPath = "" Then
            SysReports.ReportsPath = MySysPaths.AppPath & "\Reports"
        End If
        Dim N As XmlNode = Doc.SelectSingleNode("//Reports/ReportsHeader")
        SysReports.ReportHeader1 = N.Attributes("Header1").Value
        SysReports.ReportHeader2 = N.Attributes("Header2").Value

    End Sub
    Public Class SysReports
        Public Shared ReportsPath As String
        Public Shared ReportHeader1 As String
        Public Shared ReportHeader2 As String
    End Class

End Class

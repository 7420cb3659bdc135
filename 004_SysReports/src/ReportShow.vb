''' <summary>
''' Shows a Crystal Reports document in the viewer CRV. The caller loads MyRepDoc before showing the
''' form. On load the two header formulas are filled from the system report options and the document
''' is set as the viewer's source. Closing the form disposes the document. ConvertImageFiletoBytes
''' reads a whole file into a byte array.
''' </summary>
Public Class ReportShow

    '   Report Document
    Public MyRepDoc As New CrystalDecisions.CrystalReports.Engine.ReportDocument

    Private Sub ReportShow_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' After disposal the document cannot be shown again, so each showing needs a new form.
        MyRepDoc.Dispose()
    End Sub

    '   Load Form
    Private Sub ReportShow_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.Icon = My.Resources.Reports
        Me.Text = TranslationLib.Trans("", Nothing)

        '        Set Report Header
        MyRepDoc.DataDefinition.FormulaFields("RepHead1").Text = "'" & Replace(MySysOptions.SysReports.ReportHeader1, "'", "''") & "'"
        ' Both headers become formula string literals in single quotes, with embedded quotes
        ' doubled, e.g. A'B becomes 'A''B'.
        MyRepDoc.DataDefinition.FormulaFields("RepHead2").Text = "'" & Replace(MySysOptions.SysReports.ReportHeader2, "'", "''") & "'"

        '       Set report Source
        CRV.ReportSource = MyRepDoc

    End Sub

    Public Function ConvertImageFiletoBytes(ByVal ImageFilePath As String) As Byte()

        Dim imageBytes As Byte() = Nothing

        ' A null or empty path throws, unlike other failures, which return Nothing.
        If String.IsNullOrEmpty(ImageFilePath) Then
            Throw New ArgumentNullException("ImageFilePath", "Image File Name Cannot be Null or Empty")
        End If

        Try
            Dim fileInfo As New IO.FileInfo(ImageFilePath)
            Dim numBytes As Long = fileInfo.Length
            Using fs As New IO.FileStream(ImageFilePath, IO.FileMode.Open, IO.FileAccess.Read)
                Using br As New IO.BinaryReader(fs)
                    ' Convert.ToInt32 overflows for files over Int32.MaxValue bytes, and the Catch
                    ' below turns that error into Nothing.
                    imageBytes = br.ReadBytes(Convert.ToInt32(numBytes))
                    numBytes = Nothing
                End Using
            End Using


            Return imageBytes
        Catch ex As Exception
            ' Any read error gives Nothing, so callers must check for it before using the bytes.
            Return Nothing
        End Try
    End Function

End Class

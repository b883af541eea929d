' Stand-in for Microsoft Office: GetObject attaches to a running stand-in application. The
' environment names what it has open in OFFICE_STANDIN_ and the application's name (WORD,
' EXCEL, POWERPOINT, PUBLISHER: the path of an open document; OUTLOOK: its folder of mails);
' without it, it fails as with no application running. Being in the global namespace, it is
' found before Visual Basic's own GetObject.
Public Module OfficeStandInGetObject
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        Dim path As String = Environment.GetEnvironmentVariable("OFFICE_STANDIN_" & UCase(Split([Class] & ".", ".")(0)))
        If path <> "" Then
            Select Case LCase([Class])
                Case "word.application"
                    Dim app As New Microsoft.Office.Interop.Word.Application()
                    app.Documents.Open(path)
                    Return app
                Case "excel.application"
                    Dim app As New Microsoft.Office.Interop.Excel.Application()
                    app.Workbooks.Open(path)
                    Return app
                Case "powerpoint.application"
                    Dim app As New Microsoft.Office.Interop.PowerPoint.Application()
                    app.Presentations.Open(path)
                    Return app
                Case "publisher.application"
                    Dim app As New Microsoft.Office.Interop.Publisher.Application()
                    app.Open(path)
                    Return app
                Case "outlook.application"
                    Return New Microsoft.Office.Interop.Outlook.Application()
            End Select
        End If
        Throw New Exception("Cannot create ActiveX component.")
    End Function
End Module

' Stand-in for Microsoft Office: GetObject attaches to a running stand-in application. The
' environment names what it has open (OFFICE_STANDIN_WORD: the path of an open Word document);
' without it, it fails as with no application running. Being in the global namespace, it is
' found before Visual Basic's own GetObject.
Public Module OfficeStandInGetObject
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        Select Case LCase([Class])
            Case "word.application"
                Dim path As String = Environment.GetEnvironmentVariable("OFFICE_STANDIN_WORD")
                If path <> "" Then
                    Dim app As New Microsoft.Office.Interop.Word.Application()
                    app.Documents.Open(path)
                    Return app
                End If
        End Select
        Throw New Exception("Cannot create ActiveX component.")
    End Function
End Module

' Stand-in for Microsoft Office: GetObject attaches to a running stand-in application: the
' first one of that kind that was started with New and has not quit (Word, Excel, PowerPoint,
' Publisher), or else one that the environment names in OFFICE_STANDIN_ and the application's
' name (WORD, EXCEL, POWERPOINT, PUBLISHER: the path of an open document, opened once by an
' application that then runs; OUTLOOK: its folder of mails); with neither, it fails as with no
' application running. Being in the global namespace, it is found before Visual Basic's own
' GetObject.
Public Module OfficeStandInGetObject
    ''' <summary>
    ''' The running stand-in applications, oldest first: each adds itself when it starts and
    ''' removes itself at its Quit.
    ''' </summary>
    Friend ReadOnly Running As New List(Of Object)

    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        Dim kind As String = Split([Class] & ".", ".")(0)
        Dim started As Object = Running.Find(Function(a) LCase(a.GetType().Namespace) = LCase("Microsoft.Office.Interop." & kind))
        If started IsNot Nothing Then Return started
        Dim path As String = Environment.GetEnvironmentVariable("OFFICE_STANDIN_" & UCase(kind))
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

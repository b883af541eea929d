' Stand-in for Microsoft Office: the part of Outlook's object model that the add-in and the Outlook
' converter call. Its mails are the files of the folder that OFFICE_STANDIN_OUTLOOK names, each
' holding a mail's HTML body; OFFICE_STANDIN_OUTLOOK_SELECTION names the selected ones (file
' names separated by ";").
Imports System.IO
Imports Microsoft.Office.Core
Imports OfficeStandIn

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlInspectorClose
        olSave = 0
        olDiscard = 1
    End Enum

    ''' <summary>
    ''' Outlook has no command bars of its own: they are its explorer's.
    ''' </summary>
    Public Class Application
        Public ReadOnly Property Name As String = "Outlook"
        Public ReadOnly Property ActiveExplorer As New Explorer()
        Public Property ActiveInspector As Inspector

        Public Sub New()
            Dim folder As String = Environment.GetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK")
            Dim selected As String = Environment.GetEnvironmentVariable("OFFICE_STANDIN_OUTLOOK_SELECTION")
            If folder = "" OrElse selected = "" Then Return
            For Each mail As String In selected.Split(";"c)
                ActiveExplorer.Selection.List.Add(New MailItem(Me, Path.GetFullPath(Path.Combine(folder, mail))))
            Next
        End Sub
    End Class

    Public Class Explorer
        Public ReadOnly Property CommandBars As New CommandBars()
        Public ReadOnly Property Selection As New Selection()
    End Class

    Public Class Selection
        Inherits Items(Of MailItem)
    End Class

    ''' <summary>
    ''' A mail: its HTML body is read from its file, and Save writes it back.
    ''' </summary>
    Public Class MailItem
        Private ReadOnly app As Application
        Private ReadOnly file As String
        Private body As String

        Friend Sub New(app As Application, file As String)
            Me.app = app
            Me.file = file
        End Sub

        Public Property HTMLBody As String
            Get
                If body Is Nothing Then body = IO.File.ReadAllText(file)
                Return body
            End Get
            Set(value As String)
                body = value
            End Set
        End Property

        Public Sub Save()
            IO.File.WriteAllText(file, HTMLBody)
        End Sub

        ''' <summary>
        ''' Opens the mail in an inspector, which becomes the active one.
        ''' </summary>
        Public Sub Display()
            app.ActiveInspector = New Inspector(app)
        End Sub
    End Class

    ''' <summary>
    ''' The window of an opened mail; its editor here is Outlook's own, not Word.
    ''' </summary>
    Public Class Inspector
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public Function IsWordMail() As Boolean
            Return False
        End Function

        Public Sub Close(SaveMode As OlInspectorClose)
            If app.ActiveInspector Is Me Then app.ActiveInspector = Nothing
        End Sub
    End Class
End Namespace

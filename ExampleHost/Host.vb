' An example host for the add-in, on the Office stand-in: it plays the part of the Office
' application named on its command line (Word, Excel, PowerPoint, Publisher or Outlook) and no
' more. It connects PelriNo.Connect (twice, as a host that loads the add-in again would), shows the
' Standard bar, clicks the button, disconnects the add-in and shows the bar again.
Imports Extensibility
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Module Host
    Sub Main(args() As String)
        Dim app As Object
        Select Case If(args.Length > 0, args(0).ToLowerInvariant(), "")
            Case "word" : app = New Word.Application()
            Case "excel" : app = New Excel.Application()
            Case "powerpoint" : app = New PowerPoint.Application()
            Case "publisher" : app = New Publisher.Application()
            Case "outlook" : app = New Outlook.Application()
            Case Else
                Console.WriteLine("Usage: ExampleHost.exe Word|Excel|PowerPoint|Publisher|Outlook")
                Return
        End Select
        Dim bars As CommandBars = If(TypeOf app Is Outlook.Application, CType(app, Outlook.Application).ActiveExplorer.CommandBars, app.CommandBars)
        Dim custom As Array = New Object() {}
        Dim addIn As New PelriNo.Connect()

        addIn.OnConnection(app, ext_ConnectMode.ext_cm_AfterStartup, Nothing, custom)
        Show("Connected", bars)
        addIn.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        addIn.OnStartupComplete(custom)
        Show("Connected again", bars)

        Try
            bars("Standard").Controls("Convert to Unicode").Execute()
            Console.WriteLine("The click ran.")
        Catch ex As Exception
            Console.WriteLine("The click raised " & ex.GetType().Name & ": " & ex.Message)
        End Try

        addIn.OnDisconnection(ext_DisconnectMode.ext_dm_UserClosed, custom)
        Show("Disconnected", bars)
    End Sub

    Private Sub Show(stage As String, bars As CommandBars)
        Dim captions As New List(Of String)
        For Each c As CommandBarButton In bars("Standard").Controls
            captions.Add("""" & c.Caption & """")
        Next
        Console.WriteLine(stage & ": the Standard bar holds [" & String.Join(", ", captions) & "]")
    End Sub
End Module

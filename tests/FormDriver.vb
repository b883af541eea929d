Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Drives a converter's form as a user would: shared by the tests of the Office converters.
''' </summary>
Friend Module FormDriver
    ''' <summary>
    ''' The texts of the message boxes that the last RunForm answered.
    ''' </summary>
    Friend ReadOnly Messages As New List(Of String)

    ''' <summary>
    ''' Shows the form, runs the action and answers every message box that it raises by closing
    ''' it.
    ''' </summary>
    Friend Sub RunForm(form As Form, action As Action)
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Messages.Clear()
        Dim answer As New Timer() With {.Interval = 200}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms
                                        If f IsNot form AndAlso f.Modal Then
                                            Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)))
                                            f.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        answer.Start()
        form.Show()
        action()
        answer.Stop()
    End Sub

    ''' <summary>
    ''' Quits the stand-in applications of this kind that earlier tests started, as a new start
    ''' of the program finds none running.
    ''' </summary>
    Friend Sub QuitRunning(kind As String)
        Do
            Dim app As Object
            Try
                app = GetObject(, kind & ".Application")
            Catch ex As Exception
                Return
            End Try
            app.Quit()
        Loop
    End Sub

    Friend Function Click(form As Form, name As String) As Control
        Dim c As Control = form.Controls.Find(name, True)(0)
        CType(c, Button).PerformClick()
        Return c
    End Function

    ''' <summary>
    ''' Writes the source into a new folder, lets the stand-in application that the variable names
    ''' hold it open, converts it with the form's Convert button and checks that the source is
    ''' unchanged; returns the path of the converted copy, "name(Unicode).ext", which holds oldCopy
    ''' before the run when that is given.
    ''' </summary>
    Friend Function ConvertOpenFile(variable As String, name As String, source As String, newForm As Func(Of Form), Optional oldCopy As String = Nothing) As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        Dim src As String = Path.Combine(dir, name)
        File.WriteAllText(src, source)
        Dim copy As String = Path.Combine(dir, Path.GetFileNameWithoutExtension(name) & "(Unicode)" & Path.GetExtension(name))
        If oldCopy IsNot Nothing Then File.WriteAllText(copy, oldCopy)
        Environment.SetEnvironmentVariable(variable, src)
        Try
            Dim form As Form = newForm()
            RunForm(form, Sub() Click(form, "btnConvert"))
        Finally
            Environment.SetEnvironmentVariable(variable, Nothing)
        End Try
        Assert.Equal(source, File.ReadAllText(src))
        Return copy
    End Function

    ''' <summary>
    ''' Converts file into target with the form's Convert button, as a document that the stand-in
    ''' application that the variable names has open, or as one that the user browsed to; browsed,
    ''' when given, sets what the form's Browse button would.
    ''' </summary>
    Friend Sub ConvertInto(variable As String, file As String, open As Boolean, target As String, form As Form, Optional browsed As Action = Nothing)
        If open Then Environment.SetEnvironmentVariable(variable, file)
        Try
            RunForm(form, Sub()
                              form.Controls.Find("txtBrowse", True)(0).Text = file
                              form.Controls.Find("txtSaveAs", True)(0).Text = target
                              browsed?.Invoke()
                              Click(form, "btnConvert")
                          End Sub)
        Finally
            Environment.SetEnvironmentVariable(variable, Nothing)
        End Try
    End Sub
End Module

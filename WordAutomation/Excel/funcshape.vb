' Rewrites text in the active Excel workbook by passing each run through convert and swapping its
' font name and size, across shapes, WordArt text effects, cell comments and chart titles.
' ConvertShape is the entry point: it calls start to fill xlBook, walks every shape of every
' worksheet, and hands autoshapes, text boxes and callouts to Use_Shape through the shared xlShape
' field. It then calls ConvertChartComment, which covers comments and, through Chart_Type, each
' chart's title and axis titles. The progress bar on the passed Form1 runs from 0 to 30 in the
' shape pass and from 30 to 100 in the comment and chart pass, and the skip flag is checked
' throughout to end the work early.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Excel

Module funcshape
    ''' <summary>
    ''' Set by start from the application's active workbook; ConvertShape loops over the worksheets
    ''' of this workbook.
    ''' </summary>
    Dim xlBook As Workbook
    ''' <summary>
    ''' Set by start, then reused by ConvertChartComment as its loop variable, so after that method
    ''' it holds the last sheet visited.
    ''' </summary>
    Dim xlSheet As Worksheet
    Dim xlChart As Microsoft.Office.Interop.Excel.Chart
    ''' <summary>
    ''' Loop variable of ConvertShape's shape loop; Use_Shape works on this field instead of taking
    ''' the shape as a parameter, so it only acts on the shape that loop has just set.
    ''' </summary>
    Dim xlShape As Microsoft.Office.Interop.Excel.Shape
    ''' <summary>
    ''' Running progress share for the comment and chart pass, added to per sheet and set back to 0
    ''' when ConvertChartComment starts.
    ''' </summary>
    Dim myval As Double = 0

    '=======================================
    'Funtion convert NonUnicode to Unicode
    '=======================================
    Public Function convert(ByVal str As String, ByVal fontName As String) As String
        ' Fills strFSNonUnicode with the text and its font name, hands it to
        ' Form1.ConvertToUnicode.toUnicode and returns the sentence field of the result; if any
        ' step throws, the exception is dropped and the function returns Nothing.
        Try
            strFSNonUnicode.sentence = str
            strFSNonUnicode.fontName = fontName
            strFSUnicode = Form1.ConvertToUnicode.toUnicode(strFSNonUnicode)
            Return strFSUnicode.sentence
        Catch ex As Exception
        End Try
    End Function


    '=========================
    'function start
    '=========================
    Public Sub start(ByVal xlapp As Application)
        ' Each failing statement is passed over: with no active workbook, xlBook becomes Nothing
        ' and xlSheet keeps whatever value it had before.
        On Error Resume Next
        xlBook = xlapp.ActiveWorkbook
        xlSheet = xlBook.ActiveSheet
    End Sub

    '=========================================================
    'Finding All Shape that have type TextBox or Rectangle.
    '=========================================================
    Public Sub ConvertShape(ByVal xlapp As Application, ByRef frmMe As Form1)
        Dim bol As Boolean
        Dim newFont As String
        Dim ita As Boolean
        ' One Try wraps the whole loop, so an exception on any sheet ends the shape pass for the
        ' remaining sheets, while the chart and comment pass below still runs.
        Try
            ' start must run first, because the loop below reads the module field xlBook.
            start(xlapp)
            frmMe.PBar.Value = 0
            Dim i As Integer
            For i = 1 To xlBook.Worksheets.Count
                ' sum is this sheet's shape count and serves only to size the progress step after
                ' the inner loop.
                Dim sum As Integer = xlBook.Worksheets(i).shapes.count
                ' For Each assigns each shape to the module field xlShape, which is the shape
                ' Use_Shape then reads.
                For Each xlShape In xlBook.Worksheets(i).shapes
                    System.Windows.Forms.Application.DoEvents()
                    ' Returning here also skips the chart and comment pass and the final progress
                    ' value of 100.
                    If skip = True Then Exit Sub
                    With xlShape
                        ' Only these four shape types are changed; every other type falls through
                        ' the Select untouched.
                        Select Case .Type
                            Case MsoShapeType.msoAutoShape
                                Use_Shape(MsoShapeType.msoAutoShape)
                            Case MsoShapeType.msoTextBox
                                Use_Shape(MsoShapeType.msoTextBox)
                            Case MsoShapeType.msoCallout
                                Use_Shape(MsoShapeType.msoCallout)
                            Case MsoShapeType.msoTextEffect
                                Try
                                    ' WordArt goes through TextEffect, where the whole text and
                                    ' its single FontName are converted in one piece rather than
                                    ' run by run.
                                    If ifKhmerFont(.TextEffect.FontName) = True Then
                                        ' FontBold and FontItalic are MsoTriState values, where -1
                                        ' is msoTrue; they are read before the text and font
                                        ' change and written back afterwards, so the style
                                        ' survives the rewrite.
                                        If .TextEffect.FontBold = -1 Then bol = True Else bol = False
                                        If .TextEffect.FontItalic = -1 Then ita = True Else ita = False

                                        .TextEffect.Text = convert(.TextEffect.Text, .TextEffect.FontName)

                                        ' The new name is derived from the original font name, so
                                        ' it is computed before FontName is overwritten.
                                        newFont = GenerateFontName(.TextEffect.FontName)
                                        .TextEffect.FontName = newFont
                                        If bol = True Then
                                            .TextEffect.FontBold = True
                                        Else
                                            .TextEffect.FontBold = False
                                        End If
                                        If ita = True Then
                                            .TextEffect.FontItalic = True
                                        Else
                                            .TextEffect.FontItalic = False
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try
                        End Select
                    End With
                Next

                ' Increment takes an Integer, so 30 / sum is rounded. A sheet with 4 shapes adds 8
                ' (7.5 rounded to even), and one with 7 shapes adds 4; one with none adds nothing.
                If sum > 0 Then frmMe.PBar.Increment((30 / sum))
            Next
        Catch ex As Exception

        End Try

        'convert Char_In_Shape,, Serie_In_Chart Arround 30%
        frmMe.PBar.Value = 30
        ' Runs even when the shape pass ended on an exception, because that exception is caught
        ' above.
        Try
            ConvertChartComment(xlapp, frmMe)
        Catch ex As Exception

        End Try

        ' Also reached when ConvertChartComment returns early on skip, so the bar shows 100 in
        ' that case too.
        frmMe.PBar.Value = 100
    End Sub
    '----------------------------------------
    ' Converting Shape, Comment, Axes Name and Serie Chart
    '----------------------------------------
    Public Sub ConvertChartComment(ByVal xlapp As Application, ByRef frmMe As Form1)
        ' Makes two passes over each worksheet of the active workbook: comment text first, then
        ' each chart's titles. Each pass has its own Try, so a failure in a sheet's comments still
        ' lets that sheet's charts run, but the progress step is only added when the chart pass
        ' finishes.
        Dim bol As Boolean
        Dim newFont As String
        Dim ita As Boolean
        Dim und As Boolean
        Dim newSize As Double
        Dim text As String
        Dim countcr As Integer
        Dim i As Integer
        Dim start As Integer
        Dim en As Integer
        frmMe.PBar.Value = 30
        myval = 0
        For Each xlSheet In xlapp.ActiveWorkbook.Worksheets
            Try
                Dim count1 As Integer = xlSheet.Comments.Count
                ' Passing Missing.Value for the optional index makes ChartObjects return the whole
                ' collection, whose count is then read.
                Dim count2 As Integer = xlSheet.ChartObjects(System.Reflection.Missing.Value).count
                countcr = count1 + count2
                For i = 1 To xlSheet.Comments.Count
                    With xlSheet.Comments(i)
                        If .Text IsNot Nothing Then
                            ' Walks the comment character by character: Characters(start, 1) tests
                            ' one character, and Characters(start, en) addresses the run of en
                            ' characters from start that SLength reports.
                            For start = 1 To .Shape.TextFrame.Characters.Count
                                System.Windows.Forms.Application.DoEvents()
                                If skip = True Then Exit Sub
                                If ifKhmerFont(.Shape.TextFrame.Characters(start, 1).Font.Name) = True Then
                                    en = SLength(.Shape.TextFrame, start)
                                    If .Shape.TextFrame.Characters(start, en).Font.Bold = True Then
                                        bol = True
                                    Else
                                        bol = False
                                    End If
                                    If .Shape.TextFrame.Characters(start, en).Font.Italic = True Then
                                        ita = True
                                    Else
                                        ita = False
                                    End If
                                    ' Underline value 2 is xlUnderlineStyleSingle; any other
                                    ' underline style counts as not underlined here.
                                    If .Shape.TextFrame.Characters(start, en).Font.Underline = 2 Then
                                        und = True
                                    Else
                                        und = False
                                    End If

                                    ' The converted text, new font and new size are all derived
                                    ' from the run's original font before anything is written,
                                    ' because the writes below replace that font.
                                    text = convert(.Shape.TextFrame.Characters(start, en).Text, CStr(.Shape.TextFrame.Characters(start, en).Font.Name))

                                    newFont = GenerateFontName(.Shape.TextFrame.Characters(start, en).Font.Name)
                                    newSize = GenerateSize(CStr(.Shape.TextFrame.Characters(start, en).Font.Name), .Shape.TextFrame.Characters(start, en).Font.Size)

                                    ' The converted text can differ in length from the run it
                                    ' replaces, so the font is applied over text.Length characters
                                    ' from start rather than over en. For example, a run of 3
                                    ' characters that converts to 5 gets the new font on all 5.
                                    .Shape.TextFrame.Characters(start, en).Text = text
                                    .Shape.TextFrame.Characters(start, text.Length).Font.Name = newFont
                                    .Shape.TextFrame.Characters(start, text.Length).Font.Size = newSize

                                    format(.Shape.TextFrame.Characters(start, text.Length), bol, ita, und)

                                    ' Moves the loop index onto the last character of the run just
                                    ' rewritten, so Next goes on with the character after it.
                                    start = start + text.Length - 1
                                End If
                            Next
                        End If
                    End With
                Next
            Catch ex As Exception

            End Try
            Try
                ' For each chart, the title and the category, value and series axis titles are
                ' converted only when the chart reports that element as present.
                For i = 1 To xlSheet.ChartObjects(System.Reflection.Missing.Value).count
                    System.Windows.Forms.Application.DoEvents()
                    If skip = True Then Exit Sub
                    With xlSheet.ChartObjects(i)
                        If .Chart.HasTitle = True Then Chart_Type(.chart, "Title")
                        If .Chart.HasAxis(XlAxisType.xlCategory, System.Reflection.Missing.Value) = True Then Chart_Type(.chart, "Category")
                        If .Chart.HasAxis(XlAxisType.xlValue, System.Reflection.Missing.Value) = True Then Chart_Type(.chart, "Value")
                        If .Chart.HasAxis(XlAxisType.xlSeriesAxis, System.Reflection.Missing.Value) = True Then Chart_Type(.chart, "Serie")
                    End With
                Next

                ' countcr is this sheet's comments plus charts, so a sheet with one comment and
                ' one chart adds 70 / 2 = 35, and one with neither adds nothing. myval is
                ' module-level and starts from 0 on each run, so it adds up across sheets.
                If countcr > 0 Then myval = myval + (70 / countcr)
                ' myval \ 1 drops the fraction before it is added to 30, and Math.Min keeps the
                ' bar at 100 at most. For example, myval at 23.33 gives a bar value of 53.
                frmMe.PBar.Value = CInt(Math.Min(30 + myval \ 1, 100))
            Catch ex As Exception
            End Try

        Next
        ' Set to 100 at the end, however the per-sheet steps added up and whichever sheets failed.
        frmMe.PBar.Value = 100
    End Sub

    '==========================================
    'Write change from Chart(Title,Axes,Serie) 
    '==========================================
    Public Sub Chart_Type(ByVal obj As Object, ByVal str As String)
        ' obj is a Chart used late-bound, and str picks the text to convert: Title for the chart
        ' title, or Category, Value or Serie for the title of that axis. Any exception inside a
        ' case leaves that element as it was.
        Dim newFont As String
        Dim newSize As Double
        Dim start As Integer
        Dim en As Integer
        Dim text As String

        Select Case str
            Case "Title"
                Try
                    ' Font.Name comes back as DBNull when the text mixes fonts. With a single font
                    ' the whole title is converted at once; otherwise the loop below works through
                    ' it run by run.
                    If IsDBNull(obj.ChartTitle.Font.Name) <> True Then
                        ' Only the first character's font is tested, which in this branch is the
                        ' font of the whole title.
                        If ifKhmerFont(obj.ChartTitle.Characters(1, 1).Font.Name) = True Then
                            obj.ChartTitle.Text = convert(obj.ChartTitle.Text, obj.ChartTitle.Font.Name)
                            newFont = GenerateFontName(obj.ChartTitle.Font.Name)
                            ' The size is computed from the old font name, so newFont and newSize
                            ' are both read before Font.Name is assigned.
                            newSize = GenerateSize(obj.ChartTitle.Font.Name, obj.ChartTitle.Font.Size)

                            obj.ChartTitle.Font.Name = newFont
                            obj.ChartTitle.Font.Size = newSize
                        End If
                    Else
                        For start = 1 To obj.ChartTitle.Characters.Count
                            System.Windows.Forms.Application.DoEvents()
                            If skip = True Then Exit Sub
                            If ifKhmerFont(obj.ChartTitle.Characters(start, 1).Font.Name) = True Then
                                ' en is the run length from SLength; after the text is written,
                                ' the font goes onto text.Length characters, because the converted
                                ' run may have a different length.
                                en = SLength(obj.ChartTitle, start)
                                text = convert(CStr(obj.ChartTitle.Characters(start, en).text), CStr(obj.ChartTitle.Characters(start, en).Font.name))
                                newFont = GenerateFontName(CStr(obj.ChartTitle.Characters(start, en).Font.Name))
                                newSize = GenerateSize(CStr(obj.ChartTitle.Characters(start, en).Font.Name), obj.ChartTitle.Characters(start, en).Font.Size)

                                obj.ChartTitle.Characters(start, en).text = text
                                obj.ChartTitle.Characters(start, text.Length).Font.Name = newFont
                                obj.ChartTitle.Characters(start, text.Length).Font.Size = newSize
                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try

            Case "Category"
                Try
                    Dim an As Object
                    ' Passing Missing for the axis group returns the category axis; its AxisTitle
                    ' is handled in the same two ways as the chart title.
                    an = obj.Axes(XlAxisType.xlCategory, System.Reflection.Missing.Value)
                    If IsDBNull(an.AxisTitle.Font.Name) <> True Then
                        If ifKhmerFont(an.AxisTitle.Characters(1, 1).Font.Name) = True Then
                            an.AxisTitle.Text = convert(an.AxisTitle.Text, an.AxisTitle.Font.Name)

                            newFont = GenerateFontName(an.AxisTitle.Font.Name)
                            newSize = GenerateSize(an.AxisTitle.Font.Name, an.AxisTitle.Font.Size)

                            an.AxisTitle.Font.Name = newFont
                            an.AxisTitle.Font.Size = newSize
                        End If
                    Else
                        For start = 1 To an.AxisTitle.Characters.Count
                            System.Windows.Forms.Application.DoEvents()
                            If skip = True Then Exit Sub
                            If ifKhmerFont(an.AxisTitle.Characters(start, 1).Font.Name) = True Then
                                en = SLength(an.AxisTitle, start)
                                text = convert(CStr(an.AxisTitle.Characters(start, en).text), CStr(an.AxisTitle.Characters(start, en).Font.name))

                                newFont = GenerateFontName(CStr(an.AxisTitle.Characters(start, en).Font.Name))
                                newSize = GenerateSize(CStr(an.AxisTitle.Characters(start, en).Font.Name), an.AxisTitle.Characters(start, en).Font.Size)

                                an.AxisTitle.Characters(start, en).text = text
                                an.AxisTitle.Characters(start, text.Length).Font.Name = newFont
                                an.AxisTitle.Characters(start, text.Length).Font.Size = newSize
                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try

            Case "Value"
                Try
                    Dim an As Object
                    ' Same steps as the Category case, applied to the value axis title.
                    an = obj.Axes(XlAxisType.xlValue, System.Reflection.Missing.Value)
                    If IsDBNull(an.AxisTitle.Font.Name) <> True Then
                        If ifKhmerFont(an.AxisTitle.Characters(1, 1).Font.Name) = True Then

                            an.AxisTitle.Text = convert(an.AxisTitle.Text, an.AxisTitle.Font.Name)

                            newFont = GenerateFontName(an.AxisTitle.Font.Name)
                            newSize = GenerateSize(an.AxisTitle.Font.Name, an.AxisTitle.Font.Size)

                            an.AxisTitle.Font.Name = newFont
                            an.AxisTitle.Font.Size = newSize
                        End If
                    Else
                        For start = 1 To an.AxisTitle.Characters.Count
                            System.Windows.Forms.Application.DoEvents()
                            If skip = True Then Exit Sub
                            If ifKhmerFont(an.AxisTitle.Characters(start, 1).Font.Name) = True Then
                                en = SLength(an.AxisTitle, start)
                                text = convert(CStr(an.AxisTitle.Characters(start, en).text), CStr(an.AxisTitle.Characters(start, en).Font.name))

                                newFont = GenerateFontName(CStr(an.AxisTitle.Characters(start, en).Font.Name))
                                newSize = GenerateSize(CStr(an.AxisTitle.Characters(start, en).Font.Name), an.AxisTitle.Characters(start, en).Font.Size)

                                an.AxisTitle.Characters(start, en).text = text
                                an.AxisTitle.Characters(start, text.Length).Font.Name = newFont
                                an.AxisTitle.Characters(start, text.Length).Font.Size = newSize
                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try

            Case "Serie"
                Try
                    Dim an As Object
                    ' Same steps applied to the series axis title; the caller only asks for this
                    ' case when HasAxis reports a series axis.
                    an = obj.Axes(XlAxisType.xlSeriesAxis, System.Reflection.Missing.Value)
                    If IsDBNull(an.AxisTitle.Font.Name) <> True Then
                        If ifKhmerFont(an.AxisTitle.Characters(1, 1).Font.Name) = True Then

                            an.AxisTitle.Text = convert(an.AxisTitle.Text, an.AxisTitle.Font.Name)
                            newFont = GenerateFontName(an.AxisTitle.Font.Name)

                            newSize = GenerateSize(an.AxisTitle.Font.Name, an.AxisTitle.Font.Size)

                            an.AxisTitle.Font.Name = newFont
                            an.AxisTitle.Font.Size = newSize
                        End If
                    Else
                        For start = 1 To an.AxisTitle.Characters.Count
                            System.Windows.Forms.Application.DoEvents()
                            If skip = True Then Exit Sub
                            If ifKhmerFont(an.AxisTitle.Characters(start, 1).Font.Name) = True Then
                                en = SLength(an.AxisTitle, start)
                                text = convert(CStr(an.AxisTitle.Characters(start, en).text), CStr(an.AxisTitle.Characters(start, en).Font.name))

                                newFont = GenerateFontName(CStr(an.AxisTitle.Characters(start, en).Font.Name))
                                newSize = GenerateSize(CStr(an.AxisTitle.Characters(start, en).Font.Name), an.AxisTitle.Characters(start, en).Font.Size)

                                an.AxisTitle.Characters(start, en).text = text
                                an.AxisTitle.Characters(start, text.Length).Font.Name = newFont
                                an.AxisTitle.Characters(start, text.Length).Font.Size = newSize

                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try
        End Select
    End Sub


    ''' <summary>
    ''' Converts the text of the shape held in xlShape, and does so only when type equals that
    ''' shape's Type. A single-font text frame is converted whole; a mixed-font one is converted run
    ''' by run, and only the run-by-run path also keeps each run's colour.
    ''' </summary>
    Public Sub Use_Shape(ByVal type As Object)
        ' With On Error Resume Next, any failing COM call is passed over and the next statement
        ' runs, so a shape without a usable text frame does not end the shape pass.
        On Error Resume Next
        Dim bol As Boolean
        Dim newFont As String
        Dim newSize As Double
        Dim start As Integer
        Dim ita As Boolean
        Dim col As String
        Dim en As Integer
        Dim content As String
        Dim und As Boolean

        With xlShape
            If skip = True Then Exit Sub
            If .Type = type Then
                If .TextFrame.Characters.Text IsNot Nothing Then
                    ' A DBNull font name means the frame mixes fonts, which sends the work to the
                    ' run-by-run loop in the Else branch.
                    If IsDBNull(.TextFrame.Characters.Font.Name) <> True Then
                        If ifKhmerFont(.TextFrame.Characters(1, 1).Font.Name) = True Then
                            If skip = True Then Exit Sub
                            If .TextFrame.Characters.Font.Bold = True Then
                                bol = True
                            Else
                                bol = False
                            End If
                            If .TextFrame.Characters.Font.Italic = True Then
                                ita = True
                            Else
                                ita = False
                            End If
                            If .TextFrame.Characters.Font.Underline = 2 Then
                                und = True
                            Else
                                und = False
                            End If
                            .TextFrame.Characters.Text = convert(.TextFrame.Characters.Text, .TextFrame.Characters.Font.Name)

                            newFont = GenerateFontName(.TextFrame.Characters.Font.Name)
                            newSize = GenerateSize(.TextFrame.Characters.Font.Name, .TextFrame.Characters.Font.Size)

                            .TextFrame.Characters.Font.Name = newFont
                            .TextFrame.Characters.Font.Size = newSize

                            ' format writes back the bold, italic and underline states that were
                            ' captured before the text was replaced.
                            format(.TextFrame.Characters, bol, ita, und)

                        End If
                    Else
                        For start = 1 To .TextFrame.Characters.Count
                            System.Windows.Forms.Application.DoEvents()
                            If skip = True Then Exit Sub
                            If ifKhmerFont(.TextFrame.Characters(start, 1).Font.Name) = True Then
                                en = SLength(.TextFrame, start)
                                If skip = True Then Exit Sub
                                ' The run's ColorIndex is kept as a string before the rewrite and
                                ' restored by formatColor afterwards.
                                col = .TextFrame.Characters(start, en).Font.ColorIndex.ToString()
                                If .TextFrame.Characters(start, en).Font.Bold = True Then
                                    bol = True
                                Else
                                    bol = False
                                End If
                                If .TextFrame.Characters(start, en).Font.Italic = True Then
                                    ita = True
                                Else
                                    ita = False
                                End If
                                If .TextFrame.Characters(start, en).Font.Underline = 2 Then
                                    und = True
                                Else
                                    und = False
                                End If

                                content = convert(.TextFrame.Characters(start, en).Text, .TextFrame.Characters(start, en).Font.Name)

                                newFont = GenerateFontName(.TextFrame.Characters(start, en).Font.Name)
                                newSize = GenerateSize(.TextFrame.Characters(start, en).Font.Name, .TextFrame.Characters(start, en).Font.Size)

                                .TextFrame.Characters(start, en).Text = content
                                .TextFrame.Characters(start, content.Length).Font.Name = newFont
                                .TextFrame.Characters(start, content.Length).Font.Size = newSize
                                format(.TextFrame.Characters(start, content.Length), bol, ita, und)

                                formatColor(.TextFrame.Characters(start, content.Length), col)

                                ' A 3-character run at position 5 that converts to 4 characters
                                ' leaves start at 5 + 4 - 1 = 8, so Next carries on at 9, the
                                ' first character after the new run.
                                start = start + content.Length - 1
                            End If
                        Next
                    End If
                End If
            End If
        End With
    End Sub

    '============================
    ' Formatting the color
    '============================
    Public Sub formatColor(ByRef obj As Object, ByVal col As String)
        ' col is the ColorIndex text saved by Use_Shape; the string is assigned as it is through
        ' the late-bound call, and any error is dropped so the run keeps its current colour.
        Try
            If skip = True Then Exit Sub
            obj.Font.ColorIndex = col
        Catch ex As Exception
        End Try

    End Sub
    '============================================================
    'Formatting Texting change Bold Italic Underline NotThing 
    'bol as bolding
    'ita as italic
    'und as underline
    '============================================================
    Public Sub format(ByRef obj As Object, ByVal bol As Boolean, ByVal ita As Boolean, ByVal und As Boolean)
        ' Sets bold, italic and underline on obj to exactly the three flags, switching each one
        ' off when its flag is False, and does nothing once skip is true.
        Try
            If skip = True Then Exit Sub
            With obj
                If bol = True Then
                    .Font.Bold = True
                Else
                    .Font.Bold = False
                End If
                If ita = True Then
                    .Font.Italic = True
                Else
                    .Font.Italic = False
                End If
                If und = True Then
                    .Font.Underline = True
                Else
                    .Font.Underline = False
                End If

            End With
        Catch ex As Exception
        End Try
    End Sub

End Module

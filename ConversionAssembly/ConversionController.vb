' Converts text written for several non-Unicode Khmer font encodings into Unicode. toUnicode picks
' an engine by font name, and the engine turns the sentence into a Collection of KhmerScript
' items. reformKhmerSentence walks that collection and lets each item render itself into a shared
' core buffer and a shared vowel buffer. When an item cannot join the open cluster, the buffers
' are combined into output, cleared, and the same item is tried again. The terminator graph is
' loaded once in the constructor and tells each item which states it may follow; the combine
' helpers decide the order in which buffered slots are emitted.
Imports System.IO

''' <summary>
''' Summary of ConversionController.
''' </summary>
Public Class ConversionController
    Private limonEngine As LimonEngine
    Private abcEngine As ABCEngine
    Private khekEngine As KhekEngine
    ''' <summary>
    ''' A second ABCEngine, built from abcZSF, used for ABC font names whose last character is A.
    ''' </summary>
    Private abcZSEngine As ABCEngine
    ''' <summary>
    ''' Row is the current cluster state and column is the state an item would move to; a True cell
    ''' allows the move. The array is 11 by 11, but the loader writes only columns 0 to 9.
    ''' </summary>
    Private terminatorGraph(10, 10) As Boolean

    ''' <summary>
    ''' These are relative paths, so File.OpenText resolves them against the process working
    ''' directory.
    ''' </summary>
    Private limonF As String = "data/limonFile.dat"
    Private abcF As String = "data/ABCFile.dat"
    Private khekF As String = "data/khekFile.dat"
    Private graphF As String = "data/terminatorGraph.dat"
    Private abcZSF As String = "data/ABCZSFile.dat"

    Public Sub New()
        ' All engines and the graph are loaded once, here; setting limonFile, khekFile or abcFile
        ' afterwards does not reload anything.
        limonEngine = New LimonEngine(limonFile)
        khekEngine = New KhekEngine(khekFile)
        abcEngine = New ABCEngine(abcFile)
        abcZSEngine = New ABCEngine (abcZSF)
        initialTerminatorGraph(graphF)
    End Sub

    ''' <summary>
    ''' Convert a Non-Unicode font to the standard unicode.
    ''' </summary>
    ''' <param name="inputString"></param>
    ''' <returns></returns>
    Public Function toUnicode(inputString As FormatString) As FormatString
        Dim fontName As String = inputString.fontName
        ' Only the first three characters choose the engine, so fontName must be at least three
        ' characters long or Substring throws.
        fontName = fontName.Substring(0,3)
        Dim khScrArray As Collection

        Select Case fontName
            Case "Lim"
                    khScrArray = limonEngine.toCSS (inputString.sentence)
            Case "ABC"
                    ' For the ABC family the last character of the full name picks the table: a
                    ' name like ABCxA uses abcZSEngine, and any other ending uses abcEngine.
                    If inputString.fontName(inputString.fontName.Length - 1) = "A" Then
                        khScrArray = abcZSEngine.toCSS (inputString.sentence)
                    Else
                        khScrArray = abcEngine.toCSS(inputString.sentence)
                    End If
            Case "Khe"
                    khScrArray = khekEngine.toCSS(inputString.sentence)
            ' For an unrecognised family, the very same FormatString object is returned
            ' unconverted.
            Case else
                    Return inputString
        End Select

        Return reformKhmerSentence(khScrArray)
    End Function

    ''' <summary>
    ''' Convert a Css to Unicode
    ''' </summary>
    ''' <param name="khScrArray"></param>
    ''' <returns></returns>
    Public Function reformKhmerSentence (khScrArray As Collection) As FormatString
        ' Both buffers live across all items of one cluster, and their slots are addressed by the
        ' ConversionCoreBufferInfo and ConversionVowelBufferInfo indexes.
        Dim coreBuffer(ConversionCoreBufferInfo.SIZE-1) As KhmerScript
        Dim lastCoreIndex As Integer
        Dim i As Long
        Dim output As String = ""

        ' lastCoreIndex is the cluster state passed ByRef into each render; -1 means no cluster is
        ' open.
        lastCoreIndex = -1
        ' VB Collection items are numbered from 1.
        i = 1
        Dim nextCurrentI As Long = 1
        Dim vowelBuffer(ConversionVowelBufferInfo.SIZE-1) As KhmerScript

        resetBuffers(coreBuffer, vowelBuffer)

        ' If a render returns an index below 1, the walk ends.
        While i<=khScrArray.Count AndAlso i>=1
            ' render either consumes the item, returning a later index and usually updating the
            ' state, or returns i unchanged to refuse joining the open cluster.
            nextCurrentI = CType (khScrArray.Item(i), KhmerScript).render (coreBuffer, vowelBuffer, output, lastCoreIndex, i, terminatorGraph)
            ' On a refusal, i is not advanced, so the same item is rendered again against empty
            ' buffers with state -1. Example: an EastVowel arriving while EAST_VOWEL is filled
            ' returns i; the cluster is flushed, and on the retry the vowel appends itself
            ' straight to output and returns i+1.
            If nextCurrentI = i Then
                combineBuffers (coreBuffer, vowelBuffer, output)
                resetBuffers(coreBuffer, vowelBuffer)
                nextCurrentI = i
                lastCoreIndex = -1
            Else
                i=nextCurrentI
            End If

        End While

        ' A cluster that no refusal closed is still in the buffers and is flushed here. Items
        ' written directly at state -1 leave the state at -1, so they trigger no flush.
        If lastCoreIndex <> -1 Then
            combineBuffers (coreBuffer, vowelBuffer, output)
            resetBuffers(coreBuffer, vowelBuffer)
        End If
        ' The result is always tagged with a fixed Unicode font name, whatever the input font was.
        Return New FormatString(output, "Khmer Kep")
    End Function

    ''' <summary>
    ''' Emits one buffered cluster. With a base consonant, combineCore builds the core from the core
    ''' slots, then the catchZeroNonJoiner text is added, then the vowel block.
    ''' </summary>
    Private Sub combineBuffers (coreBuffer() As KhmerScript, vowelBuffer() As KhmerScript, ByRef output As String)
        Dim outputCore As String = ""
        Dim outputVowelBloc As String = ""

        ' The CONSONANT slot is cast to Consonant, so it must hold one.
        If (coreBuffer(ConversionCoreBufferInfo.CONSONANT) IsNot Nothing) Then
            outputCore = CType (coreBuffer(ConversionCoreBufferInfo.CONSONANT), Consonant).combineCore (coreBuffer)
            outputCore &= catchZeroNonJoiner(coreBuffer, vowelBuffer)
            outputVowelBloc = combineVowelBloc (coreBuffer, vowelBuffer)
            output &= outputCore & outputVowelBloc
        Else
            ' Without a base consonant, each subscript is written as COEUNG plus its code in slot
            ' order, then the shifter, then the vowel block.
            Dim outputSubConsonant As String = ""
            If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1)IsNot Nothing Then
                output &= ChrW (VariousSignSet.COEUNG) & ChrW (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
            End If
            If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2)IsNot Nothing Then
                output &= ChrW (VariousSignSet.COEUNG) & ChrW (coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
            End If
            If coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER) IsNot Nothing Then
                output &= ChrW (coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER).khmerUnicode)
            End If
            output &= combineVowelBloc (coreBuffer, vowelBuffer)
        End If

    End Sub

    ''' <summary>
    ''' Turns a group code from ConsonantSet.identifyConsonantGroup into a Consonant subclass. Zero,
    ''' or any group other than the two handled, yields Nothing.
    ''' </summary>
    Private Function createConsonant (code As Integer, type As Byte)As Consonant
        If type <> 0 Then
            Select Case type
                Case KhmerScriptSet.CONSONANT_TRIISAP
                    Return New ConsonantTriisap (code)
                Case KhmerScriptSet.CONSONANT_MUUSIKATOAN
                    Return New ConsonantMuusikatoan(code)
            End Select
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the innermost filled slot is consulted: SUB_SCRIPT2 if it is set, else SUB_SCRIPT1,
    ''' else CONSONANT. If that slot's group is 0 the result is empty even when an outer slot would
    ''' classify, so a group-0 SUB_SCRIPT2 returns an empty string without looking at CONSONANT.
    ''' Otherwise the consonant built from that code produces the text from the vowels and the
    ''' shifter slot.
    ''' </summary>
    Private Function catchZeroNonJoiner (coreBuffer() As KhmerScript, vowelBuffer() As KhmerScript) As String
        Dim newCon As Consonant = Nothing
        Dim conType As Byte = 0

        If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) isNot Nothing Then
            conType = ConsonantSet.identifyConsonantGroup ( coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
            If conType <> 0 Then
                newCon = createConsonant ( coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode , conType)
                Return newCon.getZeroNonJoiner (vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
            Else
                Return ""
            End If
        ElseIf coreBuffer (ConversionCoreBufferInfo.SUB_SCRIPT1) isNot Nothing Then
            conType = ConsonantSet.identifyConsonantGroup ( coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
            If conType <> 0 Then
                newCon = createConsonant ( coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode , conType)
                Return newCon.getZeroNonJoiner (vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
            Else
                Return ""
            End If
        ElseIf coreBuffer(ConversionCoreBufferInfo.CONSONANT) isNot Nothing Then
            conType = ConsonantSet.identifyConsonantGroup ( coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode)
            If conType <> 0 Then
                newCon = createConsonant ( coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode , conType)
                Return newCon.getZeroNonJoiner (vowelBuffer, coreBuffer(ConversionCoreBufferInfo.CONSONANT_SHIFTER))
            Else
                Return ""
            End If
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Return a Consonant if possible
    ''' </summary>
    ''' <param name="coreBuffer"> Core Buffer that is being investigated</param>
    ''' <returns> Return a Consonant or nothing </returns>
    Private Function chooseConsonant (coreBuffer() As KhmerScript) As Consonant
        ' Uses the same slot priority as catchZeroNonJoiner, but returns the Consonant itself, or
        ' Nothing, instead of asking it for text.
        Dim newCon As Consonant
        Dim conType As Byte = 0

        If coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2) isNot Nothing Then
            conType = ConsonantSet.identifyConsonantGroup ( coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode)
            If conType <> 0 Then
                newCon = createConsonant ( coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT2).khmerUnicode , conType)
            Else
                newCon = Nothing
            End If
        ElseIf coreBuffer (ConversionCoreBufferInfo.SUB_SCRIPT1) isNot Nothing Then
            conType = ConsonantSet.identifyConsonantGroup ( coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode)
            If conType <> 0 Then
                newCon = createConsonant ( coreBuffer(ConversionCoreBufferInfo.SUB_SCRIPT1).khmerUnicode , conType)
            Else
                newCon = Nothing
            End If
        ElseIf coreBuffer(ConversionCoreBufferInfo.CONSONANT) isNot Nothing Then
            conType = ConsonantSet.identifyConsonantGroup ( coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode)
            If conType <> 0 Then
                newCon = createConsonant ( coreBuffer(ConversionCoreBufferInfo.CONSONANT).khmerUnicode , conType)
            Else
                newCon = Nothing
            End If
        Else
            newCon = Nothing
        End If

        Return newCon
    End Function

    ''' <summary>
    ''' Return A unicode string of an internal core buffer and internal vowel buffer
    ''' </summary>
    ''' <param name="coreBuffer"></param>
    ''' <param name="vowelBuffer"></param>
    ''' <returns></returns>
    Public Function combineVowelBloc(coreBuffer() As KhmerScript , vowelBuffer() As KhmerScript) As String
        Dim outputVowel As String = ""
        Dim consonantShifter As String = ""
        Dim finalOutput As String = ""

        ' This runs first because it may clear SOUTH_VOWEL in the shared vowel array, so that
        ' vowel is not emitted again below; its shifter text leads the block.
        consonantShifter = catchImplicitConsonantShifter( coreBuffer, vowelBuffer)
        finalOutput = consonantShifter

        ' When a west vowel is present, WestVowel.combineWith gets first say over the whole vowel
        ' buffer. An empty result falls back to the plain slot order of vowelBuffer2output.
        If vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) IsNot Nothing Then
            outputVowel = CType (vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) , WestVowel).combineWith(vowelBuffer)
            If outputVowel <> "" Then
                ' The various sign goes in front when an east vowel is present and behind
                ' otherwise, the same placement rule vowelBuffer2output applies.
                If vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) IsNot Nothing Then
                    If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then
                        outputVowel = ChrW (vowelBuffer( ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode) & outputVowel
                    Else
                        outputVowel &= ChrW (vowelBuffer( ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode)
                    End If
                End If
                finalOutput &= outputVowel
            Else
                outputVowel =  vowelBuffer2output(vowelBuffer)
                finalOutput &=  outputVowel
            End If
        Else
            outputVowel =  vowelBuffer2output(vowelBuffer)
            finalOutput &= outputVowel
        End If
        Return finalOutput
    End Function

    ''' <summary>
    ''' The plain order is west, east, south, north. For example, west W, east E and sign S give S W
    ''' E, while without E the sign trails as W S.
    ''' </summary>
    Private Function vowelBuffer2output(vowelBuffer() As KhmerScript) As String
        Dim outputVowel As String = ""
        If vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL) IsNot Nothing Then
            outputVowel &= ChrW (vowelBuffer(ConversionVowelBufferInfo.WEST_VOWEL).khmerUnicode)
        End If
        If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) IsNot Nothing Then
            outputVowel &= ChrW (vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode)
        End If
        If vowelBuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) IsNot Nothing Then
            outputVowel &= ChrW ( vowelBuffer( ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode)
        End If
        If vowelBuffer(ConversionVowelBufferInfo.NORTH_VOWEL) IsNot Nothing Then
            outputVowel &= ChrW ( vowelBuffer( ConversionVowelBufferInfo.NORTH_VOWEL).khmerUnicode)
        End If
        If vowelBuffer(ConversionVowelBufferInfo.VARIOUS_SIGN) IsNot Nothing Then
            If vowelBuffer(ConversionVowelBufferInfo.EAST_VOWEL) Is Nothing Then
                outputVowel &= ChrW (vowelBuffer( ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode)
            Else
                outputVowel = ChrW (vowelBuffer( ConversionVowelBufferInfo.VARIOUS_SIGN).khmerUnicode) & outputVowel
            End If
        End If
        Return outputVowel
    End Function

    ''' <summary>
    ''' Fires only when a north vowel and a SRAK_U south vowel are both buffered. With NIKAHIT as
    ''' the north vowel it also needs SRAK_AA as the east vowel; any other north vowel is enough on
    ''' its own. When it fires and chooseConsonant finds a consonant, that consonant's getShifter
    ''' code is returned and SRAK_U is removed from the buffer, so the shifter replaces it. Example:
    ''' NIKAHIT, SRAK_U and SRAK_AA over a classified consonant give the shifter followed by the
    ''' vowels without SRAK_U.
    ''' </summary>
    Private Function catchImplicitConsonantShifter (coreBuffer() As KhmerScript, ByRef vowelbuffer() As KhmerScript) As String
        Dim returnOutput As String = ""
        Dim newCon As Consonant = Nothing

        If vowelbuffer(ConversionVowelBufferInfo.NORTH_VOWEL) isNot Nothing Then
            If vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) isNot Nothing AndAlso vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_U Then
                If vowelbuffer(ConversionVowelBufferInfo.NORTH_VOWEL).khmerUnicode = VariousSignSet.NIKAHIT Then
                    If vowelbuffer(ConversionVowelBufferInfo.EAST_VOWEL) isNot Nothing AndAlso vowelbuffer(ConversionVowelBufferInfo.EAST_VOWEL).khmerUnicode = DependentVowelSignSet.SRAK_AA Then
                        newCon = chooseConsonant (coreBuffer)
                        If newCon Is Nothing Then
                            returnOutput = ""
                        Else
                            returnOutput = ChrW (newCon.getShifter())
                            vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) = Nothing
                        End If
                    Else
                        returnOutput = ""
                    End If
                Else
                    newCon = chooseConsonant (coreBuffer)
                    If newCon Is Nothing Then
                        returnOutput = ""
                    Else
                        returnOutput = ChrW (newCon.getShifter())
                        vowelbuffer(ConversionVowelBufferInfo.SOUTH_VOWEL) = Nothing
                    End If
                End If
            Else
                returnOutput = ""
            End If
        Else
            returnOutput = ""
        End If
        Return returnOutput
    End Function

    ''' <summary>
    ''' Clears every slot of both arrays in place. If a SIZE value does not match an array's length,
    ''' the out-of-range index is caught and reported with a message box rather than thrown.
    ''' </summary>
    Private Sub resetBuffers(ByRef coreBuffer() As KhmerScript, ByRef vowelBuffer() As KhmerScript)
        Dim i As Integer = 0
        Try
            For i = 0 To ConversionCoreBufferInfo.SIZE-1
                coreBuffer(i) = Nothing
            Next
        Catch err As Exception
            MsgBox ("CORE:constant conflict error")
        End Try
        Try
            For i = 0 To ConversionVowelBufferInfo.SIZE-1
                vowelBuffer(i) = Nothing
            Next
        Catch err As Exception
            MsgBox ("Vowel:constant conflict error")
        End Try
    End Sub

    ''' <summary>
    ''' Fills terminatorGraph row by row from a text file, one row per data line; lines that are
    ''' blank or that start with # are skipped.
    ''' </summary>
    Protected Sub initialTerminatorGraph(filename As String)
        Dim thisString As String
        Dim rowIndex, colIndex As Integer
        rowIndex = 0
        colIndex = 0
        Dim termInfo As Boolean
        Dim thisStream As StreamReader

        Try

            thisStream = File.OpenText (filename)

            thisString = ""
            Do
                thisString = thisStream.readLine()
                ' At end of file readLine gives Nothing, which VB compares equal to an empty
                ' string, so the body is skipped and Loop Until stops. The # test runs before
                ' Trim, so an indented # line is treated as data.
                If thisString <> "" AndAlso thisString.Substring(0,1)<> "#"  Then
                    thisString = Trim (thisString)
                    colIndex = 0

                    Do
                        ' Cells sit at every second character (offsets 0, 2, up to 18), so a row
                        ' reads like "1 0 1 0 0 0 0 0 0 0". Each character is converted by VB's
                        ' string-to-Boolean rules: 1 gives True and 0 gives False. A shorter line
                        ' makes Substring throw.
                        termInfo = CType (thisString.Substring (colIndex*2, 1), Boolean)
                        terminatorGraph (rowIndex, colIndex) = termInfo
                        colIndex += 1
                    Loop While ( colIndex<=9)
                    rowIndex += 1
                End If
            Loop Until thisString Is Nothing
        Catch ae As ArgumentException
            MsgBox ( ae.ToString())
        Catch e As Exception
            MsgBox ("Error")
            MsgBox (e.ToString())

        Finally
            If thisStream IsNot Nothing Then thisStream.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The constructor reads this once; a later change does not affect the engine already loaded.
    ''' </summary>
    Property limonFile As String
        Get
            Return limonF
        End Get
        Set (value As String)
            limonF = value
        End Set
    End Property

    Property khekFile As String
        Get
            Return khekF
        End Get
        Set (value As String)
            khekF = value
        End Set
    End Property

    Property abcFile As String
        Get
            Return abcF
        End Get
        Set (value As String)
            abcF = value
        End Set
    End Property

End Class

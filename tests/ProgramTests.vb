' Starts the program as its users do, with mono, on page.png: printed text in two paragraphs, the
' first of two lines, the second "Café au lait".
Public Class ProgramTests
    Implements IDisposable

    ''' <summary>
    ''' Runs the built program under mono against a copy of page.png in a fresh temporary folder,
    ''' then checks the exit code and the file it wrote. The constructor copies the image in, and
    ''' Dispose deletes the folder with everything the runs left there. Run quotes each argument on
    ''' its own, so paths and values pass through unchanged.
    ''' </summary>
    Private ReadOnly bin As String = AppDomain.CurrentDomain.BaseDirectory & "/"
    Private ReadOnly folder As String = IO.Directory.CreateDirectory(IO.Path.GetTempPath() & IO.Path.GetRandomFileName()).FullName
    Private ReadOnly image As String = folder & "/page.png", load As String = "-LoadImage=" & image
    Private ReadOnly txt As String = folder & "/o.txt", rtf As String = folder & "/o.rtf"

    Public Sub New()
        IO.File.Copy(bin & "page.png", image)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(folder, True)
    End Sub

    Private Function Run(ParamArray arguments() As String) As Integer
        ' Joining with quote-space-quote and wrapping the whole in quotes makes one quoted
        ' argument per item, e.g. Run("a", "b c") gives "…exe" "a" "b c".
        Using program = Process.Start(New ProcessStartInfo("mono", """" & bin & "cuneiformclvb.exe"" """ & String.Join(""" """, arguments) & """") With {
            .UseShellExecute = False, .RedirectStandardError = True})
            ' Stderr is drained before the wait so a full pipe cannot stall the child; its text is
            ' discarded.
            program.StandardError.ReadToEnd()
            program.WaitForExit()
            Return program.ExitCode
        End Using
    End Function

    <Fact>
    Sub DroppedFileGivesRtfBesideIt()
        Assert.Equal(0, Run(image))
        ' é is UTF-16 unit 233, below &H8000, so its signed value stays 233; the blank line
        ' between paragraphs yields two \par.
        Assert.EndsWith("\f0 The quick brown fox jumps over the lazy dog.\par" & vbLf & "\par" & vbLf & "Caf\u233? au lait\par}",
            IO.File.ReadAllText(folder & "/page.rtf"))
    End Sub

    <Fact>
    Sub NamedOptionsChooseFormatAndLanguage()
        Assert.Equal(0, Run(load, "-RecognizeToFileName=" & txt, "-FileFormat=TXT", "-Language=ENG"))
        ' Upper-case TXT and ENG must still be accepted.
        Assert.Equal("The quick brown fox jumps over the lazy dog." & vbLf & vbLf & "Café au lait", IO.File.ReadAllText(txt, Text.Encoding.GetEncoding(1252)))
    End Sub

    <Fact>
    Sub OutputSettingsReachTheDocument()
        ' Code page 20127 has no é, so the encoder's fallback writes the chosen '#'.
        Assert.Equal(0, Run(load, "-RecognizeToFileName=" & txt, "-FileFormat=txt", "-CodePage=20127", "-UnrecognizedChar=#"))
        Assert.EndsWith("Caf# au lait", IO.File.ReadAllText(txt))
        ' Without -RecognizeToFileName, the RTF lands beside the image as page.rtf.
        Assert.Equal(0, Run(load, "-CodePage=1250", "-CourierName=M", "-SerifName=S", "-SansSerifName=A"))
        Assert.StartsWith("{\rtf1\ansi\ansicpg1250\deff0{\fonttbl{\f0\froman S;}{\f1\fswiss A;}{\f2\fmodern M;}}", IO.File.ReadAllText(folder & "/page.rtf"))
    End Sub

    <Fact>
    Sub RecognitionSwitchesAreTaken()
        Assert.Equal(0, Run(load, "-RecognizeToFileName=" & txt, "-FileFormat=txt", "-PreserveLineBreaks=True", "-OneColumnMode=True",
            "-AutoRotateImage=True", "-ScaleImage=2", "-ImproveDotMatrix=True", "-ImproveFax100=True", "-UseTextFormating=True", "-EnableSpeller=True",
            "-RecognizePictures=True", "-RecognizeTables=True", "-DetectBold=True", "-DetectItalic=True", "-DetectSize=True"))
        ' With PreserveLineBreaks, the first paragraph keeps its inner newline.
        Assert.StartsWith("The quick brown fox" & vbLf & "jumps", IO.File.ReadAllText(txt))
    End Sub

    <Fact>
    Sub WithoutAnImageTheMessageBoxWaits()
        Using program = Process.Start("mono", """" & bin & "cuneiformclvb.exe"" a b")
            ' Still running after five seconds counts as waiting; Kill ends it.
            Assert.False(program.WaitForExit(5000))
            program.Kill()
        End Using
    End Sub

    <Theory>
    <InlineData("-Language=xyz")>
    <InlineData("-FileFormat=pdf")>
    <InlineData("-DetectBold=maybe")>
    <InlineData("-LoadImage=missing.png")>
    Sub MistakesEndTheRunWithoutAFile(mistake As String)
        Assert.NotEqual(0, Run(load, "-RecognizeToFileName=" & rtf, mistake))
        Assert.False(IO.File.Exists(rtf))
    End Sub
End Class

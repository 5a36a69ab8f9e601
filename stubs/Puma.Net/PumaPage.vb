' Stand-in for the Puma.Net library, whose OCR engine is Windows-only: the members the program calls,
' with recognition handed on to Debian's tesseract. The settings of the engine's own image clean-up and
' font detection (README), which is not rebuilt, are kept without acting on them.
Public Class PumaPage
    Implements IDisposable

    Private ReadOnly imageFile As String
    Public Language As String = "eng", FileFormat As String = "rtf", CodePage As Integer = 1252, UnrecognizedChar As Char = "~"c
    Public ReadOnly FontSettings As New FontSettings
    Public ScaleImage As Integer, AutoRotateImage, ImproveDotMatrix, ImproveFax100, UseTextFormating, EnableSpeller,
        OneColumnMode, PreserveLineBreaks, RecognizePictures, RecognizeTables As Boolean

    Public Sub New(imageFile As String)
        Me.imageFile = imageFile
    End Sub

    ' Runs tesseract and returns its UTF-8 output; when it fails, throws with what it said.
    Friend Function Tesseract(arguments As String) As String
        Using run = Process.Start(New ProcessStartInfo("tesseract", arguments) With {.UseShellExecute = False,
            .RedirectStandardOutput = True, .RedirectStandardError = True, .StandardOutputEncoding = Text.Encoding.UTF8})
            Dim output = run.StandardOutput.ReadToEnd(), errors = run.StandardError.ReadToEnd()
            run.WaitForExit()
            If run.ExitCode <> 0 Then Throw New IO.IOException(errors)
            Return output
        End Using
    End Function

    Public Sub RecognizeToFile(file As String)
        Dim recognised = Tesseract("""" & imageFile & """ stdout -l " & Language & If(OneColumnMode, " --psm 4", "") & If(AutoRotateImage, " --psm 1", "")).TrimEnd()
        ' Paragraphs are parted by a blank line; the lines within one are joined.
        If Not PreserveLineBreaks Then recognised = Text.RegularExpressions.Regex.Replace(recognised, "(?<=\S)\n(?=\S)", " ")

        If FileFormat = "txt" Then
            IO.File.WriteAllText(file, recognised, Text.Encoding.GetEncoding(CodePage,
                New Text.EncoderReplacementFallback(UnrecognizedChar), Text.DecoderFallback.ReplacementFallback))
            Return
        End If
        Dim rtf As New Text.StringBuilder("{\rtf1\ansi\ansicpg" & CodePage & "\deff0{\fonttbl{\f0\froman " & FontSettings.SerifName &
            ";}{\f1\fswiss " & FontSettings.SansSerifName & ";}{\f2\fmodern " & FontSettings.CourierName & ";}}" & vbLf & "\f0 ")
        For Each c In recognised
            Select Case c
                Case "\"c, "{"c, "}"c : rtf.Append("\" & c)
                Case vbLf : rtf.Append("\par" & vbLf)
                ' Past ASCII: the UTF-16 unit, signed, and ? for readers that lack it.
                Case Is > "~"c : rtf.Append("\u" & ((AscW(c) Xor &H8000) - &H8000) & "?")
                Case Else : rtf.Append(c)
            End Select
        Next
        IO.File.WriteAllText(file, rtf.Append("\par}").ToString(), Text.Encoding.ASCII)
    End Sub

    ' Nothing to free: the page is disposable for the caller's Using block.
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class FontSettings
    Public CourierName As String = "Courier New", SerifName As String = "Times New Roman", SansSerifName As String = "Arial"
    Public DetectBold, DetectItalic, DetectSize As Boolean
End Class

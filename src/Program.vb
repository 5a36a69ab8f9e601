' Converts one image to a document file through the Puma.Net recognition page, driven only by
' command line arguments of the form -Name=Value or by a single dropped file. Arguments are read
' twice. The first pass finds only the image path, because the page is constructed from it. The
' second pass copies every other setting onto that page before recognition runs. Names are matched
' case-insensitively, and when a name repeats, the last occurrence wins.
Imports Puma.Net
Imports Puma.Net.Utilities

Module Program
    <STAThread>
    Sub Main()
        ' This array includes the executable path at index 0, so a length of 2 means one argument
        ' was given. My.Application.CommandLineArgs below leaves that path out.
        Dim cargs() As String = System.Environment.GetCommandLineArgs()

        Dim inputImage As String
        Dim outputFile As String

        Dim prefix As String = "-"
        Dim separator As String = "="

        Dim varName As String = ""
        Dim varValue As String = ""
        Dim tmpArr() As String

        ' A single argument is the dropped file: it is the image.
        If cargs.Length = 2 Then
            ' If that single argument is itself "-LoadImage=scan.png", this first stores the whole
            ' text, and the loop below then replaces it with "scan.png".
            inputImage = cargs(1)
        End If

        For Each txt As String In My.Application.CommandLineArgs
            If txt.StartsWith(prefix) And txt.Contains(separator) Then
                tmpArr = txt.Split(separator)
                ' Remove(0, 1) strips the leading dash, so "-Language=eng" gives the name
                ' "Language" and the value "eng". Any text after a second "=" is not part of the
                ' value.
                varName = tmpArr(0).Remove(0, 1)
                varValue = tmpArr(1)

                ' Only LoadImage matters in this pass; every other name is left for the second
                ' loop.
                If varName.ToLower = "LoadImage".ToLower Then inputImage = varValue
            End If
        Next

        ' Without an image, say how to use the program.
        If inputImage Is Nothing Then
            System.Windows.Forms.MessageBox.Show("Use command line parameters, or drag and drop file on this program.")
            Exit Sub
        End If
        ' The output goes beside the image as .rtf, unless RecognizeToFileName names it.
        outputFile = System.IO.Path.ChangeExtension(inputImage, ".rtf")

        ' The Using block disposes the page even when a conversion below throws.
        Using pnpage As New PumaPage(inputImage)
            For Each txt As String In My.Application.CommandLineArgs
                If txt.StartsWith(prefix) And txt.Contains(separator) Then
                    tmpArr = txt.Split(separator)
                    varName = tmpArr(0).Remove(0, 1)
                    varValue = tmpArr(1)

                    ' A name that matches no case, including LoadImage, falls through without
                    ' effect.
                    Select Case varName.ToLower

                        Case "Language".ToLower
                            pnpage.Language = LanguageStrings.GetSupportedLanguage(pnpage, varValue)
                        Case "FileFormat".ToLower
                            pnpage.FileFormat = FileFormatStrings.GetFormat(varValue)
                        Case "CodePage".ToLower
                            ' Convert.ToInt32 throws FormatException for non-numeric text, and
                            ' nothing here catches it, so the program stops before recognition.
                            pnpage.CodePage = Convert.ToInt32(varValue)
                        Case "ScaleImage".ToLower
                            pnpage.ScaleImage = Convert.ToInt32(varValue)
                        Case "UnrecognizedChar".ToLower
                            ' Convert.ToChar requires a value of exactly one character.
                            pnpage.UnrecognizedChar = Convert.ToChar(varValue)
                        Case "RecognizeToFileName".ToLower
                            outputFile = varValue
                        Case "CourierName".ToLower
                            pnpage.FontSettings.CourierName = varValue
                        Case "SerifName".ToLower
                            pnpage.FontSettings.SerifName = varValue
                        Case "SansSerifName".ToLower
                            pnpage.FontSettings.SansSerifName = varValue

                        Case "DetectBold".ToLower
                            ' Convert.ToBoolean accepts "True" or "False" in any case and throws
                            ' for anything else, such as "1" or "yes"; the same holds for every
                            ' Boolean setting below.
                            pnpage.FontSettings.DetectBold = Convert.ToBoolean(varValue)
                        Case "DetectItalic".ToLower
                            pnpage.FontSettings.DetectItalic = Convert.ToBoolean(varValue)
                        Case "DetectSize".ToLower
                            pnpage.FontSettings.DetectSize = Convert.ToBoolean(varValue)

                        Case "AutoRotateImage".ToLower
                            pnpage.AutoRotateImage = Convert.ToBoolean(varValue)
                        Case "ImproveDotMatrix".ToLower
                            pnpage.ImproveDotMatrix = Convert.ToBoolean(varValue)
                        Case "ImproveFax100".ToLower
                            pnpage.ImproveFax100 = Convert.ToBoolean(varValue)
                        Case "UseTextFormating".ToLower
                            pnpage.UseTextFormating = Convert.ToBoolean(varValue)
                        Case "EnableSpeller".ToLower
                            pnpage.EnableSpeller = Convert.ToBoolean(varValue)
                        Case "OneColumnMode".ToLower
                            pnpage.OneColumnMode = Convert.ToBoolean(varValue)
                        Case "PreserveLineBreaks".ToLower
                            pnpage.PreserveLineBreaks = Convert.ToBoolean(varValue)
                        Case "RecognizePictures".ToLower
                            pnpage.RecognizePictures = Convert.ToBoolean(varValue)
                        Case "RecognizeTables".ToLower
                            pnpage.RecognizeTables = Convert.ToBoolean(varValue)
                    End Select
                End If
            Next
            ' Recognition runs only after the loop, so every setting applies whatever the order of
            ' the arguments.
            pnpage.RecognizeToFile(outputFile)
        End Using
    End Sub

End Module

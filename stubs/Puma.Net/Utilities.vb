' Part of the Puma.Net stand-in: turns option text into the values that PumaPage takes.
Namespace Utilities
    Public Class LanguageStrings
        ' The language as the page's engine, tesseract, lists it (its code: eng, deu, rus, ...).
        Public Shared Function GetSupportedLanguage(page As PumaPage, name As String) As String
            Dim languages = page.Tesseract("--list-langs").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(1)
            For Each language In languages
                If String.Equals(language, name, StringComparison.OrdinalIgnoreCase) Then Return language
            Next
            Throw New ArgumentException("Unsupported language " & name)
        End Function
    End Class

    Public Class FileFormatStrings
        Public Shared Function GetFormat(name As String) As String
            If name.ToLower = "rtf" OrElse name.ToLower = "txt" Then Return name.ToLower
            Throw New ArgumentException("Unsupported file format " & name)
        End Function
    End Class
End Namespace

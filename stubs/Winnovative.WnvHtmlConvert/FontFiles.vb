' Part of the stand-in for Winnovative.WnvHtmlConvert (see PdfConverter.vb): hands PDFsharp the
' TrueType files of this machine where GDI cannot (under Mono).

Friend Class FontFiles
    Implements PdfSharp.Fonts.IFontResolver

    ''' <summary>The .ttf files of the font folders, by file name without extension, any case.</summary>
    Private ReadOnly mFiles As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Gives PDFsharp the font files on a machine without Windows, once.</summary>
    Friend Shared Sub UseWhereNeeded()
        If Environment.OSVersion.Platform <> PlatformID.Unix OrElse PdfSharp.Fonts.GlobalFontSettings.FontResolver IsNot Nothing Then Return
        PdfSharp.Fonts.GlobalFontSettings.FontResolver = New FontFiles()
    End Sub

    Private Sub New()
        For Each folder As String In {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts"}
            If folder <> "" AndAlso IO.Directory.Exists(folder) Then
                For Each file As String In IO.Directory.GetFiles(folder, "*.ttf", IO.SearchOption.AllDirectories)
                    mFiles(IO.Path.GetFileNameWithoutExtension(file)) = file
                Next
            End If
        Next
        If mFiles.Count = 0 Then Throw New InvalidOperationException("No TrueType font is installed.")
    End Sub

    ''' <summary>
    ''' The file named after the family (e.g. "Arial" to Arial-Bold.ttf), else DejaVu Sans or
    ''' Liberation Sans, else any font. Bold and italic are simulated where the file lacks them.
    ''' </summary>
    Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
        Dim styles As String() = If(isBold AndAlso isItalic, {"-BoldItalic", "-BoldOblique"}, If(isBold, {"-Bold"}, If(isItalic, {"-Italic", "-Oblique"}, New String() {})))
        For Each family As String In {familyName.Replace(" ", ""), "DejaVuSans", "LiberationSans"}
            For Each style As String In styles
                If mFiles.ContainsKey(family & style) Then Return New PdfSharp.Fonts.FontResolverInfo(family & style)
            Next
            For Each regular As String In {"", "-Regular"}
                If mFiles.ContainsKey(family & regular) Then Return New PdfSharp.Fonts.FontResolverInfo(family & regular, isBold, isItalic)
            Next
        Next
        Return New PdfSharp.Fonts.FontResolverInfo(mFiles.Keys.First(), isBold, isItalic)
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
        Return IO.File.ReadAllBytes(mFiles(faceName))
    End Function
End Class

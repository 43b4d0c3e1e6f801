' Stand-in for Winnovative.WnvHtmlConvert, the converter that renders an HTML file as a PDF file.
' It writes no PDF/A: PdfStandardSubset is ignored, so MAILFORMAT 2 (PDF/A) comes out as a plain PDF.
' It hands the work to HtmlRenderer.PdfSharp and PDFsharp. It applies the page size, orientation
' and margins; every other option is taken and kept only: links are always live, headings make no
' bookmarks, and no script or ActiveX control ever runs. The licence key is taken as it is. Under
' Mono, GDI cannot hand PDFsharp the bytes of a font, so the fonts are read from the font files of
' this machine (see FontFiles).

Public Enum PdfPageSize
    A4
End Enum

Public Enum PDFPageOrientation
    Portrait
    Landscape
End Enum

Public Enum PdfCompressionLevel
    Normal
End Enum

Public Enum PdfStandardSubset
    Full
    PdfA
End Enum

Public Class PdfDocumentOptions
    Public Property GenerateSelectablePdf As Boolean = True
    Public Property PdfPageSize As PdfPageSize = PdfPageSize.A4
    Public Property PdfPageOrientation As PDFPageOrientation = PDFPageOrientation.Portrait
    Public Property PdfCompressionLevel As PdfCompressionLevel = PdfCompressionLevel.Normal
    Public Property ShowHeader As Boolean
    Public Property ShowFooter As Boolean
    ''' <summary>The margins, in points.</summary>
    Public Property LeftMargin As Integer
    Public Property RightMargin As Integer
    Public Property TopMargin As Integer
    Public Property BottomMargin As Integer
    Public Property EmbedFonts As Boolean
    Public Property JpegCompressionEnabled As Boolean
    Public Property FitWidth As Boolean = True
    Public Property AutoSizePdfPage As Boolean = True
    Public Property LiveUrlsEnabled As Boolean = True
End Class

Public Class PdfBookmarkOptions
    Public Property TagNames As String()
End Class

Public Class PdfConverter
    Public Property LicenseKey As String = ""
    Public ReadOnly Property PdfDocumentOptions As New PdfDocumentOptions()
    Public Property PdfStandardSubset As PdfStandardSubset = PdfStandardSubset.Full
    Public Property AvoidTextBreak As Boolean
    Public Property AvoidImageBreak As Boolean
    Public Property ScriptsEnabled As Boolean
    Public Property ActiveXEnabled As Boolean
    Public Property ConversionDelay As Integer
    Public ReadOnly Property PdfBookmarkOptions As New PdfBookmarkOptions()
    ''' <summary>The width and height in pixels of the window the page is shown in (0: as high as needed).</summary>
    Public ReadOnly Property PageWidth As Integer
    Public ReadOnly Property PageHeight As Integer

    Public Sub New()
        Me.New(1024, 0)
    End Sub

    Public Sub New(pageWidth As Integer, pageHeight As Integer)
        Me.PageWidth = pageWidth
        Me.PageHeight = pageHeight
    End Sub

    ''' <summary>Renders the HTML file as pages of PDF.</summary>
    Public Sub SavePdfFromHtmlFileToFile(htmlFile As String, pdfFile As String)
        FontFiles.UseWhereNeeded()
        Dim options As PdfDocumentOptions = PdfDocumentOptions
        Dim config As New TheArtOfDev.HtmlRenderer.PdfSharp.PdfGenerateConfig With {
            .PageSize = PdfSharp.PageSize.A4,
            .PageOrientation = If(options.PdfPageOrientation = PDFPageOrientation.Landscape, PdfSharp.PageOrientation.Landscape, PdfSharp.PageOrientation.Portrait),
            .MarginLeft = options.LeftMargin,
            .MarginRight = options.RightMargin,
            .MarginTop = options.TopMargin,
            .MarginBottom = options.BottomMargin}
        ' Only files beside the HTML file are read: nothing is fetched from the network.
        Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(htmlFile))
        Dim loadImage As EventHandler(Of TheArtOfDev.HtmlRenderer.Core.Entities.HtmlImageLoadEventArgs) =
            Sub(sender, e)
                If e.Src.StartsWith("data:", StringComparison.OrdinalIgnoreCase) Then Return
                Dim path As String = LocalFile(folder, e.Src)
                If path IsNot Nothing Then e.Callback(path) Else e.Callback()
            End Sub
        Dim loadStylesheet As EventHandler(Of TheArtOfDev.HtmlRenderer.Core.Entities.HtmlStylesheetLoadEventArgs) =
            Sub(sender, e)
                Dim path As String = LocalFile(folder, e.Src)
                e.SetStyleSheet = If(path Is Nothing, "/* not loaded */", IO.File.ReadAllText(path))
            End Sub
        Using document As PdfSharp.Pdf.PdfDocument = TheArtOfDev.HtmlRenderer.PdfSharp.PdfGenerator.GeneratePdf(IO.File.ReadAllText(htmlFile), config, Nothing, loadStylesheet, loadImage)
            document.Save(pdfFile)
        End Using
    End Sub

    ''' <summary>The file that a relative or file: address names; Nothing for any other.</summary>
    Private Shared Function LocalFile(folder As String, src As String) As String
        Dim address As Uri = Nothing
        Dim path As String
        If String.IsNullOrEmpty(src) Then Return Nothing
        If Uri.TryCreate(src, UriKind.Absolute, address) Then
            If Not address.IsFile Then Return Nothing
            path = address.LocalPath
        Else
            path = IO.Path.Combine(folder, Uri.UnescapeDataString(src))
        End If
        Return If(IO.File.Exists(path), path, Nothing)
    End Function
End Class

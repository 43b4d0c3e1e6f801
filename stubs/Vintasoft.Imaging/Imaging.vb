' Stand-in for Vintasoft Imaging (Vintasoft.Imaging and its codecs): PDF pages as images, TIFF
' files read page by page and written uncompressed or as CCITT Group 4. It hands the work on:
' Docnet.Core (PDFium) renders the PDF pages and LibTiff.NET reads and writes the TIFF files. The
' registration codes are taken as they are; the stand-in has no licence of its own.

Namespace Vintasoft.Imaging

    Public NotInheritable Class ImagingGlobalSettings
        Private Sub New()
        End Sub

        Public Shared Sub RegisterImaging(userName As String, userEmail As String, registrationCode As String)
        End Sub

        Public Shared Sub RegisterPdfReader(registrationCode As String)
        End Sub

        Public Shared Sub RegisterPdfWriter(registrationCode As String)
        End Sub
    End Class

    ''' <summary>The pixels of one page: red, green and blue bytes, row by row from the top.</summary>
    Friend Class Raster
        Public Width As Integer
        Public Height As Integer
        Public Resolution As Single
        Public Rgb As Byte()
    End Class

    ''' <summary>
    ''' One image of a collection: a page of a PDF file, rendered when it is saved. The file is read
    ''' here and its bytes handed to PDFium, so paths work as the runtime maps them.
    ''' </summary>
    Public Class VintasoftImage
        Private ReadOnly mOwner As ImageCollection
        Private ReadOnly mFile As String
        Private ReadOnly mPage As Integer

        Friend Sub New(owner As ImageCollection, file As String, page As Integer)
            mOwner = owner
            mFile = file
            mPage = page
        End Sub

        ''' <summary>Renders the page at the collection's resolution, over white.</summary>
        Friend Function Render() As Raster
            Dim dpi As Single = mOwner.RenderingSettings.HorizontalResolution
            Using doc As Docnet.Core.Readers.IDocReader = Docnet.Core.DocLib.Instance.GetDocReader(IO.File.ReadAllBytes(mFile), New Docnet.Core.Models.PageDimensions(dpi / 72.0))
                Using page As Docnet.Core.Readers.IPageReader = doc.GetPageReader(mPage)
                    Dim bgra As Byte() = page.GetImage(New Docnet.Core.Converters.NaiveTransparencyRemover(255, 255, 255))
                    Dim r As New Raster With {.Width = page.GetPageWidth(), .Height = page.GetPageHeight(), .Resolution = dpi}
                    r.Rgb = New Byte(r.Width * r.Height * 3 - 1) {}
                    For i As Integer = 0 To r.Width * r.Height - 1
                        r.Rgb(i * 3) = bgra(i * 4 + 2)
                        r.Rgb(i * 3 + 1) = bgra(i * 4 + 1)
                        r.Rgb(i * 3 + 2) = bgra(i * 4)
                    Next
                    Return r
                End Using
            End Using
        End Function

        Public Sub Save(filename As String, encoder As Codecs.TiffEncoder)
            encoder.SavePage(filename, Render())
        End Sub
    End Class

    ''' <summary>The pages of the PDF files added, counted from 0.</summary>
    Public Class ImageCollection
        Implements IDisposable

        Private ReadOnly mImages As New List(Of VintasoftImage)

        Friend Property RenderingSettings As New Codecs.RenderingSettings(96, 96, Drawing.Drawing2D.InterpolationMode.Default, Drawing.Drawing2D.SmoothingMode.Default)

        Public ReadOnly Property Count As Integer
            Get
                Return mImages.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As VintasoftImage
            Get
                Return mImages(index)
            End Get
        End Property

        ''' <summary>Adds every page of a PDF file.</summary>
        Public Sub Add(filename As String)
            If Not IO.Path.GetExtension(filename).Equals(".pdf", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("The stand-in reads only PDF files into a collection.")
            Using doc As Docnet.Core.Readers.IDocReader = Docnet.Core.DocLib.Instance.GetDocReader(IO.File.ReadAllBytes(filename), New Docnet.Core.Models.PageDimensions(1.0))
                For page As Integer = 0 To doc.GetPageCount() - 1
                    mImages.Add(New VintasoftImage(Me, filename, page))
                Next
            End Using
        End Sub

        ''' <summary>The resolution the pages are rendered at (96 dpi until set).</summary>
        Public Sub SetRenderingSettings(settings As Codecs.RenderingSettings)
            RenderingSettings = settings
        End Sub

        Public Sub ClearAndDisposeItems()
            mImages.Clear()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mImages.Clear()
        End Sub
    End Class

End Namespace

Namespace Vintasoft.Imaging.Codecs

    Public Class RenderingSettings
        Public ReadOnly Property HorizontalResolution As Single
        Public ReadOnly Property VerticalResolution As Single
        Public ReadOnly Property InterpolationMode As Drawing.Drawing2D.InterpolationMode
        Public ReadOnly Property SmoothingMode As Drawing.Drawing2D.SmoothingMode

        Public Sub New(horizontalResolution As Single, verticalResolution As Single, interpolationMode As Drawing.Drawing2D.InterpolationMode, smoothingMode As Drawing.Drawing2D.SmoothingMode)
            Me.HorizontalResolution = horizontalResolution
            Me.VerticalResolution = verticalResolution
            Me.InterpolationMode = interpolationMode
            Me.SmoothingMode = smoothingMode
        End Sub
    End Class

    Public Class TiffEncoderSettings
        Public Property Compression As Tiff.TiffCompression = Tiff.TiffCompression.None
    End Class

    ''' <summary>
    ''' Writes pages as TIFF: a new file, or with createNewFile False a page added to the end of
    ''' the file. Group 4 pages are black and white, split at half brightness.
    ''' </summary>
    Public Class TiffEncoder
        Implements IDisposable

        Private ReadOnly mCreateNewFile As Boolean

        Public ReadOnly Property Settings As New TiffEncoderSettings()

        Public Sub New()
            Me.New(True)
        End Sub

        Public Sub New(createNewFile As Boolean)
            mCreateNewFile = createNewFile
        End Sub

        ''' <summary>Writes all images of the collection as the pages of one TIFF.</summary>
        Public Sub SaveImages(images As ImageCollection, stream As IO.Stream)
            Dim tif As BitMiracle.LibTiff.Classic.Tiff = BitMiracle.LibTiff.Classic.Tiff.ClientOpen("images", "w", stream, New TiffStream())
            For i As Integer = 0 To images.Count - 1
                WritePage(tif, images(i).Render(), i, images.Count)
            Next
            tif.Flush()
        End Sub

        Friend Sub SavePage(filename As String, page As Raster)
            Using tif As BitMiracle.LibTiff.Classic.Tiff = BitMiracle.LibTiff.Classic.Tiff.Open(filename, If(mCreateNewFile, "w", "a"))
                WritePage(tif, page, tif.NumberOfDirectories(), 0)
            End Using
        End Sub

        Private Sub WritePage(tif As BitMiracle.LibTiff.Classic.Tiff, page As Raster, number As Integer, pages As Integer)
            Dim g4 As Boolean = Settings.Compression = Tiff.TiffCompression.GroupFaxT6
            tif.SetField(TiffTag.IMAGEWIDTH, page.Width)
            tif.SetField(TiffTag.IMAGELENGTH, page.Height)
            tif.SetField(TiffTag.XRESOLUTION, page.Resolution)
            tif.SetField(TiffTag.YRESOLUTION, page.Resolution)
            tif.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH)
            tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
            tif.SetField(TiffTag.ROWSPERSTRIP, page.Height)
            tif.SetField(TiffTag.SUBFILETYPE, FileType.PAGE)
            tif.SetField(TiffTag.PAGENUMBER, number, pages)
            tif.SetField(TiffTag.BITSPERSAMPLE, If(g4, 1, 8))
            tif.SetField(TiffTag.SAMPLESPERPIXEL, If(g4, 1, 3))
            tif.SetField(TiffTag.PHOTOMETRIC, If(g4, Photometric.MINISWHITE, Photometric.RGB))
            tif.SetField(TiffTag.COMPRESSION, If(g4, Compression.CCITTFAX4, Compression.NONE))
            Dim row As Byte() = New Byte(If(g4, (page.Width + 7) \ 8, page.Width * 3) - 1) {}
            For y As Integer = 0 To page.Height - 1
                If g4 Then
                    Array.Clear(row, 0, row.Length)
                    For x As Integer = 0 To page.Width - 1
                        Dim p As Integer = (y * page.Width + x) * 3
                        If 299 * page.Rgb(p) + 587 * page.Rgb(p + 1) + 114 * page.Rgb(p + 2) < 128000 Then row(x >> 3) = row(x >> 3) Or CByte(&H80 >> (x And 7))
                    Next
                Else
                    Buffer.BlockCopy(page.Rgb, y * row.Length, row, 0, row.Length)
                End If
                tif.WriteScanline(row, y)
            Next
            tif.WriteDirectory()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace Vintasoft.Imaging.Codecs.Tiff

    Public Enum TiffCompression
        None
        GroupFaxT6
    End Enum

    ''' <summary>A TIFF file, read page by page when it is opened.</summary>
    Public Class TiffFile
        Implements IDisposable

        Public ReadOnly Property Pages As New TiffPageCollection()

        Public Sub New(filename As String)
            Using tif As BitMiracle.LibTiff.Classic.Tiff = BitMiracle.LibTiff.Classic.Tiff.Open(filename, "r")
                If tif Is Nothing Then Throw New IO.IOException("Not a TIFF file: " & filename)
                Do
                    Dim r As New Raster With {.Width = tif.GetField(TiffTag.IMAGEWIDTH)(0).ToInt(), .Height = tif.GetField(TiffTag.IMAGELENGTH)(0).ToInt(), .Resolution = 96}
                    Dim xres As FieldValue() = tif.GetField(TiffTag.XRESOLUTION)
                    If xres IsNot Nothing Then r.Resolution = xres(0).ToFloat()
                    Dim abgr As Integer() = New Integer(r.Width * r.Height - 1) {}
                    tif.ReadRGBAImageOriented(r.Width, r.Height, abgr, Orientation.TOPLEFT)
                    r.Rgb = New Byte(abgr.Length * 3 - 1) {}
                    For i As Integer = 0 To abgr.Length - 1
                        r.Rgb(i * 3) = CByte(BitMiracle.LibTiff.Classic.Tiff.GetR(abgr(i)))
                        r.Rgb(i * 3 + 1) = CByte(BitMiracle.LibTiff.Classic.Tiff.GetG(abgr(i)))
                        r.Rgb(i * 3 + 2) = CByte(BitMiracle.LibTiff.Classic.Tiff.GetB(abgr(i)))
                    Next
                    Pages.Add(New TiffPage(r))
                Loop While tif.ReadDirectory()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The pages of a TIFF file, counted from 0.</summary>
    Public Class TiffPageCollection
        Private ReadOnly mPages As New List(Of TiffPage)

        Public ReadOnly Property Count As Integer
            Get
                Return mPages.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As TiffPage
            Get
                Return mPages(index)
            End Get
        End Property

        Friend Sub Add(page As TiffPage)
            mPages.Add(page)
        End Sub
    End Class

    Public Class TiffPage
        Private ReadOnly mRaster As Raster

        Friend Sub New(r As Raster)
            mRaster = r
        End Sub

        Public Sub Save(filename As String, encoder As TiffEncoder)
            encoder.SavePage(filename, mRaster)
        End Sub
    End Class

End Namespace

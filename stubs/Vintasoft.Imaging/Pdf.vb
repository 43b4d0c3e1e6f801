' Stand-in for Vintasoft's PDF plug-in (Vintasoft.Pdf): opens a PDF file, embeds files in it and
' saves it in place. It hands the work to PDFsharp.

Namespace Vintasoft.Pdf

    ''' <summary>
    ''' PdfDocument opens the file through PDFsharp in modify mode, and wraps its name tree in a
    ''' PdfEmbeddedFileSpecificationDictionary only when the catalog's /Names already holds
    ''' /EmbeddedFiles. PdfEmbeddedFile adds the Flate-compressed file contents to the document as
    ''' an object at once, while Add only queues specifications. SaveChanges then calls WriteTo,
    ''' which merges the tree's existing name/value pairs with the queued ones in ordinal order into
    ''' one flat /Names array, where a repeated name keeps the newest entry. It then writes the
    ''' document back to its own path.
    ''' </summary>
    Public Class PdfDocument
        Implements IDisposable

        Private ReadOnly mFilename As String
        Friend ReadOnly Document As PdfSharp.Pdf.PdfDocument

        ''' <summary>The files embedded in the document; Nothing when it has none.</summary>
        Public Property EmbeddedFiles As Tree.PdfEmbeddedFileSpecificationDictionary

        Public Sub New(filename As String)
            mFilename = filename
            Document = PdfSharp.Pdf.IO.PdfReader.Open(filename, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            Dim names As PdfSharp.Pdf.PdfDictionary = Document.Internals.Catalog.Elements.GetDictionary("/Names")
            If names IsNot Nothing AndAlso names.Elements.ContainsKey("/EmbeddedFiles") Then EmbeddedFiles = New Tree.PdfEmbeddedFileSpecificationDictionary(Me)
        End Sub

        ''' <summary>How a viewer opens the document (PDF's PageMode, e.g. UseNone).</summary>
        Public ReadOnly Property DocumentViewMode As String
            Get
                Return Document.PageMode.ToString()
            End Get
        End Property

        ''' <summary>Writes the document, with the files embedded, back to its file.</summary>
        Public Sub SaveChanges()
            If EmbeddedFiles IsNot Nothing Then EmbeddedFiles.WriteTo(Document)
            Document.Save(mFilename)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Document.Dispose()
        End Sub
    End Class

End Namespace

Namespace Vintasoft.Pdf.Tree

    ''' <summary>The contents of a file, as a stream object of the document.</summary>
    Public Class PdfEmbeddedFile
        Friend ReadOnly Stream As PdfSharp.Pdf.PdfDictionary

        Public Sub New(document As PdfDocument, filename As String)
            Dim data As Byte() = IO.File.ReadAllBytes(filename)
            Stream = New PdfSharp.Pdf.PdfDictionary(document.Document)
            Stream.Elements.SetName("/Type", "/EmbeddedFile")
            Dim params As New PdfSharp.Pdf.PdfDictionary(document.Document)
            params.Elements.SetInteger("/Size", data.Length)
            Stream.Elements("/Params") = params
            Stream.Elements.SetName("/Filter", "/FlateDecode")
            Stream.CreateStream(PdfSharp.Pdf.Filters.Filtering.FlateDecode.Encode(data, PdfSharp.Pdf.PdfFlateEncodeMode.Default))
            document.Document.Internals.AddObject(Stream)
        End Sub
    End Class

    Public Class PdfEmbeddedFileSpecification
        Public ReadOnly Property Filename As String
        Public ReadOnly Property EmbeddedFile As PdfEmbeddedFile
        Public Property Description As String = ""

        Public Sub New(filename As String, embeddedFile As PdfEmbeddedFile)
            Me.Filename = filename
            Me.EmbeddedFile = embeddedFile
        End Sub
    End Class

    ''' <summary>The files embedded in a document, by name: the catalog's /EmbeddedFiles name tree.</summary>
    Public Class PdfEmbeddedFileSpecificationDictionary
        Private ReadOnly mDocument As PdfDocument
        Private ReadOnly mAdded As New List(Of PdfEmbeddedFileSpecification)

        Public Sub New(document As PdfDocument)
            mDocument = document
        End Sub

        Public Sub Add(specification As PdfEmbeddedFileSpecification)
            mAdded.Add(specification)
        End Sub

        ''' <summary>Puts the added files into the name tree, beside those it held, sorted by name.</summary>
        Friend Sub WriteTo(document As PdfSharp.Pdf.PdfDocument)
            Dim catalog As PdfSharp.Pdf.PdfDictionary = document.Internals.Catalog
            Dim names As PdfSharp.Pdf.PdfDictionary = catalog.Elements.GetDictionary("/Names")
            If names Is Nothing Then
                names = New PdfSharp.Pdf.PdfDictionary(document)
                catalog.Elements("/Names") = names
            End If
            Dim tree As PdfSharp.Pdf.PdfDictionary = names.Elements.GetDictionary("/EmbeddedFiles")
            If tree Is Nothing Then
                tree = New PdfSharp.Pdf.PdfDictionary(document)
                names.Elements("/EmbeddedFiles") = tree
            End If
            Dim entries As New SortedDictionary(Of String, PdfSharp.Pdf.PdfItem)(StringComparer.Ordinal)
            Dim old As PdfSharp.Pdf.PdfArray = tree.Elements.GetArray("/Names")
            If old IsNot Nothing Then
                For i As Integer = 0 To old.Elements.Count - 2 Step 2
                    entries(old.Elements.GetString(i)) = old.Elements(i + 1)
                Next
            End If
            For Each spec As PdfEmbeddedFileSpecification In mAdded
                Dim fileSpec As New PdfSharp.Pdf.PdfDictionary(document)
                fileSpec.Elements.SetName("/Type", "/Filespec")
                fileSpec.Elements.SetString("/F", spec.Filename)
                fileSpec.Elements.SetString("/UF", spec.Filename)
                fileSpec.Elements.SetString("/Desc", spec.Description)
                Dim ef As New PdfSharp.Pdf.PdfDictionary(document)
                ef.Elements.SetReference("/F", spec.EmbeddedFile.Stream)
                fileSpec.Elements("/EF") = ef
                document.Internals.AddObject(fileSpec)
                entries(spec.Filename) = fileSpec.Reference
            Next
            Dim list As New PdfSharp.Pdf.PdfArray(document)
            For Each entry As KeyValuePair(Of String, PdfSharp.Pdf.PdfItem) In entries
                list.Elements.Add(New PdfSharp.Pdf.PdfString(entry.Key))
                list.Elements.Add(entry.Value)
            Next
            tree.Elements("/Names") = list
            mAdded.Clear()
        End Sub
    End Class

End Namespace

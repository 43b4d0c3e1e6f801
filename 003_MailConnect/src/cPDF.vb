Imports Winnovative.WnvHtmlConvert

''' <summary>
''' Renders an HTML file as email.pdf in the same folder and can embed email.msg from that folder.
''' </summary>
Public Class cPDF

   Dim PDFa As Boolean = False

   ''' <summary>
   ''' Always returns "". Errors are shown in a message box and are not thrown.
   ''' </summary>
   Public Function ConvertPDF(ByVal sFile As String, ByVal bPDFa As Boolean, ByVal bAttachMSG As Boolean) As String

      Dim sPath As String = ""

      Dim oPdfConverter As New PdfConverter
      ' Must be set before GetPDFConverter, which reads it to choose PDF/A or full PDF.
      PDFa = bPDFa
      'Convert HTML file to PDF

      Try
         Try

            oPdfConverter = GetPDFConverter()

            If bAttachMSG = True Then
               ' Mid with InStrRev keeps the folder and its trailing backslash. For example,
               ' "C:\tmp\mail.htm" gives "C:\tmp\email_temp.pdf". The PDF is written to this
               ' temporary file first and then copied to email.pdf.
               sPath = Mid(sFile, 1, InStrRev(sFile, "\")) & "email_temp.pdf"
               oPdfConverter.SavePdfFromHtmlFileToFile(sFile, sPath)
               oPdfConverter = Nothing

               ' Register Imaging
               Vintasoft.Imaging.ImagingGlobalSettings.RegisterImaging("Registered User", "licensee@company.example",
                                                          "YOUR_VINTASOFT_IMAGING_REGISTRATION_CODE")

               ' Register PDF viewer plugin
               Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfReader("YOUR_VINTASOFT_PDF_READER_REGISTRATION_CODE")

               ' Register PDF writer plugin
               Vintasoft.Imaging.ImagingGlobalSettings.RegisterPdfWriter("YOUR_VINTASOFT_PDF_WRITER_REGISTRATION_CODE")

               Using oPdf As New Vintasoft.Pdf.PdfDocument(sPath)
                  'update pdf keywords
                  If oPdf.EmbeddedFiles Is Nothing Then
                     oPdf.EmbeddedFiles = New Vintasoft.Pdf.Tree.PdfEmbeddedFileSpecificationDictionary(oPdf)
                  End If

                  ' The message file must already be in the same folder as the HTML file.
                  Dim strMsgFile As String = Mid(sFile, 1, InStrRev(sFile, "\")) & "email.msg"
                  Dim pdfMsgFile As New Vintasoft.Pdf.Tree.PdfEmbeddedFile(oPdf, strMsgFile)
                  Dim pdfMsgSpec As New Vintasoft.Pdf.Tree.PdfEmbeddedFileSpecification(strMsgFile, pdfMsgFile)

                  ' isoLang 1 selects the English description. Any other value selects German.
                  If isoLang = Language.English Then
                     pdfMsgSpec.Description = "Original Email Message"
                  Else
                     pdfMsgSpec.Description = "Original Email Nachricht"
                  End If

                  oPdf.EmbeddedFiles.Add(pdfMsgSpec)
                  ' Changes are saved into sPath itself. Disposing the document releases the file
                  ' before it is copied and deleted.
                  oPdf.SaveChanges()
               End Using

               ' Overwrites an existing email.pdf.
               IO.File.Copy(sPath, Mid(sFile, 1, InStrRev(sFile, "\")) & "\email.pdf", True)
               Try
                  ' The final PDF already exists at this point, so a failed delete only leaves the
                  ' temporary file behind.
                  IO.File.Delete(sPath)
               Catch ex As Exception

               End Try
            Else
               sPath = Mid(sFile, 1, InStrRev(sFile, "\")) & "\email.pdf"
               oPdfConverter.SavePdfFromHtmlFileToFile(sFile, sPath)
            End If


         Catch ex As Exception
            TopMostMsgBox.Show(ex.Message)
         End Try
      Catch ex As Exception
         TopMostMsgBox.Show(ex.Message)
      Finally
         Try
            'release the PdfConverter
            oPdfConverter = Nothing
         Catch ex1 As Exception
         End Try
      End Try
      Return ""
   End Function

   ''' <summary>
   ''' Reads PDFa, so the caller sets it first. H1 and H2 headings become PDF bookmarks.
   ''' </summary>
   Private Function GetPDFConverter() As PdfConverter

      'instantiate a html to pdf converter object
      Dim htmlToPdfConverter As New PdfConverter(1024, 0)

      'set the license key - required to run a HTML to PDF conversion
      htmlToPdfConverter.LicenseKey = "YOUR_WINNOVATIVE_LICENSE_KEY"

      'enable a selectable text PDF document
      htmlToPdfConverter.PdfDocumentOptions.GenerateSelectablePdf = True

      'set the page size
      htmlToPdfConverter.PdfDocumentOptions.PdfPageSize = Winnovative.WnvHtmlConvert.PdfPageSize.A4

      'set the page orientation
      htmlToPdfConverter.PdfDocumentOptions.PdfPageOrientation = Winnovative.WnvHtmlConvert.PDFPageOrientation.Portrait

      'set the compression level
      htmlToPdfConverter.PdfDocumentOptions.PdfCompressionLevel = Winnovative.WnvHtmlConvert.PdfCompressionLevel.Normal

      'enable PDF document standard PDF standard compliance
      If PDFa Then
         htmlToPdfConverter.PdfStandardSubset = Winnovative.WnvHtmlConvert.PdfStandardSubset.PdfA
      Else
         htmlToPdfConverter.PdfStandardSubset = Winnovative.WnvHtmlConvert.PdfStandardSubset.Full
      End If


      'set if header is shown in the generated PDF document
      htmlToPdfConverter.PdfDocumentOptions.ShowHeader = False
      'set if footer is shown in the generated PDF document
      htmlToPdfConverter.PdfDocumentOptions.ShowFooter = False

      'set available space between rendered elements and PDF page border
      htmlToPdfConverter.PdfDocumentOptions.LeftMargin = 20
      htmlToPdfConverter.PdfDocumentOptions.RightMargin = 20
      htmlToPdfConverter.PdfDocumentOptions.TopMargin = 20
      htmlToPdfConverter.PdfDocumentOptions.BottomMargin = 20

      'set if embed fonts in PDF document
      htmlToPdfConverter.PdfDocumentOptions.EmbedFonts = True

      'set if JPEG compression is enabled
      htmlToPdfConverter.PdfDocumentOptions.JpegCompressionEnabled = False

      'set the layout and autosize of the generated PDF document
      htmlToPdfConverter.PdfDocumentOptions.FitWidth = True
      htmlToPdfConverter.PdfDocumentOptions.AutoSizePdfPage = True

      'set if live URLs in HTML are changed in PDF document into active links
      htmlToPdfConverter.PdfDocumentOptions.LiveUrlsEnabled = True

      'set if avoid additional text element line break
      htmlToPdfConverter.AvoidTextBreak = True

      'set if avoid additional images break
      htmlToPdfConverter.AvoidImageBreak = False

      'set if scripts are enabled on the PDF page
      htmlToPdfConverter.ScriptsEnabled = False

      'set if ActiveX controls are enabled on the PDF page
      htmlToPdfConverter.ActiveXEnabled = False

      ' Scripts are disabled above, so there is no script-driven content to wait for.
      htmlToPdfConverter.ConversionDelay = 0

      'define tocEntry tag names
      htmlToPdfConverter.PdfBookmarkOptions.TagNames = New String() {"H1", "H2"}

      Return htmlToPdfConverter
   End Function

End Class

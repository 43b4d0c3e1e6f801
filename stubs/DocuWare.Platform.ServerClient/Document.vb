' Part of the stand-in for DocuWare.Platform.ServerClient (see ServiceConnection.vb): documents,
' their index values, sections (one stored file each, shown as one page), downloads and stamps.

Public Class Document
    Friend ReadOnly Cabinet As FileCabinet

    Public Sub New()
        Fields = New List(Of DocumentIndexField)
        Sections = New List(Of Section)
    End Sub

    Friend Sub New(cabinet As FileCabinet, element As XElement)
        Me.Cabinet = cabinet
        Id = CInt(element.@Id)
        Fields = element.<Field>.Select(AddressOf DocumentIndexField.FromXml).ToList()
        Sections = element.<Section>.Select(Function(s, i) New Section(Me, i, s)).ToList()
    End Sub

    Public Property Id As Integer
    Public Property Fields As List(Of DocumentIndexField)
    Public Property Sections As List(Of Section)

    ''' <summary>Every field of the file cabinet by name (ignoring case), Item Nothing where the
    ''' document has no value, and the values a web basket keeps.</summary>
    Public Function GetDocumentIndexFieldsFromFieldsRelation() As Dictionary(Of String, DocumentIndexField)
        Dim result = Cabinet.Fields.ToDictionary(Function(f) f.DBFieldName, Function(f) New DocumentIndexField With {.FieldName = f.DBFieldName, .Type = f.DWFieldType}, StringComparer.OrdinalIgnoreCase)
        For Each f In Fields
            result(f.FieldName) = f
        Next
        Return result
    End Function

    Public Function GetSectionsFromSectionsRelation() As Sections
        Return New Sections With {.Section = Sections}
    End Function

    ''' <summary>
    ''' This returns the same object, whereas the library fetches the document again from the
    ''' server. Here the fields and sections are already loaded from the local index.
    ''' </summary>
    Public Function GetDocumentFromSelfRelation() As Document
        Return Me
    End Function

    ''' <summary>The stored file with its original name; a document of several files comes as one
    ''' zip of them, named after the document id.</summary>
    Public Function PostToFileDownloadRelationForStreamAsync(download As FileDownload) As Task(Of DownloadResponse)
        ' The download argument is ignored, so TargetFileType has no effect, and the returned task
        ' is already complete. The library instead downloads from the server in the form the
        ' argument asks for.
        Dim name = Sections(0).OriginalFileName
        Dim data = File.ReadAllBytes(Sections(0).File)
        If Sections.Count > 1 Then
            name = Id & ".zip"
            Using zipped As New MemoryStream()
                Using zip As New ZipArchive(zipped, ZipArchiveMode.Create)
                    For Each s In Sections
                        Using entry = zip.CreateEntry(s.OriginalFileName).Open()
                            s.GetStreamFromFileDownloadRelation().CopyTo(entry)
                        End Using
                    Next
                End Using
                data = zipped.ToArray()
            End Using
        End If
        Dim content As New ByteArrayContent(data)
        content.Headers.ContentDisposition = New ContentDispositionHeaderValue("attachment") With {.FileName = name}
        Return Task.FromResult(New DownloadResponse With {.ContentHeaders = content.Headers, .Content = New MemoryStream(data)})
    End Function

    ''' <summary>The values of a field as text: each keyword, a date as yyyy-MM-dd, a date and time
    ''' as yyyy-MM-dd HH:mm:ss (UTC).</summary>
    Friend Function Texts(fieldName As String) As IEnumerable(Of String)
        Return Fields.Where(Function(f) Same(f.FieldName, fieldName)).SelectMany(Function(f) f.Texts())
    End Function
End Class

Public Class DocumentIndexField
    Friend FieldName As String
    Friend Type As DWFieldType
    Public Property Item As Object

    Public Shared Function Create(fieldName As String, value As String) As DocumentIndexField
        Return New DocumentIndexField With {.FieldName = fieldName, .Type = DWFieldType.Text, .Item = value}
    End Function

    Public Shared Function Create(fieldName As String, value As Integer) As DocumentIndexField
        Return New DocumentIndexField With {.FieldName = fieldName, .Type = DWFieldType.Integer, .Item = value}
    End Function

    Public Shared Function Create(fieldName As String, value As DateTime) As DocumentIndexField
        Return New DocumentIndexField With {.FieldName = fieldName, .Type = DWFieldType.DateTime, .Item = value}
    End Function

    Public Shared Function Create(fieldName As String, value As DocumentIndexFieldKeywords) As DocumentIndexField
        Return New DocumentIndexField With {.FieldName = fieldName, .Type = DWFieldType.Keywords, .Item = value}
    End Function

    Public Shared Function CreateDate(fieldName As String, value As DateTime) As DocumentIndexField
        Return New DocumentIndexField With {.FieldName = fieldName, .Type = DWFieldType.Date, .Item = value.Date}
    End Function

    Friend Function Texts() As IEnumerable(Of String)
        If TypeOf Item Is DocumentIndexFieldKeywords Then Return DirectCast(Item, DocumentIndexFieldKeywords).Keyword
        If TypeOf Item Is DateTime Then Return {CDate(Item).ToString(If(Type = DWFieldType.Date, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture)}
        Return If(Item Is Nothing, New String() {}, {CStr(Item)})
    End Function

    Friend Function ToXml(upperCase As Boolean) As XElement
        Dim e = <Field Name=<%= FieldName %> Type=<%= Type %>/>
        Dim upper = Function(s As String) If(upperCase, s.ToUpper(), s)
        If TypeOf Item Is DocumentIndexFieldKeywords Then
            e.Add(DirectCast(Item, DocumentIndexFieldKeywords).Keyword.Select(Function(k) <Keyword><%= upper(k) %></Keyword>))
        ElseIf TypeOf Item Is DateTime Then
            e.Value = CDate(Item).ToString("o", CultureInfo.InvariantCulture)
        Else
            e.Value = upper(CStr(Item))
        End If
        Return e
    End Function

    Friend Shared Function FromXml(e As XElement) As DocumentIndexField
        Dim field As New DocumentIndexField With {.FieldName = e.@Name, .Type = FieldType(e.@Type)}
        Select Case field.Type
            Case DWFieldType.Keywords : field.Item = New DocumentIndexFieldKeywords With {.Keyword = e.<Keyword>.Select(Function(k) k.Value).ToList()}
            Case DWFieldType.Date, DWFieldType.DateTime : field.Item = DateTime.Parse(e.Value, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
            Case DWFieldType.Integer : field.Item = CInt(e.Value)
            Case Else : field.Item = e.Value
        End Select
        Return field
    End Function
End Class

Public Class DocumentIndexFieldKeywords
    Public Property Keyword As List(Of String)
End Class

Public Class Sections
    Public Property Section As List(Of Section)
End Class

Public Class Section
    Friend ReadOnly Document As Document
    Friend ReadOnly Index As Integer
    Friend ReadOnly File As String

    Friend Sub New(document As Document, index As Integer, element As XElement)
        Me.Document = document
        Me.Index = index
        File = Path.Combine(document.Cabinet.Folder, element.@File)
        OriginalFileName = element.@OriginalFileName
        Pages = New Pages With {.Page = New List(Of Page) From {New Page(Me)}}
    End Sub

    Public ReadOnly Property OriginalFileName As String
    Public ReadOnly Property Pages As Pages

    Public Function GetSectionFromSelfRelation() As Section
        Return Me
    End Function

    Public Function GetStreamFromFileDownloadRelation() As Stream
        Return New MemoryStream(IO.File.ReadAllBytes(File))
    End Function
End Class

Public Class Pages
    Public Property Page As List(Of Page)

    ''' <summary>
    ''' This returns the same page list, whereas the library fetches the next block of pages from
    ''' the server. Each section here has exactly one page.
    ''' </summary>
    Public Function GetPagesFromNextBlockRelation() As Pages
        Return Me
    End Function
End Class

Public Class Page
    Private ReadOnly section As Section

    Friend Sub New(section As Section)
        Me.section = section
    End Sub

    Public Function GetPageFromSelfRelation() As Page
        Return Me
    End Function

    ''' <summary>Records the stamp, its place and its form field values on this page in the index.</summary>
    Public Sub PostToStampRelationForAnnotation(placement As StampPlacement)
        ' The stamp is written into the local index.xml under this page's section, always as page
        ' 0, rather than posted to a server. An unknown stamp id or form field name throws a plain
        ' Exception.
        Dim cabinet = section.Document.Cabinet
        Dim stamp = cabinet.GetStampsFromStampsRelation().Stamp.FirstOrDefault(Function(s) Same(s.Id, placement.StampId))
        If stamp Is Nothing Then Throw New Exception($"The file cabinet '{cabinet.Name}' has no stamp '{placement.StampId}'.")
        Dim values = If(placement.Field, New List(Of FormFieldValue))
        For Each v In values
            If Not stamp.FormField.Any(Function(f) f.Name = v.Name) Then Throw New Exception($"The stamp '{stamp.Name}' has no form field '{v.Name}'.")
        Next
        Dim index = cabinet.LoadIndex()
        Dim doc = index.Root.<Document>.First(Function(d) CInt(d.@Id) = section.Document.Id)
        doc.<Section>(section.Index).Add(
            <Annotation Page="0" StampId=<%= stamp.Id %> Stamp=<%= stamp.Name %> Layer=<%= placement.Layer %>
                X=<%= placement.Location.X %> Y=<%= placement.Location.Y %>>
                <%= values.Select(Function(v) <Field Name=<%= v.Name %> Value=<%= v.Value %>/>) %>
            </Annotation>)
        cabinet.SaveIndex(index)
    End Sub
End Class

Public Class StampPlacement
    Public Property StampId As String
    Public Property Layer As Integer
    Public Property Location As New StampLocation
    Public Property Field As List(Of FormFieldValue)
End Class

Public Class StampLocation
    Public Property X As Double
    Public Property Y As Double
End Class

Public Class FormFieldValue
    Public Property Name As String
    Public Property Value As String
End Class

Public Class FileDownload
    Public Property TargetFileType As FileDownloadType
End Class

Public Enum FileDownloadType
    Auto
End Enum

Public Class DownloadResponse
    Public Property ContentHeaders As HttpContentHeaders
    Public Property Content As Stream
End Class

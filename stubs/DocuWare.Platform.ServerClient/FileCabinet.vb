' Part of the stand-in for DocuWare.Platform.ServerClient (see ServiceConnection.vb): file cabinets
' and web baskets with their fields, dialogs and stamps as the archive definition gives them, and
' the documents stored in them.

Public Enum DWFieldType
    Text = 0
    [Integer] = 1
    Memo = 2
    [Date] = 3
    Keywords = 4
    DateTime = 6
End Enum

Public Enum Right
    Search
    Store
End Enum

Public Enum DialogTypes
    StoreDialog
    SearchDialog
    InfoDialog
End Enum

Public Class FileCabinet
    Friend ReadOnly Connection As ServiceConnection
    Friend ReadOnly Element As XElement
    Friend ReadOnly Folder As String

    Friend Sub New(connection As ServiceConnection, element As XElement)
        Me.Connection = connection
        Me.Element = element
        Id = element.@Id
        Name = element.@Name
        IsBasket = Flag(element, "IsBasket")
        [Default] = Flag(element, "Default")
        AddIndexEntriesInUpperCase = Flag(element, "AddIndexEntriesInUpperCase")
        Fields = element.<Field>.Select(Function(f) New FileCabinetField With {.DBFieldName = f.@DBFieldName, .DisplayName = f.@DisplayName,
            .DWFieldType = FieldType(f.@DWFieldType), .Length = CInt(If(f.@Length, "0")), .Scope = CInt(If(f.@Scope, "0"))}).ToList()
        Rights = If(element.@Rights, "").Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(r) CType([Enum].Parse(GetType(Right), r, True), Right)).ToList()
        Folder = Path.Combine(DataFolder(), connection.ServerElement.@Name, Id)
    End Sub

    Public ReadOnly Property Id As String
    Public ReadOnly Property Name As String
    Public ReadOnly Property IsBasket As Boolean
    Public ReadOnly Property [Default] As Boolean
    Public ReadOnly Property AddIndexEntriesInUpperCase As Boolean
    Public ReadOnly Property Fields As List(Of FileCabinetField)
    Public ReadOnly Property Rights As List(Of Right)

    Public Function GetDialogInfosFromStoresRelation() As DialogInfos
        Return Dialogs(DialogTypes.StoreDialog)
    End Function

    Public Function GetDialogInfosFromSearchesRelation() As DialogInfos
        Return Dialogs(DialogTypes.SearchDialog)
    End Function

    Public Function GetDialogInfosFromDialogsRelation() As DialogInfos
        Return Dialogs(Nothing)
    End Function

    Private Function Dialogs(type As DialogTypes?) As DialogInfos
        Connection.CheckOpen()
        Dim all = Element.<Dialog>.Select(Function(d) New DialogInfo(Me, d))
        Return New DialogInfos With {.Dialog = all.Where(Function(d) Not type.HasValue OrElse d.Type = type.Value).ToList()}
    End Function

    Public Function GetStampsFromStampsRelation() As Stamps
        Connection.CheckOpen()
        Return New Stamps With {.Stamp = Element.<Stamp>.Select(Function(s) New Stamp With {.Id = s.@Id, .Name = s.@Name, .DisplayName = s.@DisplayName,
            .FormField = s.<FormField>.Select(Function(f) New StampFormField With {.Name = f.@Name, .Label = f.@Label}).ToList()}).ToList()}
    End Function

    ''' <summary>
    ''' UploadDocument and EasyUploadDocument both pass the same arguments to Store, so here they
    ''' behave alike. The files are copied into the cabinet's local folder instead of being uploaded
    ''' to a server.
    ''' </summary>
    Public Function UploadDocument(document As Document, files As FileInfo()) As Document
        Return Store(document, files)
    End Function

    Public Function EasyUploadDocument(files As FileInfo(), document As Document) As Document
        Return Store(document, files)
    End Function

    ''' <summary>Copies the files in as the sections of a new document with the next free id and
    ''' keeps its index values and the system fields DWDOCID, DWSTOREUSER and DWSTOREDATETIME (UTC).
    ''' A file cabinet takes only its own fields; a web basket takes any.</summary>
    Friend Function Store(document As Document, files As FileInfo()) As Document
        Connection.CheckOpen()
        If files Is Nothing OrElse files.Length = 0 Then Throw New Exception("A document needs at least one file.")
        Dim values = If(document.Fields, New List(Of DocumentIndexField))
        For Each field In values
            If Not IsBasket AndAlso Not Fields.Any(Function(f) Same(f.DBFieldName, field.FieldName)) Then Throw New Exception($"The file cabinet '{Name}' has no field '{field.FieldName}'.")
        Next
        Dim index = LoadIndex()
        ' The new id is one more than the highest id in the local index, or 1 when the index is
        ' empty. In the library the server assigns the id instead.
        Dim id = index.Root.<Document>.Select(Function(d) CInt(d.@Id)).DefaultIfEmpty().Max() + 1
        Dim doc = <Document Id=<%= id %>/>
        values = values.Concat({DocumentIndexField.Create("DWDOCID", id), DocumentIndexField.Create("DWSTOREUSER", CStr(Connection.UserElement.@Name)),
                                DocumentIndexField.Create("DWSTOREDATETIME", Date.UtcNow)}).ToList()
        For Each field In values
            doc.Add(field.ToXml(AddIndexEntriesInUpperCase))
        Next
        Directory.CreateDirectory(Path.Combine(Folder, CStr(id)))
        For i = 0 To files.Length - 1
            Dim stored = Path.Combine(CStr(id), i & "_" & files(i).Name)
            files(i).CopyTo(Path.Combine(Folder, stored), True)
            doc.Add(<Section File=<%= stored %> OriginalFileName=<%= files(i).Name %>/>)
        Next
        index.Root.Add(doc)
        SaveIndex(index)
        Return New Document(Me, doc)
    End Function

    Friend Function LoadIndex() As XDocument
        Dim file = Path.Combine(Folder, "index.xml")
        Return If(IO.File.Exists(file), XDocument.Load(file), New XDocument(<Documents/>))
    End Function

    Friend Sub SaveIndex(index As XDocument)
        Directory.CreateDirectory(Folder)
        index.Save(Path.Combine(Folder, "index.xml"))
    End Sub

    Friend Function LoadDocuments() As List(Of Document)
        Connection.CheckOpen()
        Return LoadIndex().Root.<Document>.Select(Function(d) New Document(Me, d)).ToList()
    End Function

    ''' <summary>The documents, by id, whose fields match every condition.</summary>
    Friend Function Find(expression As DialogExpression) As IEnumerable(Of Document)
        Dim conditions = If(expression?.Condition, New List(Of DialogExpressionCondition))
        Return LoadDocuments().Where(Function(d) conditions.All(Function(c) c.Matches(d)))
    End Function
End Class

Public Class FileCabinetField
    Public Property DBFieldName As String
    Public Property DisplayName As String
    Public Property DWFieldType As DWFieldType
    Public Property Length As Integer
    ''' <summary>0 for a user field, 1 for a system field.</summary>
    Public Property Scope As Integer
End Class

Public Class DialogInfos
    Public Property Dialog As List(Of DialogInfo)
End Class

Public Class DialogInfo
    Friend ReadOnly Cabinet As FileCabinet
    Friend ReadOnly Element As XElement

    Friend Sub New(cabinet As FileCabinet, element As XElement)
        Me.Cabinet = cabinet
        Me.Element = element
        Id = element.@Id
        DisplayName = element.@DisplayName
        IsDefault = Flag(element, "IsDefault")
        Type = CType([Enum].Parse(GetType(DialogTypes), element.@Type, True), DialogTypes)
    End Sub

    Public ReadOnly Property Id As String
    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property IsDefault As Boolean
    Public ReadOnly Property Type As DialogTypes

    Public Function GetDialogFromSelfRelation() As Dialog
        Return New Dialog(Cabinet, Element)
    End Function

    Public Function UploadDocument(document As Document, files As FileInfo()) As Document
        Return Cabinet.Store(document, files)
    End Function

    Public Function EasyUploadDocument(files As FileInfo(), document As Document) As Document
        Return Cabinet.Store(document, files)
    End Function
End Class

Public Class Dialog
    Inherits DialogInfo

    ''' <summary>A dialog field takes Length and DWFieldType from its file cabinet field unless
    ''' the definition gives them.</summary>
    Friend Sub New(cabinet As FileCabinet, element As XElement)
        MyBase.New(cabinet, element)
        Fields = element.<Field>.Select(
            Function(f)
                Dim def = cabinet.Element.<Field>.FirstOrDefault(Function(c) Same(c.@DBFieldName, f.@DBFieldName))
                Dim value = Function(name As String) If(f.Attribute(name), def?.Attribute(name))?.Value
                Return New DialogField With {.DBFieldName = f.@DBFieldName, .Mask = If(f.@Mask, ""), .MaskErrorText = If(f.@MaskErrorText, ""),
                    .Length = CInt(If(value("Length"), "0")), .DWFieldType = FieldType(If(value("DWFieldType"), "Text"))}
            End Function).ToList()
        Query = New DialogQuery(Me)
    End Sub

    Public ReadOnly Property Fields As List(Of DialogField)
    Public ReadOnly Property Query As DialogQuery

    ''' <summary>The distinct values of a field, sorted, over the documents that match the
    ''' expression, starting with ValuePrefix (ignoring case), at most Limit of them.</summary>
    Public Function PostToSelectListRelationForSelectListResult(expression As SelectListExpression) As SelectListResult
        Dim prefix = If(expression.ValuePrefix, "")
        Dim values As IEnumerable(Of String) = Cabinet.Find(expression.DialogExpression).SelectMany(Function(d) d.Texts(expression.FieldName)).
            Where(Function(v) v <> "" AndAlso v.StartsWith(prefix, StringComparison.OrdinalIgnoreCase)).
            Distinct(StringComparer.OrdinalIgnoreCase).OrderBy(Function(v) v, StringComparer.OrdinalIgnoreCase)
        If expression.Limit > 0 Then values = values.Take(expression.Limit)
        Return New SelectListResult With {.Value = values.ToList()}
    End Function
End Class

Public Class DialogField
    Public Property DBFieldName As String
    Public Property Mask As String
    Public Property MaskErrorText As String
    Public Property Length As Integer
    Public Property DWFieldType As DWFieldType
End Class

Public Class DialogQuery
    Private ReadOnly dialog As Dialog

    Friend Sub New(dialog As Dialog)
        Me.dialog = dialog
    End Sub

    ''' <summary>At most Count (when above 0) of the matching documents, by id.</summary>
    Public Function PostToDialogExpressionRelationForDocumentsQueryResult(expression As DialogExpression) As DocumentsQueryResult
        ' Operation and SortOrder are ignored here. Every condition must match, and results come
        ' in the order of the local index, whereas the library also supports Or and sorts as
        ' SortOrder asks.
        Dim found = dialog.Cabinet.Find(expression)
        If expression.Count > 0 Then found = found.Take(expression.Count)
        Return New DocumentsQueryResult With {.Items = found.ToList()}
    End Function
End Class

Public Class DialogExpression
    Public Property Operation As DialogExpressionOperation
    Public Property Condition As List(Of DialogExpressionCondition)
    Public Property Count As Integer
    Public Property SortOrder As List(Of SortedField)
End Class

Public Enum DialogExpressionOperation
    [And]
End Enum

Public Class SortedField
End Class

Public Class DialogExpressionCondition
    Private field As String
    Private text As String

    Public Shared Function Create(dbName As String, value As String) As DialogExpressionCondition
        Return New DialogExpressionCondition With {.field = dbName, .text = value}
    End Function

    ''' <summary>The value, without enclosing quotes, is matched whole and ignoring case against
    ''' the field's value (or any of its keywords); * stands for any text, ? for one character.
    ''' A document without the field matches a value that matches "".</summary>
    Friend Function Matches(document As Document) As Boolean
        Dim pattern = "^" & Regex.Escape(If(text, "").Trim(""""c)).Replace("\*", ".*").Replace("\?", ".") & "$"
        Return document.Texts(field).DefaultIfEmpty("").Any(Function(t) Regex.IsMatch(t, pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline))
    End Function
End Class

Public Class DocumentsQueryResult
    Public Property Items As List(Of Document)
End Class

Public Class SelectListExpression
    Public Property FieldName As String
    Public Property ValuePrefix As String
    Public Property Limit As Integer
    Public Property DialogExpression As DialogExpression
End Class

Public Class SelectListResult
    Public Property Value As List(Of String)
End Class

Public Class Stamps
    Public Property Stamp As List(Of Stamp)
End Class

Public Class Stamp
    Public Property Id As String
    Public Property Name As String
    Public Property DisplayName As String
    Public Property FormField As List(Of StampFormField)
End Class

Public Class StampFormField
    Public Property Name As String
    Public Property Label As String
End Class

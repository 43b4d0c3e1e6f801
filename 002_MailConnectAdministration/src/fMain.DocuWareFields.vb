' Holds one record of settings per field and a typed list that keeps those records in insertion
' order; both are nested in the form and visible only within this assembly.
Partial Class fMain
    Inherits System.Windows.Forms.Form

    Friend Class DocuWareField
        Friend _FieldName As String
        Friend _FieldLabel As String
        Friend _FieldValue As String
        Friend _ValueMailProp As Integer
        Friend _ValueMailPropSent As Integer
        Friend _ValueFixed As String
        Friend _ValueFixedSent As String
        Friend _SQLQuery As String
        Friend _SQLConnection As String
        Friend _SQLType As String
        Friend _SQLonEnter As Boolean
        Friend _IsOnlySelectList As Boolean = False
        Friend _IsReadOnly As Boolean = False
        Friend _IsStorageMask As Boolean = False
        Friend _IsNotSelektiv As Boolean = False
        Friend _ISKeyword As Boolean = False
        Friend _IsMustBeFilled As Boolean = False
        Friend _IsDate As Boolean = False
        Friend _RegEx As String = ""
        Friend _RegExError As String = ""
        ''' <summary>
        ''' Starts at -1 until a length is assigned.
        ''' </summary>
        Friend _fieldLength As Integer = -1
        ''' <summary>
        ''' CType does no range check, so this starts as enum value -1 until a real field type is
        ''' set.
        ''' </summary>
        Friend _dwFieldType As DocuWare.Platform.ServerClient.DWFieldType = CType(-1, DocuWare.Platform.ServerClient.DWFieldType)
    End Class

    Friend Class DocuWareFields
        Inherits System.Collections.CollectionBase

        Public Sub New()
        End Sub

        Friend Sub Add(_dwfield As DocuWareField)
            ' CollectionBase's default validation rejects Nothing here, while duplicates are
            ' simply appended.
            List.Add(_dwfield)
        End Sub

        Default Friend Overridable ReadOnly Property Item(index As Integer) As DocuWareField
            Get
                ' An index outside 0 to Count-1 throws ArgumentOutOfRangeException.
                Return CType(List(index), DocuWareField)
            End Get
        End Property
    End Class
End Class

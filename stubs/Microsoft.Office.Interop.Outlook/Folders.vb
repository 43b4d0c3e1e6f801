' Stand-in for the folders of Outlook's object model (Microsoft.Office.Interop.Outlook): stores and
' folders kept in memory, each with its subfolders and its items. See Application.vb.

Namespace Microsoft.Office.Interop.Outlook

    Public Class MAPIFolder
        Friend ReadOnly App As _Application
        Private ReadOnly mParent As MAPIFolder

        Public ReadOnly Property Name As String
        Public ReadOnly Property Folders As Folders
        Public ReadOnly Property Items As Items

        Friend Sub New(app As _Application, parent As MAPIFolder, name As String)
            Me.App = app
            mParent = parent
            Me.Name = name
            Folders = New Folders(app, Me)
            Items = New Items(Me, New List(Of Object))
        End Sub

        ''' <summary>"\\store\Inbox\Sub": two backslashes, then the names from the store down.</summary>
        Public ReadOnly Property FolderPath As String
            Get
                If mParent Is Nothing Then Return "\\" & Name
                Return mParent.FolderPath & "\" & Name
            End Get
        End Property

        Public ReadOnly Property FullFolderPath As String
            Get
                Return FolderPath
            End Get
        End Property

        ''' <summary>This folder and all folders below it.</summary>
        Friend Iterator Function AllFolders() As IEnumerable(Of MAPIFolder)
            Yield Me
            For Each child As MAPIFolder In Folders
                For Each f As MAPIFolder In child.AllFolders()
                    Yield f
                Next
            Next
        End Function

        Friend Function AllItems(withSubFolders As Boolean) As List(Of Object)
            Dim folders As IEnumerable(Of MAPIFolder) = If(withSubFolders, AllFolders(), New MAPIFolder() {Me})
            Return folders.SelectMany(Function(f) f.Items.Cast(Of Object)()).ToList()
        End Function
    End Class

    ''' <summary>The subfolders of a folder, or the stores of the session.</summary>
    Public Class Folders
        Implements IEnumerable

        Private ReadOnly mApp As _Application
        Private ReadOnly mOwner As MAPIFolder
        Private ReadOnly mList As New List(Of MAPIFolder)

        Friend Sub New(app As _Application, owner As MAPIFolder)
            mApp = app
            mOwner = owner
        End Sub

        ''' <summary>By name, without regard to case, or by position from 1; a missing one is an error.</summary>
        Default Public ReadOnly Property Item(Index As Object) As MAPIFolder
            Get
                If TypeOf Index Is String Then
                    Dim found As MAPIFolder = mList.Find(Function(f) String.Equals(f.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New ArgumentException("The folder does not exist: " & CStr(Index))
                    Return found
                End If
                Return mList(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Name As String, Optional Type As Object = Nothing) As MAPIFolder
            If mList.Exists(Function(f) String.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("A folder of this name exists: " & Name)
            Dim folder As New MAPIFolder(mApp, mOwner, Name)
            mList.Add(folder)
            Return folder
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' The items of a folder, counted from 1, or a view of them made by Restrict. Enumerating
    ''' walks a copy, so items may be deleted on the way.
    ''' </summary>
    Public Class Items
        Implements IEnumerable

        Private ReadOnly mFolder As MAPIFolder
        Private ReadOnly mList As List(Of Object)

        ''' <summary>Raised when an item is put into the folder.</summary>
        Public Event ItemAdd(Item As Object)

        Friend Sub New(folder As MAPIFolder, list As List(Of Object))
            mFolder = folder
            mList = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return mList(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' The host's way in: puts a mail or contact it built into this folder (out of the folder
        ''' it was in) and raises ItemAdd.
        ''' </summary>
        Public Function Add(Item As Object) As Object
            If mFolder Is Nothing Then Throw New InvalidOperationException("A restricted view takes no items.")
            Dim mail As MailItem = TryCast(Item, MailItem)
            Dim contact As ContactItem = TryCast(Item, ContactItem)
            If mail IsNot Nothing Then
                If mail.Parent IsNot Nothing Then mail.Parent.Items.Remove(mail)
                mail.SetParent(mFolder)
            ElseIf contact IsNot Nothing Then
                If contact.Parent IsNot Nothing Then contact.Parent.Items.Remove(contact)
                contact.SetParent(mFolder)
            End If
            mList.Add(Item)
            RaiseEvent ItemAdd(Item)
            Return Item
        End Function

        Friend Sub Remove(item As Object)
            mList.Remove(item)
        End Sub

        ''' <summary>
        ''' The items for which the filter holds. It takes conditions [Property] = 'value' (or &lt;&gt;),
        ''' compared without regard to case and joined by And and Or, And binding tighter.
        ''' </summary>
        Public Function Restrict(Filter As String) As Items
            If Filter.StartsWith("@SQL=") Then Return RestrictDasl(Filter)
            Dim terms As MatchCollection = Regex.Matches(Filter, "\[(?<p>[^\]]+)\]\s*(?<op><>|=)\s*'(?<v>(?:[^']|'')*)'\s*(?<j>\b(?:And|Or)\b)?", RegexOptions.IgnoreCase)
            Dim found As New List(Of Object)
            For Each candidate As Object In mList
                Dim anyGroup As Boolean = False
                Dim group As Boolean = True
                For Each t As Match In terms
                    Dim value As Object = PropertyOf(candidate, t.Groups("p").Value)
                    Dim equal As Boolean = value IsNot Nothing AndAlso String.Equals(CStr(value), t.Groups("v").Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase)
                    group = group And (equal Xor t.Groups("op").Value = "<>")
                    If Not t.Groups("j").Value.Equals("And", StringComparison.OrdinalIgnoreCase) Then
                        anyGroup = anyGroup Or group
                        group = True
                    End If
                Next
                If anyGroup Then found.Add(candidate)
            Next
            Return New Items(Nothing, found)
        End Function

        ''' <summary>
        ''' A DASL filter: conditions "schema name" LIKE 'value' joined by OR, % standing for any
        ''' text. Of the schema names it knows the contacts' Email1Address to Email3Address.
        ''' </summary>
        Private Function RestrictDasl(filter As String) As Items
            Dim names As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"8083001f", "Email1Address"}, {"8093001f", "Email2Address"}, {"80a3001f", "Email3Address"}}
            Dim found As New List(Of Object)
            For Each candidate As Object In mList
                For Each t As Match In Regex.Matches(filter, """[^""]*/(?<p>[0-9a-f]{8})""\s+LIKE\s+'(?<v>(?:[^']|'')*)'", RegexOptions.IgnoreCase)
                    Dim value As Object = PropertyOf(candidate, names(t.Groups("p").Value))
                    Dim pattern As String = "^" & Regex.Escape(t.Groups("v").Value.Replace("''", "'")).Replace("%", ".*") & "$"
                    If value IsNot Nothing AndAlso Regex.IsMatch(CStr(value), pattern, RegexOptions.IgnoreCase) Then found.Add(candidate) : Exit For
                Next
            Next
            Return New Items(Nothing, found)
        End Function

        Public Function GetFirst() As Object
            Return mList.FirstOrDefault()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.ToList().GetEnumerator()
        End Function

        ''' <summary>The value of the item's property of that name; Nothing if it has none.</summary>
        Friend Shared Function PropertyOf(item As Object, name As String) As Object
            Try
                Return CallByName(item, name, CallType.Get)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class

End Namespace

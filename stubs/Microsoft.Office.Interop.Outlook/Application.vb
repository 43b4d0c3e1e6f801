' Stand-in for Outlook, the host program of the add-in, as its object model
' Microsoft.Office.Interop.Outlook shows it. It is no mail client: a host builds an Application,
' whose one store, named by the user's address, holds the folders Inbox, Sent Items and Contacts;
' Folders.Add makes subfolders, and Items.Add puts mails (MailItem.FromEml reads an .eml file) and
' contacts into a folder. Only the members that the add-in calls are here.

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderSentMail = 5
        olFolderInbox = 6
        olFolderContacts = 10
    End Enum

    Public Enum OlCategoryColor
        olCategoryColorNone = 0
        olCategoryColorGreen = 5
    End Enum

    ''' <summary>
    ''' The program: its version, its explorer and open mail window, its session and its search.
    ''' </summary>
    Public MustInherit Class _Application
        Private ReadOnly mSession As [NameSpace]
        Private ReadOnly mExplorer As Explorer
        Private mInspector As Inspector

        ''' <summary>Raised when AdvancedSearch has gathered its results.</summary>
        Public Event AdvancedSearchComplete(SearchObject As Search)

        Public Property Version As String = "16.0.0.0"

        Protected Sub New(userName As String, userAddress As String)
            mSession = New [NameSpace](Me, userName, userAddress)
            mExplorer = New Explorer()
        End Sub

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return mSession
            End Get
        End Property

        Public Function GetNamespace(Type As String) As [NameSpace]
            If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Only the MAPI namespace exists.")
            Return mSession
        End Function

        Public Function ActiveExplorer() As Explorer
            Return mExplorer
        End Function

        ''' <summary>The window of the mail last displayed and not closed, else the explorer.</summary>
        Public Function ActiveWindow() As Object
            If mInspector IsNot Nothing Then Return mInspector
            Return mExplorer
        End Function

        ''' <summary>
        ''' Scope names folders by their quoted FolderPath, separated by commas. Filter is one DASL
        ''' condition such as urn:schemas:httpmail:subject LIKE '%text%' (or = 'text'), compared
        ''' without regard to case. AdvancedSearchComplete is raised before the search is returned.
        ''' </summary>
        Public Function AdvancedSearch(Scope As String, Optional Filter As Object = Nothing, Optional SearchSubFolders As Object = Nothing, Optional Tag As Object = Nothing) As Search
            Dim cond As Match = Regex.Match(CStr(Filter), "^\s*""?(?:[^\s:""]+:)*(?<p>[^\s:""]+)""?\s+(?<op>LIKE|=)\s+'(?<v>(?:[^']|'')*)'\s*$", RegexOptions.IgnoreCase)
            If Not cond.Success Then Throw New ArgumentException("The filter is not understood: " & CStr(Filter))
            Dim pattern As String = Regex.Escape(cond.Groups("v").Value.Replace("''", "'"))
            If cond.Groups("op").Value.ToUpper = "LIKE" Then pattern = pattern.Replace("%", ".*").Replace("_", ".")
            Dim wanted As New Regex("^" & pattern & "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

            Dim found As New List(Of Object)
            For Each part As String In Scope.Split(","c)
                Dim path As String = part.Trim().Trim("'"c).Replace("''", "'")
                Dim folder As MAPIFolder = mSession.FindFolder(path)
                If folder Is Nothing Then Throw New ArgumentException("The scope names no folder: " & path)
                For Each item As Object In folder.AllItems(CBool(SearchSubFolders))
                    Dim value As Object = Items.PropertyOf(item, cond.Groups("p").Value)
                    If value IsNot Nothing AndAlso wanted.IsMatch(CStr(value)) Then found.Add(item)
                Next
            Next
            Dim result As New Search(CStr(Tag), New Results(found))
            RaiseEvent AdvancedSearchComplete(result)
            Return result
        End Function

        Friend Sub ShowInspector(item As Object)
            mInspector = New Inspector(item)
        End Sub

        ''' <summary>Closes the mail's window and takes the mail out of the selection.</summary>
        Friend Sub Forget(item As Object, removed As Boolean)
            If mInspector IsNot Nothing AndAlso mInspector.CurrentItem Is item Then mInspector = Nothing
            If removed Then mExplorer.RemoveFromSelection(item)
        End Sub
    End Class

    ''' <summary>Outlook started for one user, whose store is named by the user's address.</summary>
    Public Class Application
        Inherits _Application

        Public Sub New(userName As String, userAddress As String)
            MyBase.New(userName, userAddress)
        End Sub
    End Class

    ''' <summary>The MAPI session: the stores, the default folders, the user and the categories.</summary>
    Public MustInherit Class _NameSpace
        Private ReadOnly mDefaults As New Dictionary(Of OlDefaultFolders, MAPIFolder)

        Public ReadOnly Property Folders As Folders
        Public ReadOnly Property CurrentUser As Recipient
        Public ReadOnly Property Categories As New Categories()

        Friend Sub New(app As _Application, userName As String, userAddress As String)
            Folders = New Folders(app, Nothing)
            Dim store As MAPIFolder = Folders.Add(userAddress)
            mDefaults(OlDefaultFolders.olFolderInbox) = store.Folders.Add("Inbox")
            mDefaults(OlDefaultFolders.olFolderSentMail) = store.Folders.Add("Sent Items")
            mDefaults(OlDefaultFolders.olFolderContacts) = store.Folders.Add("Contacts")
            CurrentUser = New Recipient(Me, userName, userAddress)
            CurrentUser.Resolve()
        End Sub

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Return mDefaults(FolderType)
        End Function

        Public Function CreateRecipient(RecipientName As String) As Recipient
            Return New Recipient(Me, RecipientName, "")
        End Function

        ''' <summary>The folder whose FolderPath is path, in any store; Nothing if there is none.</summary>
        Friend Function FindFolder(path As String) As MAPIFolder
            For Each store As MAPIFolder In Folders
                For Each folder As MAPIFolder In store.AllFolders()
                    If String.Equals(folder.FolderPath, path, StringComparison.OrdinalIgnoreCase) Then Return folder
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>The address of the user or of a contact named name; "" if none has it.</summary>
        Friend Function LookUpAddress(name As String) As String
            If CurrentUser IsNot Nothing AndAlso String.Equals(CurrentUser.Name, name, StringComparison.OrdinalIgnoreCase) Then Return CurrentUser.Address
            For Each contact As ContactItem In GetDefaultFolder(OlDefaultFolders.olFolderContacts).Items.OfType(Of ContactItem)()
                If String.Equals(contact.FullName, name, StringComparison.OrdinalIgnoreCase) Then Return contact.Email1Address
            Next
            Return ""
        End Function
    End Class

    Public Class [NameSpace]
        Inherits _NameSpace

        Friend Sub New(app As _Application, userName As String, userAddress As String)
            MyBase.New(app, userName, userAddress)
        End Sub
    End Class

    ''' <summary>The main window, with the mails selected in it.</summary>
    Public MustInherit Class _Explorer
        Private ReadOnly mSelected As New List(Of Object)

        ''' <summary>What is selected now; the collection does not follow later changes.</summary>
        Public ReadOnly Property Selection As Selection
            Get
                Return New Selection(mSelected.ToList())
            End Get
        End Property

        Public Sub AddToSelection(Item As Object)
            If Not mSelected.Contains(Item) Then mSelected.Add(Item)
        End Sub

        Public Sub ClearSelection()
            mSelected.Clear()
        End Sub

        Friend Sub RemoveFromSelection(item As Object)
            mSelected.Remove(item)
        End Sub
    End Class

    Public Class Explorer
        Inherits _Explorer
    End Class

    ''' <summary>Selected items, counted from 1.</summary>
    Public Class Selection
        Implements IEnumerable

        Private ReadOnly mItems As List(Of Object)

        Friend Sub New(items As List(Of Object))
            mItems = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                Return mItems(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

    ''' <summary>The window of one open mail. Its name is what TypeName reports for it.</summary>
    Public Class Inspector
        Public ReadOnly Property CurrentItem As Object

        Friend Sub New(item As Object)
            CurrentItem = item
        End Sub
    End Class

    Public Class Search
        Public ReadOnly Property Tag As String
        Public ReadOnly Property Results As Results

        Friend Sub New(tag As String, results As Results)
            Me.Tag = tag
            Me.Results = results
        End Sub
    End Class

    ''' <summary>The items a search found, counted from 1 like a selection.</summary>
    Public Class Results
        Inherits Selection

        Friend Sub New(items As List(Of Object))
            MyBase.New(items)
        End Sub
    End Class

    Public Class Categories
        Implements IEnumerable

        Private ReadOnly mList As New List(Of Category)

        Public Function Add(Name As String, Optional Color As Object = OlCategoryColor.olCategoryColorNone, Optional ShortcutKey As Object = Nothing) As Category
            If mList.Exists(Function(c) String.Equals(c.Name, Name, StringComparison.OrdinalIgnoreCase)) Then Throw New ArgumentException("A category of this name exists: " & Name)
            Dim cat As New Category(Name, CType(Color, OlCategoryColor))
            mList.Add(cat)
            Return cat
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    Public Class Category
        Public ReadOnly Property Name As String
        Public ReadOnly Property Color As OlCategoryColor

        Friend Sub New(name As String, color As OlCategoryColor)
            Me.Name = name
            Me.Color = color
        End Sub
    End Class

End Namespace

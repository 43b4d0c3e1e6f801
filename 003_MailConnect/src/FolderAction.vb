Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' Watches a folder, and with bSubFolders the folders below it, and raises NewItemAdded2 for each
''' item put into one of them. A connected watcher is kept in a shared list, so it goes on watching
''' after the caller's variable goes out of scope.
''' </summary>
Public Class FolderAction
    Public Event NewItemAdded2(ByVal xFolder As Outlook.MAPIFolder, ByVal xItem As Object)

    Private Shared connected As New ArrayList
    ' The Items collections are held, because Outlook raises no events for one that is released.
    Private myItems As New List(Of Outlook.Items)

    Public Sub New(ByVal addin As AddinModule)
    End Sub

    ''' <summary>
    ''' bConnect False leaves the folder unwatched.
    ''' </summary>
    Public Sub ConnectTo(ByVal xFolder As Outlook.MAPIFolder, ByVal bConnect As Boolean, Optional ByVal bSubFolders As Boolean = False)
        If Not bConnect Then Return
        Dim xItems As Outlook.Items = xFolder.Items
        AddHandler xItems.ItemAdd, Sub(xItem As Object) RaiseEvent NewItemAdded2(xFolder, xItem)
        myItems.Add(xItems)
        If Not connected.Contains(Me) Then connected.Add(Me)
        If bSubFolders Then
            For Each xSubFolder As Outlook.MAPIFolder In xFolder.Folders
                ConnectTo(xSubFolder, True, True)
            Next
        End If
    End Sub
End Class

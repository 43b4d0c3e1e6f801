' Stand-in for DocuWare.Platform.ServerClient, the client library of the archive server that the
' add-in (003 myDocuWare.vb) and the admin program (002 fMain*.vb) call. No registry here serves
' it and no such server can be had, so it holds only the members those files call and does their
' work on this machine:
' - DW_ARCHIVES names the folder of archive definitions: one XML file per server (see
'   sample/localhost.xml). Unset, it is the "archives" folder beside the program, a copy of
'   sample/. A connection opens the archive whose Server Name equals the host of its URL.
' - DW_ARCHIVE_DATA names the folder where the stored documents stay across runs:
'   <server>/<file cabinet id>/index.xml (index values, sections, stamps) and a folder of files
'   per document. Unset, it is DocuWare.Platform.ServerClient under the local application data.

Public Class ServiceConnection
    Friend ReadOnly ServerElement As XElement
    Friend ReadOnly UserElement As XElement
    Private isOpen As Boolean = True

    Private Sub New(user As XElement)
        UserElement = user
        ServerElement = user.Parent.Parent
        ServiceDescription = New ServiceDescription With {.Version = ServerElement.@Version}
        Organizations = New List(Of Organization) From {New Organization(Me, user.Parent)}
    End Sub

    Public ReadOnly Property ServiceDescription As ServiceDescription
    Public ReadOnly Property Organizations As List(Of Organization)

    Public Shared Function Create(serviceUri As Uri, userName As String, password As String, Optional organization As String = "") As ServiceConnection
        Dim user = FindUser(serviceUri, organization, Function(u) Same(u.@Login, userName), $"'{userName}'")
        If user.@Password <> password Then Throw New Exception($"Login failed: wrong password for the user '{userName}'.")
        Return New ServiceConnection(user)
    End Function

    ''' <summary>Logs on as the user whose NetworkId names the credentials' account (else the
    ''' account running this process); a domain before "\" is not compared.</summary>
    Public Shared Function CreateWithWindowsAuthentication(serviceUri As Uri, credentials As ICredentials) As ServiceConnection
        Dim credential = credentials?.GetCredential(serviceUri, "Negotiate")
        Dim account = AccountName(If(credential?.UserName = "", Environment.UserName, credential.UserName))
        Return New ServiceConnection(FindUser(serviceUri, "", Function(u) Same(AccountName(u.@NetworkId), account), $"with the Windows account '{account}'"))
    End Function

    Private Shared Function AccountName(account As String) As String
        Return If(account, "").Substring(If(account, "").LastIndexOf("\"c) + 1)
    End Function

    Private Shared Function FindUser(serviceUri As Uri, organization As String, match As Func(Of XElement, Boolean), who As String) As XElement
        Dim orgs = FindServer(serviceUri.Host).<Organization>.Where(Function(o) organization = "" OrElse Same(o.@Name, organization)).ToList()
        If orgs.Count = 0 Then Throw New Exception($"Login failed: the organization '{organization}' does not exist on the server '{serviceUri.Host}'.")
        Dim user = orgs.SelectMany(Function(o) o.<User>).FirstOrDefault(match)
        If user Is Nothing Then Throw New Exception($"Login failed: there is no user {who} in {If(organization = "", "any organization", "the organization '" & organization & "'")} on the server '{serviceUri.Host}'.")
        Return user
    End Function

    Public Sub Disconnect()
        isOpen = False
    End Sub

    Friend Sub CheckOpen()
        If Not isOpen Then Throw New Exception("The connection to the server is closed.")
    End Sub

    ''' <summary>Nothing when the organization has no file cabinet or web basket with this id.</summary>
    Public Function GetFileCabinet(fileCabinetId As String) As FileCabinet
        Return Organizations(0).GetFileCabinetsFromFilecabinetsRelation().FileCabinet.FirstOrDefault(Function(fc) Same(fc.Id, fileCabinetId))
    End Function

    Public Function GetFromDocumentForDocumentAsync(documentId As Integer, fileCabinetId As String) As Task(Of Document)
        Dim fc = GetFileCabinet(fileCabinetId)
        If fc Is Nothing Then Throw New Exception($"The file cabinet '{fileCabinetId}' does not exist.")
        Dim doc = fc.LoadDocuments().FirstOrDefault(Function(d) d.Id = documentId)
        If doc Is Nothing Then Throw New Exception($"The document {documentId} does not exist in the file cabinet '{fc.Name}'.")
        Return Task.FromResult(doc)
    End Function
End Class

Public Class ServiceDescription
    Public Property Version As String
End Class

Public Class Organization
    Private ReadOnly connection As ServiceConnection
    Private ReadOnly element As XElement

    Friend Sub New(connection As ServiceConnection, element As XElement)
        Me.connection = connection
        Me.element = element
        Name = element.@Name
    End Sub

    Public ReadOnly Property Name As String

    Public Function GetUserInfoFromUserInfoRelation() As UserInfo
        connection.CheckOpen()
        Dim u = connection.UserElement
        Return New UserInfo With {
            .User = New User With {.Id = u.@Id, .Name = u.@Name, .DBName = u.@DBName, .NetworkId = u.@NetworkId,
                                   .RegionalSettings = New RegionalSettings With {.Culture = u.@Culture}},
            .LoginInfo = New LoginInfo With {.ProductType = If(u.@ProductType, "")}}
    End Function

    Public Function GetFileCabinetsFromFilecabinetsRelation() As FileCabinets
        connection.CheckOpen()
        Return New FileCabinets With {.FileCabinet = element.<FileCabinet>.Select(Function(e) New FileCabinet(connection, e)).ToList()}
    End Function
End Class

Public Class FileCabinets
    Public Property FileCabinet As List(Of FileCabinet)
End Class

Public Class UserInfo
    Public Property User As User
    Public Property LoginInfo As LoginInfo
End Class

Public Class User
    Public Property Id As String
    Public Property Name As String
    Public Property DBName As String
    Public Property NetworkId As String
    Public Property RegionalSettings As RegionalSettings
End Class

Public Class RegionalSettings
    Public Property Culture As String
End Class

Public Class LoginInfo
    Public Property ProductType As String
End Class

Friend Module Archive
    Friend Function FindServer(host As String) As XElement
        Dim folder = Environment.GetEnvironmentVariable("DW_ARCHIVES")
        If folder = "" Then folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "archives")
        If Directory.Exists(folder) Then
            For Each file In Directory.GetFiles(folder, "*.xml")
                Dim root = XDocument.Load(file).Root
                If root.Name = "Server" AndAlso Same(root.@Name, host) Then Return root
            Next
        End If
        Throw New Exception($"The server '{host}' cannot be reached: there is no archive of that name in {folder}.")
    End Function

    Friend Function DataFolder() As String
        Dim folder = Environment.GetEnvironmentVariable("DW_ARCHIVE_DATA")
        If folder = "" Then folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "DocuWare.Platform.ServerClient")
        Return folder
    End Function

    Friend Function Same(a As String, b As String) As Boolean
        Return String.Equals(a, b, StringComparison.OrdinalIgnoreCase)
    End Function

    Friend Function Flag(element As XElement, name As String) As Boolean
        Return Same(element.Attribute(name)?.Value, "true")
    End Function

    Friend Function FieldType(name As String) As DWFieldType
        Return CType([Enum].Parse(GetType(DWFieldType), name, True), DWFieldType)
    End Function
End Module

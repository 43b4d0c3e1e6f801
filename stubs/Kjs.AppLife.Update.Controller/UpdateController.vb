' Stand-in for the update controller Kjs.AppLife.Update.Controller, which no registry here serves.
' It does the check for real: UpdateLocation (a URL or a folder, ending in a slash) holds a file
' version.txt with the newest version, which is compared with Version. The dialogs are plain
' message boxes, and ApplyUpdate installs nothing: it tells where the update lies.

Public Enum UpdateElevationType
    None = 0
    Administrator = 1
    UpdateService = 2
    Parameter = 3
End Enum

''' <summary>Result is True when a newer version lies at UpdateLocation; when the check failed
''' it throws, with the reason as InnerException.</summary>
Public Class CheckForUpdateCompletedEventArgs
    Inherits AsyncCompletedEventArgs

    Private ReadOnly _result As Boolean

    Public Sub New(result As Boolean, [error] As Exception)
        MyBase.New([error], False, Nothing)
        _result = result
    End Sub

    Public ReadOnly Property Result As Boolean
        Get
            RaiseExceptionIfNecessary()
            Return _result
        End Get
    End Property
End Class

Public Class UpdateController
    Inherits Component

    Public Property ApplicationId As Guid
    Public Property PublicKeyToken As String
    Public Property UpdateLocation As String = ""
    Public Property Version As Version = New Version(0, 0)
    Public Property BypassProxyOnLocal As Boolean
    Public Property ElevationType As UpdateElevationType

    Public Event CheckForUpdateCompleted As EventHandler(Of CheckForUpdateCompletedEventArgs)

    Private _newVersion As Version

    Public Sub New()
    End Sub

    Public Sub New(container As IContainer)
        container.Add(Me)
    End Sub

    ''' <summary>Reads version.txt at UpdateLocation and tells whether it names a newer version.</summary>
    Public Function CheckForUpdate() As Boolean
        Using client As New Net.WebClient()
            _newVersion = New Version(client.DownloadString(New Uri(New Uri(UpdateLocation), "version.txt")).Trim())
        End Using
        Return _newVersion > Version
    End Function

    ''' <summary>Checks on a worker thread and raises CheckForUpdateCompleted on the caller's thread.</summary>
    Public Sub CheckForUpdateAsync()
        Dim op As AsyncOperation = AsyncOperationManager.CreateOperation(Nothing)
        Threading.ThreadPool.QueueUserWorkItem(
            Sub(state)
                Dim args As CheckForUpdateCompletedEventArgs
                Try
                    args = New CheckForUpdateCompletedEventArgs(CheckForUpdate(), Nothing)
                Catch ex As Exception
                    args = New CheckForUpdateCompletedEventArgs(False, ex)
                End Try
                op.PostOperationCompleted(Sub(a) RaiseEvent CheckForUpdateCompleted(Me, CType(a, CheckForUpdateCompletedEventArgs)), args)
            End Sub)
    End Sub

    ''' <summary>Checks now; OK when a newer version is there and the user wants it.</summary>
    Public Function ShowCheckForUpdateDialog() As DialogResult
        Try
            If Not CheckForUpdate() Then
                MessageBox.Show("No update is available.", "Update")
                Return DialogResult.Cancel
            End If
        Catch ex As Exception
            MessageBox.Show("The check for updates failed: " & ex.Message, "Update")
            Return DialogResult.Cancel
        End Try
        Return MessageBox.Show("Version " & _newVersion.ToString() & " is available. Download it?", "Update", MessageBoxButtons.OKCancel)
    End Function

    Public Function ShowDownloadUpdateDialog() As DialogResult
        Return MessageBox.Show("Download and install version " & _newVersion.ToString() & "?", "Update", MessageBoxButtons.OKCancel)
    End Function

    Public Sub ApplyUpdate()
        MessageBox.Show("The update lies at " & UpdateLocation & ". Install it from there.", "Update")
    End Sub

    Public Sub UpdateInteractive()
        If ShowDownloadUpdateDialog() = DialogResult.OK Then ApplyUpdate()
    End Sub
End Class

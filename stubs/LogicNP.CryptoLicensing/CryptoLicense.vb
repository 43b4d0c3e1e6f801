' Stand-in for LogicNP.CryptoLicensing, the licence library behind SecuLib, which no registry here
' serves. It holds no validation key of its own and reads no licence code: Status is never Valid,
' and the licence service behind LicenseServiceURL is not reachable, so every activation and
' deactivation is refused. What it can do for real it does: it keeps the code in one file per
' product on this machine, tells a serial from a licence code and derives the machine code.

Public Enum LicenseStatus
    Valid = 0
    NotValidated = 1
    SignatureInvalid = 2
    ActivationFailed = 4
    DeactivationFailed = 8
    Deactivated = 262144
End Enum

Public Enum LicenseStorageMode
    None = 0
    Hybrid = 1
End Enum

<Flags>
Public Enum LicenseFeatures
    None = 0
    Feature1 = 1
End Enum

Public Class CryptoLicense

    Private _status As LicenseStatus = LicenseStatus.NotValidated
    Private _code As String = ""
    Private ReadOnly _errors As New Dictionary(Of LicenseStatus, Exception)

    Public Property StorageMode As LicenseStorageMode
    Public Property ValidationKey As String = ""
    Public Property LicenseServiceURL As String = ""

    ''' <summary>Assigning a code drops the status judged for the one before.</summary>
    Public Property LicenseCode As String
        Get
            Return _code
        End Get
        Set(value As String)
            _code = If(value, "")
            ResetStatus()
        End Set
    End Property

    ''' <summary>A serial is groups of five letters or digits joined by dashes; it needs activation.</summary>
    Public Shared Function IsSerial(code As String) As Boolean
        Return code IsNot Nothing AndAlso Text.RegularExpressions.Regex.IsMatch(code.Trim, "^[A-Za-z0-9]{5}(-[A-Za-z0-9]{5})+$")
    End Function

    ''' <summary>The status is judged once per code: a serial goes to the licence service, any other
    ''' code to the signature check. Neither can succeed here.</summary>
    Public ReadOnly Property Status As LicenseStatus
        Get
            If _status = LicenseStatus.NotValidated Then
                If IsSerial(_code) Then
                    _status = LicenseStatus.ActivationFailed
                    _errors(_status) = New Exception(RefusedBy("activation"))
                Else
                    _status = LicenseStatus.SignatureInvalid
                    _errors(_status) = New Exception("The licence code cannot be read with the validation key; it has no valid signature.")
                End If
            End If
            Return _status
        End Get
    End Property

    Public Sub ResetStatus()
        _status = LicenseStatus.NotValidated
        _errors.Clear()
    End Sub

    Public Function GetStatusException(status As LicenseStatus) As Exception
        Dim ex As Exception = Nothing
        _errors.TryGetValue(status, ex)
        Return ex
    End Function

    ' A code that cannot be read carries no flags, limits or user data.
    Public ReadOnly Property IsEvaluationLicense As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property HasMaxUsageDays As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property MaxUsageDays As Integer
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property CurrentUsageDays As Integer
        Get
            Return 0
        End Get
    End Property
    Public ReadOnly Property HasDateExpires As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property DateExpires As Date
        Get
            Return Date.MinValue
        End Get
    End Property
    Public ReadOnly Property HasUserData As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property UserData As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property HasFeatures As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property Features As LicenseFeatures
        Get
            Return LicenseFeatures.None
        End Get
    End Property
    Public ReadOnly Property HasMaxActivations As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>The file that keeps this product's code: one per validation key.</summary>
    Private ReadOnly Property StoreFile As String
        Get
            Dim hash = Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(ValidationKey))
            Dim folder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "CryptoLicensing")
            Return IO.Path.Combine(folder, BitConverter.ToString(hash).Replace("-", "") & ".lic")
        End Get
    End Property

    Public Function Load() As Boolean
        If Not IO.File.Exists(StoreFile) Then Return False
        Dim code = IO.File.ReadAllText(StoreFile)
        If code = "" Then Return False
        LicenseCode = code
        Return True
    End Function

    Public Sub Save()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(StoreFile))
        IO.File.WriteAllText(StoreFile, _code)
    End Sub

    Public Sub Remove()
        If IO.File.Exists(StoreFile) Then IO.File.Delete(StoreFile)
    End Sub

    ''' <summary>Returns the deactivation receipt, or "" when the licence service refuses.</summary>
    Public Function Deactivate() As String
        _errors(LicenseStatus.DeactivationFailed) = New Exception(RefusedBy("deactivation"))
        Return ""
    End Function

    ''' <summary>A proxy for the calls to the licence service; a derived class supplies it.</summary>
    Protected Overridable Function GetProxy() As Net.IWebProxy
        Return Nothing
    End Function

    Private Function RefusedBy(action As String) As String
        Dim proxy = GetProxy()
        Return "The licence service " & LicenseServiceURL & If(proxy Is Nothing, "", " (through a proxy)") & " refused the " & action & ": no licence service can be reached from here."
    End Function

    ''' <summary>Derived from this machine's name, user domain, processor count and system.</summary>
    Public Function GetLocalMachineCodeAsString() As String
        Dim machine = Environment.MachineName & "|" & Environment.UserDomainName & "|" & Environment.ProcessorCount & "|" & Environment.OSVersion.Platform.ToString
        Return Convert.ToBase64String(Security.Cryptography.SHA1.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(machine)))
    End Function

    ''' <summary>Base32 (A-Z, 2-7, no padding) of the bytes the Base64 text holds.</summary>
    Public Function Base64StringToBase32String(base64 As String) As String
        Const alphabet As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567"
        Dim result As New Text.StringBuilder
        Dim buffer As Integer = 0, bits As Integer = 0
        For Each b As Byte In Convert.FromBase64String(base64)
            buffer = (buffer << 8) Or b
            bits += 8
            While bits >= 5
                result.Append(alphabet((buffer >> (bits - 5)) And 31))
                bits -= 5
            End While
        Next
        If bits > 0 Then result.Append(alphabet((buffer << (5 - bits)) And 31))
        Return result.ToString
    End Function
End Class

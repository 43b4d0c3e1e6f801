' Wraps one CryptoLicensing license object for whichever of ten product codes the caller names,
' and turns its state into yes/no answers and English or German status text. Init must run first:
' it creates the license object, sets its validation key, stores the product index and language,
' and then calls Status. Status and Check both load the stored license and, when nothing loads,
' write that product's trial code so a first run starts an evaluation. Activate and Register
' change the license code, and their outcome is passed back through the shared flag
' mMain.bChecked. Every method except Remove catches exceptions and returns a fixed fallback.
Imports System.Windows.Forms

Public Class cLic

    ''' <summary>
    ''' Created only in Init, so before Init succeeds this is Nothing; the guarded methods then fall
    ''' into their Catch fallback, while Remove would throw.
    ''' </summary>
    Dim appLicense As mMain.CustomCryptoLicense
    ''' <summary>
    ''' Product index 0 to 9 chosen by Init; Status, Check and Register branch on it. It stays 0 if
    ''' Init never runs or rejects the product code.
    ''' </summary>
    Dim iProd As Int32

    ''' <summary>
    ''' Chooses between two license service addresses in Register, and whether Register validates
    ''' directly or opens the registration dialog.
    ''' </summary>
    Dim isInternal As Boolean = False

    ''' <summary>
    ''' Display prefix handed to the registration dialog in Register.
    ''' </summary>
    Dim sProduct As String = ""
    ''' <summary>
    ''' Filled only by Register's direct-validation path when the code is not valid, holding the
    ''' license status name for the caller to read.
    ''' </summary>
    Public licStatus As String

    'function to init licence
    '--------------------------------
    Public Function Init(ByVal sProd As Int32, ByVal iso As Byte, Optional ByVal Internal As Boolean = False) As Boolean
        ' The language value goes into the shared module, so every later message from this class,
        ' and any other code reading mMain.isoLang, follows it. A value of 1 gives English and any
        ' other value gives German.
        Try
            Me.isInternal = Internal
            mMain.isoLang = iso
            Me.appLicense = New mMain.CustomCryptoLicense
            ' Hybrid storage lets Load and Save in Status and Check find a license stored earlier
            ' for this key.
            Me.appLicense.StorageMode = LogicNP.CryptoLicensing.LicenseStorageMode.Hybrid
            ' Each known product code sets three values together: the display prefix, the index
            ' used by later Select Case blocks, and the key the library uses to validate license
            ' codes.
            Select Case sProd
                Case 1203
                    Me.sProduct = "MailConnect - "
                    iProd = 0
                    Me.appLicense.ValidationKey = "AMAAMACHZXwx0WLr9sacAeN1mi4T8z48wP4t5rDP0epyTVk/Jkj9WUEDPvIc1lTRm3dgZR0DAAEAAQ=="
                Case 1810
                    Me.sProduct = "ArchivExplorer - "
                    Me.iProd = 1
                    Me.appLicense.ValidationKey = "AMAAMACxcS5DNum8ryAEDCIYEaEBADBSywR7Z0UxPk+dS9j0EDToM09k3joHTCfPngGDp7kDAAEAAQ=="
                Case 2705
                    Me.sProduct = "HotConnect - "
                    Me.iProd = 2
                    Me.appLicense.ValidationKey = "AMAAMADAPmaBg9kcjnsGKSpZ85UMKBZ40c6dm8WgENBv1x0FjXIG68v8BCMvOzSrzl0dDNEDAAEAAQ=="
                Case 2805
                    Me.sProduct = "BarDecoder - "
                    Me.iProd = 3
                    Me.appLicense.ValidationKey = "AMAAMACO0S3VEFDQymRpynGELx5G/0RjkrnX2OA4hIIeKavOYuUClBZDv99ya9joChkLrDEDAAEAAQ=="
                Case 1211
                    Me.sProduct = "StorageRobot - "
                    Me.iProd = 4
                    Me.appLicense.ValidationKey = "AMAAMACewlqRPQxkz3xmySLyzML6I+Kw5WgO+gLdd4hVSiFRwC8h690ERPQJmqxfqgesIpUDAAEAAQ=="
                Case 4711
                    Me.sProduct = "FileFormatIndexer - "
                    Me.iProd = 5
                    Me.appLicense.ValidationKey = "AMAAMACfHiUWQHpDhpoyP5jB7aIaSJxRdYhlb+0cm4jggHb9i7UfBuFvgN/mA9AuiNZIz3sDAAEAAQ=="
                Case 1304
                    Me.sProduct = "MailRobot - "
                    Me.iProd = 6
                    Me.appLicense.ValidationKey = "AMAAMACA4gtPt7uxu6Otyyeq4ZAcac5Qe+fOTJ7LJHjkFvAt4Q8LWx+eEszYFU15kp0y+1MDAAEAAQ=="
                Case 607
                    Me.sProduct = "SignPDF - "
                    Me.iProd = 7
                    Me.appLicense.ValidationKey = "AMAAMACPVo60YfUV8f1ky9Kily1Hp6g8I6dr6S1sg2oGhQj4jIJ+8dSHHi/YeIEx6rR6KzcDAAEAAQ=="
                Case 2409
                    Me.sProduct = "MailConnectServer - "
                    Me.iProd = 8
                    Me.appLicense.ValidationKey = "AMAAMACZQB4Hyx0vfRGnEduaUmHc5sB8+OR8MX8YZppJf/MhrAEXAujUCXS27oSPyrbbt40DAAEAAQ=="
                Case 3214
                    Me.sProduct = "StampRobot - "
                    Me.iProd = 9
                    Me.appLicense.ValidationKey = "AMAAMACME02beuMviVKVdFm+tznIQui+Vr2dxpar1xfJYpRsEewl99gAcqsxDZ8b5l0i220DAAEAAQ=="
                ' An unknown product code returns before Status runs, so no trial license is
                ' written and iProd keeps its earlier value.
                Case Else
                    Return False
            End Select
            ' Status runs here for its side effect of loading or seeding the trial license; its
            ' text is discarded and its errors are ignored, so Init returns True even if that step
            ' fails.
            Try
                Me.Status()
            Catch ex As Exception

            End Try
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    'function to get the status
    '------------------------------
    Public Function Status() As String
        Try
            ' When no stored license loads, the product's trial code is saved so the next Load
            ' succeeds and the evaluation period can begin.
            If Me.appLicense.Load() = False Then
                Select Case Me.iProd
                    Case 0 'MailConnect
                        Me.appLicense.LicenseCode = "<MAILCONNECT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 1 'ArchivExplorer
                        Me.appLicense.LicenseCode = "<ARCHIVEXPLORER_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 2 'HotConnect
                        Me.appLicense.LicenseCode = "<HOTCONNECT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 3 'BarDecoder
                        Me.appLicense.LicenseCode = "<BARDECODER_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 4 'StorageRobot
                        Me.appLicense.LicenseCode = "<STORAGEROBOT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 5 'FileFormatIndexer
                        Me.appLicense.LicenseCode = "<FILEFORMATINDEXER_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 6 'MailRobot
                        Me.appLicense.LicenseCode = "<MAILROBOT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 7 'SignPDF
                        Me.appLicense.LicenseCode = "<SIGNPDF_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 8 'MailConnectServer
                        Me.appLicense.LicenseCode = "<MAILCONNECTSERVER_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 9 'StampRobot
                        Me.appLicense.LicenseCode = "<STAMPROBOT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    ' Init only sets iProd to 0 through 9, so this branch is reached only if iProd
                    ' holds some other value.
                    Case Else
                        If mMain.isoLang = 1 Then
                            Return "Your trial license has expired"
                        Else
                            Return "Ihre Testlizenz ist abgelaufen"
                        End If
                End Select
            End If
            ' A license that is not Valid, for example an expired evaluation, skips to the expired
            ' message below.
            If Me.appLicense.Status = LogicNP.CryptoLicensing.LicenseStatus.Valid Then
                If Me.appLicense.IsEvaluationLicense = True Then
                    If Me.appLicense.HasMaxUsageDays Then
                        If mMain.isoLang = 1 Then
                            ' The remaining days are the difference cast to Int16; for example, a
                            ' maximum of 30 with 12 used gives "expire in 18 days".
                            Return "Your trial license will expire in " & CType(Me.appLicense.MaxUsageDays - Me.appLicense.CurrentUsageDays, Int16) & " days"
                        Else
                            Return "Ihre Testlizenz läuft in " & CType(Me.appLicense.MaxUsageDays - Me.appLicense.CurrentUsageDays, Int16) & " Tagen ab"
                        End If
                    Else
                        ' An evaluation license with neither a usage-day limit nor an expiry date
                        ' returns nothing in this block and reaches the expired message at the end
                        ' of the method.
                        If Me.appLicense.HasDateExpires = True Then
                            If mMain.isoLang = 1 Then
                                Return "Your trial license will expire on " & Me.appLicense.DateExpires.ToShortDateString
                            Else
                                Return "Ihre Testlizenz läuft am " & Me.appLicense.DateExpires.ToShortDateString & " ab"
                            End If
                        End If
                    End If
                Else
                    If Me.appLicense.HasUserData = True Then
                        ' User data of exactly "organisation=" is treated as having no licensee,
                        ' so the single-license text is shown instead of "Licensed to
                        ' organisation=".
                        If Me.appLicense.UserData = "organisation=" Then
                            If mMain.isoLang = 1 Then
                                Return "Activated single license"
                            Else
                                Return "Aktivierte Einzelplatzlizenz"
                            End If
                        End If
                        If mMain.isoLang = 1 Then
                            Return "Licensed to " & Me.appLicense.UserData
                        Else
                            Return "Lizensiert für " & Me.appLicense.UserData
                        End If
                    Else
                        If mMain.isoLang = 1 Then
                            Return "Activated single license"
                        Else
                            Return "Aktivierte Einzelplatzlizenz"
                        End If
                    End If
                End If
            Else
                If mMain.isoLang = 1 Then
                    Return "Your trial license has expired"
                Else
                    Return "Ihre Testlizenz ist abgelaufen"
                End If
            End If

        Catch ex As Exception
            If mMain.isoLang = 1 Then
                Return "Your trial license has expired"
            Else
                Return "Ihre Testlizenz ist abgelaufen"
            End If
        End Try
        ' Reached only by the evaluation case that has no limit, so the fallback text is the
        ' expired message.
        If mMain.isoLang = 1 Then
            Return "Your trial license has expired"
        Else
            Return "Ihre Testlizenz ist abgelaufen"
        End If
    End Function

    'function to get the current lic key
    '---------------------------------------
    Public Function Key() As String
        Try
            ' Returns whatever code the license object holds, which after Status may be the trial
            ' code it seeded; an empty string comes back if the object is missing.
            Return Me.appLicense.LicenseCode
        Catch ex As Exception
            Return ""
        End Try
    End Function


    'function to remove the lic key
    '------------------------------------
    Public Function Remove(ByVal sKey As String) As Boolean
        ' Only an exact match with this fixed string removes the stored license; there is no Try,
        ' so a failure in Remove reaches the caller.
        If sKey = "<LICENSE_REMOVE_PASSWORD>" Then
            Me.appLicense.Remove()
            Return True
        Else
            Return False
        End If
    End Function

    'function to return if the copy is a trial
    '---------------------------------------------
    Public Function Trial() As Boolean
        ' Any failure is reported as a trial, so callers fall back to the restricted mode.
        Try
            Return Me.appLicense.IsEvaluationLicense()
        Catch ex As Exception
            Return True
        End Try
    End Function

    'function to return if the license has the feature
    '-------------------------------------------------------
    Public Function Feature() As Boolean
        Try
            ' This compares with equality, not a bit test, so the result is True only when the
            ' features value is exactly Feature1. Feature1 combined with another feature gives
            ' False.
            If Me.appLicense.Features = LogicNP.CryptoLicensing.LicenseFeatures.Feature1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    'function to return the current license mode
    '-----------------------------------------------------
    Public Function Edition() As Int32
        ' Returns the raw features value as an integer for callers to map to editions; no features
        ' or an error both give 0.
        Try
            If Me.appLicense.HasFeatures Then
                Return CType(Me.appLicense.Features, Int32)
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    'function to check license
    '---------------------------------
    Public Function Check() As Boolean
        Try
            ' Uses the same seeding as Status, so calling either one first leaves the same stored
            ' trial license.
            If Me.appLicense.Load() = False Then
                Select Case Me.iProd
                    Case 0 'MailConnect
                        Me.appLicense.LicenseCode = "<MAILCONNECT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 1 'ArchivExplorer
                        Me.appLicense.LicenseCode = "<ARCHIVEXPLORER_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 2 'HotConnect
                        Me.appLicense.LicenseCode = "<HOTCONNECT_CHECK_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 3 'BarDecoder
                        Me.appLicense.LicenseCode = "<BARDECODER_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 4 'StorageRobot
                        Me.appLicense.LicenseCode = "<STORAGEROBOT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 5 'FileFormatIndexer
                        Me.appLicense.LicenseCode = "<FILEFORMATINDEXER_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 6 'MailRobot
                        Me.appLicense.LicenseCode = "<MAILROBOT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 7 'SignPDF
                        Me.appLicense.LicenseCode = "<SIGNPDF_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 8 'MailConnectServer
                        Me.appLicense.LicenseCode = "<MAILCONNECTSERVER_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case 9 'StampRobot
                        Me.appLicense.LicenseCode = "<STAMPROBOT_TRIAL_LICENSE_CODE>"
                        Me.appLicense.Save()
                    Case Else
                        Return False
                End Select
            End If
            ' Unlike Status, this reports only validity, so a running evaluation license also
            ' counts as True.
            If Me.appLicense.Status = LogicNP.CryptoLicensing.LicenseStatus.Valid Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


    'function to activate the license
    '------------------------------------
    Public Function Activate(ByVal sValue As String) As Boolean
        ' An empty code is rejected before the current license code is touched.
        If sValue = "" Then
            Return False
        End If
        Try
            Me.appLicense.LicenseCode = sValue

            ' Codes limited by activation count go through Register. The result comes from
            ' mMain.bChecked, not from Register's return value, so that flag must be set by the
            ' registration flow.
            If Me.appLicense.HasMaxActivations Then
                Me.Register(sValue)
                Return mMain.bChecked
            Else
                ' Codes without an activation limit are validated locally and saved only when
                ' valid, so an invalid code is not stored by this branch.
                If Me.appLicense.Status = LogicNP.CryptoLicensing.LicenseStatus.Valid Then
                    Me.appLicense.Save()
                    Return True
                Else
                    Return False
                End If
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    'function to return the UserData 
    '--------------------------------
    Public Function Info() As String
        Try
            If Me.appLicense.HasUserData Then
                ' Uses the same "organisation=" rule as Status, so callers get an empty string
                ' rather than that bare marker.
                If Me.appLicense.UserData = "organisation=" Then
                    Return ""
                Else
                    Return Me.appLicense.UserData
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function


    'function to register the license on server
    '--------------------------------------------------
    Public Function Register(Optional ByVal sValue As String = "") As Boolean
        Try
            ' Only indexes 0 to 2 set a service address here; 3 to 9 keep whatever address the
            ' license object already has. An index outside 0 to 9 returns False.
            Select Case Me.iProd
                Case 0
                    If Me.isInternal Then
                        Me.appLicense.LicenseServiceURL = "http://172.20.20.3/mailconnect/service.asmx"

                    Else
                        Me.appLicense.LicenseServiceURL = "http://licensing.example/mailconnect/service.asmx"
                    End If
                Case 1
                    If Me.isInternal Then
                        Me.appLicense.LicenseServiceURL = "http://172.20.20.3/archivexplorer/service.asmx"

                    Else
                        Me.appLicense.LicenseServiceURL = "http://licensing.example/archivexplorer/service.asmx"
                    End If
                Case 2
                    If Me.isInternal Then
                        Me.appLicense.LicenseServiceURL = "http://172.20.20.3/hotconnect/service.asmx"

                    Else
                        Me.appLicense.LicenseServiceURL = "http://licensing.example/hotconnect/service.asmx"
                    End If
                Case 3
                Case 4
                Case 5
                Case 6
                Case 7
                Case 8
                Case 9
                Case Else
                    Return False
            End Select

            If Me.isInternal Then
                ' Resetting the status before assigning the code makes the next Status read check
                ' the new code. When called with no argument, the code becomes an empty string.
                Me.appLicense.ResetStatus()
                Me.appLicense.LicenseCode = sValue
                If Me.appLicense.Status = LogicNP.CryptoLicensing.LicenseStatus.Valid Then
                    Return True
                Else
                    Me.licStatus = Me.appLicense.Status.ToString
                    Return False
                End If
            Else

                ' The dialog receives the same license object, so anything it changes, such as the
                ' license code, stays in effect for this class after it closes.
                Dim oReg As New fRegister(Me.appLicense, Me.sProduct)
                If sValue <> "" Then
                    oReg._sLicString.Text = sValue
                End If
                oReg.ShowDialog()
                oReg.Dispose()
                ' The dialog's result is not read; the method returns the shared mMain.bChecked
                ' flag.
                Return mMain.bChecked
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

' Loads and holds the process-wide settings of a mail archiving add-in. LoadConfigs calls
' GetConfigPath to find a folder through the registry or the roaming application data folder, and
' turns each *.mcs file there into an aConfig in _myConfigs; SetCurrentConfig then picks one into
' _currentConfig. Shared fields such as _gapiPath, _newSMTP, storeOnSend, limitSQL and isoLang are
' written while the files are read, so their final value depends on file order and on earlier
' loads. GetGAPIPath should run before LoadConfigs, which only fills an empty _gapiPath that
' GapiVersionCurrent and UpdateGAPI read afterwards.
Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Windows.Forms.VisualStyles

Module mMail
    ''' <summary>
    ''' LoadConfigs overwrites this from any file with a LANGUAGE value, so the last such file wins,
    ''' and ChangeLanguage overwrites it from the registry. A LANGUAGE value that CByte cannot
    ''' convert throws to the outer handler of LoadConfigs, which stops loading the remaining files.
    ''' </summary>
    Public isoLang As Byte = Language.English

    ''' <summary>
    ''' The value of isoLang that selects English texts; any other value selects German.
    ''' </summary>
    Friend Enum Language
        English = 1
    End Enum

    ''' <summary>
    ''' Codes of MAILPROPREC and MAILPROPSENT. Code 50 fills a field with the mail's MD5, the key
    ''' the duplicate check searches the archive for.
    ''' </summary>
    Friend Enum GetMailPropertyValue
        DocuWare_Idx = 50
    End Enum

#Region "Config Properties"

    ''' <summary>
    ''' Holds one aConfig per *.mcs file, in the order GetFiles returns them. LoadConfigs clears the
    ''' list and refills it on every call.
    ''' </summary>
    Friend _myConfigs As New theConfigs
    ''' <summary>
    ''' Starts True, and LoadConfigs only ever turns it False, when any file has CLASSICSMTP
    ''' containing TRUE. It is not reset between loads, so the classic mode then stays on for all
    ''' configs for the rest of the run.
    ''' </summary>
    Friend _newSMTP As Boolean = True
    Friend _showToolbarInMail As Boolean = False
    ''' <summary>
    ''' Set True by LoadConfigs when any file asks for it. It is never reset to False there, so it
    ''' also survives a reload.
    ''' </summary>
    Friend _newFolderMonitor As Boolean = False

    ''' <summary>
    ''' One configuration file's settings. LoadConfigs assigns nearly every field, so most defaults
    ''' below are overwritten: flags read with Contains("TRUE") become False unless the value
    ''' contains TRUE, while URLINBODY, AUTOSORT and HIDESELECTIVE stay True unless it contains
    ''' FALSE.
    ''' </summary>
    Friend Class aConfig
        ''' <summary>
        ''' Index field definitions, added in the order they appear in the semicolon-separated
        ''' FIELDS setting.
        ''' </summary>
        Friend myFields As New myDocuWare.DocuWareFields

        Friend _GapiPath As String

        Friend _AddressBookPath As String = ""
        Friend _DoneMailPrefix As String = ""
        Friend _GetAddressBookEntries As Boolean = False

        ''' <summary>
        ''' Taken as the raw BACKCOLOR text, or "white" when that setting is empty. No colour
        ''' parsing happens here.
        ''' </summary>
        Friend _colorOnMandatory As String = "white"
        ''' <summary>
        ''' From MAILFORMAT, or 0 when that is empty. Both IIf branches are evaluated, and a
        ''' non-numeric value makes CInt throw to the outer handler of LoadConfigs.
        ''' </summary>
        Friend _MailFormat As Integer = 0
        Friend _SaveMail As Boolean = True
        Friend _keepEntriesAfterRobotStore As Boolean = False
        Friend _ShowOnlyOkCLose As Boolean = False
        Friend _SaveAttachments As Boolean = True
        Friend _ShowForm As Boolean = False
        Friend _StoreOnSend As Boolean = False
        Friend _SubjectKeyStart As String = ""
        Friend _SubjectKeyEnd As String = ""
        Friend _SubjectKeyField As String = ""
        Friend _BodyKeyStart As String = ""
        Friend _BodyKeyEnd As String = ""
        Friend _BodyKeyField As String = ""
        Friend _StripMail As Boolean = False
        Friend _AutoSort As Boolean = True
        Friend _DeleteMail As Boolean = False
        Friend _CheckDoubleEntries As Boolean = False
        Friend _KeepValues As Boolean = False
        Friend _UseAttachmentSearchPattern As Boolean = False
        Friend _AttachmentSearchPattern As String = ""
        Friend _DoPreview As Boolean = True
        Friend _preventSelection As Boolean = False
        Friend _reloadAllSql As Boolean = False
        Friend _disableResultListOnSql As Boolean = False

        ''' <summary>
        ''' These three come from FILECABINET, WEBBASKET and WEBBASKETNAME respectively.
        ''' </summary>
        Friend _myGUID As String
        Friend _myWBGUID As String
        Friend _myWB As String

        Friend _ConvertG4 As Boolean = False
        Friend _convertG4Pdf As Boolean = False

        ''' <summary>
        ''' The connection values below come from the General section. The password is kept already
        ''' passed through mCrypt.QuickDecrypt, so it holds the decrypted form.
        ''' </summary>
        Friend _myDialogID As String
        Friend _myDWServer As String
        Friend _myDWPort As String
        Friend _myDWOrganisation As String
        Friend _myDWUser As String
        Friend _myDWPass As String
        ''' <summary>
        ''' Upper-cased copy of ALWAYSSELECTIVE, so any comparison against it must use upper case.
        ''' </summary>
        Friend _onlySelectives As String = ""
        Friend _hideSelective As Boolean = True
        Friend _URLinBody As Boolean = True
        Friend _useWindowsAuth As Boolean
        Friend _DialogDefS As DocuWare.Platform.ServerClient.Dialog
        Friend _UseTimeInDate As Boolean = False

        ''' <summary>
        ''' SetCurrentConfig(Guid) compares this text with Guid.ToString, which yields lower-case
        ''' hex with hyphens. A CONFIGGUID stored in braces or upper case therefore never matches.
        ''' </summary>
        Friend _configGUID As String
        Friend _storeSeperate As Boolean = False
        ''' <summary>
        ''' The file name without its .mcs extension. SetCurrentConfig(String) matches it exactly,
        ''' including case.
        ''' </summary>
        Friend _configName As String
        ''' <summary>
        ''' Filled from FOLDER1, FOLDER2 and so on in the MonitoredFolders section, stopping at the
        ''' first empty entry or after FOLDER99.
        ''' </summary>
        Friend _FoldersToMonitor As New ArrayList
        Friend _CheckFoldersOnStartup As Boolean = False
        Friend _UseWebCLient As Boolean = False
        Friend _WebCLientURL As String = ""
        Friend _SkipSilent As Boolean = False
        Friend _SkipInternal As Boolean = False
        Friend _robotStore As Boolean = False
        Friend _robotStoreSkip As Boolean = False
        Friend _stampName As String = ""
        Friend _stampXY As String = ""
        Friend _stampLayer As String = ""
        Friend _SkipNonPDF As Boolean = False
        Friend _SkipNonOne As Boolean = False
        Friend _MailAtEnd As Boolean = False
        Friend _UseOldSmtp As Boolean = False
        Friend _doNotEdit As Boolean = False
        Friend _keepUnstoredAttachments As Boolean = False
        Friend _monitorSubFolders As Boolean = False
        ''' <summary>
        ''' From MINATTACHSIZE, or 0 when CInt cannot convert the value.
        ''' </summary>
        Friend _minAttachSize As Integer = 0
        ''' <summary>
        ''' Set once any field of this config has a LENGTH greater than 0.
        ''' </summary>
        Friend _newPropsSet As Boolean = False
        Friend _fixedCulture As String = ""
    End Class

    ''' <summary>
    ''' Typed wrapper over CollectionBase. Add stores into the inner list, and Item casts back, so
    ''' an index outside 0 to Count-1 throws from the inner list. For Each walks the same list.
    ''' </summary>
    Friend Class theConfigs
        Inherits CollectionBase

        Friend Sub Add(ByVal _aConfig As aConfig)
            List.Add(_aConfig)
        End Sub
        Friend Overridable Default ReadOnly Property Item(ByVal index As Integer) As aConfig
            Get
                Return CType(List(index), aConfig)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Stays Nothing until SetCurrentConfig finds a match, and keeps its old object when no config
    ''' matches. After a reload it can still point to an aConfig that is no longer in _myConfigs.
    ''' </summary>
    Friend _currentConfig As aConfig
    ''' <summary>
    ''' Gates the logging of exceptions caught by LoadConfigs.
    ''' </summary>
    Friend _dL As Boolean = True

#End Region

#Region "Properties"

    Friend _MailUser As String = ""
    Friend _MailWasSent As Boolean = False
    Friend _MailUserAddress As String = ""
    Friend _MailSubject As String = ""
    Friend _MailFullPath As String = ""
    Friend _MailSentOn As String = ""
    Friend _MailReceivedTime As String = ""
    Friend _MailSenderAddress As String = ""
    Friend _MailSenderName As String = ""
    Friend _MailTo As String = ""
    Friend _MailCC As String = ""
    Friend _MailBody As String = ""
    Friend _MailAddress As String = ""
    Friend _MailDomain As String = ""
    Friend _MailCompany As String = ""
    Friend _MailName As String = ""
    Friend _MailMD5 As String = ""
    Friend _MailMileage As String = ""
    Friend _MailBilling As String = ""
    Friend _MailFolder As String = ""
    Friend _UniqueID As String = ""
    Friend wasStored As Boolean = False
    Friend wasEmailStored As Boolean = False
    Friend wasAttachment As New ArrayList
    Friend keyWords As String
    Friend storedDocID As String = ""
    Friend storedDocIDMSG As String = ""
    ''' <summary>
    ''' Set True by LoadConfigs when any config has STOREONSEND. LoadConfigs never sets it back to
    ''' False.
    ''' </summary>
    Friend storeOnSend As Boolean = False

    ''' <summary>
    ''' First line of mailconnect.lic, set only when LoadLicense returns True.
    ''' </summary>
    Friend _LicString As String
    ''' <summary>
    ''' LoadConfigs replaces both limits with a numeric LIMITSQLRESULTS or LIMITRESULTLISTS from any
    ''' file, so the last numeric value wins. Otherwise the defaults of 200 and 1000 stay.
    ''' </summary>
    Friend limitSQL As Integer = 200
    Friend limitResultList As Integer = 1000


#End Region

#Region "Important!"

    ''' <summary>
    ''' Builds a name from Rnd and the short time, then strips punctuation. For example, 0.7055475
    ''' and "14:05" give "0.705547514:05", which becomes "070554751405". Letters and spaces of the
    ''' time format, such as " PM", are not stripped.
    ''' </summary>
    Friend Function GetUniqueName() As String
        Dim s As String = Rnd() & Now.ToShortTimeString
        ' Contains the decimal point, comma and minus sign, so the Rnd text loses its separator
        ' and the sign of an exponent in either culture.
        Dim invalidPath As String = "!@#$%^&*()+=-[]" & "\" & "';,./{}|:<>?" & Chr(34)
        Dim i As Integer

        For i = 0 To invalidPath.Length - 1
            s = Replace(s, invalidPath(i), "")
        Next

        Return s
    End Function

    Friend _office2003 As Boolean = False
    ''' <summary>
    ''' Set True by any file with SKIPCONFIGMAIL containing TRUE, and never reset by LoadConfigs.
    ''' </summary>
    Friend _DontSearchConfigMail As Boolean = False
    ''' <summary>
    ''' Overwritten by every loaded file, so the last file's SUPERSILENT decides.
    ''' </summary>
    Friend SuperSilent As Boolean = False


    ''' <summary>
    ''' Looks up ConfigPath first under HKLM, then under HKCU. In each hive the MailConnect3 key is
    ''' preferred over MailConnect by the key's existence, not its value: if MailConnect3 exists
    ''' without a ConfigPath, the older key in that hive is not read. Returns True only for a
    ''' non-empty first line of mailconnect.lic, and every exception yields False.
    ''' </summary>
    Friend Function LoadLicense() As Boolean
        Dim sRet As String = ""

        Try
            Dim rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect3", False)
            If Not rKey Is Nothing Then
                sRet = rKey.GetValue("ConfigPath")
                If sRet <> "" Then
                    ' The backslash is added only when the stored path exists as written. A path
                    ' containing %USERNAME% is checked before expansion, so it gets no backslash
                    ' and must already end with one.
                    If Directory.Exists(sRet) Then If Not sRet.EndsWith("\") Then sRet += "\"
                End If
            Else
                rKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect", False)
                If Not rKey Is Nothing Then
                    sRet = rKey.GetValue("ConfigPath")
                    If sRet <> "" Then
                        If Directory.Exists(sRet) Then If Not sRet.EndsWith("\") Then sRet += "\"
                    End If
                End If
            End If

            If sRet = "" Then
                rKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False)
                If Not rKey Is Nothing Then
                    sRet = rKey.GetValue("ConfigPath")
                    If sRet <> "" Then
                        If Directory.Exists(sRet) Then If Not sRet.EndsWith("\") Then sRet += "\"
                    End If
                Else
                    rKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect", False)
                    If Not rKey Is Nothing Then
                        sRet = rKey.GetValue("ConfigPath")
                        If sRet <> "" Then
                            If Directory.Exists(sRet) Then If Not sRet.EndsWith("\") Then sRet += "\"
                        End If
                    End If

                End If
            End If

            ' Start 1 and count -1 replace every occurrence, and CompareMethod.Text makes the
            ' placeholder match in any case.
            sRet = Replace(sRet, "%USERNAME%", Environment.UserName, 1, -1, CompareMethod.Text)

            If sRet <> "" Then
                ' A missing license file returns False at once. An empty path falls through to the
                ' final False.
                If File.Exists(sRet & "mailconnect.lic") Then
                    Dim SR As New StreamReader(sRet & "mailconnect.lic", System.Text.Encoding.Default)
                    Dim s As String = ""
                    ' Peek of -1 means the file is empty. An empty first line also leaves
                    ' _LicString unchanged and returns False.
                    If SR.Peek <> -1 Then
                        s = SR.ReadLine
                        If s <> "" Then
                            _LicString = s
                            Return True
                        End If
                    End If
                Else
                    Return False
                End If

            End If
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Rebuilds _myConfigs from every *.mcs file in the config folder. Each file's General section
    ''' fills one aConfig, and its myField sections fill the index fields. Any exception not caught
    ''' locally ends the whole load: files already added stay in the list, and the rest are skipped.
    ''' </summary>
    Friend Sub LoadConfigs()
        Try

            _myConfigs.Clear()

            ' Sets _configPath. An empty result leaves _myConfigs empty after the Clear above.
            GetConfigPath()

            If _configPath = "" Then Return

            Dim _dir As DirectoryInfo = New DirectoryInfo(_configPath)
            Dim _files() As FileInfo
            Dim sRegopath As String = "SOFTWARE\MailConnect"

            _files = _dir.GetFiles("*.mcs", SearchOption.TopDirectoryOnly)

            ' The registry key name follows the HKLM install. MailConnect3 is used when HKLM has
            ' it, otherwise the older key.
            Try
                If Not My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect3", False) Is Nothing Then
                    sRegopath = "SOFTWARE\MailConnect3"
                End If
            Catch ex As Exception
            End Try
            Try
                ' Resets AutoUpdate to FALSE on each load. The loop below writes TRUE back only if
                ' some file has CHECKFORUPDATE, and SetUpdateController later reads this value.
                My.Computer.Registry.CurrentUser.CreateSubKey(sRegopath).SetValue("AutoUpdate", "FALSE", Microsoft.Win32.RegistryValueKind.String)
            Catch
            End Try

            For Each _file As FileInfo In _files

                Dim aSetting As New Settings(_file.FullName)
                Dim aConfig As New aConfig


                aConfig._GapiPath = aSetting.GetSetting("GAPIPATH", "General")
                ' Only the first non-empty GAPIPATH fills the shared path, and only when
                ' GetGAPIPath found no stored path.
                If _gapiPath = "" Then _gapiPath = aSetting.GetSetting("GAPIPATH", "General")


                aConfig._myDWServer = aSetting.GetSetting("SERVER", "General")
                aConfig._myDWPort = aSetting.GetSetting("PORT", "General")
                aConfig._myDWOrganisation = aSetting.GetSetting("ORGANIZATION", "General")
                ' Like the other flags, any value containing TRUE counts, for example "true" or
                ' "TRUE ".
                aConfig._useWindowsAuth = aSetting.GetSetting("WINDOWSAUTH", "General").ToUpper.Contains("TRUE")

                aConfig._configGUID = aSetting.GetSetting("CONFIGGUID", "General")
                aConfig._myDWUser = aSetting.GetSetting("USER", "General")
                ' The password is stored decrypted in memory. The file holds the form QuickDecrypt
                ' reverses.
                aConfig._myDWPass = mCrypt.QuickDecrypt(aSetting.GetSetting("PASSWORD", "General"))

                aConfig._myGUID = aSetting.GetSetting("FILECABINET", "General")
                aConfig._myWB = aSetting.GetSetting("WEBBASKETNAME", "General")
                aConfig._myWBGUID = aSetting.GetSetting("WEBBASKET", "General")

                aConfig._myDialogID = aSetting.GetSetting("STOREDIALOG", "General")
                aConfig._MailFormat = CInt(IIf(aSetting.GetSetting("MAILFORMAT", "General") = "", 0, aSetting.GetSetting("MAILFORMAT", "General")))

                aConfig._SaveMail = aSetting.GetSetting("STOREMAIL", "General").ToUpper.Contains("TRUE")

                aConfig._SaveAttachments = aSetting.GetSetting("STOREATTACHMENT", "General").ToUpper.Contains("TRUE")

                aConfig._UseAttachmentSearchPattern = aSetting.GetSetting("USEFILTER", "General").ToUpper.Contains("TRUE")
                aConfig._AttachmentSearchPattern = aSetting.GetSetting("ATTACHMENTFILTER", "General")

                aConfig._DeleteMail = aSetting.GetSetting("DELETEMAIL", "General").ToUpper.Contains("TRUE")
                aConfig._StripMail = aSetting.GetSetting("STRIPMAIL", "General").ToUpper.Contains("TRUE")

                aConfig._DoneMailPrefix = aSetting.GetSetting("MARKMAIL", "General")

                aConfig._ShowOnlyOkCLose = aSetting.GetSetting("OKCLOSEONLY", "General").ToUpper.Contains("TRUE")
                aConfig._GetAddressBookEntries = aSetting.GetSetting("USEADDRESSBOOK", "General").ToUpper.Contains("TRUE")
                aConfig._AddressBookPath = aSetting.GetSetting("ADDRESSBOOKPATH", "General")

                aConfig._UseTimeInDate = aSetting.GetSetting("TIMEINDATE", "General").ToUpper.Contains("TRUE")


                aConfig._DoPreview = aSetting.GetSetting("PREVIEWMAIL", "General").ToUpper.Contains("TRUE")
                aConfig._KeepValues = aSetting.GetSetting("KEEPVALUES", "General").ToUpper.Contains("TRUE")

                aConfig._preventSelection = aSetting.GetSetting("PREVENTSELECTION", "General").ToUpper.Contains("TRUE")
                aConfig._CheckDoubleEntries = aSetting.GetSetting("CHECKDOUBLE", "General").ToUpper.Contains("TRUE")

                aConfig._storeSeperate = aSetting.GetSetting("SEPERATEFILES", "General").ToUpper.Contains("TRUE")
                aConfig._StoreOnSend = aSetting.GetSetting("STOREONSEND", "General").ToUpper.Contains("TRUE")

                aConfig._stampLayer = aSetting.GetSetting("STAMPLAYER", "General")
                aConfig._stampXY = aSetting.GetSetting("STAMPXY", "General")
                aConfig._stampName = aSetting.GetSetting("STAMPNAME", "General")

                aConfig._SkipNonPDF = aSetting.GetSetting("SKIPONNONPDFATTACHMENT", "General").ToUpper.Contains("TRUE")
                aConfig._SkipNonOne = aSetting.GetSetting("SKIPONMULTIPLEATTACHMENTS", "General").ToUpper.Contains("TRUE")

                aConfig._MailAtEnd = aSetting.GetSetting("MAILATEND", "General").ToUpper.Contains("TRUE")

                aConfig._UseOldSmtp = aSetting.GetSetting("OLDMAPI", "General").ToUpper.Contains("TRUE")

                aConfig._doNotEdit = aSetting.GetSetting("DONOTEDITMAIL", "General").ToUpper.Contains("TRUE")

                aConfig._monitorSubFolders = aSetting.GetSetting("MONITORSUBFOLDERS", "General").ToUpper.Contains("TRUE")

                ' MINATTACHSIZE is the one setting whose bad number only falls back to 0 instead
                ' of ending the load.
                Dim s As String = aSetting.GetSetting("MINATTACHSIZE", "General")
                Try
                    aConfig._minAttachSize = CInt(s)
                Catch ex As Exception
                    aConfig._minAttachSize = 0
                End Try

                If aSetting.GetSetting("NEWFOLDERMONITOR", "General").ToUpper.Contains("TRUE") Then
                    _newFolderMonitor = True

                End If

                aConfig._keepUnstoredAttachments = aSetting.GetSetting("SKIPATTACHMENTSSILENT", "General").ToUpper.Contains("TRUE")

                aConfig._keepEntriesAfterRobotStore = aSetting.GetSetting("ALWAYSKEEPVALUES", "General").ToUpper.Contains("TRUE")
                ' Upper-cased here so later comparisons need not care about case.
                aConfig._onlySelectives = aSetting.GetSetting("ALWAYSSELECTIVE", "General").ToUpper

                If aSetting.GetSetting("SKIPCONFIGMAIL", "General").ToUpper.Contains("TRUE") Then
                    _DontSearchConfigMail = True
                End If

                aConfig._convertG4Pdf = aSetting.GetSetting("CONVERTPDF", "General").ToUpper.Contains("TRUE")

                ' Defaults to True: only a value containing FALSE turns it off, so an empty
                ' setting keeps URLs in the body.
                If aSetting.GetSetting("URLINBODY", "General").ToUpper.Contains("FALSE") Then
                    aConfig._URLinBody = False
                Else
                    aConfig._URLinBody = True
                End If

                If aConfig._StoreOnSend Then
                    storeOnSend = True
                End If

                aConfig._CheckFoldersOnStartup = aSetting.GetSetting("CHECKONSTART", "General").ToUpper.Contains("TRUE")
                If aSetting.GetSetting("AUTOSORT", "General").ToUpper.Contains("FALSE") Then
                    aConfig._AutoSort = False
                Else
                    aConfig._AutoSort = True
                End If

                aConfig._reloadAllSql = aSetting.GetSetting("RELOADALLSQL", "General").ToUpper.Contains("TRUE")
                aConfig._disableResultListOnSql = aSetting.GetSetting("NODWRLONSQL", "General").ToUpper.Contains("TRUE")

                aConfig._UseWebCLient = aSetting.GetSetting("USEWEBCLIENT", "General").ToUpper.Contains("TRUE")
                aConfig._WebCLientURL = aSetting.GetSetting("WEBCLIENTURL", "General")
                ' Once any file turns _newSMTP off, later files cannot turn it on again, because
                ' the check only runs while it is still True.
                If _newSMTP Then _newSMTP = Not aSetting.GetSetting("CLASSICSMTP", "General").ToUpper.Contains("TRUE")
                aConfig._SkipSilent = aSetting.GetSetting("SKIPSILENT", "General").ToUpper.Contains("TRUE")
                aConfig._SkipInternal = aSetting.GetSetting("SKIPINTERNAL", "General").ToUpper.Contains("TRUE")

                If aSetting.GetSetting("HIDESELECTIVE", "General").ToUpper.Contains("FALSE") Then
                    aConfig._hideSelective = False
                Else
                    aConfig._hideSelective = True
                End If
                aConfig._robotStore = aSetting.GetSetting("ROBOTSTORE", "General").ToUpper.Contains("TRUE")
                aConfig._robotStoreSkip = aSetting.GetSetting("ROBOTSTORESKIP", "General").ToUpper.Contains("TRUE")

                aConfig._ConvertG4 = aSetting.GetSetting("CONVERTG4", "General").ToUpper.Contains("TRUE")

                Dim sSQL As String = ""
                sSQL = aSetting.GetSetting("LIMITSQLRESULTS", "General")
                ' IsNumeric guards the conversion, so a missing or bad limit keeps the previous
                ' value rather than throwing.
                If IsNumeric(sSQL) Then
                    limitSQL = CInt(sSQL)
                End If
                SuperSilent = aSetting.GetSetting("SUPERSILENT", "General").ToUpper.Contains("TRUE")

                Dim sResult As String = ""
                sResult = aSetting.GetSetting("LIMITRESULTLISTS", "General")
                If IsNumeric(sResult) Then
                    limitResultList = CInt(sResult)
                End If


                aConfig._SubjectKeyStart = aSetting.GetSetting("SUBJECTKEYSTART", "General")
                aConfig._SubjectKeyEnd = aSetting.GetSetting("SUBJECTKEYEND", "General")
                aConfig._SubjectKeyField = aSetting.GetSetting("SUBJECTKEYFIELD", "General")
                aConfig._BodyKeyStart = aSetting.GetSetting("BODYKEYSTART", "General")
                aConfig._BodyKeyEnd = aSetting.GetSetting("BODYKEYEND", "General")
                aConfig._BodyKeyField = aSetting.GetSetting("BODYKEYFIELD", "General")

                ' BACKCOLOR is copied as text. Nothing in the Try block can fail, so the Catch
                ' fallback is not reached.
                Dim sX As String = aSetting.GetSetting("BACKCOLOR", "General")
                If sX <> "" Then
                    Try
                        aConfig._colorOnMandatory = sX
                    Catch ex As Exception
                        aConfig._colorOnMandatory = "white"
                    End Try


                Else
                    aConfig._colorOnMandatory = "white"
                End If

                ' Shared across configs, so the last file's USESSPI decides.
                _useSSPI = aSetting.GetSetting("USESSPI", "General").ToUpper.Contains("TRUE")

                If aSetting.GetSetting("LANGUAGE", "General") <> "" Then
                    isoLang = CByte(aSetting.GetSetting("LANGUAGE", "General"))
                    Try
                        ' The language is also written to HKCU so that ChangeLanguage picks it up.
                        My.Computer.Registry.CurrentUser.CreateSubKey(sRegopath).SetValue("Language", CStr(isoLang), Microsoft.Win32.RegistryValueKind.String)
                    Catch
                    End Try

                End If

                If aSetting.GetSetting("TABNAME", "General") <> "" Then


                    Dim sTabName As String = aSetting.GetSetting("TABNAME", "General")
                    Try
                        ' The tab name is only passed on through HKCU and is not kept in aConfig.
                        My.Computer.Registry.CurrentUser.CreateSubKey(sRegopath).SetValue("TabName", sTabName, Microsoft.Win32.RegistryValueKind.String)
                    Catch
                    End Try

                End If

                If aSetting.GetSetting("CHECKFORUPDATE", "General").ToUpper.Contains("TRUE") Then
                    Try
                        My.Computer.Registry.CurrentUser.CreateSubKey(sRegopath).SetValue("AutoUpdate", "TRUE", Microsoft.Win32.RegistryValueKind.String)
                    Catch ex As Exception
                    End Try

                End If

                Dim i As Integer = 1
                Dim sFolder As String
                ' FOLDER1 to FOLDER99 are read. A gap ends the list, so folders numbered after a
                ' missing one are ignored.
                Do While i < 100
                    sFolder = ""
                    sFolder = aSetting.GetSetting("FOLDER" & i, "MonitoredFolders")
                    If sFolder = "" Then Exit Do
                    aConfig._FoldersToMonitor.Add(sFolder)
                    i += 1
                Loop

                ' aConfig is created fresh above, so this Clear acts on an empty list.
                If Not aConfig._KeepValues Then aConfig.myFields.Clear()

                ' Entries are separated by semicolons, and empty entries from doubled or trailing
                ' separators are skipped.
                Dim FieldList() As String = Split(aSetting.GetSetting("FIELDS", "General"), ";")
                Dim isStoreMask As Boolean = False
                For Each FieldEntry As String In FieldList
                    If FieldEntry <> "" Then
                        ' Each field's section is "myField" plus its entry with spaces turned into
                        ' underscores; for example, "Doc Date" is read from section
                        ' "myFieldDoc_Date".
                        FieldEntry = Replace(FieldEntry, " ", "_")
                        Dim aField As New myDocuWare.DocuWareField

                        aField._FieldName = aSetting.GetSetting("NAME", "myField" & FieldEntry)
                        aField._FieldLabel = aSetting.GetSetting("LABEL", "myField" & FieldEntry)

                        ' CInt throws on text it cannot convert, and that reaches the outer
                        ' handler, which stops loading this and all later files.
                        aField._ValueMailProp = CInt(aSetting.GetSetting("MAILPROPREC", "myField" & FieldEntry))
                        aField._ValueMailPropSent = CInt(aSetting.GetSetting("MAILPROPSENT", "myField" & FieldEntry))
                        aField._ValueFixed = aSetting.GetSetting("FIXEDVALUE", "myField" & FieldEntry)
                        aField._ValueFixedSent = aSetting.GetSetting("FIXEDVALUESENT", "myField" & FieldEntry)

                        aField._SQLQuery = aSetting.GetSetting("SQLQUERY", "myField" & FieldEntry)
                        aField._SQLConnection = mCrypt.QuickDecrypt(aSetting.GetSetting("SQLCONNECTION", "myField" & FieldEntry))
                        aField._SQLType = aSetting.GetSetting("SQLTYPE", "myField" & FieldEntry)
                        aField._SQLonEnter = aSetting.GetSetting("SQLONENTER", "myField" & FieldEntry).ToUpper.Contains("TRUE")

                        aField._IsNotSelektiv = aSetting.GetSetting("NOTSELECTIVE", "myField" & FieldEntry).ToUpper.Contains("TRUE")
                        aField._IsOnlySelectList = aSetting.GetSetting("ONLYSELECTLIST", "myField" & FieldEntry).ToUpper.Contains("TRUE")
                        ' A field filled with the mail's hash must not be edited or selected, so
                        ' both flags are forced here, whatever READONLY and NOTSELECTIVE say.
                        If aField._ValueMailProp = GetMailPropertyValue.DocuWare_Idx Or aField._ValueMailPropSent = GetMailPropertyValue.DocuWare_Idx Then
                            aField._IsReadOnly = True
                            aField._IsNotSelektiv = True
                        Else
                            aField._IsReadOnly = aSetting.GetSetting("READONLY", "myField" & FieldEntry).ToUpper.Contains("TRUE")
                        End If

                        aField._IsStorageMask = aSetting.GetSetting("STORAGEMASK", "myField" & FieldEntry).ToUpper.Contains("TRUE")
                        ' Fields not shown in the storage mask are always non-selective.
                        If Not (aField._IsStorageMask) Then
                            aField._IsNotSelektiv = True
                        End If
                        If aField._IsStorageMask Then
                            ' One storage-mask field is enough to make _ShowForm True for the
                            ' whole config.
                            isStoreMask = True
                        End If

                        aField._IsMustBeFilled = aSetting.GetSetting("MUSTBEFILLED", "myField" & FieldEntry).ToUpper.Contains("TRUE")
                        aField._IsDate = aSetting.GetSetting("ISDATE", "myField" & FieldEntry).ToUpper.Contains("TRUE")
                        aField._IsKeyWord = aSetting.GetSetting("ISKEYWORD", "myField" & FieldEntry).ToUpper.Contains("TRUE")
                        Try
                            ' A missing or bad LENGTH keeps the field's default. Only a positive
                            ' length marks the config as using the newer properties.
                            aField._fieldLength = CInt(aSetting.GetSetting("LENGTH", "myField" & FieldEntry))
                            If aField._fieldLength > 0 Then
                                aConfig._newPropsSet = True
                            End If
                        Catch ex As Exception
                        End Try

                        Try
                            aField._RegEx = aSetting.GetSetting("REGEX", "myField" & FieldEntry)
                        Catch ex As Exception
                        End Try

                        Try
                            aField._RegExError = aSetting.GetSetting("REGEXERROR", "myField" & FieldEntry)
                        Catch ex As Exception
                        End Try


                        Try
                            ' A missing or bad DWTYPE leaves the field's default type.
                            aField._dwFieldType = CInt(aSetting.GetSetting("DWTYPE", "myField" & FieldEntry))
                        Catch ex As Exception
                        End Try

                        aConfig.myFields.Add(aField)

                    End If
                Next
                If isStoreMask Then aConfig._ShowForm = True
                ' The name set here is what SetCurrentConfig(String) matches against.
                aConfig._configName = Path.GetFileNameWithoutExtension(_file.FullName)
                _myConfigs.Add(aConfig)
            Next

        Catch ex As Exception
            ' The exception is logged only when _dL is True. Either way the caller sees no error.
            If _dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads Language from HKCU, preferring MailConnect3, and maps 0 to de-DE, 1 to en-GB and 2 to
    ''' en-US. Any other value keeps "de". If neither key exists, isoLang keeps its current value.
    ''' The value is then written back to HKCU, myCult is set, and the culture name is returned.
    ''' </summary>
    Friend Function ChangeLanguage() As String
        Dim sLang As String = "de"
        Dim sRegopath As String = "SOFTWARE\MailConnect"
        Try
            Dim rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False)
            If Not rKey Is Nothing Then
                sRegopath = "SOFTWARE\MailConnect3"
                ' A Language value that is missing converts to 0 through CByte, giving de-DE. A
                ' value CByte cannot convert throws into the Catch below.
                isoLang = CByte(rKey.GetValue("Language"))
            Else
                rKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect", False)
                If Not rKey Is Nothing Then
                    isoLang = CByte(rKey.GetValue("Language"))
                End If
            End If
        Catch
            ' Fallback from the UI culture. "DE-AT" starts with DE and gives 0, "EN-US" gives 2,
            ' and anything else, such as "FR-FR", gives 1.
            Dim sCurName As String = My.Application.UICulture.Name.ToUpper
            If sCurName.StartsWith("DE") Then
                isoLang = 0
            ElseIf sCurName = "EN-US" Then
                isoLang = 2
            Else
                isoLang = 1
            End If
        End Try

        Select Case isoLang
            Case 0
                sLang = "de-DE"
            Case 1
                sLang = "en-GB"
            Case 2
                sLang = "en-US"
        End Select

        Try
            cLogger.log("Culture=" & sLang)
            ' Writes to MailConnect3 only when that HKCU key already existed. Otherwise the value
            ' goes to the older key.
            My.Computer.Registry.CurrentUser.CreateSubKey(sRegopath).SetValue("Language", CStr(isoLang), Microsoft.Win32.RegistryValueKind.String)
        Catch
        End Try

        myCult = New Globalization.CultureInfo(sLang)

        Return sLang
    End Function

    ''' <summary>
    ''' Returns False when the library in the application folder is missing or older than the one
    ''' under _gapiPath, which signals that UpdateGAPI should copy. Returns True when there is no
    ''' source library to compare or any read fails. _gapiPath is joined to the file name directly,
    ''' so it must end with a backslash.
    ''' </summary>
    Friend Function GapiVersionCurrent() As Boolean
        Try
            Dim s As String = ""
            s = My.Application.Info.DirectoryPath & "\docuware.gapi.dll"

            Dim versionInfo As System.Diagnostics.FileVersionInfo
            If System.IO.File.Exists(s) Then
                versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(s)
            Else
                Return False
            End If

            Dim sNew As String = ""
            sNew = _gapiPath & "docuware.gapi.dll"
            Dim versionInfoNew As System.Diagnostics.FileVersionInfo
            If System.IO.File.Exists(sNew) Then
                versionInfoNew = System.Diagnostics.FileVersionInfo.GetVersionInfo(sNew)
            Else
                Return True
            End If

            ' Compared part by part, so a large build or private part never counts as a higher
            ' minor or major version.
            Dim oldVersion As New Version(versionInfo.FileMajorPart, versionInfo.FileMinorPart, versionInfo.FileBuildPart, versionInfo.FilePrivatePart)

            ' Built the same way from the copy under _gapiPath.
            Dim newVersion As New Version(versionInfoNew.FileMajorPart, versionInfoNew.FileMinorPart, versionInfoNew.FileBuildPart, versionInfoNew.FilePrivatePart)


            If oldVersion < newVersion Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Copies every file from _gapiPath into the application folder, overwriting existing files.
    ''' The library's .settings file is the exception: it is copied only when no local one exists,
    ''' so local settings are kept. A file that fails to copy is skipped, and copying continues.
    ''' </summary>
    Friend Sub UpdateGAPI()
        Try
            Dim s As String = ""
            s = _gapiPath

            If s = "" Then Exit Sub

            Dim sBase As String = My.Application.Info.DirectoryPath & "\"

            If Directory.Exists(s) Then
                Dim _dir As DirectoryInfo = New DirectoryInfo(s)
                Dim _file As FileInfo
                Dim _files() As FileInfo = _dir.GetFiles()
                For Each _file In _files
                    Try
                        ' The name test ignores case. Both conditions must hold to skip the copy.
                        If Not (_file.Name.ToLower = "docuware.gapi.dll.settings" And File.Exists(My.Application.Info.DirectoryPath & "\docuware.gapi.dll.settings")) Then
                            File.Copy(_file.FullName, My.Application.Info.DirectoryPath & "\" & _file.Name, True)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If

        Catch

        End Try
    End Sub


    ''' <summary>
    ''' Reads the GAPIPath that the settings page or a configuration mail stored. LoadConfigs only
    ''' fills _gapiPath while it is empty, so without a stored path the first GAPIPATH of a reload
    ''' takes effect.
    ''' </summary>
    Friend Sub GetGAPIPath()

        ' Cleared first, so if the key is missing, the Nothing key throws, and the path stays
        ' empty for LoadConfigs to fill.
        _gapiPath = ""
        Try
            _gapiPath = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect", False).GetValue("GAPIPath", "")
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Shared by LoadConfigs, GapiVersionCurrent and UpdateGAPI.
    ''' </summary>
    Friend _gapiPath As String
    ''' <summary>
    ''' Folder LoadConfigs scans, set by GetConfigPath with %USERNAME% already expanded.
    ''' </summary>
    Friend _configPath As String = ""
    Friend licOrg As String = ""
    Friend _FilesToSave As New ArrayList()
    ''' <summary>
    ''' Set from USESSPI on every load, so the last file decides.
    ''' </summary>
    Friend _useSSPI As Boolean = False

    ''' <summary>
    ''' Reads ConfigPath from HKLM and then HKCU; bReset skips HKLM. Failing both, it uses
    ''' AppData\MailConnect3\ if that exists, otherwise AppData\MailConnect\, which it creates. The
    ''' chosen path is stored back to HKCU and then expanded into _configPath.
    ''' </summary>
    Friend Sub GetConfigPath(Optional ByVal bReset As Boolean = False)
        Dim s As String = ""

        Dim sRegopath As String = "SOFTWARE\MailConnect"
        Try
            ' Both hives use the MailConnect3 key name only when HKLM has that key. An HKCU-only
            ' MailConnect3 key is not read here.
            If Not My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect3", False) Is Nothing Then
                sRegopath = "SOFTWARE\MailConnect3"
            End If
        Catch ex As Exception
        End Try

        If Not bReset Then
            Try
                Dim rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey(sRegopath, False)
                If Not rKey Is Nothing Then
                    s = rKey.GetValue("ConfigPath")
                    If s <> "" Then
                        If Directory.Exists(s) Then
                            If Not s.EndsWith("\") Then s += "\"
                        End If
                    End If
                End If

            Catch ex As Exception
            End Try

        End If

        If s = "" Then
            Try
                Dim rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey(sRegopath, False)
                If Not rKey Is Nothing Then
                    s = rKey.GetValue("ConfigPath")
                    If s <> "" Then
                        If Directory.Exists(s) Then
                            If Not s.EndsWith("\") Then s += "\"
                        End If
                    End If
                End If

            Catch ex As Exception
            End Try

        End If

        Try
            If s = "" Then
                If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\") Then
                    If Not Directory.Exists(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\") Then
                        ' Only the older folder is ever created. MailConnect3 is used only when it
                        ' already exists.
                        Directory.CreateDirectory(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\")
                    End If

                    s = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect\"
                Else
                    s = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MailConnect3\"
                End If


            End If
        Catch ex As Exception
        End Try

        Try
            ' The path is saved only when the HKCU key already exists. CreateSubKey then just
            ' opens it for writing.
            If Not My.Computer.Registry.CurrentUser.OpenSubKey(sRegopath, False) Is Nothing Then
                My.Computer.Registry.CurrentUser.CreateSubKey(sRegopath).SetValue("ConfigPath", s, Microsoft.Win32.RegistryValueKind.String)
            End If
        Catch
        End Try


        ' Expansion happens after the write-back, so the registry keeps the %USERNAME% placeholder
        ' and other users on the machine get their own folder.
        s = Replace(s, "%USERNAME%", Environment.UserName, 1, -1, CompareMethod.Text)

        _configPath = s
    End Sub

    ''' <summary>
    ''' The loop does not stop at the first hit, so with duplicate names the last matching config
    ''' wins. With no match, _currentConfig is left as it was.
    ''' </summary>
    Friend Sub SetCurrentConfig(ByVal sConfig As String)
        For Each c As aConfig In _myConfigs
            If c._configName = sConfig Then
                _currentConfig = c
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same matching as the String overload, against the lower-case hyphenated text of the Guid.
    ''' </summary>
    Friend Sub SetCurrentConfig(ByVal sConfig As Guid)
        For Each c As aConfig In _myConfigs
            If c._configGUID = sConfig.ToString Then
                _currentConfig = c
            End If
        Next
    End Sub
#End Region

#Region "Update"
    ''' <summary>
    ''' WithEvents lets gotUpdate handle CheckForUpdateCompleted.
    ''' </summary>
    Friend WithEvents myUpdateController As New Kjs.AppLife.Update.Controller.UpdateController()
    Friend sLic As String = ""

    ''' <summary>
    ''' Configures the update controller, then starts an asynchronous check only when AutoUpdate
    ''' reads TRUE in any case. HKLM is read after HKCU, so whenever an HKLM key exists, its value,
    ''' even a missing one, replaces the user's choice.
    ''' </summary>
    Friend Sub SetUpdateController()
        myUpdateController.ApplicationId = New System.Guid("00000000-0000-0000-0000-000000000000")
        myUpdateController.PublicKeyToken = "<RSAKeyValue><Modulus>YOUR_UPDATE_PUBLIC_KEY_MODULUS</Modulus><Exponent>YOUR_UPDATE_PUBLIC_KEY_EXPONENT</Exponent></RSAKeyValue>"

        Dim sReg As String
        Try
            Dim rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect3", False)
            If Not rKey Is Nothing Then
                sReg = rKey.GetValue("InstallType")
            Else
                rKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect", False)
                If Not rKey Is Nothing Then
                    sReg = rKey.GetValue("InstallType")
                End If
            End If
        Catch
        End Try
        ' Default location. It is replaced below when an UpdatePath under HKCU names an existing
        ' directory.
        myUpdateController.UpdateLocation = "http://updates.example/downloads/updates/MailConnect/"
        myUpdateController.Version = My.Application.Info.Version
        myUpdateController.BypassProxyOnLocal = True
        myUpdateController.ElevationType = Kjs.AppLife.Update.Controller.UpdateElevationType.Parameter
        Try
            Dim rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False)
            Dim sT As String
            If Not rKey Is Nothing Then
                sT = rKey.GetValue("UpdatePath")
                If sT <> "" Then
                    ' An UpdatePath that does not exist is ignored, and the default location
                    ' stays.
                    If Directory.Exists(sT) Then
                        If Not sT.EndsWith("\") Then sT += "\"
                        myUpdateController.UpdateLocation = sT
                    End If
                End If
            Else
                rKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect", False)
                If Not rKey Is Nothing Then
                    sT = rKey.GetValue("UpdatePath")
                    If sT <> "" Then
                        If Directory.Exists(sT) Then
                            If Not sT.EndsWith("\") Then sT += "\"
                            myUpdateController.UpdateLocation = sT
                        End If

                    End If
                End If
            End If
        Catch
        End Try
        Dim sR As String = ""
        Try
            Dim rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect3", False)
            If Not rKey Is Nothing Then
                sR = rKey.GetValue("AutoUpdate")
            Else
                rKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\MailConnect", False)
                If Not rKey Is Nothing Then
                    sR = rKey.GetValue("AutoUpdate")
                End If
            End If
        Catch
        End Try

        ' Runs after the HKCU read and overrides it. A missing HKLM AutoUpdate under an existing
        ' key sets sR to Nothing, which suppresses the check.
        Try
            Dim rKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect3", False)
            If Not rKey Is Nothing Then
                sR = rKey.GetValue("AutoUpdate")
            Else
                rKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\MailConnect", False)
                If Not rKey Is Nothing Then
                    sR = rKey.GetValue("AutoUpdate")
                End If
            End If
        Catch
        End Try


        ' Guards the ToUpper call when no key or value was found.
        If sR IsNot Nothing Then

            If sR.ToUpper = "TRUE" Then
                myUpdateController.CheckForUpdateAsync()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs when the asynchronous check completes. A True result starts the interactive update, and
    ''' any exception from it is ignored.
    ''' </summary>
    Friend Sub gotUpdate(ByVal sender As Object, ByVal e As Kjs.AppLife.Update.Controller.CheckForUpdateCompletedEventArgs) Handles myUpdateController.CheckForUpdateCompleted
        Try
            If e.Result Then
                myUpdateController.UpdateInteractive()
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "PDF"


#End Region

    ' Returns the MD5 string
    Public Function getMD5(ByVal filepath As String) As String
        ' FileShare.ReadWrite lets a file that another process holds open for writing still be
        ' read. The key is 32 lower-case hex digits followed by the length in decimal; for
        ' example, a 1234-byte file gives its hash plus "1234".
        Using fs As New FileStream(filepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using [MD5] As New System.Security.Cryptography.MD5CryptoServiceProvider
                Return ByteArrayToString([MD5].ComputeHash(fs)) & fs.Length
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Formats each byte as two upper-case hex digits and lower-cases the result; for example, byte
    ''' 171 gives "AB" and then "ab". An empty array gives an empty string.
    ''' </summary>
    Private Function ByteArrayToString(ByVal arrInput() As Byte) As String
        Dim sb As New StringBuilder(arrInput.Length * 2)
        For i As Integer = 0 To arrInput.Length - 1
            sb.Append(arrInput(i).ToString("X2"))
        Next
        Return sb.ToString().ToLower
    End Function
    ''' <summary>
    ''' Set by ChangeLanguage to the culture named there.
    ''' </summary>
    Friend myCult As Globalization.CultureInfo
End Module

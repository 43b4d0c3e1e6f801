' Looks up the SMTP address behind an Outlook or Exchange address, either through the Outlook
' object model or through Extended MAPI reached by P/Invoke and hand-declared COM interfaces. The
' object-model functions ask an AddressEntry or MailItem for its Exchange user's primary SMTP
' address, or read the SMTP property through PropertyAccessor. GetSMTPAddress takes a name string
' and gets an address book from GetAddrBook. It resolves the name with ResolveName, opens the
' matched entry and scans its proxy addresses for the one prefixed "SMTP:". GetAddrBook leaves
' MAPI initialized and hands its caller both the returned interface and the matching
' MAPIUninitialize, while GetMAPIProp opens and closes its own initialization around one
' HrGetOneProp read.
Imports System.Runtime.InteropServices

Module mMAPI

#Region "API Functions"
    ''' <summary>
    ''' Groups the MAPI32 entry points with the tag, type and flag values the functions below pass
    ''' to them. Each EntryPoint is the decorated stdcall export name, where the number after @ is
    ''' the byte size of the arguments; for example, 12 for the three 4-byte arguments of
    ''' HrGetOneProp and 20 for the five of MAPILogonEx.
    ''' </summary>
    Friend Class MAPI
        ' The MAPI name spaces and interfaces are Platform SDK programming (under
        ' C++); we must resort to some P/Invokes to use the exported Windows
        ' API's.
        <DllImport("MAPI32.DLL", EntryPoint:="HrGetOneProp@12", CharSet:=CharSet.Ansi)>
        Public Shared Function HrGetOneProp(ByVal pmp As IntPtr, ByVal ulPropTag As Integer, ByRef ppProp As IntPtr) As Integer
        End Function
        ''' <summary>
        ''' Memory allocated here goes back through MAPIFreeBuffer; GetSMTPAddress uses it for the
        ''' property array that ResolveName may free and replace with its own.
        ''' </summary>
        <DllImport("MAPI32.DLL", EntryPoint:="MAPIAllocateBuffer@8", CharSet:=CharSet.Ansi)>
        Public Shared Function MAPIAllocateBuffer(ByVal cbSize As UInteger, ByRef lppBuffer As IntPtr) As Integer
        End Function
        <DllImport("MAPI32.DLL", EntryPoint:="MAPIFreeBuffer@4", CharSet:=CharSet.Ansi)>
        Public Shared Sub MAPIFreeBuffer(ByVal lpBuffer As IntPtr)
        End Sub
        ''' <summary>
        ''' Each successful MAPIInitialize is paired with one MAPIUninitialize: GetMAPIProp tracks
        ''' this in mapiInit, and GetAddrBook either undoes it itself or leaves it to the caller
        ''' that receives the address book.
        ''' </summary>
        <DllImport("MAPI32.DLL", EntryPoint:="MAPIInitialize@4", CharSet:=CharSet.Ansi)>
        Public Shared Function MAPIInitialize(ByVal lpMapiInit As IntPtr) As Integer
        End Function
        <DllImport("MAPI32.DLL", EntryPoint:="MAPIUninitialize@0", CharSet:=CharSet.Ansi)>
        Public Shared Sub MAPIUninitialize()
        End Sub
        ''' <summary>
        ''' Profile name and password are marshalled as wide strings; GetAddrBook passes Nothing for
        ''' both and lets the flags pick a shared or default-profile session. The session comes back
        ''' as a raw IUnknown pointer in lppSession, which the caller must Release.
        ''' </summary>
        <DllImport("MAPI32.DLL", EntryPoint:="MAPILogonEx@20", CharSet:=CharSet.Ansi)>
        Public Shared Function MAPILogonEx(ByVal ulUIParam As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszProfileName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszPassword As String, ByVal flFlags As UInteger, ByRef lppSession As IntPtr) As Integer
        End Function

        ' C++ Macro Constants
        Public Shared ReadOnly S_OK As UInteger = 0
        ''' <summary>
        ''' Or-ing MV_FLAG into a base type gives its multi-valued form, so PT_MV_TSTRING below is
        ''' &amp;H1000 Or &amp;H1E = &amp;H101E.
        ''' </summary>
        Public Shared ReadOnly MV_FLAG As UInteger = &H1000
        ''' <summary>
        ''' A property type sits in the low 16 bits of a property tag, and the property ID sits in
        ''' the high 16 bits.
        ''' </summary>
        Public Shared ReadOnly PT_UNSPECIFIED As UInteger = 0
        Public Shared ReadOnly PT_NULL As UInteger = 1
        Public Shared ReadOnly PT_I2 As UInteger = 2
        Public Shared ReadOnly PT_LONG As UInteger = 3
        Public Shared ReadOnly PT_R4 As UInteger = 4
        Public Shared ReadOnly PT_DOUBLE As UInteger = 5
        Public Shared ReadOnly PT_CURRENCY As UInteger = 6
        Public Shared ReadOnly PT_APPTIME As UInteger = 7
        Public Shared ReadOnly PT_ERROR As UInteger = 10
        Public Shared ReadOnly PT_BOOLEAN As UInteger = 11
        Public Shared ReadOnly PT_OBJECT As UInteger = 13
        Public Shared ReadOnly PT_I8 As UInteger = 20
        Public Shared ReadOnly PT_STRING8 As UInteger = &H1E
        Public Shared ReadOnly PT_UNICODE As UInteger = &H1F
        Public Shared ReadOnly PT_SYSTIME As UInteger = &H40
        Public Shared ReadOnly PT_CLSID As UInteger = &H48
        Public Shared ReadOnly PT_BINARY As UInteger = &H102
        Public Shared ReadOnly PT_MV_TSTRING As UInteger = MV_FLAG Or PT_STRING8

        ''' <summary>
        ''' Each tag is its ID in the high word Or-ed with a type; PR_SENDER_ADDRTYPE, for instance,
        ''' is &amp;H0C1E001E. The _W forms differ only in the type, &amp;H1F in place of &amp;H1E,
        ''' which selects a Unicode string.
        ''' </summary>
        Public Shared ReadOnly PR_SENDER_ADDRTYPE As UInteger = PT_STRING8 Or &HC1E0000
        Public Shared ReadOnly PR_SENDER_EMAIL_ADDRESS As UInteger = PT_STRING8 Or &HC1F0000
        Public Shared ReadOnly PR_SENDER_NAME As UInteger = PT_STRING8 Or &HC1A0000 '&h0C1A001E
        Public Shared ReadOnly PR_ADDRTYPE As UInteger = PT_STRING8 Or &H30020000
        Public Shared ReadOnly PR_ADDRTYPE_W As UInteger = PT_UNICODE Or &H30020000
        Public Shared ReadOnly PR_EMAIL_ADDRESS As UInteger = PT_STRING8 Or &H30030000
        Public Shared ReadOnly PR_EMAIL_ADDRESS_W As UInteger = PT_UNICODE Or &H30030000
        Public Shared ReadOnly PR_DISPLAY_NAME As UInteger = PT_STRING8 Or &H30010000
        Public Shared ReadOnly PR_DISPLAY_NAME_W As UInteger = PT_UNICODE Or &H30010000
        Public Shared ReadOnly PR_ENTRYID As UInteger = PT_BINARY Or &HFFF0000
        ''' <summary>
        ''' The result is &amp;H800F101E, whose high bit is set. It is held as Integer because
        ''' HrGetOneProp takes an Integer tag, and a UInteger that large would overflow when
        ''' converted to Integer.
        ''' </summary>
        Public Shared ReadOnly PR_EMS_AB_PROXY_ADDRESSES As Integer = PT_MV_TSTRING Or &H800F0000
        ''' <summary>
        ''' This is &amp;H39FE001E, the same tag that GetSMTPSenderfromMail and GetSMTPfromExchange
        ''' name through the proptag schema string.
        ''' </summary>
        Public Shared ReadOnly PR_SMTP_ADDRESS As UInteger = PT_STRING8 Or &H39FE0000
        Public Shared ReadOnly PR_SMTP_ADDRESS_W As UInteger = PT_UNICODE Or &H39FE0000

        ''' <summary>
        ''' Logon flags combine with Or. GetAddrBook first asks with MAPI_EXTENDED Or
        ''' MAPI_ALLOW_OTHERS = &amp;H28, then with MAPI_EXTENDED Or MAPI_NEW_SESSION Or
        ''' MAPI_USE_DEFAULT = 32 + 2 + 64 = &amp;H62.
        ''' </summary>
        Public Shared ReadOnly MAPI_NEW_SESSION As UInteger = &H2
        Public Shared ReadOnly MAPI_FORCE_DOWNLOAD As UInteger = &H1000
        Public Shared ReadOnly MAPI_LOGON_UI As UInteger = &H1
        Public Shared ReadOnly MAPI_ALLOW_OTHERS As UInteger = &H8
        Public Shared ReadOnly MAPI_EXPLICIT_PROFILE As UInteger = 16 'x10
        Public Shared ReadOnly MAPI_EXTENDED As UInteger = 32 'x20
        Public Shared ReadOnly MAPI_SERVICE_UI_ALWAYS As UInteger = 8192 'x2000
        Public Shared ReadOnly MAPI_NO_MAIL As UInteger = 32768 'x8000
        Public Shared ReadOnly MAPI_USE_DEFAULT As UInteger = 64

        ''' <summary>
        ''' AB_NO_DIALOG goes to OpenAddressBook in GetAddrBook, and MAPI_DIALOG goes to ResolveName
        ''' in GetSMTPAddress.
        ''' </summary>
        Public Shared ReadOnly AB_NO_DIALOG As UInteger = &H1
        Public Shared ReadOnly MAPI_DIALOG As UInteger = &H8

        ''' <summary>
        ''' Kept as a string and turned into a Guid with Guid.Parse each time GetMAPIProp queries
        ''' for the interface.
        ''' </summary>
        Public Shared ReadOnly IID_IMAPIProp As String = "00020303-0000-0000-C000-000000000046"
    End Class
    ''' <summary>
    ''' Mirrors the first 16 bytes of a native SPropValue: the tag at 0, padding at 4 and the value
    ''' union at 8. In a 64-bit process the native struct is 24 bytes, so arrays of them are stepped
    ''' with cbProp in GetSMTPAddress, not with the size of this structure.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> Public Structure SPropValue
        Public ulPropTag As UInteger
        Public dwAlignPad As UInteger 'as a padding for 8-byte alignment
        ''' <summary>
        ''' These are the raw 8 bytes of the value union, and their meaning follows the type in
        ''' ulPropTag. The readers below take either its low 32 bits as a count or the whole field
        ''' as a string pointer.
        ''' </summary>
        Public Value As Long
    End Structure

#Region "IAddrBook COM Object"
    ''' <summary>
    ''' With InterfaceIsIUnknown the declaration order is the vtable order, so members must not be
    ''' reordered, and none may be added or removed in between. The first eleven, GetLastError
    ''' through GetIDsFromNames, are the IMAPIProp methods that IAddrBook inherits; OpenEntry onward
    ''' are its own.
    ''' </summary>
    <ComImportAttribute(), _
    ComVisibleAttribute(False), _
    InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown), _
    Guid("00020309-0000-0000-C000-000000000046")> _
    Public Interface IAddrBook
        Function GetLastError(ByVal hResult As Integer, ByVal ulFlags As UInt32, ByRef lppMAPIError As IntPtr) As Integer
        Function SaveChanges(ByVal ulFlags As UInt32) As Integer
        Function GetProps(ByVal lpPropTagArray As IntPtr, ByVal ulFlags As UInt32, ByRef lpcValues As UInt32, ByRef lppPropArray As IntPtr) As Integer
        Function GetPropList(ByVal ulFlags As UInt32, ByRef lppPropTagArray As IntPtr) As Integer
        Function OpenProperty(ByVal ulPropTag As UInt32, ByRef lpiid As Guid, ByVal ulInterfaceOptions As UInt32, ByVal ulFlags As UInt32, ByRef lppUnk As IntPtr) As Integer
        Function SetProps(ByVal cValues As UInt32, ByVal lpPropArray As IntPtr, ByRef lppProblems As IntPtr) As Integer
        Function DeleteProps(ByVal lpPropTagArray As IntPtr, ByRef lppProblems As IntPtr) As Integer
        Function CopyTo(ByVal ciidExclude As UInt32, ByRef rgiidExclude As Guid, ByVal lpExcludeProps As IntPtr, _
                        ByVal ulUIParam As UInt32, ByVal lpProgress As IntPtr, ByRef lpInterface As Guid, _
                        ByVal lpDestObj As IntPtr, ByVal ulFlags As UInt32, ByRef lppProblems As IntPtr) As Integer
        Function CopyProps(ByVal lpIncludeProps As IntPtr, ByVal ulUIParam As UInt32, _
                         ByVal lpProgress As IntPtr, ByRef lpInterface As Guid, ByVal lpDestObj As IntPtr, _
                         ByVal ulFlags As UInt32, ByRef lppProblems As IntPtr) As Integer
        Function GetNamesFromIDs(ByRef lppPropTags As IntPtr, ByRef lpPropSetGuid As Guid, ByVal ulFlags As UInt32, _
                           ByRef lpcPropNames As UInt32, ByRef lpppPropNames As IntPtr) As Integer
        Function GetIDsFromNames(ByVal cPropNames As UInt32, ByRef lppPropNames As IntPtr, _
                                     ByVal ulFlags As UInt32, ByRef lppPropTags As IntPtr) As Integer
        ''' <summary>
        ''' GetSMTPAddress passes IntPtr.Zero for lpInterface. The opened object comes back as a raw
        ''' pointer in lppUnk, which that caller frees with Marshal.Release.
        ''' </summary>
        Function OpenEntry(ByVal cbEntryID As UInt32, ByVal lpEntryID As IntPtr, ByVal lpInterface As IntPtr, ByVal ulFlags As UInt32, ByRef lpulObjType As UInt32, ByRef lppUnk As IntPtr) As Integer
        Function CompareEntryIDs(ByVal cbEntryID1 As UInt32, ByVal lpEntryID1 As IntPtr, ByVal cbEntryID2 As UInt32, ByVal lpEntryID2 As IntPtr, _
                               ByVal ulFlags As UInt32, ByRef lpulResult As UInt32) As Integer
        Function Advise(ByVal cbEntryID As UInt32, ByVal lpEntryID As IntPtr, ByVal ulEventMask As UInt32, ByVal lpAdviseSink As IntPtr, _
                      ByRef lpulConnection As UInt32) As Integer
        Function Unadvise(ByVal ulConnection As UInt32) As Integer
        Function CreateOneOff(<MarshalAs(UnmanagedType.LPWStr)> lpszName As String, <MarshalAs(UnmanagedType.LPWStr)> lpszAdrType As String, <MarshalAs(UnmanagedType.LPWStr)> lpszAddress As String, ByVal ulFlags As UInt32, ByRef lpcbEntryID As UInteger, ByRef lppEntryID As IntPtr) As Integer
        Function NewEntry(ByVal ulUIParam As UInt32, ByVal ulFlags As UInt32, ByVal cbEIDContainer As UInt32, ByVal lpEIDContainer As IntPtr, _
                        ByVal cbEIDNewEntryTpl As UInt32, ByVal lpEIDNewEntryTpl As IntPtr, ByRef lpcbEIDNewEntry As UInt32, _
                        ByRef lppEIDNewEntry As IntPtr) As Integer
        ''' <summary>
        ''' lpAdrList is an ADRLIST in unmanaged memory that the call reads and rewrites in place,
        ''' which is why GetSMTPAddress reads its entry back from the same block afterwards.
        ''' </summary>
        Function ResolveName(ByVal ulUIParam As UInt32, ByVal ulFlags As UInt32, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszNewEntryTitle As String, _
                           ByVal lpAdrList As IntPtr) As Integer
        Function Address(ByRef lpulUIParam As UInteger, ByVal lpAdrParms As IntPtr, ByRef lppAdrList As IntPtr) As Integer
        Function Details(ByRef lpulUIParam As UInteger, ByVal lpfnDismiss As IntPtr, ByVal lpvDismissContext As IntPtr, _
                       ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, ByVal lpfButtonCallback As IntPtr, _
                       ByVal lpvButtonContext As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszButtonText As String, ByVal ulFlags As UInteger) As Integer
        Function RecipOptions(ByVal ulUIParam As UInteger, ByVal ulFlags As UInteger, ByVal lpRecip As IntPtr) As Integer
        Function QueryDefaultRecipOpt(<MarshalAs(UnmanagedType.LPWStr)> ByVal lpszAdrType As String, ByVal ulFlags As UInteger, _
                                    ByRef lpcValues As UInteger, ByRef lppOptions As IntPtr) As Integer
        Function GetPAB(ByRef lpcbEntryID As UInteger, ByRef lppEntryID As IntPtr) As Integer
        Function SetPAB(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr) As Integer
        Function GetDefaultDir(ByRef lpcbEntryID As UInteger, ByRef lppEntryID As IntPtr) As Integer
        Function SetDefaultDir(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr) As Integer
        Function GetSearchPath(ByVal ulFlags As UInteger, ByRef lppSearchPath As IntPtr) As Integer
        Function SetSearchPath(ByVal ulFlags As UInteger, ByVal lpSearchPath As IntPtr) As Integer
        Function PrepareRecips(ByVal ulFlags As UInteger, ByVal lpSPropTagArray As IntPtr, ByVal lpRecipList As IntPtr) As Integer
    End Interface
#End Region
#Region "IMAPISession COM Object"
    ''' <summary>
    ''' The same vtable-order rule as IAddrBook applies here, but these methods follow IUnknown
    ''' directly. Of them, only OpenAddressBook is called, by GetAddrBook.
    ''' </summary>
    <ComImportAttribute(), _
    ComVisibleAttribute(False), _
    InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIUnknown), _
    Guid("00020300-0000-0000-C000-000000000046")> _
    Public Interface IMAPISession
        Function GetLastError(ByVal hResult As Integer, ByVal ulFlags As UInteger, ByRef lppMAPIError As IntPtr) As Integer
        Function GetMsgStoresTable(ByVal ulFlags As UInteger, ByRef lppTable As IntPtr) As Integer
        Function OpenMsgStore(ByVal ulUIParam As UInteger, ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, _
                             ByRef lpInterface As Guid, ByVal ulFlags As UInteger, ByRef lppMDB As IntPtr) As Integer
        ''' <summary>
        ''' The address book comes back as a raw pointer in lppAdrBook, not as a typed interface, so
        ''' the caller wraps it and releases the raw reference.
        ''' </summary>
        Function OpenAddressBook(ByVal ulUIParam As UInteger, ByVal lpInterface As IntPtr, ByVal ulFlags As UInteger, _
                              ByRef lppAdrBook As IntPtr) As Integer
        Function OpenProfileSection(ByRef lpUID As Guid, ByRef lpInterface As Guid, ByVal ulFlags As UInteger, _
                                  ByRef lppProfSect As IntPtr) As Integer
        Function GetStatusTable(ByVal ulFlags As UInteger, ByRef lppTable As IntPtr) As Integer
        Function OpenEntry(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, ByRef lpInterface As Guid, _
                                  ByVal ulFlags As UInteger, ByRef lpulObjType As UInteger, ByRef lppUnk As IntPtr) As Integer
        Function CompareEntryIDs(ByVal cbEntryID1 As UInteger, ByVal lpEntryID1 As IntPtr, ByVal cbEntryID2 As UInteger, _
                                  ByVal lpEntryID2 As IntPtr, ByVal ulFlags As UInteger, ByRef lpulResult As UInteger) As Integer

        Function Advise(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, ByVal ulEventMask As UInteger, _
                            ByVal lpAdviseSink As IntPtr, ByRef lpulConnection As UInteger) As Integer
        Function Unadvise(ByVal ulConnection As UInteger) As Integer
        Function MessageOptions(ByVal ulUIParam As UInteger, ByVal ulFlags As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszAdrType As String, _
                                   ByVal lpMessage As IntPtr) As Integer

        Function QueryDefaultMessageOpt(<MarshalAs(UnmanagedType.LPWStr)> ByVal lpszAdrType As String, ByVal ulFlags As UInteger, _
                                           ByRef lpcValues As UInteger, ByRef lppOptions As IntPtr) As Integer

        Function EnumAdrTypes(ByVal ulFlags As UInteger, ByRef lpcAdrTypes As UInteger, ByRef lpppszAdrTypes As IntPtr) As Integer
        Function QueryIdentity(ByRef lpcbEntryID As UInteger, ByRef lppEntryID As IntPtr) As Integer
        Function Logoff(ByVal ulUIParam As UInteger, ByVal ulFlags As UInteger, ByVal ulReserved As UInteger) As Integer
        Function SetDefaultStore(ByVal ulFlags As UInteger, ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr) As Integer
        Function AdminServices(ByVal ulFlags As UInteger, ByRef lppServiceAdmin As IntPtr) As Integer
        Function ShowForm(ByVal ulUIParam As UInteger, ByVal lpMsgStore As IntPtr, ByVal lpParentFolder As IntPtr, _
                        ByRef lpInterface As Guid, ByVal ulMessageToken As UInteger, ByVal lpMessageSent As IntPtr, _
                        ByVal ulFlags As UInteger, ByVal ulMessageStatus As UInteger, ByVal ulMessageFlags As UInteger, _
                        ByVal ulAccess As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszMessageClass As String) As Integer
        Function PrepareForm(ByRef lpInterface As Guid, ByVal lpMessage As IntPtr, ByRef lpulMessageToken As UInteger) As Integer

    End Interface
#End Region
#End Region

    ''' <summary>
    ''' Resolves entry.Address as a new recipient in the Outlook session and, when it resolves to an
    ''' Exchange user, returns that user's PrimarySmtpAddress. An unresolved name, a non-Exchange
    ''' entry or an exception leaves the String.Empty set up front. Unlike the late-bound overload,
    ''' this one does not lower-case the result.
    ''' </summary>
    Friend Function GetSMTPAddressViaOutlookObjectModel(ByVal entry As Microsoft.Office.Interop.Outlook.AddressEntry, ByVal outlookApp As Microsoft.Office.Interop.Outlook._Application) As String
        Dim exchangeProperties As Microsoft.Office.Interop.Outlook.ExchangeUser = Nothing
        ' Declared as Object and converted to String on return.
        Dim senderEmail As Object = String.Empty

        Try
            Dim recipient As Microsoft.Office.Interop.Outlook.Recipient = outlookApp.Session.CreateRecipient(entry.Address)
            recipient.Resolve()

            If recipient.Resolved Then
                ' GetExchangeUser gives Nothing for entries that are not Exchange users, and the
                ' value then stays String.Empty.
                exchangeProperties = recipient.AddressEntry.GetExchangeUser()
                If exchangeProperties IsNot Nothing Then
                    senderEmail = exchangeProperties.PrimarySmtpAddress
                    ' The ExchangeUser and Recipient wrappers are released once the address has
                    ' been read from them.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(exchangeProperties)
                End If
                System.Runtime.InteropServices.Marshal.ReleaseComObject(recipient)
            End If
        Catch ex As Exception
            cLogger.log(ex.Message)
        End Try

        Return senderEmail
    End Function
    ''' <summary>
    ''' Late-bound variant for an address entry typed as Object: GetExchangeUser and
    ''' PrimarySmtpAddress are reached by reflection through InvokeMember, and the address is
    ''' returned lower-cased. Nothing, an entry without an Exchange user, or any failure gives an
    ''' empty string.
    ''' </summary>
    Friend Function GetSMTPAddressViaOutlookObjectModel(ByVal entry As Object) As String
        cLogger.log("GetSMTPAddressViaOutlookObjectModel")
        Dim exchangeProperties
        Dim senderEmail As Object

        Try
            If entry IsNot Nothing Then
                ' Calls GetExchangeUser with no arguments. A missing method or a COM failure
                ' throws and lands in the outer Catch, which returns an empty string.
                exchangeProperties = entry.GetType().InvokeMember("GetExchangeUser", System.Reflection.BindingFlags.InvokeMethod, Nothing, entry, New Object() {})
                If exchangeProperties IsNot Nothing Then
                    ' The Finally releases the ExchangeUser wrapper on every way out, including
                    ' the Return on success. If reading the property throws, control falls through
                    ' to the Return "" after the block.
                    Try
                        cLogger.log("ExhangeUser found")
                        ' ToString throws on a Nothing property value, and the inner Catch absorbs
                        ' that.
                        senderEmail = exchangeProperties.GetType().InvokeMember("PrimarySmtpAddress", System.Reflection.BindingFlags.GetProperty, Nothing, exchangeProperties, New Object() {}).ToString().ToLower()
                        Return senderEmail
                    Catch ex As Exception
                        If mMail._dL Then cLogger.log(ex.Message)
                    Finally
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(exchangeProperties)
                    End Try
                    Return ""
                Else
                    cLogger.log("No ExhangeUser found")
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            If mMail._dL Then cLogger.log(ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the sender's SMTP address for a MailItem. Exchange senders are handled through their
    ''' AddressEntry, and every other sender type is handled by SenderEmailAddress. Nothing in, or
    ''' an Exchange sender with no usable entry, gives an empty string.
    ''' </summary>
    Friend Function GetSMTPSenderfromMail(mail As Microsoft.Office.Interop.Outlook.MailItem) As String
        cLogger.log("GetSMTPSenderfromMail")
        Dim PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"
        Dim exchangeProperties As Microsoft.Office.Interop.Outlook.ExchangeUser = Nothing
        Try
            If mail Is Nothing Then
                Return ""
            End If
            ' "EX" marks a sender whose SenderEmailAddress holds an Exchange-style address. Every
            ' other type returns SenderEmailAddress unchanged.
            If mail.SenderEmailType = "EX" Then
                ' Sender is read late-bound through CObj, so the call is resolved at run time
                ' against the MailItem.
                Dim sender As Microsoft.Office.Interop.Outlook.AddressEntry = CObj(mail).Sender
                If sender IsNot Nothing Then
                    ' Only Exchange user and remote user entries have an ExchangeUser to ask. Any
                    ' other entry type reads the SMTP property directly through PropertyAccessor.
                    If sender.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry OrElse
                        sender.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then
                        exchangeProperties = sender.GetExchangeUser()
                        If exchangeProperties IsNot Nothing Then
                            cLogger.log("ExhangeUser found")
                            Return exchangeProperties.PrimarySmtpAddress.ToString()
                        Else
                            cLogger.log("No ExhangeUser found")
                            Return ""
                        End If
                    Else
                        cLogger.log("Alternative Adresstype")
                        ' TryCast yields Nothing when the property comes back as something other
                        ' than a String.
                        Return TryCast(sender.PropertyAccessor.GetProperty(PR_SMTP_ADDRESS), String)
                    End If
                Else
                    Return ""
                End If
            Else
                Return mail.SenderEmailAddress
            End If
        Catch ex As Exception
            ' After logging, the function ends without a Return, so the caller receives Nothing
            ' rather than an empty string.
            cLogger.log(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Does the same lookup as the Exchange branch of GetSMTPSenderfromMail, but starts from an
    ''' AddressEntry already in hand. As there, a caught exception ends the function without a
    ''' Return, so the result is Nothing.
    ''' </summary>
    Friend Function GetSMTPfromExchange(mailSender As Microsoft.Office.Interop.Outlook.AddressEntry) As String
        cLogger.log("GetSMTPfromExchange")
        Dim PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"
        Dim sender As Microsoft.Office.Interop.Outlook.AddressEntry = mailSender
        Dim exchangeProperties As Microsoft.Office.Interop.Outlook.ExchangeUser

        Try
            If sender IsNot Nothing Then
                If sender.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeUserAddressEntry OrElse
                    sender.AddressEntryUserType = Microsoft.Office.Interop.Outlook.OlAddressEntryUserType.olExchangeRemoteUserAddressEntry Then
                    exchangeProperties = sender.GetExchangeUser()
                    If exchangeProperties IsNot Nothing Then
                        cLogger.log("ExhangeUser found")
                        Return exchangeProperties.PrimarySmtpAddress.ToString()
                    Else
                        cLogger.log("No ExhangeUser found")
                        Return ""
                    End If
                Else
                    cLogger.log("Alternative Adresstype")
                    Return TryCast(sender.PropertyAccessor.GetProperty(PR_SMTP_ADDRESS), String)
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            cLogger.log(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Resolves a name or address string through the MAPI address book and returns the entry's
    ''' primary SMTP proxy address lower-cased. If no address book is available, the name does not
    ''' resolve, no "SMTP:" proxy exists or anything throws, it returns an empty string. Each
    ''' unmanaged block it builds or receives is released in nested Finally blocks, innermost first.
    ''' </summary>
    Friend Function GetSMTPAddress(exchangeAddress As String) As String
        cLogger.log("GetSMTPAddress")
        Dim smtpAddress As String = String.Empty
        ' On success GetAddrBook leaves MAPI initialized, and the outer Finally below releases the
        ' address book and calls MAPIUninitialize to close it. When the result is Nothing, neither
        ' step is needed, because GetAddrBook has already undone its own initialization.
        Dim addrBook As IAddrBook = GetAddrBook()

        If addrBook IsNot Nothing Then
            Try
                Dim lpBuff As IntPtr = IntPtr.Zero
                ' A native SPropValue takes 16 bytes in a 32-bit process and 24 in a 64-bit one.
                Dim cbProp As Integer = 8 + 2 * IntPtr.Size
                Dim lpProp As IntPtr = IntPtr.Zero
                ' cbProp is Integer and widens to the UInteger cbSize parameter. lpProp then
                ' points at one SPropValue-sized MAPI buffer.
                MAPI.MAPIAllocateBuffer(cbProp, lpProp)
                ' Room for the ADRLIST header and its single ADRENTRY. In a 32-bit process the
                ' writes below end at 12 + 4 = 16 bytes, and in a 64-bit one at 16 + 8 = 24, the
                ' size allocated in each case.
                Dim lpResolved As IntPtr = Marshal.AllocHGlobal(8 + 2 * IntPtr.Size)
                Dim sval As SPropValue

                ' One SPropValue is built by hand: the tag at offset 0, padding at 4, and at 8 the
                ' pointer to the ANSI name being resolved. It comes from MAPIAllocateBuffer, since
                ' ResolveName frees it with MAPIFreeBuffer when it puts the resolved entry's
                ' properties in its place. The tag must stay a PT_STRING8 one because the name is
                ' written with StringToHGlobalAnsi.
                Marshal.WriteInt32(lpProp, MAPI.PR_DISPLAY_NAME)
                Marshal.WriteInt32(lpProp, 4, 0)
                ' The ANSI copy is owned here and freed with FreeHGlobal in the Finally,
                ' separately from the MAPI buffer that points at it.
                lpBuff = Marshal.StringToHGlobalAnsi(exchangeAddress)
                ' WriteInt64 fills all 8 bytes of the value slot, and in a 32-bit process the
                ' pointer lands in the low 4.
                Marshal.WriteInt64(lpProp, 8, lpBuff.ToInt64())

                ' This block is an ADRLIST with one ADRENTRY, which starts at IntPtr.Size. The reads
                ' after ResolveName take IntPtr.Size + 4 as the count of SPropValues and
                ' IntPtr.Size + 8 as the pointer to them, so these offsets must stay in step with
                ' those reads.
                Marshal.WriteInt32(lpResolved, 1)              ' Resolved names array size
                Marshal.WriteInt32(lpResolved, IntPtr.Size, 0)          ' Reserved, after the padding for 64 bit alignment
                Marshal.WriteInt32(lpResolved, IntPtr.Size + 4, 1)          ' Number of resolved names
                Marshal.WriteIntPtr(lpResolved, IntPtr.Size + 8, lpProp) ' DL_NAM array

                Try
                    ' ulUIParam 0 gives no parent window and lpszNewEntryTitle is Nothing. With
                    ' MAPI_DIALOG, the provider may prompt when the name is ambiguous.
                    Dim result As Integer = addrBook.ResolveName(0, MAPI.MAPI_DIALOG, Nothing, lpResolved)

                    If result = MAPI.S_OK Then
                        sval = New SPropValue
                        ' The count and array are read back from the entry after the call
                        ' rather than reused from lpProp, because ResolveName replaces the entry's
                        ' property array with the properties of the resolved entry.
                        Dim numMatched As Integer = Marshal.ReadInt32(lpResolved, IntPtr.Size + 4)
                        Dim firstMatch As IntPtr = Marshal.ReadIntPtr(lpResolved, IntPtr.Size + 8)

                        For j As Integer = 0 To numMatched - 1
                            ' Each SPropValue is cbProp bytes, so entry j starts at cbProp * j. Only the
                            ' PR_ENTRYID entry is acted on and the others are skipped.
                            Dim lpVal As IntPtr = New IntPtr(firstMatch.ToInt64() + cbProp * j)
                            sval = CType(Marshal.PtrToStructure(lpVal, GetType(SPropValue)), SPropValue)
                            ' PR_ENTRYID is &H0FFF0102, a PT_BINARY tag. Comparing the whole tag
                            ' also rejects a PT_ERROR value carrying the same property ID.
                            If sval.ulPropTag = MAPI.PR_ENTRYID Then
                                Dim lpResolvedObject As IntPtr = IntPtr.Zero
                                Dim lpPropArray As IntPtr = IntPtr.Zero
                                Dim lpulObjType As UInteger = 0

                                ' An SPropValue of type PT_BINARY carries an SBinary in its
                                ' value. The byte count sits in the low 32 bits and the buffer
                                ' pointer at offset 8 + IntPtr.Size, in a 32-bit process the high
                                ' 32 bits. For example, a value of &H0012345600000010 there gives a
                                ' 16-byte entry ID at address &H00123456.
                                Dim cbEid As UInteger = CUInt(sval.Value And &HFFFFFFFFL)
                                Dim lpEid As IntPtr = Marshal.ReadIntPtr(lpVal, 8 + IntPtr.Size)

                                ' Open the entry ID provided by the ResolveName
                                result = addrBook.OpenEntry(cbEid, lpEid, IntPtr.Zero, 0, lpulObjType, lpResolvedObject)
                                If result = MAPI.S_OK Then
                                    Try
                                        ' HrGetOneProp hands back a MAPI-allocated SPropValue,
                                        ' which the Finally below returns with MAPIFreeBuffer
                                        ' whether or not a proxy matched.
                                        result = MAPI.HrGetOneProp(lpResolvedObject, MAPI.PR_EMS_AB_PROXY_ADDRESSES, lpPropArray)
                                        If result = MAPI.S_OK Then
                                            sval = CType(Marshal.PtrToStructure(lpPropArray, GetType(SPropValue)), SPropValue)
                                            ' A multi-valued string holds an SLPSTRArray in the
                                            ' same way. The low 32 bits are the count and the
                                            ' pointer at offset 8 + IntPtr.Size points to an array
                                            ' of string pointers, which the loop walks one by one.
                                            Dim dwCount As Integer = CInt(sval.Value And &HFFFFFFFFL)
                                            Dim lpszW As IntPtr = Marshal.ReadIntPtr(lpPropArray, 8 + IntPtr.Size)
                                            Dim ix As Integer = 0
                                            ' Proxies are scanned in order, and the first one
                                            ' starting with upper-case "SMTP:" wins. IndexOf with
                                            ' a string argument compares case-sensitively, so
                                            ' lower-case "smtp:" entries are passed over.
                                            Do While ix < dwCount
                                                Dim proxy As String = Marshal.PtrToStringAnsi(Marshal.ReadIntPtr(lpszW, IntPtr.Size * ix))
                                                Dim index As Integer = proxy.IndexOf("SMTP:")
                                                If index = 0 Then
                                                    ' Drops the 5-character prefix: a 20-character proxy
                                                    ' gives Substring(5, 15), the 15 characters after
                                                    ' the colon.
                                                    smtpAddress = proxy.Substring(5, proxy.Length - 5)
                                                    ' Returning here still runs every enclosing Finally,
                                                    ' so the property buffer, the opened entry, the
                                                    ' ADRLIST, the address book and the MAPI
                                                    ' initialization are all released.
                                                    Return smtpAddress.ToLower
                                                End If
                                                ix += 1
                                            Loop
                                        End If
                                    Catch ex As Exception
                                        If mMail._dL Then cLogger.log(ex.Message)
                                    Finally
                                        If lpPropArray <> IntPtr.Zero Then MAPI.MAPIFreeBuffer(lpPropArray)
                                        ' lpResolvedObject is the raw pointer from OpenEntry, with
                                        ' no wrapper, so a plain Marshal.Release balances it.
                                        If lpResolvedObject <> IntPtr.Zero Then Marshal.Release(lpResolvedObject)
                                    End Try
                                End If
                            End If
                        Next j
                    End If
                Catch ex As Exception
                    If mMail._dL Then cLogger.log(ex.Message)
                Finally
                    ' The entry's property array, the one built here or the one ResolveName put in
                    ' its place, belongs to this method and goes back through MAPIFreeBuffer.
                    Marshal.FreeHGlobal(lpBuff)
                    MAPI.MAPIFreeBuffer(Marshal.ReadIntPtr(lpResolved, IntPtr.Size + 8))
                    Marshal.FreeHGlobal(lpResolved)
                End Try
            Catch ex As Exception
                If mMail._dL Then cLogger.log(ex.Message)
            Finally
                ' Closes what GetAddrBook opened, on every path once an address book was obtained,
                ' including the early Return above.
                Marshal.ReleaseComObject(addrBook)
                MAPI.MAPIUninitialize()
            End Try
        End If
        ' smtpAddress is assigned only just before the Return inside the loop, so this line gives
        ' the empty string when no proxy matched or a step failed.
        Return smtpAddress.ToLower
    End Function

    ''' <summary>
    ''' Initializes MAPI, logs on and opens the session's address book, then returns it wrapped as
    ''' IAddrBook. On success MAPI stays initialized, and the caller must release the returned
    ''' object and call MAPIUninitialize. Every failure is logged when mMail._dL is True, undoes the
    ''' initialization and returns Nothing.
    ''' </summary>
    Friend Function GetAddrBook() As IAddrBook
        If MAPI.MAPIInitialize(IntPtr.Zero) = MAPI.S_OK Then
            Dim sRequestSession As IntPtr = IntPtr.Zero
            ' The first logon asks to share an existing session, and a new session on the default
            ' profile is opened only if that left sRequestSession at Zero. Success is judged by
            ' the pointer being filled, not by the returned code.
            MAPI.MAPILogonEx(0, Nothing, Nothing, MAPI.MAPI_EXTENDED Or MAPI.MAPI_ALLOW_OTHERS, sRequestSession)
            If sRequestSession = IntPtr.Zero Then
                MAPI.MAPILogonEx(0, Nothing, Nothing, MAPI.MAPI_EXTENDED Or MAPI.MAPI_NEW_SESSION Or MAPI.MAPI_USE_DEFAULT, sRequestSession)
            End If

            If sRequestSession <> IntPtr.Zero Then
                Try
                    ' GetObjectForIUnknown wraps the session with a reference of its own. The raw
                    ' pointer is released in the outer Finally and the wrapper in the inner one,
                    ' so each reference is dropped once.
                    Dim mapiSession As Object = Marshal.GetObjectForIUnknown(sRequestSession)
                    If mapiSession IsNot Nothing Then
                        Try
                            Dim session As IMAPISession = CType(mapiSession, IMAPISession)
                            If session IsNot Nothing Then
                                Dim lpAbObj As IntPtr = IntPtr.Zero
                                ' AB_NO_DIALOG keeps OpenAddressBook from showing UI, and a Zero
                                ' lpInterface requests the default interface. As with logon,
                                ' success is judged by lpAbObj being filled.
                                session.OpenAddressBook(0, IntPtr.Zero, MAPI.AB_NO_DIALOG, lpAbObj)
                                If lpAbObj <> IntPtr.Zero Then
                                    Try
                                        ' GetObjectForIUnknown takes its own reference, so
                                        ' releasing lpAbObj in the Finally leaves the wrapper
                                        ' holding the object. That Finally runs even on the
                                        ' Return. The caller owns the returned IAddrBook and must
                                        ' release it and then call MAPIUninitialize, as
                                        ' GetSMTPAddress does.
                                        Dim addrBookObject As Object = Marshal.GetObjectForIUnknown(lpAbObj)
                                        If addrBookObject IsNot Nothing Then
                                            Return CType(addrBookObject, IAddrBook)
                                        End If
                                    Finally
                                        Marshal.Release(lpAbObj)
                                    End Try
                                End If
                            End If
                        Catch ex As Exception
                            If mMail._dL Then cLogger.log(ex.Message)
                        Finally
                            ' Releases only the session wrapper. The address book keeps the
                            ' separate reference held by its own wrapper.
                            Marshal.ReleaseComObject(mapiSession)
                        End Try
                    End If
                Catch ex As Exception
                    If mMail._dL Then cLogger.log(ex.Message)
                Finally
                    Marshal.Release(sRequestSession)
                End Try
            Else
                If mMail._dL Then cLogger.log("MAPI can not be initialized.")
            End If
            ' No address book is handed out, so the initialization ends here.
            MAPI.MAPIUninitialize()
        End If
        ' Every path that does not hand back the address book ends here with Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads one string property from a COM object that exposes IMAPIProp and returns it
    ''' lower-cased. It returns an empty string when the object is Nothing, the interface or
    ''' property is missing, or anything throws. The tag must be a PT_STRING8 one, such as
    ''' PR_SMTP_ADDRESS (&amp;H39FE001E), because the value is read as a pointer to an ANSI string.
    ''' MAPI is initialized for the duration of the call and uninitialized only if that
    ''' initialization succeeded.
    ''' </summary>
    Friend Function GetMAPIProp(ByVal oMAPIObject As Object, ByVal uiPropertyTag As UInteger) As String
        cLogger.log("GetMAPIProp")
        If oMAPIObject Is Nothing Then Return ""
        Dim cString As String = ""
        Dim lpPropArray As IntPtr = IntPtr.Zero
        Dim lpMAPIProp As IntPtr = IntPtr.Zero
        Dim lpUnknown As IntPtr = IntPtr.Zero
        Dim mapiInit As Boolean = False

        Try
            mapiInit = (MAPI.MAPIInitialize(IntPtr.Zero) = MAPI.S_OK)
            ' GetIUnknownForObject adds a reference, released in the Finally alongside the one
            ' that QueryInterface adds to lpMAPIProp.
            lpUnknown = Marshal.GetIUnknownForObject(oMAPIObject)
            ' This early Return still passes through the Finally, which releases lpUnknown and
            ' uninitializes MAPI.
            If Marshal.QueryInterface(lpUnknown, Guid.Parse(MAPI.IID_IMAPIProp), lpMAPIProp) <> MAPI.S_OK Then
                Return ""
            End If

            Try
                ' The returned code is not kept. Whether a value arrived is judged only by
                ' lpPropArray being non-Zero.
                MAPI.HrGetOneProp(lpMAPIProp, uiPropertyTag, lpPropArray)
                If lpPropArray = IntPtr.Zero Then Return ""
                Dim sval As New SPropValue
                sval = CType(Marshal.PtrToStructure(lpPropArray, sval.GetType()), SPropValue)
                ' Value holds the string pointer from offset 8 of the returned SPropValue, and
                ' PtrToStringAnsi reads characters up to the terminating null.
                cString = Marshal.PtrToStringAnsi(New IntPtr(sval.Value))
            Catch ex As Exception
                ' Rethrowing sends the error to the outer Catch, which logs it when mMail._dL is
                ' True and leaves cString empty.
                Throw ex
            End Try
        Catch ex As Exception
            If mMail._dL Then cLogger.log(ex.Message)
        Finally
            ' Cleanup runs in reverse order of acquisition: the MAPI buffer, then the two
            ' interface references, and last the MAPI initialization they depend on.
            If lpPropArray <> IntPtr.Zero Then MAPI.MAPIFreeBuffer(lpPropArray)
            If lpMAPIProp <> IntPtr.Zero Then Marshal.Release(lpMAPIProp)
            If lpUnknown <> IntPtr.Zero Then Marshal.Release(lpUnknown)
            If mapiInit Then MAPI.MAPIUninitialize()
        End Try

        ' cString is still empty unless the property read succeeded, so every failure path returns
        ' an empty string here.
        Return cString.ToLower

    End Function
End Module

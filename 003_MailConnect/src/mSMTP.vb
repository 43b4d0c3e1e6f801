' Reads one string-valued MAPI property from a COM object and returns it lowercased. GetMAPIProp
' starts MAPI, takes the object's IUnknown pointer, asks it for IMAPIProp, and reads the tag with
' HrGetOneProp into an SPropValue buffer. It then frees that buffer, releases both interface
' pointers and undoes the MAPI start in a Finally block. The MAPI class holds the flat MAPI32.DLL
' entry points plus property-tag, flag and IID constants. IAddrBook and IMAPISession mirror native
' vtables, so their method order is what makes calls land on the right slots.
Imports System.Runtime.InteropServices

Module mSMTP

    'get MAPI property
    Friend Function GetMAPIProp(oMAPIObject As Object, ByVal uiPropertyTag As UInteger) As String
        ' A null object returns "" before MAPI is started, so no cleanup is needed on this path.
        If oMAPIObject Is Nothing Then Return ""

        ' Stays "" unless the read succeeds, so the outer Catch yields "" instead of an exception.
        Dim result As String = ""
        Dim lpData As IntPtr = IntPtr.Zero
        Dim lpMAPIProp As IntPtr = IntPtr.Zero
        Dim lpUnknown As IntPtr = IntPtr.Zero
        ' Records whether MAPIInitialize returned S_OK, so the Finally block calls
        ' MAPIUninitialize only to balance a start that worked.
        Dim mapiInit As Boolean = False

        ' The three IntPtr locals are released in Finally in reverse order of acquisition, so
        ' every early Return still frees whatever had already been obtained.
        Try
            ' Initialize MAPI
            mapiInit = (MAPI.MAPIInitialize(IntPtr.Zero) = MAPI.S_OK)

            'get interface of mail
            lpUnknown = Marshal.GetIUnknownForObject(oMAPIObject)

            'query for mapiprop interface
            Dim guid As New Guid(MAPI.IID_IMAPIProp)
            ' A successful QueryInterface adds a second reference, held in lpMAPIProp. That
            ' pointer is released on its own, apart from lpUnknown.
            Dim nRes As Integer = Marshal.QueryInterface(lpUnknown, guid, lpMAPIProp)
            ' An object without IMAPIProp gives "" here; lpUnknown is still released by Finally.
            If nRes <> MAPI.S_OK Then
                Return ""
            End If

            'find property
            Try
                ' The HRESULT is not read; success is judged only by whether lpData was filled in,
                ' so a missing property leads to the "" return below.
                MAPI.HrGetOneProp(lpMAPIProp, uiPropertyTag, lpData)
                ' lpData is only set by a successful read, so it stays IntPtr.Zero here and the
                ' Finally block skips MAPIFreeBuffer.
                If lpData = IntPtr.Zero Then
                    Return ""
                End If

                Dim p = New SPropValue()
                ' Copies the native SPropValue header into the managed structure; the value union
                ' starts at byte offset 8, after the tag and padding fields.
                p = DirectCast(Marshal.PtrToStructure(lpData, p.GetType()), SPropValue)
                ' The Value field is taken as the address of an ANSI string, which matches tags
                ' whose low 16 bits are PT_STRING8 (&H1E). The copied text no longer depends on
                ' lpData, so freeing the buffer afterwards is fine.
                result = Marshal.PtrToStringAnsi(New IntPtr(p.Value))
            Catch ex As Exception
                ' When mMail._dL is set, the stack trace and message are logged here. Rethrowing
                ' sends the error to the outer Catch, which logs it a second time under the same
                ' flag.
                If mMail._dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
                Throw (ex)
            End Try
        Catch ex As Exception
            ' Swallows the error, so callers see "" for any failure and never get an exception.
            If mMail._dL Then cLogger.log(ex.StackTrace & vbCrLf & ex.Message)
        Finally
            ' MAPIFreeBuffer runs only after the string has been copied out, because the
            ' SPropValue and its string live in that one MAPI allocation.
            If lpData <> IntPtr.Zero Then
                MAPI.MAPIFreeBuffer(lpData)
            End If

            ' The pointer from QueryInterface carries its own reference, so it is released
            ' separately from lpUnknown.
            If lpMAPIProp <> IntPtr.Zero Then
                Marshal.Release(lpMAPIProp)
            End If

            ' Balances the reference added by GetIUnknownForObject.
            If lpUnknown <> IntPtr.Zero Then
                Marshal.Release(lpUnknown)
            End If

            ' MAPIUninitialize runs last, after every MAPI buffer and interface pointer is gone.
            If mapiInit Then MAPI.MAPIUninitialize()
        End Try

        ' Lowercasing makes the result suitable for case-insensitive comparison; "" stays "".
        Return result.ToLower
    End Function


    ''' <summary>
    ''' Property tags below keep the property id in the high 16 bits and the type in the low 16. For
    ''' example, PR_SMTP_ADDRESS = &amp;H39FE0000 Or &amp;H1E = &amp;H39FE001E.
    ''' </summary>
    Friend Class MAPI

        Declare Function HrGetOneProp Lib "MAPI32.DLL" Alias "HrGetOneProp@12" (ByVal pmp As IntPtr, ByVal ulPropTag As _
           Int32, ByRef ppProp As IntPtr) As Integer
        Declare Sub MAPIFreeBuffer Lib "MAPI32.DLL" Alias "MAPIFreeBuffer@4" (ByVal lpBuffer As IntPtr)
        Declare Function MAPIInitialize Lib "MAPI32.DLL" Alias "MAPIInitialize@4" _
           (ByVal lpMapiInit As IntPtr) As Integer
        Declare Sub MAPIUninitialize Lib "MAPI32.DLL" Alias "MAPIUninitialize@0" ()
        Declare Function MAPILogonEx Lib "MAPI32.DLL" Alias "MAPILogonEx@20" _
           (ByVal ulUIParam As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszProfileName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszPassword As String, _
           ByVal flFlags As UInteger, ByRef lppSession As IntPtr) As Integer

        ''' <summary>
        ''' Declared UInteger but compared with the Integer results of MAPIInitialize and
        ''' QueryInterface. A success code of 0 matches in either type.
        ''' </summary>
        Public Shared ReadOnly S_OK As UInteger = 0

        ''' <summary>
        ''' MV_FLAG marks a multi-valued type. PT_MV_TSTRING below is &amp;H1000 Or &amp;H1E =
        ''' &amp;H101E.
        ''' </summary>
        Public Shared ReadOnly MV_FLAG As UInteger = &H1000
        ''' <summary>
        ''' Property id &amp;H007D with type PT_STRING8 (&amp;H1E), so GetMAPIProp can read it as
        ''' ANSI.
        ''' </summary>
        Public Shared ReadOnly PrHeaders As UInteger = &H7D001E
        Public Shared ReadOnly PT_UNSPECIFIED As UInteger = 0
        Public Shared ReadOnly PT_NULL As UInteger = 1
        Public Shared ReadOnly PT_I2 As UInteger = &H2
        Public Shared ReadOnly PT_LONG As UInteger = &H3
        Public Shared ReadOnly PT_R4 As UInteger = &H4
        Public Shared ReadOnly PT_DOUBLE As UInteger = &H5
        Public Shared ReadOnly PT_CURRENCY As UInteger = &H6
        Public Shared ReadOnly PT_APPTIME As UInteger = &H7
        Public Shared ReadOnly PT_ERROR As UInteger = &HA
        Public Shared ReadOnly PT_BOOLEAN As UInteger = &HB
        Public Shared ReadOnly PT_OBJECT As UInteger = &HD
        Public Shared ReadOnly PT_I8 As UInteger = &H14
        Public Shared ReadOnly PT_STRING8 As UInteger = &H1E
        Public Shared ReadOnly PT_UNICODE As UInteger = &H1F
        Public Shared ReadOnly PT_SYSTIME As UInteger = &H40
        Public Shared ReadOnly PT_CLSID As UInteger = &H48
        Public Shared ReadOnly PT_BINARY As UInteger = &H102
        Public Shared ReadOnly PT_MV_TSTRING As UInteger = (MV_FLAG Or PT_STRING8)

        ''' <summary>
        ''' The PR_ tags without _W use PT_STRING8 and can be read by GetMAPIProp. The _W tags carry
        ''' PT_UNICODE (&amp;H1F) in the same id.
        ''' </summary>
        Public Shared ReadOnly PR_SENDER_ADDRTYPE As UInteger = (PT_STRING8 Or &HC1E0000)
        Public Shared ReadOnly PR_SENDER_EMAIL_ADDRESS As UInteger = (PT_STRING8 Or &HC1F0000)
        Public Shared ReadOnly PR_SENDER_NAME As UInteger = (PT_STRING8 Or &HC1A0000)

        Public Shared ReadOnly PR_ADDRTYPE As UInteger = (PT_STRING8 Or &H30020000)
        Public Shared ReadOnly PR_ADDRTYPE_W As UInteger = (PT_UNICODE Or &H30020000)

        Public Shared ReadOnly PR_EMAIL_ADDRESS As UInteger = (PT_STRING8 Or &H30030000)
        Public Shared ReadOnly PR_EMAIL_ADDRESS_W As UInteger = (PT_UNICODE Or &H30030000)

        Public Shared ReadOnly PR_DISPLAY_NAME As UInteger = (PT_STRING8 Or &H30010000)
        Public Shared ReadOnly PR_DISPLAY_NAME_W As UInteger = (PT_UNICODE Or &H30010000)

        ''' <summary>
        ''' A PT_BINARY tag: its value is a counted byte block, not a string pointer, so it does not
        ''' suit GetMAPIProp.
        ''' </summary>
        Public Shared ReadOnly PR_ENTRYID As UInteger = (PT_BINARY Or &HFFF0000)

        ''' <summary>
        ''' Held as Integer, unlike the other tags, because &amp;H800F0000 sets the sign bit. The
        ''' combined value is &amp;H800F101E.
        ''' </summary>
        Public Shared ReadOnly PR_EMS_AB_PROXY_ADDRESSES As Integer = (PT_MV_TSTRING Or &H800F0000)
        Public Shared ReadOnly PR_SMTP_ADDRESS As UInteger = (PT_STRING8 Or &H39FE0000)
        Public Shared ReadOnly PR_SMTP_ADDRESS_W As UInteger = (PT_UNICODE Or &H39FE0000)

        ''' <summary>
        ''' Flag bits meant to be ORed together for MAPILogonEx's flFlags argument.
        ''' </summary>
        Public Shared ReadOnly MAPI_NEW_SESSION As UInteger = &H2
        Public Shared ReadOnly MAPI_FORCE_DOWNLOAD As UInteger = &H1000
        Public Shared ReadOnly MAPI_LOGON_UI As UInteger = &H1
        Public Shared ReadOnly MAPI_ALLOW_OTHERS As UInteger = &H8
        Public Shared ReadOnly MAPI_EXPLICIT_PROFILE As UInteger = &H10
        Public Shared ReadOnly MAPI_EXTENDED As UInteger = &H20
        Public Shared ReadOnly MAPI_SERVICE_UI_ALWAYS As UInteger = &H2000
        Public Shared ReadOnly MAPI_NO_MAIL As UInteger = &H8000
        Public Shared ReadOnly MAPI_USE_DEFAULT As UInteger = &H40

        Public Shared ReadOnly AB_NO_DIALOG As UInteger = &H1

        Public Shared ReadOnly MAPI_DIALOG As UInteger = &H8

        ''' <summary>
        ''' Parsed into a Guid for Marshal.QueryInterface in GetMAPIProp.
        ''' </summary>
        Public Shared ReadOnly IID_IMAPIProp As String = "00020303-0000-0000-C000-000000000046"

    End Class

    ''' <summary>
    ''' Sequential layout mirrors the native struct: a 4-byte tag, 4 bytes of padding, then the
    ''' 8-byte value union at offset 8. Changing the field order or sizes would shift where Value is
    ''' read.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SPropValue
        Public ulPropTag As UInteger
        Public dwAlignPad As UInteger
        ''' <summary>
        ''' Holds the raw union bits. For string types these bits are a pointer, which GetMAPIProp
        ''' converts with New IntPtr.
        ''' </summary>
        Public Value As Long
    End Structure

    ''' <summary>
    ''' With InterfaceIsIUnknown, declaration order sets vtable slots. The first eleven methods
    ''' repeat IMAPIProp's slots and the address-book methods follow, so reordering or removing any
    ''' method would misroute every later call.
    ''' </summary>
    <ComImport()> _
    <Guid("00020309-0000-0000-C000-000000000046")> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <System.Runtime.InteropServices.ComVisible(False)> Public Interface IAddrBook
        ''' <summary>
        ''' Slot order starts right after IUnknown's three methods; GetLastError is the first
        ''' IMAPIProp slot.
        ''' </summary>
        Function GetLastError(ByVal hResult As Integer, ByVal ulFlags As UInteger, ByRef lppMAPIError As IntPtr) As Integer
        Function SaveChanges(ByVal ulFlags As UInteger) As Integer
        Function GetProps(ByVal lpPropTagArray As IntPtr, ByVal ulFlags As UInteger, ByRef lpcValues As UInteger, ByRef lppPropArray As IntPtr) As Integer
        Function GetPropList(ByVal ulFlags As UInteger, ByRef lppPropTagArray As IntPtr) As Integer
        Function OpenProperty(ByVal ulPropTag As UInteger, ByRef lpiid As Guid, ByVal ulInterfaceOptions As UInteger, ByVal ulFlags As UInteger, ByRef lppUnk As IntPtr) As Integer
        Function SetProps(ByVal cValues As UInteger, ByVal lpPropArray As IntPtr, ByRef lppProblems As IntPtr) As Integer
        Function DeleteProps(ByVal lpPropTagArray As IntPtr, ByRef lppProblems As IntPtr) As Integer
        Function CopyTo(ByVal ciidExclude As UInteger, ByRef rgiidExclude As Guid, ByVal lpExcludeProps As IntPtr, ByVal ulUIParam As UInteger, _
            ByVal lpProgress As IntPtr, ByRef lpInterface As Guid, ByVal lpDestObj As IntPtr, ByVal ulFlags As UInteger, _
            ByRef lppProblems As IntPtr) As Integer

        Function CopyProps(ByVal lpIncludeProps As IntPtr, ByVal ulUIParam As UInteger, ByVal lpProgress As IntPtr, ByRef lpInterface As Guid, _
            ByVal lpDestObj As IntPtr, ByVal ulFlags As UInteger, ByRef lppProblems As IntPtr) As Integer

        Function GetNamesFromIDs(ByRef lppPropTags As IntPtr, ByRef lpPropSetGuid As Guid, ByVal ulFlags As UInteger, _
            ByRef lpcPropNames As UInteger, ByRef lpppPropNames As IntPtr) As Integer

        Function GetIDsFromNames(ByVal cPropNames As UInteger, ByRef lppPropNames As IntPtr, ByVal ulFlags As UInteger, _
            ByRef lppPropTags As IntPtr) As Integer

        ''' <summary>
        ''' This is the first method past the inherited IMAPIProp slots. Unlike
        ''' IMAPISession.OpenEntry, it takes the interface id as a raw pointer.
        ''' </summary>
        Function OpenEntry(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, ByVal lpInterface As IntPtr, ByVal ulFlags As UInteger, _
            ByRef lpulObjType As UInteger, ByRef lppUnk As IntPtr) As Integer

        Function CompareEntryIDs(ByVal cbEntryID1 As UInteger, ByVal lpEntryID1 As IntPtr, ByVal cbEntryID2 As UInteger, ByVal lpEntryID2 As IntPtr, _
            ByVal ulFlags As UInteger, ByRef lpulResult As UInteger) As Integer

        Function Advise(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, ByVal ulEventMask As UInteger, ByVal lpAdviseSink As IntPtr, ByRef lpulConnection As UInteger) As Integer
        Function Unadvise(ByVal ulConnection As UInteger) As Integer
        Function CreateOneOff(<MarshalAs(UnmanagedType.LPWStr)> ByVal lpszName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszAdrType As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszAddress As String, _
            ByVal ulFlags As UInteger, ByRef lpcbEntryID As UInteger, ByRef lppEntryID As IntPtr) As Integer

        Function NewEntry(ByVal ulUIParam As UInteger, ByVal ulFlags As UInteger, ByVal cbEIDContainer As UInteger, ByVal lpEIDContainer As IntPtr, _
            ByVal cbEIDNewEntryTpl As UInteger, ByVal lpEIDNewEntryTpl As IntPtr, ByRef lpcbEIDNewEntry As UInteger, ByRef lppEIDNewEntry As IntPtr) As Integer

        Function ResolveName(ByVal ulUIParam As UInteger, ByVal ulFlags As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszNewEntryTitle As String, ByVal lpAdrList As IntPtr) As Integer
        Function Address(ByRef lpulUIParam As UInteger, ByVal lpAdrParms As IntPtr, ByRef lppAdrList As IntPtr) As Integer
        Function Details(ByRef lpulUIParam As UInteger, ByVal lpfnDismiss As IntPtr, ByVal lpvDismissContext As IntPtr, ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, _
            ByVal lpfButtonCallback As IntPtr, ByVal lpvButtonContext As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszButtonText As String, ByVal ulFlags As UInteger) As Integer

        Function RecipOptions(ByVal ulUIParam As UInteger, ByVal ulFlags As UInteger, ByVal lpRecip As IntPtr) As Integer
        Function QueryDefaultRecipOpt(<MarshalAs(UnmanagedType.LPWStr)> ByVal lpszAdrType As String, ByVal ulFlags As UInteger, ByRef lpcValues As UInteger, ByRef lppOptions As IntPtr) As Integer
        Function GetPAB(ByRef lpcbEntryID As UInteger, ByRef lppEntryID As IntPtr) As Integer
        Function SetPAB(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr) As Integer
        Function GetDefaultDir(ByRef lpcbEntryID As UInteger, ByRef lppEntryID As IntPtr) As Integer
        Function SetDefaultDir(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr) As Integer
        Function GetSearchPath(ByVal ulFlags As UInteger, ByRef lppSearchPath As IntPtr) As Integer
        Function SetSearchPath(ByVal ulFlags As UInteger, ByVal lpSearchPath As IntPtr) As Integer
        Function PrepareRecips(ByVal ulFlags As UInteger, ByVal lpSPropTagArray As IntPtr, ByVal lpRecipList As IntPtr) As Integer
    End Interface

    ''' <summary>
    ''' Same vtable rule as IAddrBook, but this interface inherits only IUnknown, so its own methods
    ''' start at the first slot.
    ''' </summary>
    <ComImport()> _
    <Guid("00020300-0000-0000-C000-000000000046")> _
    <InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
    <System.Runtime.InteropServices.ComVisible(False)> Public Interface IMAPISession
        Function GetLastError(ByVal hResult As Integer, ByVal ulFlags As UInteger, ByRef lppMAPIError As IntPtr) As Integer
        Function GetMsgStoresTable(ByVal ulFlags As UInteger, ByRef lppTable As IntPtr) As Integer
        Function OpenMsgStore(ByVal ulUIParam As UInteger, ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, _
            ByRef lpInterface As Guid, ByVal ulFlags As UInteger, ByRef lppMDB As IntPtr) As Integer
        Function OpenAddressBook(ByVal ulUIParam As UInteger, ByVal lpInterface As IntPtr, ByVal ulFlags As UInteger, ByRef lppAdrBook As IntPtr) As Integer
        Function OpenProfileSection(ByRef lpUID As Guid, ByRef lpInterface As Guid, ByVal ulFlags As UInteger, ByRef lppProfSect As IntPtr) As Integer
        Function GetStatusTable(ByVal ulFlags As UInteger, ByRef lppTable As IntPtr) As Integer
        Function OpenEntry(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, ByRef lpInterface As Guid, ByVal ulFlags As UInteger, _
            ByRef lpulObjType As UInteger, ByRef lppUnk As IntPtr) As Integer

        Function CompareEntryIDs(ByVal cbEntryID1 As UInteger, ByVal lpEntryID1 As IntPtr, ByVal cbEntryID2 As UInteger, ByVal lpEntryID2 As IntPtr, _
            ByVal ulFlags As UInteger, ByRef lpulResult As UInteger) As Integer

        Function Advise(ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr, ByVal ulEventMask As UInteger, ByVal lpAdviseSink As IntPtr, _
            ByRef lpulConnection As UInteger) As Integer

        Function Unadvise(ByVal ulConnection As UInteger) As Integer
        Function MessageOptions(ByVal ulUIParam As UInteger, ByVal ulFlags As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszAdrType As String, ByVal lpMessage As IntPtr) As Integer
        Function QueryDefaultMessageOpt(<MarshalAs(UnmanagedType.LPWStr)> ByVal lpszAdrType As String, ByVal ulFlags As UInteger, ByRef lpcValues As UInteger, ByRef lppOptions As IntPtr) As Integer
        Function EnumAdrTypes(ByVal ulFlags As UInteger, ByRef lpcAdrTypes As UInteger, ByRef lpppszAdrTypes As IntPtr) As Integer
        Function QueryIdentity(ByRef lpcbEntryID As UInteger, ByRef lppEntryID As IntPtr) As Integer
        Function Logoff(ByVal ulUIParam As UInteger, ByVal ulFlags As UInteger, ByVal ulReserved As UInteger) As Integer
        Function SetDefaultStore(ByVal ulFlags As UInteger, ByVal cbEntryID As UInteger, ByVal lpEntryID As IntPtr) As Integer
        Function AdminServices(ByVal ulFlags As UInteger, ByRef lppServiceAdmin As IntPtr) As Integer
        Function ShowForm(ByVal ulUIParam As UInteger, ByVal lpMsgStore As IntPtr, ByVal lpParentFolder As IntPtr, ByRef lpInterface As Guid, ByVal ulMessageToken As UInteger, _
            ByVal lpMessageSent As IntPtr, ByVal ulFlags As UInteger, ByVal ulMessageStatus As UInteger, ByVal ulMessageFlags As UInteger, ByVal ulAccess As UInteger, _
            <MarshalAs(UnmanagedType.LPWStr)> ByVal lpszMessageClass As String) As Integer

        ''' <summary>
        ''' PrepareForm is the last slot; new methods could only be appended after it without
        ''' shifting the others.
        ''' </summary>
        Function PrepareForm(ByRef lpInterface As Guid, ByVal lpMessage As IntPtr, ByRef lpulMessageToken As UInteger) As Integer
    End Interface

End Module

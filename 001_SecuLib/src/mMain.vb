''' <summary>
''' State shared by cLic and fRegister: the language, the result of the last registration and the
''' proxy that the registration dialog hands on to the licence service calls.
''' </summary>
Friend Module mMain
    ''' <summary>1 gives English texts; any other value German.</summary>
    Friend isoLang As Byte
    ''' <summary>True once the registration dialog has accepted a valid licence.</summary>
    Friend bChecked As Boolean = False

    Friend bProxy As Boolean = False
    Friend sProxyAddress As String = ""
    Friend sProxyPort As String = ""
    Friend sProxyUser As String = ""
    Friend sProxyPass As String = ""

    ''' <summary>
    ''' The product licence; its calls to the licence service go through the proxy set in the
    ''' registration dialog.
    ''' </summary>
    Friend Class CustomCryptoLicense
        Inherits LogicNP.CryptoLicensing.CryptoLicense

        Protected Overrides Function GetProxy() As System.Net.IWebProxy
            If Not bProxy OrElse sProxyAddress = "" Then
                Return Nothing
            End If
            Dim proxy As New System.Net.WebProxy(If(sProxyPort = "", sProxyAddress, sProxyAddress & ":" & sProxyPort))
            If sProxyUser <> "" Then
                proxy.Credentials = New System.Net.NetworkCredential(sProxyUser, sProxyPass)
            End If
            Return proxy
        End Function
    End Class
End Module

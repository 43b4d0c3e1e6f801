' Keeps the client's XML settings file in the application folder. GetSetting reads one attribute
' of the first ConnectionSettings element under DWConfig/ClientConfig/AuthenticationServers.
' SaveSettings regenerates the whole file around an AuthenticationServers fragment from the
' caller. Both methods build the same default path from the application directory and a fixed file
' name, so GetSetting can read back what SaveSettings wrote.
Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' Reads the given settings file (by default the one next to the application) and rewrites the
''' one next to the application.
''' </summary>
Public Class SettingsDW

    ''' <summary>
    ''' Returns the value of the attribute named key, so key "A" on &lt;ConnectionSettings
    ''' A="x"/&gt; gives "x"; the match is case-sensitive, as XML attribute names are.
    ''' </summary>
    Public Shared Function GetSetting(key As String, Optional configPath As String = "") As String

        Try

            Dim sFile As New StringBuilder
            sFile.Append(My.Application.Info.DirectoryPath)
            sFile.Append("\")
            sFile.Append("DocuWare.Gapi.dll.settings")
            ' An empty configPath selects the file next to the application, which is the file
            ' SaveSettings writes; any other path is loaded as given.
            If configPath = "" Then configPath = sFile.ToString
            Dim oDoc As New XmlDocument
            oDoc.Load(configPath)
            ' The XPath is absolute, so the root must be DWConfig; if several ConnectionSettings
            ' elements exist, only the first in document order is read.
            Dim oNode As XmlNode = oDoc.DocumentElement.SelectSingleNode("/DWConfig/ClientConfig/AuthenticationServers/ConnectionSettings")
            If Not IsNothing(oNode) Then
                ' Any failure gives "": a missing file, bad XML, or a key that is not an attribute
                ' (GetNamedItem returns Nothing). XmlDocument already decodes entities, so "&amp;"
                ' is left only if the file held "&amp;amp;".
                Return Replace(oNode.Attributes.GetNamedItem(key).Value, "&amp;", "&")
            Else
                Return ""
            End If

        Catch ex As Exception
            Return ""
        End Try

    End Function



    Public Shared Sub SaveSettings(sSetting As String)

        ' The SSPI flag is read once, before anything is written, and only decides whether the
        ' SSPI channel is marked active.
        Dim useNTLM As Boolean = mMail._useSSPI

            Dim sFile As New StringBuilder
            sFile.Append(My.Application.Info.DirectoryPath)
            sFile.Append("\")
            sFile.Append("DocuWare.Gapi.dll.settings")
        Dim sFilePath As String = sFile.ToString

        ' FileMode.Create replaces any existing file, so nothing from the earlier file survives
        ' unless it is written below.
        Dim writer = New StreamWriter(File.Open(sFilePath, FileMode.Create))

        writer.WriteLine("<DWConfig>")
        writer.WriteLine("  <ClientConfig UseCustomSink=""true"" RestartDelay=""10"" CheckServerAccess=""true"">")
        writer.WriteLine("    <AuthenticationServers>")
        ' The fragment is written verbatim, without escaping or checks; it must be well-formed XML
        ' holding a ConnectionSettings element, or GetSetting will return "" afterwards.
        writer.WriteLine(sSetting)
        writer.WriteLine("    </AuthenticationServers>")
        writer.WriteLine("    <ClientProtocolManagers DefaultProtocol=""gtcp"">")
        writer.WriteLine("      <ProtocolManager>DocuWare.Communication.AuthenticationServer.Remoting.GenuineTCPManager, DocuWare.Communication.AuthenticationServer</ProtocolManager>")
        writer.WriteLine("    </ClientProtocolManagers>")
        writer.WriteLine("    <LastLogin DWUser="""" LoginType=""0"" />")
        writer.WriteLine("    <SwitchClientProviderChannels>")
        If useNTLM Then
            writer.WriteLine("      <SwitchSecurityChannel Name=""SSPI"" Active=""true"">")
        Else
            writer.WriteLine("      <SwitchSecurityChannel Name=""SSPI"" Active=""false"">")
        End If
        writer.WriteLine("        <System.String DictionaryEntryKey=""securityPackage"">ntlm</System.String>")
        writer.WriteLine("        <System.String DictionaryEntryKey=""type64"">DocuWare.Remoting.SSPIChannel.SecurityClientChannelSinkProvider, DocuWare.Remoting.SSPIChannel.64</System.String>")
        writer.WriteLine("        <System.String DictionaryEntryKey=""impersonationLevel"">identify</System.String>")
        writer.WriteLine("        <System.String DictionaryEntryKey=""type"">DocuWare.Remoting.SSPIChannel.SecurityClientChannelSinkProvider, DocuWare.Remoting.SSPIChannel</System.String>")
        writer.WriteLine("        <System.String DictionaryEntryKey=""authenticationLevel"">call</System.String>")
        writer.WriteLine("      </SwitchSecurityChannel>")
        ' NotSecure is always written as active and SSL always as inactive, whatever the SSPI
        ' flag.
        writer.WriteLine("      <SwitchSecurityChannel Name=""NotSecure"" Active=""true"" />")
        writer.WriteLine("      <SwitchSecurityChannel Name=""SSL"" Active=""false"">")
        writer.WriteLine("        <System.String DictionaryEntryKey=""type64"">DocuWare.Remoting.SSL.SSLChannel.SSLClientSinkProvider, DocuWare.Remoting.SSL.SSLChannel.64</System.String>")
        writer.WriteLine("        <System.String DictionaryEntryKey=""type"">DocuWare.Remoting.SSL.SSLChannel.SSLClientSinkProvider, DocuWare.Remoting.SSL.SSLChannel</System.String>")
        writer.WriteLine("      </SwitchSecurityChannel>")
        writer.WriteLine("    </SwitchClientProviderChannels>")
        writer.WriteLine("  </ClientConfig>")
        writer.WriteLine("</DWConfig>")
        ' Close flushes the buffered text, so the file is incomplete until this runs.
        writer.Close()

    End Sub


End Class

''' <summary>
''' Reads program settings from MailConnect.config, in the common or the per-user application data
''' folder. Stored values are passed through mCrypt.QuickDecrypt before they are
''' returned.
''' </summary>
Public Class cLegacySettings
   ''' <summary>
   ''' Full path of the config file, fixed by the constructor; GetSetting reloads this file on every
   ''' call.
   ''' </summary>
   Private _configFileName As String
   Public Enum Config
      SharedFile
      PrivateFile
   End Enum
   Private _configFileType As Config
   ''' <summary>
   ''' The folder and a minimal config file are created here, so GetSetting can load the file right
   ''' after construction.
   ''' </summary>
   Public Sub New(ByVal ConfigFileType As Config)
      _configFileType = ConfigFileType
      InitializeConfigFile()
   End Sub

   Private Sub InitializeConfigFile()

      Dim sb As New System.Text.StringBuilder

      Select Case _configFileType
         Case Config.SharedFile
            sb.Append(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
         Case Config.PrivateFile
            sb.Append(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
      End Select
      sb.Append("\")

      Dim sSharedFolder As String = "MailConnect"
      sb.Append(sSharedFolder)
      If Not IO.Directory.Exists(sb.ToString) Then
         IO.Directory.CreateDirectory(sb.ToString)
      End If

      'Now create the file name
      sb.Append("\")
      sb.Append("MailConnect")
      sb.Append(".config")
      _configFileName = sb.ToString

      ' An existing file is never overwritten; a new one has an empty appSettings, so every lookup
      ' returns an empty string.
      If Not IO.File.Exists(_configFileName) Then
         'Create file with minimal structure
         Dim sWriter As New System.IO.StreamWriter(System.IO.File.Open(_configFileName, IO.FileMode.Create))
         sWriter.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
         sWriter.WriteLine("<configuration>")
         sWriter.WriteLine("  <appSettings>")
         sWriter.WriteLine("    <!--   User application and configured property settings go here.-->")
         sWriter.WriteLine("  </appSettings>")
         sWriter.WriteLine("</configuration>")
         sWriter.Close()
      End If

      InitSettings()
   End Sub

   Public Function GetSetting(ByVal key As String) As String
      Dim configDoc As New Xml.XmlDocument()
      configDoc.Load(_configFileName)

      ' The key is placed inside double quotes in the XPath, so it must not itself contain a
      ' double quote.
      Dim setting As Xml.XmlNode = configDoc.DocumentElement. _
            SelectSingleNode("/configuration/appSettings/add[@key=""" & key & """]")

      Dim returnValue As String
      If Not setting Is Nothing Then
         Dim v As String = setting.Attributes.GetNamedItem("value").Value
         ' An empty stored value is returned as is; only non-empty values go through QuickDecrypt.
         If v <> "" Then
            returnValue = mCrypt.QuickDecrypt(v)
         Else
            returnValue = ""
         End If
      Else
         ' A missing key gives the same empty string as an empty value, so callers cannot tell
         ' them apart.
         returnValue = ""
      End If

      Return returnValue

   End Function

   ''' <summary>
   ''' Empty hook, called as the last step of InitializeConfigFile.
   ''' </summary>
   Public Sub InitSettings()

      'This is where you can initialize your program variables

   End Sub

End Class

' Stores string settings in an XML file laid out as configuration/appSettings/<section>/setting,
' where each setting carries name and value attributes. The constructor records the file path and,
' if the file does not exist, writes an empty skeleton. After that, every read, delete and save
' loads the whole file from disk again, and any change is written straight back. No document is
' kept between calls, so each call sees edits made by the others. The section defaults to
' "General" throughout.
Imports System.IO
Imports System.Text
Imports System.Xml

Friend Class Settings

    ''' <summary>
    ''' Path passed to every Load and Save call. It is set once by the constructor and never
    ''' changed.
    ''' </summary>
    Private configFileName As String

    Friend Sub New(configFile As String)
        configFileName = configFile
        InitializeConfigFile()
    End Sub

    Private Sub InitializeConfigFile()
        'Test if file exists, if not create one with basic settings
        If Not System.IO.File.Exists(configFileName) Then

            Dim streamWriter As StreamWriter = New StreamWriter(System.IO.File.Open(configFileName, FileMode.Create))
            streamWriter.WriteLine("<?xml version=""1.0"" encoding=""utf-8""?>")
            streamWriter.WriteLine("<configuration>")
            streamWriter.WriteLine("  <appSettings>")
            streamWriter.WriteLine("  </appSettings>")
            streamWriter.WriteLine("</configuration>")
            streamWriter.Close()

        End If

        ' Runs whether or not the file was just created.
        InitSettings()

    End Sub

    Friend Function GetSetting(key As String, Optional sSection As String = "General") As String

        Dim xmlDoc As XmlDocument = New XmlDocument

        xmlDoc.Load(configFileName)

        ' For GetSetting("Port", "Mail") this selects
        ' /configuration/appSettings/Mail/setting[@name="Port"]; when several elements match, only
        ' the first is used.
        Dim xmlNode As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("/configuration/appSettings/" & sSection & "/setting[@name=""" & key & """]")
        If xmlNode IsNot Nothing Then
            Return xmlNode.Attributes.GetNamedItem("value").Value
        Else
            ' A missing key and a missing section both give an empty string, so callers cannot
            ' tell them apart from a value stored as empty.
            Return ""
        End If




    End Function

    Friend Function DeleteSetting(key As String, Optional sSection As String = "General") As Boolean

        Dim xmlDoc As XmlDocument = New XmlDocument

        xmlDoc.Load(configFileName)

        Dim xmlNode As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("/configuration/appSettings/" & sSection & "/setting[@name=""" & key & """]")
        ' Only the first matching element is removed, and the file is rewritten only in that case;
        ' False means the file was left untouched.
        If xmlNode IsNot Nothing Then
            xmlNode.ParentNode.RemoveChild(xmlNode)
            xmlDoc.Save(configFileName)
            Return True
        End If
        Return False

    End Function

    Friend Sub SaveSetting(key As String, value As String, Optional sSection As String = "General")

        Dim xmlDoc As XmlDocument = New XmlDocument

        xmlDoc.Load(configFileName)

        Dim xmlElem As XmlElement = CType(xmlDoc.DocumentElement.SelectSingleNode("/configuration/appSettings/" & sSection & "/setting[@name=""" & key & """]"), XmlElement)
        ' An existing entry keeps its position and only its value attribute changes.
        If xmlElem IsNot Nothing Then
            ' if it is available, then overwrite the value
            xmlElem.Attributes.GetNamedItem("value").Value = value
        Else
            ' if it is not available, then create a new entry
            xmlElem = xmlDoc.CreateElement("setting")
            xmlElem.SetAttribute("name", key)
            xmlElem.SetAttribute("value", value)
            Dim xmlNode As XmlNode = xmlDoc.DocumentElement.SelectSingleNode("/configuration/appSettings/" & sSection)
            If xmlNode IsNot Nothing Then
                xmlNode.AppendChild(xmlElem)
            Else
                ' the section is not available either, so the branch is created; appSettings only if missing
                Try
                    ' The ancestors must exist before the append, in this order: appSettings is
                    ' added only if absent, so the select on the next step cannot return Nothing.
                    xmlNode = xmlDoc.DocumentElement.SelectSingleNode("/configuration")
                    If xmlNode.SelectSingleNode("appSettings") Is Nothing Then xmlNode.AppendChild(xmlDoc.CreateElement("appSettings"))

                    xmlNode = xmlDoc.DocumentElement.SelectSingleNode("/configuration/appSettings")
                    ' The section name becomes an element name, so it must be a valid XML name;
                    ' otherwise CreateElement throws and the error is wrapped below.
                    xmlNode.AppendChild(xmlDoc.CreateElement(sSection))

                    xmlNode = xmlDoc.DocumentElement.SelectSingleNode("/configuration/appSettings/" & sSection)

                    xmlNode.AppendChild(xmlElem)
                Catch ex As System.Exception
                    ' Any failure, such as a root element other than configuration, is rethrown
                    ' with the original error kept as the inner exception, and the file is not
                    ' saved.
                    Throw (New System.Exception("Could not set value", ex))
                End Try
            End If
        End If
        ' write changes to file
        xmlDoc.Save(configFileName)

    End Sub

    ''' <summary>
    ''' Called at the end of InitializeConfigFile; its body is empty.
    ''' </summary>
    Friend Sub InitSettings()


    End Sub

End Class

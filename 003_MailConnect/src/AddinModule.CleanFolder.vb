' Deletes the files directly inside a folder, not its subfolders, and silently swallows every
' error.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports AddinExpress.MSO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Office.Core
Imports SecurityManager2005
Imports SecurityManager2005.SecuritySettings
Imports System.Xml.XPath
Imports DocuWare.Platform.ServerClient
Imports Kjs.AppLife.Update.Controller

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Private Sub CleanFolder(ByVal sFolder As String)
        Try
            Dim di As New IO.DirectoryInfo(sFolder)
            ' This only lists the folder's top level; if the folder is missing, the outer Catch
            ' ends the method quietly.
            Dim aryFi As IO.FileInfo() = di.GetFiles("*.*")
            Dim fi As IO.FileInfo
            For Each fi In aryFi
                Try
                    ' Resetting attributes clears read-only, so Delete can succeed; if this fails,
                    ' deletion is still attempted.
                    fi.Attributes = FileAttributes.Normal
                Catch ex As Exception

                End Try
                Try
                    ' A failure is caught per file, so one locked file doesn't stop the rest.
                    fi.Delete()
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try
    End Sub

    End Class

''' <summary>
''' Appends local time plus text to mailconnect_log.txt on the desktop, but only if that file
''' already exists. A missing file switches the shared createLog flag off for the rest of the run,
''' and errors are ignored.
''' </summary>
Public Class cLogger

   Friend Shared Sub log(ByVal sText As String)
      Try
         If createLog = True Then
            Dim logFile As String = My.Computer.FileSystem.SpecialDirectories.Desktop
            If Not logFile.EndsWith("\") Then logFile &= "\"
            logFile &= "mailconnect_log.txt"

            If IO.File.Exists(logFile) Then
               Dim logStream As New System.IO.FileStream(logFile, IO.FileMode.Append)
               Dim sw As New System.IO.StreamWriter(logStream)
               sw.WriteLine(Now & " " & sText)
               sw.Close()
               logStream.Close()
            Else
               createLog = False
            End If
         End If
      Catch ex As Exception

      End Try
   End Sub
   Public Shared createLog As Boolean = True

End Class

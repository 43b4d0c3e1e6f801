''' <summary>
''' Shows a standard MessageBox owned by a throwaway 1x1 form that is shown, focused and set
''' TopMost, so the dialog opens above other windows. The two shorter overloads pass an empty title
''' and OK only. The owner form is disposed once the dialog returns its result.
''' </summary>
Public NotInheritable Class TopMostMsgBox

   Private Sub New()
   End Sub

   Public Shared Function Show(ByVal message As String) As DialogResult
      Return Show(message, String.Empty, MessageBoxButtons.OK)
   End Function

   Public Shared Function Show(ByVal message As String, ByVal title As String) As DialogResult
      Return Show(message, title, MessageBoxButtons.OK)
   End Function

   Public Shared Function Show(ByVal message As String, ByVal title As String, ByVal buttons As MessageBoxButtons) As DialogResult
      Dim topmostForm = New Form() With {.Size = New System.Drawing.Size(1, 1), .StartPosition = FormStartPosition.Manual}
      Dim rect = SystemInformation.VirtualScreen
      topmostForm.Location = New Point(rect.Bottom + 10, rect.Right + 10)
      topmostForm.Show()
      topmostForm.Focus()
      topmostForm.BringToFront()
      topmostForm.TopMost = True
      Dim dialogResult = MessageBox.Show(topmostForm, message, title, buttons)
      topmostForm.Dispose()
      Return dialogResult
   End Function
End Class

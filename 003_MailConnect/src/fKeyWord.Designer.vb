<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fKeyWord
   Inherits System.Windows.Forms.Form

   'Form overrides dispose to clean up the component list.
   <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      Try
         If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
         End If
      Finally
         MyBase.Dispose(disposing)
      End Try
   End Sub

   'Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer

   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fKeyWord))
      Me._lbKeyWords = New System.Windows.Forms.ListBox()
      Me.Button1 = New System.Windows.Forms.Button()
      Me.Button2 = New System.Windows.Forms.Button()
      Me._cbxValue = New System.Windows.Forms.ComboBox()
      Me.CheckBox1 = New System.Windows.Forms.CheckBox()
      Me.Button3 = New System.Windows.Forms.Button()
      Me.SuspendLayout()
      '
      '_lbKeyWords
      '
      resources.ApplyResources(Me._lbKeyWords, "_lbKeyWords")
      Me._lbKeyWords.FormattingEnabled = True
      Me._lbKeyWords.Name = "_lbKeyWords"
      '
      'Button1
      '
      resources.ApplyResources(Me.Button1, "Button1")
      Me.Button1.Name = "Button1"
      Me.Button1.UseVisualStyleBackColor = True
      '
      'Button2
      '
      resources.ApplyResources(Me.Button2, "Button2")
      Me.Button2.Name = "Button2"
      Me.Button2.UseVisualStyleBackColor = True
      '
      '_cbxValue
      '
      resources.ApplyResources(Me._cbxValue, "_cbxValue")
      Me._cbxValue.Name = "_cbxValue"
      '
      'CheckBox1
      '
      resources.ApplyResources(Me.CheckBox1, "CheckBox1")
      Me.CheckBox1.Name = "CheckBox1"
      Me.CheckBox1.UseVisualStyleBackColor = True
      '
      'Button3
      '
      resources.ApplyResources(Me.Button3, "Button3")
      Me.Button3.Image = My.Resources.Resources.DownGoToPreviousMessage
      Me.Button3.Name = "Button3"
      Me.Button3.UseVisualStyleBackColor = True
      '
      'fKeyWord
      '
      Me.AcceptButton = Me.Button3
      resources.ApplyResources(Me, "$this")
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.Controls.Add(Me.Button3)
      Me.Controls.Add(Me.CheckBox1)
      Me.Controls.Add(Me._cbxValue)
      Me.Controls.Add(Me.Button2)
      Me.Controls.Add(Me.Button1)
      Me.Controls.Add(Me._lbKeyWords)
      Me.MaximizeBox = False
      Me.Name = "fKeyWord"
      Me.TopMost = True
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents _lbKeyWords As ListBox
   Friend WithEvents Button1 As Button
   Friend WithEvents Button2 As Button
   Friend WithEvents _cbxValue As ComboBox
   Friend WithEvents CheckBox1 As CheckBox
   Friend WithEvents Button3 As Button
End Class

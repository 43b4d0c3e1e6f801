<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fMail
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
      Me.Panel1 = New System.Windows.Forms.Panel()
      Me._chkSelective = New System.Windows.Forms.CheckBox()
      Me._btnOK = New System.Windows.Forms.Button()
      Me._btnStore = New System.Windows.Forms.Button()
      Me._btnClose = New System.Windows.Forms.Button()
      Me.SuspendLayout()
      '
      'Panel1
      '
      Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.Panel1.AutoScroll = True
      Me.Panel1.Location = New System.Drawing.Point(0, 0)
      Me.Panel1.Name = "Panel1"
      Me.Panel1.Size = New System.Drawing.Size(484, 300)
      Me.Panel1.TabIndex = 0
      '
      '_chkSelective
      '
      Me._chkSelective.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me._chkSelective.AutoSize = True
      Me._chkSelective.Location = New System.Drawing.Point(12, 314)
      Me._chkSelective.Name = "_chkSelective"
      Me._chkSelective.TabIndex = 1
      Me._chkSelective.Text = "Selektive Auswahllisten"
      Me._chkSelective.UseVisualStyleBackColor = True
      '
      '_btnOK
      '
      Me._btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me._btnOK.Location = New System.Drawing.Point(235, 310)
      Me._btnOK.Name = "_btnOK"
      Me._btnOK.Size = New System.Drawing.Size(75, 23)
      Me._btnOK.TabIndex = 2
      Me._btnOK.Text = "OK"
      Me._btnOK.UseVisualStyleBackColor = True
      '
      '_btnStore
      '
      Me._btnStore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me._btnStore.Location = New System.Drawing.Point(316, 310)
      Me._btnStore.Name = "_btnStore"
      Me._btnStore.Size = New System.Drawing.Size(75, 23)
      Me._btnStore.TabIndex = 3
      Me._btnStore.Text = "Archivieren"
      Me._btnStore.UseVisualStyleBackColor = True
      '
      '_btnClose
      '
      Me._btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me._btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me._btnClose.Location = New System.Drawing.Point(397, 310)
      Me._btnClose.Name = "_btnClose"
      Me._btnClose.Size = New System.Drawing.Size(75, 23)
      Me._btnClose.TabIndex = 4
      Me._btnClose.Text = "Schließen"
      Me._btnClose.UseVisualStyleBackColor = True
      '
      'fMail
      '
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.CancelButton = Me._btnClose
      Me.ClientSize = New System.Drawing.Size(484, 345)
      Me.Controls.Add(Me._btnClose)
      Me.Controls.Add(Me._btnStore)
      Me.Controls.Add(Me._btnOK)
      Me.Controls.Add(Me._chkSelective)
      Me.Controls.Add(Me.Panel1)
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "fMail"
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "MailConnect"
      Me.TopMost = True
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents Panel1 As Panel
   Friend WithEvents _chkSelective As CheckBox
   Friend WithEvents _btnOK As Button
   Friend WithEvents _btnStore As Button
   Friend WithEvents _btnClose As Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fWC
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._FC = New System.Windows.Forms.ComboBox()
        Me._FCID = New System.Windows.Forms.ComboBox()
        Me._btnOK = New System.Windows.Forms.Button()
        Me._btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Info dialog:"
        '
        '_FC
        '
        Me._FC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._FC.Location = New System.Drawing.Point(100, 12)
        Me._FC.Name = "_FC"
        Me._FC.Size = New System.Drawing.Size(300, 21)
        Me._FC.TabIndex = 0
        '
        '_FCID
        '
        Me._FCID.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._FCID.Location = New System.Drawing.Point(100, 12)
        Me._FCID.Name = "_FCID"
        Me._FCID.Visible = False
        '
        '_btnOK
        '
        Me._btnOK.Location = New System.Drawing.Point(244, 48)
        Me._btnOK.Name = "_btnOK"
        Me._btnOK.Size = New System.Drawing.Size(75, 25)
        Me._btnOK.TabIndex = 1
        Me._btnOK.Text = "OK"
        '
        '_btnCancel
        '
        Me._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnCancel.Location = New System.Drawing.Point(325, 48)
        Me._btnCancel.Name = "_btnCancel"
        Me._btnCancel.Size = New System.Drawing.Size(75, 25)
        Me._btnCancel.TabIndex = 2
        Me._btnCancel.Text = "Cancel"
        '
        'fWC
        '
        Me.AcceptButton = Me._btnOK
        Me.CancelButton = Me._btnCancel
        Me.ClientSize = New System.Drawing.Size(412, 85)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._FC)
        Me.Controls.Add(Me._FCID)
        Me.Controls.Add(Me._btnOK)
        Me.Controls.Add(Me._btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fWC"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Web Client"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _FC As System.Windows.Forms.ComboBox
    Friend WithEvents _FCID As System.Windows.Forms.ComboBox
    Friend WithEvents _btnOK As System.Windows.Forms.Button
    Friend WithEvents _btnCancel As System.Windows.Forms.Button
End Class

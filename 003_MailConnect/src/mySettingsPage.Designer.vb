Partial Class mySettingsPage
    Inherits AddinExpress.MSO.ADXOlPropertyPage

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mySettingsPage))
        Me.Label1 = New System.Windows.Forms.Label()
        Me._sPathBox = New System.Windows.Forms.TextBox()
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me._chkAutoUpdate = New System.Windows.Forms.CheckBox()
        Me._btnCheckForUpdate = New System.Windows.Forms.Button()
        Me._txtGAPIPath = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me._btnSelectFolder = New System.Windows.Forms.Button()
        Me._Lang = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button2 = New System.Windows.Forms.Button()
        Me._doLog = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        '_sPathBox
        '
        Me._sPathBox.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me._sPathBox, "_sPathBox")
        Me._sPathBox.Name = "_sPathBox"
        Me._sPathBox.ReadOnly = True
        '
        '_chkAutoUpdate
        '
        resources.ApplyResources(Me._chkAutoUpdate, "_chkAutoUpdate")
        Me._chkAutoUpdate.Name = "_chkAutoUpdate"
        Me._chkAutoUpdate.UseVisualStyleBackColor = True
        '
        '_btnCheckForUpdate
        '
        resources.ApplyResources(Me._btnCheckForUpdate, "_btnCheckForUpdate")
        Me._btnCheckForUpdate.Name = "_btnCheckForUpdate"
        Me._btnCheckForUpdate.UseVisualStyleBackColor = True
        '
        '_txtGAPIPath
        '
        Me._txtGAPIPath.BackColor = System.Drawing.Color.White
        resources.ApplyResources(Me._txtGAPIPath, "_txtGAPIPath")
        Me._txtGAPIPath.Name = "_txtGAPIPath"
        Me._txtGAPIPath.ReadOnly = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Button1
        '
        Me.Button1.Image = My.Resources.openfolderHS
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        '_btnSelectFolder
        '
        Me._btnSelectFolder.Image = My.Resources.openfolderHS
        resources.ApplyResources(Me._btnSelectFolder, "_btnSelectFolder")
        Me._btnSelectFolder.Name = "_btnSelectFolder"
        Me._btnSelectFolder.UseVisualStyleBackColor = True
        '
        '_Lang
        '
        Me._Lang.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._Lang.FormattingEnabled = True
        Me._Lang.Items.AddRange(New Object() {resources.GetString("_Lang.Items"), resources.GetString("_Lang.Items1")})
        resources.ApplyResources(Me._Lang, "_Lang")
        Me._Lang.Name = "_Lang"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        '_doLog
        '
        resources.ApplyResources(Me._doLog, "_doLog")
        Me._doLog.Name = "_doLog"
        Me._doLog.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.ForeColor = System.Drawing.Color.FromArgb(192, 0, 0)
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'mySettingsPage
        '
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me._doLog)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me._Lang)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me._txtGAPIPath)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me._btnCheckForUpdate)
        Me.Controls.Add(Me._chkAutoUpdate)
        Me.Controls.Add(Me._btnSelectFolder)
        Me.Controls.Add(Me._sPathBox)
        Me.Controls.Add(Me.Label1)
        Me.Name = "mySettingsPage"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _sPathBox As System.Windows.Forms.TextBox
    Friend WithEvents _btnSelectFolder As System.Windows.Forms.Button
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents _chkAutoUpdate As Windows.Forms.CheckBox
    Friend WithEvents _btnCheckForUpdate As Windows.Forms.Button
    Friend WithEvents Button1 As Windows.Forms.Button
    Friend WithEvents _txtGAPIPath As Windows.Forms.TextBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents _Lang As Windows.Forms.ComboBox
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents Button2 As Windows.Forms.Button
    Friend WithEvents _doLog As Windows.Forms.Button
    Friend WithEvents Label6 As Windows.Forms.Label
End Class

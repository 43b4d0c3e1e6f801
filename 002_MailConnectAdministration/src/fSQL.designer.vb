<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSQL
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fSQL))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me._btnSave = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._btnQuery = New System.Windows.Forms.Button()
        Me._txtType = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._btnTestConnect = New System.Windows.Forms.Button()
        Me._txtServer = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me._txtDatabase = New System.Windows.Forms.TextBox()
        Me._txtPassword = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me._txtUser = New System.Windows.Forms.TextBox()
        Me._btnGenerate = New System.Windows.Forms.Button()
        Me._txtConnectionString = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me._dwFields = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.G1 = New System.Windows.Forms.GroupBox()
        Me.G2 = New System.Windows.Forms.GroupBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me._txtQuery = New CleanCodeControls.Forms.SqlServerSyntaxHilightTextBox()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.G1.SuspendLayout()
        Me.G2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TestToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'TestToolStripMenuItem
        '
        Me.TestToolStripMenuItem.Name = "TestToolStripMenuItem"
        resources.ApplyResources(Me.TestToolStripMenuItem, "TestToolStripMenuItem")
        '
        '_btnSave
        '
        resources.ApplyResources(Me._btnSave, "_btnSave")
        Me._btnSave.Name = "_btnSave"
        Me._btnSave.UseVisualStyleBackColor = True
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        '_btnQuery
        '
        resources.ApplyResources(Me._btnQuery, "_btnQuery")
        Me._btnQuery.Name = "_btnQuery"
        Me._btnQuery.UseVisualStyleBackColor = True
        '
        '_txtType
        '
        Me._txtType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._txtType.FormattingEnabled = True
        Me._txtType.Items.AddRange(New Object() {resources.GetString("_txtType.Items"), resources.GetString("_txtType.Items1"), resources.GetString("_txtType.Items2"), resources.GetString("_txtType.Items3")})
        resources.ApplyResources(Me._txtType, "_txtType")
        Me._txtType.Name = "_txtType"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        '_btnTestConnect
        '
        resources.ApplyResources(Me._btnTestConnect, "_btnTestConnect")
        Me._btnTestConnect.Name = "_btnTestConnect"
        Me._btnTestConnect.UseVisualStyleBackColor = True
        '
        '_txtServer
        '
        resources.ApplyResources(Me._txtServer, "_txtServer")
        Me._txtServer.Name = "_txtServer"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        '_txtDatabase
        '
        resources.ApplyResources(Me._txtDatabase, "_txtDatabase")
        Me._txtDatabase.Name = "_txtDatabase"
        '
        '_txtPassword
        '
        resources.ApplyResources(Me._txtPassword, "_txtPassword")
        Me._txtPassword.Name = "_txtPassword"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        '_txtUser
        '
        resources.ApplyResources(Me._txtUser, "_txtUser")
        Me._txtUser.Name = "_txtUser"
        '
        '_btnGenerate
        '
        resources.ApplyResources(Me._btnGenerate, "_btnGenerate")
        Me._btnGenerate.Name = "_btnGenerate"
        Me._btnGenerate.UseVisualStyleBackColor = True
        '
        '_txtConnectionString
        '
        resources.ApplyResources(Me._txtConnectionString, "_txtConnectionString")
        Me._txtConnectionString.Name = "_txtConnectionString"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        '_dwFields
        '
        Me._dwFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._dwFields.FormattingEnabled = True
        resources.ApplyResources(Me._dwFields, "_dwFields")
        Me._dwFields.Name = "_dwFields"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'G1
        '
        Me.G1.Controls.Add(Me.Label2)
        Me.G1.Controls.Add(Me._txtUser)
        Me.G1.Controls.Add(Me.Label6)
        Me.G1.Controls.Add(Me._btnTestConnect)
        Me.G1.Controls.Add(Me.Label4)
        Me.G1.Controls.Add(Me.Label7)
        Me.G1.Controls.Add(Me._txtPassword)
        Me.G1.Controls.Add(Me._txtConnectionString)
        Me.G1.Controls.Add(Me._txtDatabase)
        Me.G1.Controls.Add(Me._btnGenerate)
        Me.G1.Controls.Add(Me.Label5)
        Me.G1.Controls.Add(Me._txtType)
        Me.G1.Controls.Add(Me.Label3)
        Me.G1.Controls.Add(Me._txtServer)
        resources.ApplyResources(Me.G1, "G1")
        Me.G1.Name = "G1"
        Me.G1.TabStop = False
        '
        'G2
        '
        Me.G2.Controls.Add(Me._txtQuery)
        Me.G2.Controls.Add(Me.Button1)
        Me.G2.Controls.Add(Me._btnQuery)
        Me.G2.Controls.Add(Me.Label8)
        Me.G2.Controls.Add(Me._btnSave)
        Me.G2.Controls.Add(Me.Label1)
        Me.G2.Controls.Add(Me._dwFields)
        resources.ApplyResources(Me.G2, "G2")
        Me.G2.Name = "G2"
        Me.G2.TabStop = False
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        '_txtQuery
        '
        Me._txtQuery.AutoHilight = False
        Me._txtQuery.ClosedCommentEndMark = "*/"
        Me._txtQuery.ClosedCommentStartMark = "/*"
        Me._txtQuery.CommentColor = System.Drawing.Color.Green
        Me._txtQuery.ContextMenuStrip = Me.ContextMenuStrip1
        Me._txtQuery.EndOfLineCommentMark = "--"
        Me._txtQuery.ExpandTab = False
        Me._txtQuery.KeywordColor = System.Drawing.Color.Blue
        resources.ApplyResources(Me._txtQuery, "_txtQuery")
        Me._txtQuery.Name = "_txtQuery"
        Me._txtQuery.QuoteChars = "'"""
        Me._txtQuery.QuotedColor = System.Drawing.Color.Fuchsia
        Me._txtQuery.RefreshDelay = 500
        Me._txtQuery.TabSize = 4
        '
        'fSQL
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.G2)
        Me.Controls.Add(Me.G1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "fSQL"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.G1.ResumeLayout(False)
        Me.G1.PerformLayout()
        Me.G2.ResumeLayout(False)
        Me.G2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents _btnSave As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents TestToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents _btnQuery As Button
    Friend WithEvents _txtType As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents _btnTestConnect As Button
    Friend WithEvents _txtServer As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents _txtDatabase As TextBox
    Friend WithEvents _txtPassword As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents _txtUser As TextBox
    Friend WithEvents _btnGenerate As Button
    Friend WithEvents _txtConnectionString As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents _dwFields As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents G1 As GroupBox
    Friend WithEvents G2 As GroupBox
    Friend WithEvents Button1 As Button
    Friend WithEvents _txtQuery As CleanCodeControls.Forms.SqlServerSyntaxHilightTextBox
End Class

' Holds the main window's state: a DocuWare server connection plus WithEvents references to every
' control the form shows, with no logic of its own.
Imports System.Net.Http
Imports SecuLib

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Friend scope lets any code in the same assembly read or replace this connection; as a
    ''' reference field it stays Nothing until assigned, so callers that run before a connection is
    ''' made must allow for that.
    ''' </summary>
    Friend serviceCon As DocuWare.Platform.ServerClient.ServiceConnection

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls through Handles clauses, and assigning a
    ''' new object to such a field moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents _btnFieldRemove As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents _btnDisconnect As System.Windows.Forms.Button
    Friend WithEvents G99 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolStripStatusVersion As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusUpdate As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents G10 As System.Windows.Forms.GroupBox
    Friend WithEvents _useWC As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents _WebCLientURL As System.Windows.Forms.TextBox
    Friend WithEvents _btnWCWizzard As System.Windows.Forms.Button
    Friend WithEvents _sqlQuery As System.Windows.Forms.TextBox
    Friend WithEvents _sqlConnection As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' An ErrorProvider shows a warning icon beside a control when SetError gives it non-empty
    ''' text; text must be cleared again for the icon to disappear.
    ''' </summary>
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents _PreventSelectElements As System.Windows.Forms.CheckBox
    Friend WithEvents _seperateElements As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripStatusLicense As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents _fnotSelektiv As CheckBox
    Friend WithEvents _OkCloseOnly As CheckBox
    Friend WithEvents _SkipSilent As CheckBox
    Friend WithEvents _SkipInternal As CheckBox
    Friend WithEvents useSSPI As CheckBox
    Friend WithEvents _robotStore As CheckBox
    Friend WithEvents Label9 As Label
    Friend WithEvents _fFixedOut As TextBox
    Friend WithEvents _DWWBGUID As ComboBox
    Friend WithEvents _DWWB As ComboBox
    Friend WithEvents _chkWB As CheckBox
    Friend WithEvents _MailAtEnd As CheckBox
    Friend WithEvents _DWSTMPID As ComboBox
    Friend WithEvents _DWSTMPNAME As ComboBox
    Friend WithEvents _CBXSTMP As CheckBox
    Friend WithEvents chkNewMonitor As CheckBox
    Friend WithEvents chkSubs As CheckBox
    Friend WithEvents Label24 As Label
    Friend WithEvents Label23 As Label
    ''' <summary>
    ''' NumericUpDown returns its Value as Decimal, always clamped between its Minimum and Maximum,
    ''' so code reading it as a size need not handle values outside that range.
    ''' </summary>
    Friend WithEvents minFileSize As NumericUpDown
    Friend WithEvents _fDWFieldRegExError As ComboBox
    Friend WithEvents _fDWFieldRegEx As ComboBox
    Friend WithEvents _fDWFieldLength As ComboBox

End Class

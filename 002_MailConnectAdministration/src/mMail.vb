''' <summary>
''' The two values of the add-in's module mMail that the linked helpers read (cSQL's row limit and
''' SettingsDW's SSPI switch), with the add-in's defaults.
''' </summary>
Module mMail
    Friend limitSQL As Integer = 200
    Friend _useSSPI As Boolean = False
End Module

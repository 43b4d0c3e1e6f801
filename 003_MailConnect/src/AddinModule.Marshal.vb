''' <summary>
''' Stand-in for Marshal.ReleaseComObject, which the add-in module calls on what Outlook hands it.
''' The host here hands plain .NET objects, which hold no COM reference to release, and the
''' runtime's method throws for them; Nothing and COM objects still go to the runtime's method.
''' </summary>
Partial Public Class AddinModule
    Private NotInheritable Class Marshal
        Friend Shared Function ReleaseComObject(ByVal o As Object) As Integer
            If o Is Nothing OrElse Global.System.Runtime.InteropServices.Marshal.IsComObject(o) Then Return Global.System.Runtime.InteropServices.Marshal.ReleaseComObject(o)
            Return 0
        End Function
    End Class
End Class

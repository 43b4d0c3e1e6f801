' The licence state (language, stored code) is shared by the whole process: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The licence library as the programs use it: Init, then Status/Check and the rest. The stand-in
''' licence library refuses every code, so every job here ends at a refused licence.
''' </summary>
Public Class cLicTests

    Private Const RemovePassword As String = "<LICENSE_REMOVE_PASSWORD>"

    ''' <summary>A fresh cLic for MailConnect with no stored code left from an earlier test.</summary>
    Private Shared Function FreshMailConnectLicense(iso As Byte) As cLic
        Dim lic As New cLic
        lic.Init(1203, iso)
        lic.Remove(RemovePassword)
        lic.Init(1203, iso)
        Return lic
    End Function

    <Fact>
    Public Sub InitKnowsTheProductsAndTheTrialCodeIsRefused()
        For Each product In {1203, 1810, 2705, 2805, 1211, 4711, 1304, 607, 2409, 3214}
            Assert.True(New cLic().Init(product, 1), product.ToString)
        Next
        Assert.False(New cLic().Init(9999, 1))

        Dim lic = FreshMailConnectLicense(1)
        Assert.Equal("Your trial license has expired", lic.Status())
        Assert.False(lic.Check())
        Assert.Equal("<MAILCONNECT_TRIAL_LICENSE_CODE>", lic.Key())
        Assert.False(lic.Trial())
        Assert.Equal("", lic.Info())
        Assert.False(lic.Feature())
        Assert.Equal(0, lic.Edition())
        Assert.Equal("Ihre Testlizenz ist abgelaufen", FreshMailConnectLicense(0).Status())
    End Sub

    <Fact>
    Public Sub ActivateRefusesAndKeepsTheStoredCode()
        Dim lic = FreshMailConnectLicense(1)
        Assert.False(lic.Activate(""))
        Assert.Equal("<MAILCONNECT_TRIAL_LICENSE_CODE>", lic.Key())
        Assert.False(lic.Activate("ANY-LICENCE-CODE"))
        Dim reloaded As New cLic
        reloaded.Init(1203, 1)
        Assert.Equal("<MAILCONNECT_TRIAL_LICENSE_CODE>", reloaded.Key())
    End Sub

    <Fact>
    Public Sub OnlyTheRemovePasswordRemovesTheStoredCode()
        Dim lic = FreshMailConnectLicense(1)
        lic.Activate("SOMETHING-ELSE")
        Assert.False(lic.Remove("wrong"))
        Dim kept As New cLic
        kept.Init(1203, 1)
        Assert.Equal("<MAILCONNECT_TRIAL_LICENSE_CODE>", kept.Key())
        Assert.True(lic.Remove(RemovePassword))
        ' With nothing stored, the next Init stores the trial code again.
        Dim again As New cLic
        again.Init(1203, 1)
        Assert.Equal("<MAILCONNECT_TRIAL_LICENSE_CODE>", again.Key())
    End Sub

    <Fact>
    Public Sub InternalRegisterGivesTheRefusedStatusName()
        Dim lic As New cLic
        lic.Init(1203, 1, True)
        Assert.False(lic.Register("NOT-A-CODE"))
        Assert.Equal("SignatureInvalid", lic.licStatus)
        Assert.False(lic.Register("ABCDE-FGHIJ-KLMNO"))
        Assert.Equal("ActivationFailed", lic.licStatus)
        Assert.False(New cLic().Register("x"))
    End Sub
End Class

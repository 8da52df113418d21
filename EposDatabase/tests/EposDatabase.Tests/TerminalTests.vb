''' <summary>A terminal's settings as its configuration row keeps them.</summary>
Public Class TerminalTests
    Inherits TestDatabase

    ' Beeps off and this terminal's own button colours saved with the terminal read back on under each name of
    ' their setting, while the settings that shared their bits (amounts with decimal places, device passwords) stay off.
    <Fact>
    Public Sub SettingsThatSharedABitAreSavedApart()
        Dim objEcr As New cECRRec With {.EcrNo = 1}
        objEcr.SetFlag1(cECRRec.eFlags1.NO_BEEPS, True)
        objEcr.SetFlag2(cECRRec.eFlags2.UseOwnECRColours, True)
        Assert.True(New cTerminalConfig().SaveEcrRec(objEcr))

        Dim objRead As cECRRec = Nothing
        Dim objRow As New cTerminalConfig
        objRow.LoadEcrRec(Folder, objRead)
        objRow.Close()
        Assert.True(objRead.GetFlag1(cECRRec.eFlags1.BeepDisabled))
        Assert.False(objRead.GetFlag1(cECRRec.eFlags1.ECR_ENT_QTY_PLACES))
        Assert.True(objRead.GetFlag2(cECRRec.eFlags2.UseECRButtonTheme))
        Assert.False(objRead.GetFlag2(cECRRec.eFlags2.allowdevicepwdsecurity))
    End Sub

End Class

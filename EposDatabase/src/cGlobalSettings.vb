Public Class cGlobalSettings

    Public Class cBaseGlobalSettingsRec
    End Class

    Public Class cCurrencySettings
    End Class

End Class

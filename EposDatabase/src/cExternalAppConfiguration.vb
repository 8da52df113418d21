''' <summary>The settings of the external apps (kiosk, web, kitchen app ...) that send orders to the till: the kitchen printers and videos each may use.</summary>
Public Class cExternalAppConfiguration
    Inherits cRecordset

    Public Class cExterNalAppConfigRec

        Public Enum eAppType
            Acrelec_KioskComms
            eAppKiosk
            eAppWeb
            eKPApp
            ePosLink
            PPNET
        End Enum

        Public m_eAppType As eAppType
        ''' <summary>The kitchen printers and videos the app's orders go to, a bit each (bit 1 the first).</summary>
        Public m_lEnabledKPs As Long
        Public m_lEnabledKVs As Long

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_eAppType = CType(objRs.IntValue("AppType"), eAppType)
            m_lEnabledKPs = objRs.LongValue("EnabledKPs")
            m_lEnabledKVs = objRs.LongValue("EnabledKVs")
        End Sub

        ''' <summary>Gives the terminal record the app's kitchen printers and videos.</summary>
        Public Sub UpdateEcrRec(ByVal objEcr As cECRRec)
            objEcr.KPFlags = m_lEnabledKPs
            objEcr.KVFlags = m_lEnabledKVs
        End Sub

    End Class

    Private Shared ReadOnly m_objCache As New cTableCache(Of cExterNalAppConfigRec)(Function() New cExternalAppConfiguration, Function(objRec) CInt(objRec.m_eAppType), Sub(objRec, objRs) objRec.InitFromDatabase(objRs))

    Public Sub New()
        MyBase.New("ExternalAppConfig")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramExternalAppConfig, .Description = "External Applications", .SetupForm = "frmExternalAppConfig", .HasOffsets = True, .CanSend = True, .CanAddTo = True})
        m_szOffsetField = "AppType"
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    ''' <summary>The settings of the app, Nothing when it has none.</summary>
    Public Function FindCache(ByVal eType As cExterNalAppConfigRec.eAppType) As cExterNalAppConfigRec
        Return m_objCache.Find(CInt(eType))
    End Function

End Class

Public Class cKitchenVideo
    Inherits cRecordset

    Public Enum eNumCommsType
        eNumTCP
        eRS232
        eTCPIP
        eTCPPort
    End Enum

    Public Enum eNumKVModels
        None
        eKV2
        eKV_INTELLISTREAM
        eKV_QSR_PRP
        eKV_REMOTE
        eKV_TST_PRP
        eKVM2
        eKVQSR
        eLANPLINK_KV
        eLANSpectrum
        eMarotroneModel
        eMobiPrint3
        eModel10X
        eNumModelSTK
        eQSR4
        KV
        KVWithName
        Model2
        XTria
    End Enum

End Class

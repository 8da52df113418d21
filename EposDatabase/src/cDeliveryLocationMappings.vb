Public Class cDeliveryLocationMappings
    Inherits cRecordset

    Public Class cDeliveryLocationMappingsRec

        Public Enum eMappingType
            eTable
            ValueDeliveryTable
        End Enum

    End Class

End Class

' Enumerates outcome codes numbered from 0 in declaration order, so an unset value reads as
' CHARGE_SUCCESS.
Namespace KXEpos

    Public Enum KxError
        CHARGE_SUCCESS
        ERROR_CONNECTION
        INV_CHARGE
        INV_ROOMACCOUNT
        INVALID_CHARGEDTO
        INVALID_EVENT
        NO_DELEGATES
        NO_OCCUPANTS
        POSTINGS_NOT_ALLOWED
    End Enum

End Namespace

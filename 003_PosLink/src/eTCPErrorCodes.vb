''' <summary>
''' Codes are 0 to 5 by position; eNOERROR is 0.
''' </summary>
Public Enum eTCPErrorCodes
    eNOERROR
    eSocketClosed
    eTimeOut
    eException
    eSpecificError
    eNotLoggedOn
End Enum

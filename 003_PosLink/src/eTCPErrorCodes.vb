''' <summary>
''' Codes are 0 to 5 by position; eNOERROR is 0 (eSuccess and eCodeSuccess name it too).
''' </summary>
Public Enum eTCPErrorCodes
    eNOERROR
    eSocketClosed
    eTimeOut
    eException
    eSpecificError
    eNotLoggedOn
    eSuccess = eNOERROR
    eCodeSuccess = eNOERROR
End Enum

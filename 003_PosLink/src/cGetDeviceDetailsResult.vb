''' <summary>
''' Outcome of choosing an EFT device: the chosen device or a cancel.
''' </summary>
Public Class cGetDeviceDetailsResult
    Public m_bCancel As Boolean
    Public m_objSelectedDevice As EposDatabase.cEFTDeviceRec
End Class

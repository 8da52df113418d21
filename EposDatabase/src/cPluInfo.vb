Public Class cPluInfo
    Inherits cRecordset

    <Flags> Public Enum Flags
        PluNotes_btn_AllowPluImagesToBeShown = 1
        PluNotes_btn_AllowPluQrCodeToBeShown = 2
    End Enum

End Class

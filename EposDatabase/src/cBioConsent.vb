Public Class cBioConsent
End Class

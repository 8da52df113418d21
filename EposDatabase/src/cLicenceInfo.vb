Public Class cLicenceInfo
End Class

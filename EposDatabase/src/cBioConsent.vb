''' <summary>
''' Each clerk's biometric consent (BioConsent table: ClerkID, ConsentDate, LastReadDate): when
''' consent was given (1 January 1900 once the clerk's fingerprints are removed) and the business
''' day a fingerprint last signed the clerk on.
''' </summary>
Public Class cBioConsent
    Inherits cRecordset

    Public Sub New()
        MyBase.New("BioConsent")
    End Sub

    Private Function SetDate(ByVal lClerkID As Long, ByVal szColumn As String, ByVal dtDate As Date) As Boolean
        If Query("SELECT * FROM " & TableName & " WHERE ClerkID=@p0", False, lClerkID) AndAlso Not EOF Then
            Edit()
        Else
            AddNew()
            SetFields("ClerkID", lClerkID)
        End If
        SetFields(szColumn, dtDate)
        Dim bOK As Boolean = Update()
        Close()
        Return bOK
    End Function

    Public Function LogConsent(ByVal lClerkID As Long, ByVal dtConsent As Date) As Boolean
        Return SetDate(lClerkID, "ConsentDate", dtConsent)
    End Function

    Public Function LogFingerRead(ByVal lClerkID As Long, ByVal dtBusDate As Date) As Boolean
        Return SetDate(lClerkID, "LastReadDate", dtBusDate)
    End Function

End Class

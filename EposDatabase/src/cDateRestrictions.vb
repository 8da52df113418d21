''' <summary>The date ranges an item holds in (DateRestrictions table).</summary>
Public Class cDateRestrictions
    Inherits cRestrictionsBase(Of cDateRestrictionsRec, cDateRestrictionsRec.eNumRestrictionTypes)

    ''' <summary>
    ''' Names the table; the record type and the restriction-type enum are given to the base class
    ''' as its type arguments.
    ''' </summary>
    Public Sub New()
        MyBase.New("DateRestrictions")
    End Sub

    ''' <summary>
    ''' Same order and count as the texts ItemTexts returns for each record: From, To, Enabled.
    ''' </summary>
    Protected Overrides ReadOnly Property Columns As String()
        Get
            Return {"From", "To", "Enabled"}
        End Get
    End Property

    Protected Overrides Function ItemTexts(ByVal objRec As cDateRestrictionsRec) As String()
        ' The dates are shown in the current culture's short format, and the flag as Yes or No
        ' through cUsrTxt.Txt.
        Return {objRec.m_dtFromDate.ToShortDateString, objRec.m_dtToDate.ToShortDateString, cUsrTxt.Txt(If(objRec.m_Enabled, "Yes", "No"))}
    End Function

    Protected Overrides Sub ReadRec(ByVal objRec As cDateRestrictionsRec)
        ' The stored field names differ from the column headings: FromDate and ToDate.
        objRec.m_dtFromDate = DateValue("FromDate")
        objRec.m_dtToDate = DateValue("ToDate")
        objRec.m_Enabled = BoolValue("Enabled")
    End Sub

    Protected Overrides Sub WriteRec(ByVal objRec As cDateRestrictionsRec)
        ' Writes the same three fields ReadRec reads, so a record read and written back is
        ' unchanged.
        SetFields("FromDate", objRec.m_dtFromDate)
        SetFields("ToDate", objRec.m_dtToDate)
        SetFields("Enabled", objRec.m_Enabled)
    End Sub

End Class

''' <summary>The time windows items may be used in (TimeRestrictions table): an item with none may be used at any time.</summary>
Public Class cTimeRestrictions
    Inherits cRestrictionsBase(Of cTimeRestrictionsRec, cTimeRestrictionsRec.eNumRestrictionTypes)

    Public Sub New()
        MyBase.New("TimeRestrictions")
    End Sub

    ''' <summary>Whether the editor's dialog asks for a description.</summary>
    Public Property WantDescription As Boolean = True

    Protected Overrides ReadOnly Property Columns As String()
        Get
            Return {"Description", "From", "To", "Days"}
        End Get
    End Property

    Protected Overrides Function ItemTexts(ByVal objRec As cTimeRestrictionsRec) As String()
        Return {objRec.m_szDescription, objRec.m_dtStartTime.ToString("HH:mm"), objRec.m_dtEndTime.ToString("HH:mm"), objRec.DaysText}
    End Function

    Protected Overrides Sub ReadRec(ByVal objRec As cTimeRestrictionsRec)
        objRec.m_szDescription = StringValue("Description")
        objRec.m_dtStartTime = DateValue("StartTime")
        objRec.m_dtEndTime = DateValue("EndTime")
        objRec.m_iDays = IntValue("Days")
    End Sub

    Protected Overrides Sub WriteRec(ByVal objRec As cTimeRestrictionsRec)
        SetFields("Description", objRec.m_szDescription)
        SetFields("StartTime", objRec.m_dtStartTime)
        SetFields("EndTime", objRec.m_dtEndTime)
        SetFields("Days", objRec.m_iDays)
    End Sub

    ''' <summary>Whether the item may be used now: it has no restriction of that kind, or now is in one of them.</summary>
    Public Function IsAllowed(ByVal eType As cTimeRestrictionsRec.eNumRestrictionTypes, ByVal lOffset As Long) As Boolean
        Dim arrRecs As List(Of cTimeRestrictionsRec) = GetRestrictions(eType, lOffset)
        Return arrRecs.Count = 0 OrElse arrRecs.Any(Function(objRec) objRec.IsNow(DateTime.Now))
    End Function

End Class

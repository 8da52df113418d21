''' <summary>The terminals an item is kept to (TillRestrictions table).</summary>
Public Class cTillRestrictions
    Inherits cRestrictionsBase(Of cTillRestrictionsRec, cTillRestrictionsRec.eNumRestrictionTypes)

    Public Sub New()
        MyBase.New("TillRestrictions")
    End Sub

    Protected Overrides ReadOnly Property Columns As String()
        Get
            ' The single list column, matching the one text ItemTexts returns for each record.
            Return {"Terminal"}
        End Get
    End Property

    Protected Overrides Function ItemTexts(ByVal objRec As cTillRestrictionsRec) As String()
        ' Shows the terminal number as text, for example 3 becomes "3".
        Return {CStr(objRec.m_iTerminalNo)}
    End Function

    Protected Overrides Sub ReadRec(ByVal objRec As cTillRestrictionsRec)
        ' Reads from the same TerminalNo column that WriteRec writes, so a restriction saves and
        ' reloads unchanged.
        objRec.m_iTerminalNo = IntValue("TerminalNo")
    End Sub

    Protected Overrides Sub WriteRec(ByVal objRec As cTillRestrictionsRec)
        SetFields("TerminalNo", objRec.m_iTerminalNo)
    End Sub

End Class

''' <summary>One time window in which an item may be used: from a time of day to another (over midnight when the end is earlier), on the days given.</summary>
Public Class cTimeRestrictionsRec

    Public m_szDescription As String = String.Empty
    ''' <summary>The window's start; only the time of day counts.</summary>
    Public m_dtStartTime As Date
    ''' <summary>The window's end; only the time of day counts.</summary>
    Public m_dtEndTime As Date = Date.MinValue.AddHours(23).AddMinutes(59).AddSeconds(59)
    ''' <summary>The days it holds on, a bit a DayOfWeek (bit 0 Sunday); 0 every day.</summary>
    Public m_iDays As Integer

    ''' <summary>
    ''' The kind of item restricted. The names the editors save under and the names the till
    ''' checks by are one kind each: a media (TimeRestriction, Media), a voucher
    ''' (eRestrictVouchers, eVoucher), an up-sell rule (NumRestriction_UpSell, UpSell,
    ''' eUpSellRule), a prompt group (enum_prompt_group, ePromptGroups).
    ''' </summary>
    Public Enum eNumRestrictionTypes
        Changeable = 0
        enum_prompt_group = 1
        ePromptGroups = enum_prompt_group
        eRestrictVouchers = 3
        eVoucher = eRestrictVouchers
        LOYALTY_BONUS_OFFER = 6
        TimeRestriction = 7
        Media = TimeRestriction
        NumRestriction_UpSell = 8
        UpSell = NumRestriction_UpSell
        eUpSellRule = NumRestriction_UpSell
        RCT_HAPPY_HOUR = 9
        RearImages = 10
    End Enum

    Public Function IsNow(ByVal dtNow As Date) As Boolean
        If m_iDays <> 0 AndAlso (m_iDays And (1 << CInt(dtNow.DayOfWeek))) = 0 Then Return False
        Dim tsNow As TimeSpan = dtNow.TimeOfDay
        If m_dtStartTime.TimeOfDay <= m_dtEndTime.TimeOfDay Then Return tsNow >= m_dtStartTime.TimeOfDay AndAlso tsNow <= m_dtEndTime.TimeOfDay
        Return tsNow >= m_dtStartTime.TimeOfDay OrElse tsNow <= m_dtEndTime.TimeOfDay
    End Function

    ''' <summary>The days as text: "Every Day", or the days' short names.</summary>
    Public ReadOnly Property DaysText As String
        Get
            If m_iDays = 0 Then Return cUsrTxt.Txt("Every Day")
            Return String.Join(" ", [Enum].GetValues(GetType(DayOfWeek)).Cast(Of DayOfWeek).Where(Function(d) (m_iDays And (1 << CInt(d))) <> 0).Select(Function(d) d.ToString.Substring(0, 3)))
        End Get
    End Property

End Class

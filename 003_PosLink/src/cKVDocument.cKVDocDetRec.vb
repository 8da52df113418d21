' Decodes a delimited packet string into the members of the nested cKVDocDetRec record. It also
' declares that record's enumerations and a small cApplyKVRec helper. DecodePacket splits the text
' on Chr(31) and assigns each field by its position, so whatever builds the packet must use
' exactly the same field order. Six consecutive fields build each date-time member, from day
' through second, and two blocks of sixteen fields fill the per-KV flags and KV numbers. A field
' that fails to convert or is marked Chr(2) leaves the existing member value untouched.
Imports EposDatabase
Imports EposDatabase.cUtilities


Partial Public Class cKVDocument

  Partial Public Class cKVDocDetRec
    Implements IComparer



    ''' <summary>
    ''' Fills this record in place from one packet. Members whose fields are absent, marked Chr(2)
    ''' or unconvertible keep whatever value they had before the call, so decoding onto a fresh
    ''' record and onto a reused one can give different results.
    ''' </summary>
    Public Sub DecodePacket(ByVal szData As String)
      ' Chr(31) is the ASCII unit separator; a text field that itself contained Chr(31) would
      ' split in two and shift every later field one position along.
      Const SEPARATOR = Chr(31)

      ' Split keeps empty entries, so two adjacent separators still occupy a position and the
      ' index of every later field stays correct.
      Dim aryFields() As String = szData.Split(New Char() {SEPARATOR})

      If Not aryFields Is Nothing AndAlso aryFields.Length > 0 Then

        ' The loop index is the field position. A short packet simply ends early and leaves the
        ' members for missing positions unchanged, and positions beyond 114 are read but match no
        ' Case.
        For iLoop As Integer = 0 To aryFields.Length - 1
          ' Each field has its own Try with an empty Catch, so a field that cannot be converted is
          ' dropped silently and decoding carries on with the next field instead of abandoning the
          ' rest of the packet.
          Try

            ' A field consisting solely of Chr(2) is skipped, which lets the sender leave a member
            ' as it is while keeping later positions aligned.
            If Not aryFields(iLoop) = Chr(2) Then

              Select Case iLoop
                ' Position 0 is consumed but not stored in any member.
                Case 0
                Case 1
                  ' Plain assignments like this take the raw field text, so conversion depends on
                  ' the member's declared type; text that does not convert throws and is swallowed
                  ' by the Catch.
                  m_lKVDocID = aryFields(iLoop)
                Case 2
                  m_lLineNum = aryFields(iLoop)
                Case 3
                  m_lMainItemLineNo = aryFields(iLoop)
                Case 4
                  m_eLineType = aryFields(iLoop)
                Case 5
                  m_lLineOffset = aryFields(iLoop)
                Case 6
                  m_eCourseStatus = aryFields(iLoop)
                Case 7
                  m_lPriceLevel = aryFields(iLoop)
                Case 8
                  m_lKPCat = aryFields(iLoop)
                Case 9
                  m_lModifier = aryFields(iLoop)
                Case 10
                  ' Booleans at positions 10 to 32 go through TrueFalse, while those from 90
                  ' onwards use StringToBool; keep the same helper for a position when changing
                  ' the layout.
                  m_bErrorCorrected = TrueFalse(aryFields(iLoop))
                Case 11
                  m_lTextColour = aryFields(iLoop)
                Case 12
                  m_szColText1 = aryFields(iLoop)
                Case 13
                  m_szColText2 = aryFields(iLoop)
                Case 14
                  m_szColText3 = aryFields(iLoop)
                Case 15
                  m_dCookingTimeMins = aryFields(iLoop)
                Case 16
                  m_dWeight = aryFields(iLoop)
                Case 17
                  ' Positions 17 to 32 fill m_bAppliesToKV indices 1 to 16, with the index equal
                  ' to the position minus 16; for example, field 20 sets m_bAppliesToKV(4). Index
                  ' 0 of the array is never written here.
                  m_bAppliesToKV(1) = TrueFalse(aryFields(iLoop))
                Case 18
                  m_bAppliesToKV(2) = TrueFalse(aryFields(iLoop))
                Case 19
                  m_bAppliesToKV(3) = TrueFalse(aryFields(iLoop))
                Case 20
                  m_bAppliesToKV(4) = TrueFalse(aryFields(iLoop))
                Case 21
                  m_bAppliesToKV(5) = TrueFalse(aryFields(iLoop))
                Case 22
                  m_bAppliesToKV(6) = TrueFalse(aryFields(iLoop))
                Case 23
                  m_bAppliesToKV(7) = TrueFalse(aryFields(iLoop))
                Case 24
                  m_bAppliesToKV(8) = TrueFalse(aryFields(iLoop))
                Case 25
                  m_bAppliesToKV(9) = TrueFalse(aryFields(iLoop))
                Case 26
                  m_bAppliesToKV(10) = TrueFalse(aryFields(iLoop))
                Case 27
                  m_bAppliesToKV(11) = TrueFalse(aryFields(iLoop))
                Case 28
                  m_bAppliesToKV(12) = TrueFalse(aryFields(iLoop))
                Case 29
                  m_bAppliesToKV(13) = TrueFalse(aryFields(iLoop))
                Case 30
                  m_bAppliesToKV(14) = TrueFalse(aryFields(iLoop))
                Case 31
                  m_bAppliesToKV(15) = TrueFalse(aryFields(iLoop))
                Case 32
                  m_bAppliesToKV(16) = TrueFalse(aryFields(iLoop))
                Case 33
                  m_lFlags1 = aryFields(iLoop)
                Case 34
                  ' Each date-time member takes six consecutive fields in the order day, month,
                  ' year, hour, minute, second. DateTimeSold uses 34 to 39, DisplayStartTime 41 to
                  ' 46, the five status start times begin at 54, 60, 66, 72 and 78, and
                  ' LastCompletedCourseTime uses 84 to 89.
                  m_objDateTimeSold.Day = aryFields(iLoop)
                Case 35
                  m_objDateTimeSold.Month = aryFields(iLoop)
                Case 36
                  m_objDateTimeSold.Year = aryFields(iLoop)
                Case 37
                  m_objDateTimeSold.Hour = aryFields(iLoop)
                Case 38
                  m_objDateTimeSold.Minute = aryFields(iLoop)
                Case 39
                  m_objDateTimeSold.Second = aryFields(iLoop)
                Case 40
                  m_iSeatNo = aryFields(iLoop)
                Case 41
                  m_objDisplayStartTime.Day = aryFields(iLoop)
                Case 42
                  m_objDisplayStartTime.Month = aryFields(iLoop)
                Case 43
                  m_objDisplayStartTime.Year = aryFields(iLoop)
                Case 44
                  m_objDisplayStartTime.Hour = aryFields(iLoop)
                Case 45
                  m_objDisplayStartTime.Minute = aryFields(iLoop)
                Case 46
                  m_objDisplayStartTime.Second = aryFields(iLoop)
                Case 47
                  m_ePacketSource = aryFields(iLoop)
                Case 48
                  m_dQty = aryFields(iLoop)
                Case 49
                  m_iQtySubPos = aryFields(iLoop)
                Case 50
                  m_iLineSeq = aryFields(iLoop)
                Case 51
                  m_lCourseItemLineNo = aryFields(iLoop)
                Case 52
                  ' Colours arrive as text and are turned into colour values by ColourFromString;
                  ' position 52 is the foreground and 53 the background.
                  m_objForeColor = ColourFromString(aryFields(iLoop))
                Case 53
                  m_objBackColor = ColourFromString(aryFields(iLoop))
                Case 54
                  m_objStatus1StartTime.Day = aryFields(iLoop)
                Case 55
                  m_objStatus1StartTime.Month = aryFields(iLoop)
                Case 56
                  m_objStatus1StartTime.Year = aryFields(iLoop)
                Case 57
                  m_objStatus1StartTime.Hour = aryFields(iLoop)
                Case 58
                  m_objStatus1StartTime.Minute = aryFields(iLoop)
                Case 59
                  m_objStatus1StartTime.Second = aryFields(iLoop)
                Case 60
                  m_objStatus2StartTime.Day = aryFields(iLoop)
                Case 61
                  m_objStatus2StartTime.Month = aryFields(iLoop)
                Case 62
                  m_objStatus2StartTime.Year = aryFields(iLoop)
                Case 63
                  m_objStatus2StartTime.Hour = aryFields(iLoop)
                Case 64
                  m_objStatus2StartTime.Minute = aryFields(iLoop)
                Case 65
                  m_objStatus2StartTime.Second = aryFields(iLoop)
                Case 66
                  m_objStatus3StartTime.Day = aryFields(iLoop)
                Case 67
                  m_objStatus3StartTime.Month = aryFields(iLoop)
                Case 68
                  m_objStatus3StartTime.Year = aryFields(iLoop)
                Case 69
                  m_objStatus3StartTime.Hour = aryFields(iLoop)
                Case 70
                  m_objStatus3StartTime.Minute = aryFields(iLoop)
                Case 71
                  m_objStatus3StartTime.Second = aryFields(iLoop)
                Case 72
                  m_objStatus4StartTime.Day = aryFields(iLoop)
                Case 73
                  m_objStatus4StartTime.Month = aryFields(iLoop)
                Case 74
                  m_objStatus4StartTime.Year = aryFields(iLoop)
                Case 75
                  m_objStatus4StartTime.Hour = aryFields(iLoop)
                Case 76
                  m_objStatus4StartTime.Minute = aryFields(iLoop)
                Case 77
                  m_objStatus4StartTime.Second = aryFields(iLoop)
                Case 78
                  m_objStatus5StartTime.Day = aryFields(iLoop)
                Case 79
                  m_objStatus5StartTime.Month = aryFields(iLoop)
                Case 80
                  m_objStatus5StartTime.Year = aryFields(iLoop)
                Case 81
                  m_objStatus5StartTime.Hour = aryFields(iLoop)
                Case 82
                  m_objStatus5StartTime.Minute = aryFields(iLoop)
                Case 83
                  m_objStatus5StartTime.Second = aryFields(iLoop)
                Case 84
                  m_objLastCompletedCourseTime.Day = aryFields(iLoop)
                Case 85
                  m_objLastCompletedCourseTime.Month = aryFields(iLoop)
                Case 86
                  m_objLastCompletedCourseTime.Year = aryFields(iLoop)
                Case 87
                  m_objLastCompletedCourseTime.Hour = aryFields(iLoop)
                Case 88
                  m_objLastCompletedCourseTime.Minute = aryFields(iLoop)
                Case 89
                  m_objLastCompletedCourseTime.Second = aryFields(iLoop)
                Case 90
                  m_bCourseAway = StringToBool(aryFields(iLoop))
                Case 91
                  m_szPluModGUID = aryFields(iLoop)
                Case 92
                  m_szLinkedPluModGUID = aryFields(iLoop)
                Case 93
                  m_bManualMessage = StringToBool(aryFields(iLoop))
                Case 94
                  ' The waste quantity goes through StringToDouble, unlike m_dQty at position 48,
                  ' which is assigned from the raw text.
                  m_dWasteQty = StringToDouble(aryFields(iLoop))
                Case 95
                  ' Positions 95 to 110 pass KV numbers 1 to 16 to SetApplyToKVNos, with the KV
                  ' number equal to the position minus 94; for example, field 97 calls
                  ' SetApplyToKVNos(3, value).
                  SetApplyToKVNos(1, StringToInt(aryFields(iLoop)))
                Case 96
                  SetApplyToKVNos(2, StringToInt(aryFields(iLoop)))
                Case 97
                  SetApplyToKVNos(3, StringToInt(aryFields(iLoop)))
                Case 98
                  SetApplyToKVNos(4, StringToInt(aryFields(iLoop)))
                Case 99
                  SetApplyToKVNos(5, StringToInt(aryFields(iLoop)))
                Case 100
                  SetApplyToKVNos(6, StringToInt(aryFields(iLoop)))
                Case 101
                  SetApplyToKVNos(7, StringToInt(aryFields(iLoop)))
                Case 102
                  SetApplyToKVNos(8, StringToInt(aryFields(iLoop)))
                Case 103
                  SetApplyToKVNos(9, StringToInt(aryFields(iLoop)))
                Case 104
                  SetApplyToKVNos(10, StringToInt(aryFields(iLoop)))
                Case 105
                  SetApplyToKVNos(11, StringToInt(aryFields(iLoop)))
                Case 106
                  SetApplyToKVNos(12, StringToInt(aryFields(iLoop)))
                Case 107
                  SetApplyToKVNos(13, StringToInt(aryFields(iLoop)))
                Case 108
                  SetApplyToKVNos(14, StringToInt(aryFields(iLoop)))
                Case 109
                  SetApplyToKVNos(15, StringToInt(aryFields(iLoop)))
                Case 110
                  SetApplyToKVNos(16, StringToInt(aryFields(iLoop)))
                Case 111
                  m_iPriorityPrinter = StringToInt(aryFields(iLoop))
                Case 112
                  m_bAdHocCondiment = StringToBool(aryFields(iLoop))
                Case 113
                  m_lIgnorePriorityFlag = StringToLong(aryFields(iLoop))
                Case 114
                  ' Position 114 is the last one decoded. A field appended to the packet needs its
                  ' own Case here and a matching position on the sending side.
                  m_lBackColour = StringToLong(aryFields(iLoop))

              End Select
            End If

          Catch ex As Exception

          End Try
        Next

      End If

    End Sub


#Region "Enumerators"

    ''' <summary>
    ''' Holds a KV number together with a flag and a mapped number; GetFieldName derives its name
    ''' from m_iKVNo alone.
    ''' </summary>
    Private Class cApplyKVRec

      Public m_iKVNo As Integer
      Public m_bVal As Boolean
      Public m_iMappedKVNo As Integer

      ReadOnly Property GetFieldName As String
        Get
          ' The number is zero-padded to two digits, so 3 gives "KV03No" and 12 gives "KV12No";
          ' PadLeft never truncates, so 100 would give "KV100No".
          Return "KV" & m_iKVNo.ToString.PadLeft(2, "0"c) & "No"
        End Get
      End Property

    End Class

    ''' <summary>
    ''' Members are numbered from 0 in the order listed, so eJournalLine is 0, eLine 1 and
    ''' eManualMessage 7.
    ''' </summary>
    Enum eLineType
      eJournalLine
      eLine
      eBlankLine
      eSmallBlankLine
      eHeading
      eFooter
      eCourseItem
      eManualMessage
        ''' <summary>
        ''' eItem is an alias with the same value as eLine (1), so a line set to eItem compares
        ''' equal to eLine.
        ''' </summary>
        eItem = eLine
    End Enum

    '*******************************************************************************
    'Used to indicate the status of a course 
    '
    '*******************************************************************************
    Enum eNumCourseStatus
      ''' <summary>
      ''' Values run from 0 for eNewItem to 5 for eCourseFinished, in the order listed.
      ''' </summary>
      eNewItem
      eItemCooking
      eItemCooked
      eCoursePrepared
      eCourseAtTable
      eCourseFinished
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so 0 matches no sort order. Each criterion has an ascending value
    ''' followed by its descending one: 1 and 2 for display date, 3 and 4 for cooking time, 5 and 6
    ''' for offset.
    ''' </summary>
    Enum eSortOrder
      eSortDisplayDate_Assending = 1
      eSortDisplayDate_Decending
      eSortCookingTime_Assending
      eSortCookingTime_Decending
      eSortOffset_Assending
      eSortOffset_Decending
    End Enum


#End Region


  End Class

End Class

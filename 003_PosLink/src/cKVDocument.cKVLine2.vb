Imports EposDatabase
Imports EposDatabase.cRecordset

Partial Public Class cKVDocument

#Region "Core KV Line 2 Class"
    ''' <summary>
    ''' new generic KV line class to allow an unambiguous handling of KV lines between the different layers of code
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class cKVLine2
        Implements ICloneable

        ''' <summary>
        ''' Members are numbered from 0 in this order and go out as numbers through CStr, so
        ''' inserting or reordering members changes what the kitchen side receives.
        ''' </summary>
        Public Enum eNumKV2LineType
            eJournalLine = 0
            eLine        'standard item line
            eBlankLine
            eSmallBlankLine
            eHeading
            eFooter
            eCourseItem
            eItem = eLine
            eMainPLU = eLine
            ePluItem = eLine
        End Enum

        'status of each course as it is assembled and sent to the kitchen and prepared.
        Public Enum eNumCourseStatus
            ''' <summary>
            ''' Numbered 0 to 6 in this order and sent as a number in both messages, so new
            ''' states belong at the end.
            ''' </summary>
            eNoStatus             'used for non course items, i.e. Non QSR or non course controlled menu items
            eNewItem              'this is an item waiting to be assessed for possible sending in a course or item
            eItemCooking          'the course has been sent or item has been sent to the kitchen and display
            eItemCooked           'cooking time has elapsed
            eCoursePrepared       'time period is complete and the time to send the course has been exceeded.
            eCourseAtTable        'the course has been sent to the table
            eCourseFinished       'bumped
        End Enum

        'Fields

        'lines can apply to up to 16 KV layouts with different style formatting
        Public ReadOnly Property PosLinkKVLine() As String
            Get
                ' Builds one KV record in which every field ends with ChrW(31) and the record
                ' ends with ChrW(2). The receiver reads fields by position, so fields can only
                ' be added at the end and none may be dropped, including the constant ones.
                Dim szWork As String

                szWork = String.Empty
                'a message for kv line type 1
                szWork &= "D" & ChrW(31) 'get the descriptor
                szWork &= CStr(m_llKVDocID) & ChrW(31) 'Docket unique id
                szWork &= CStr(m_lLineNo) & ChrW(31) 'Line No
                szWork &= CStr(m_lLinkedLineNo) & ChrW(31) 'Linked Line No
                ' Line type and course status go out as their enum numbers, not their names.
                szWork &= CStr(m_eLineType) & ChrW(31)
                szWork &= CStr(m_lPluNo) & ChrW(31)
                szWork &= CStr(m_eCourseStatus) & ChrW(31)
                szWork &= CStr(m_lPriceLevel) & ChrW(31)
                szWork &= CStr(m_lPrintGroup) & ChrW(31)
                szWork &= CStr(m_lModifierNo) & ChrW(31)
                ' Booleans are sent as numbers through BoolToNumber here, unlike the cKVLine
                ' message, which writes True and False.
                szWork &= CStr(cUtilities.BoolToNumber(m_bErrorCorrected)) & ChrW(31) 'Error Correct
                ' Constant placeholders like this one hold later fields at their positions.
                szWork &= "0" & ChrW(31) 'KV Group
                szWork &= CStr(m_iQty) & ChrW(31)
                ' The description is written as is, so it must not contain ChrW(31) or
                ' ChrW(2), or every following field shifts.
                szWork &= m_szDesc & ChrW(31)
                ' CStr follows the current culture, so the decimal separator in value, cooking
                ' time and weight follows the till's regional settings.
                szWork &= CStr(m_dValue) & ChrW(31)
                szWork &= CStr(m_dCookingTimeMins) & ChrW(31)
                szWork &= CStr(m_dWeight) & ChrW(31)
                ' Arrays declared with (16) hold indexes 0 to 16. Index 0 is never sent, and
                ' slots 1 to 16 map to the 16 layouts.
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(1))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(2))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(3))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(4))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(5))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(6))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(7))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(8))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(9))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(10))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(11))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(12))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(13))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(14))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(15))) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_arrApplyToKV(16))) & ChrW(31)
                ' All six style flags share this one field, so the argument order is part of
                ' the format.
                szWork &= CStr(EposDatabase.cRecordset.ConvertFlagToDecimal( _
                                                                m_bDBLWidth, _
                                                                m_bDBLHeight, _
                                                                m_bBold, _
                                                                m_bRed, _
                                                                m_bHasCondiments, _
                                                                m_bAddToStats)) & ChrW(31)
                'the kv button line object will conditionally handle the order date out to the date sold for KV non QSR and the file date time sold for both 
                szWork &= CStr(m_dtDateTimeSold.Day) & ChrW(31) 'Day of Month
                szWork &= CStr(m_dtDateTimeSold.Month) & ChrW(31) 'Month
                szWork &= CStr(m_dtDateTimeSold.Year) & ChrW(31) 'Year
                szWork &= CStr(m_dtDateTimeSold.Hour) & ChrW(31) 'Hours
                szWork &= CStr(m_dtDateTimeSold.Minute) & ChrW(31) 'Minutes
                szWork &= CStr(m_dtDateTimeSold.Second) & ChrW(31) 'Seconds

                szWork &= CStr(m_iSeatNo) & ChrW(31)   'iSeatNo: Integer
                ' These fixed zeros and the GSTZone of 1 are constant and only keep the later
                ' fields in place.
                szWork &= "0" & ChrW(31)  'iQSRItemStatus: Integer
                szWork &= "0" & ChrW(31)  'ItemOriginSiteId: Integer
                szWork &= "0" & ChrW(31)  'DocOriginSiteId: Integer
                szWork &= "0" & ChrW(31)  'ItemOriginLocation: Integer
                szWork &= "0" & ChrW(31)  'DocOriginLocation: Integer
                szWork &= "0" & ChrW(31)
                szWork &= "1" & ChrW(31)  'GSTZone: LongChar

                ' The same quantity is sent a second time here, as the total item count.
                szWork &= CStr(m_iQty) & ChrW(31)  'TotalNumberOfItems: Integer
                szWork &= CStr(m_iQtyPos) & ChrW(31)

                szWork &= CStr(m_iLineSeq) & ChrW(31)
                szWork &= CStr(m_lKPCatLinkedLineNo) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_bCourseAway)) & ChrW(31)
                ' A GUID field left as Nothing concatenates as empty text, giving an empty
                ' field rather than a missing one.
                szWork &= m_szPluModGUID & ChrW(31)
                szWork &= m_szLinkedPluModGUID & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_bManualMessage)) & ChrW(31)
                szWork &= "0" & ChrW(31)

                'KV Linked 1 - 16
                szWork &= CStr(m_arrKVNos(1)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(2)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(3)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(4)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(5)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(6)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(7)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(8)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(9)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(10)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(11)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(12)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(13)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(14)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(15)) & ChrW(31)
                szWork &= CStr(m_arrKVNos(16)) & ChrW(31)
                szWork &= CStr(m_iPriorityPrinter) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_bAdHocCondiment)) & ChrW(31)
                ' The 16 ignore-priority flags are packed into one field, in slot order.
                szWork &= CStr(EposDatabase.cRecordset.ConvertFlagToDecimal( _
                                                            m_arrIgnorePriority(1), _
                                                            m_arrIgnorePriority(2), _
                                                            m_arrIgnorePriority(3), _
                                                            m_arrIgnorePriority(4), _
                                                            m_arrIgnorePriority(5), _
                                                            m_arrIgnorePriority(6), _
                                                            m_arrIgnorePriority(7), _
                                                            m_arrIgnorePriority(8), _
                                                            m_arrIgnorePriority(9), _
                                                            m_arrIgnorePriority(10), _
                                                            m_arrIgnorePriority(11), _
                                                            m_arrIgnorePriority(12), _
                                                            m_arrIgnorePriority(13), _
                                                            m_arrIgnorePriority(14), _
                                                            m_arrIgnorePriority(15), _
                                                            m_arrIgnorePriority(16))) & ChrW(31)
                szWork &= CStr(m_lBackColour) & ChrW(31)

                If m_iQtyPos < 1 Then
                    System.Threading.Thread.Sleep(0)

                End If
                PosLinkKVLine = szWork & ChrW(2)

            End Get
        End Property

        ''' <summary>
        ''' Builds the QSR record with the same start and the same ChrW(2) end. It has no
        ''' per-layout flags, no KV numbers and no fixed origin fields, so after the seat number
        ''' the field positions differ from the KV record, and a receiver must know which record
        ''' it is reading.
        ''' </summary>
        Public ReadOnly Property PosLinkQSRLine() As String
            Get
                Dim szWork As String

                szWork = String.Empty
                'a message for kv line type 1
                szWork &= "D" & ChrW(31) 'get the descriptor
                szWork &= CStr(m_llKVDocID) & ChrW(31) 'Docket unique id
                szWork &= CStr(m_lLineNo) & ChrW(31) 'Line No
                szWork &= CStr(m_lLinkedLineNo) & ChrW(31) 'Linked Line No
                szWork &= CStr(m_eLineType) & ChrW(31)
                szWork &= CStr(m_lPluNo) & ChrW(31)
                szWork &= CStr(m_eCourseStatus) & ChrW(31)
                szWork &= CStr(m_lPriceLevel) & ChrW(31)
                szWork &= CStr(m_lPrintGroup) & ChrW(31)
                szWork &= CStr(m_lModifierNo) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_bErrorCorrected)) & ChrW(31) 'Error Correct
                szWork &= "0" & ChrW(31) 'KV Group
                szWork &= CStr(m_iQty) & ChrW(31)
                szWork &= m_szDesc & ChrW(31)
                szWork &= CStr(m_dValue) & ChrW(31)
                szWork &= CStr(m_dCookingTimeMins) & ChrW(31)
                szWork &= CStr(m_dWeight) & ChrW(31)
                szWork &= CStr(cRecordset.ConvertFlagToDecimal( _
                                                                m_bDBLWidth, _
                                                                m_bDBLHeight, _
                                                                m_bBold, _
                                                                m_bRed, _
                                                                m_bHasCondiments, _
                                                                m_bAddToStats)) & ChrW(31)
                'the kv button line object will conditionally handle the order date out to the date sold for KV non QSR and the file date time sold for both 
                szWork &= CStr(m_dtDateTimeSold.Day) & ChrW(31) 'Day of Month
                szWork &= CStr(m_dtDateTimeSold.Month) & ChrW(31) 'Month
                szWork &= CStr(m_dtDateTimeSold.Year) & ChrW(31) 'Year
                szWork &= CStr(m_dtDateTimeSold.Hour) & ChrW(31) 'Hours
                szWork &= CStr(m_dtDateTimeSold.Minute) & ChrW(31) 'Minutes
                szWork &= CStr(m_dtDateTimeSold.Second) & ChrW(31) 'Seconds

                szWork &= CStr(m_iSeatNo) & ChrW(31)   'iSeatNo: Integer
                szWork &= CStr(m_iQty) & ChrW(31)
                szWork &= CStr(m_iQtyPos) & ChrW(31)

                szWork &= CStr(m_iLineSeq) & ChrW(31)
                szWork &= CStr(m_lKPCatLinkedLineNo) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_bCourseAway)) & ChrW(31)
                szWork &= m_szPluModGUID & ChrW(31)
                szWork &= m_szLinkedPluModGUID & ChrW(31)
                ' From here on the fields exist only in the QSR record.
                szWork &= CStr(m_iQSRSendSequence) & ChrW(31)

                szWork &= CStr(m_iSalesGroup) & ChrW(31)
                szWork &= CStr(m_lMajorGroup) & ChrW(31)
                szWork &= CStr(m_iQSRItemNumber) & ChrW(31)    'iItemNumber: Integer
                szWork &= CStr(m_iQSRParentItemNumber) & ChrW(31)   'iItemParentNumber: Integer
                szWork &= CStr(m_iQSRCheckNo) & ChrW(31)   'CheckNumber: Integer
                szWork &= CStr(m_iQSRCourseNo) & ChrW(31)   'iCourseNo: Integer
                szWork &= CStr(m_iQSRItemType) & ChrW(31)   'iItemType: Integer
                szWork &= CStr(m_dItemPrice) & ChrW(31)
                szWork &= CStr(cUtilities.BoolToNumber(m_bSoldAsCondiment)) & ChrW(31)

                If m_iQtyPos < 1 Then
                    System.Threading.Thread.Sleep(0)

                End If
                ' The record ends after the condiment flag with the same separator and end
                ' marker as the KV record.
                PosLinkQSRLine = szWork & ChrW(2)

            End Get
        End Property

        Public m_arrApplyToKV(16) As Boolean
        Public m_arrIgnorePriority(16) As Boolean
        Public m_arrKVNos(16) As Integer
        'constructor.

        Public Sub New(ByVal lKVDocID As Long, ByVal dtOrderDate As Date)

            ' Only the document id and order date are set here. Every other field keeps its
            ' default (0, False or Nothing) until the caller fills it.
            m_llKVDocID = lKVDocID
            m_dtOrderDate = dtOrderDate

        End Sub

        ''' <summary>
        ''' MemberwiseClone copies fields one level deep, so the clone shares the four arrays
        ''' with the original, and changing a flag in one shows in the other.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone

            Return Me.MemberwiseClone

        End Function


    End Class
#End Region

End Class

' Defines the text records exchanged with the kitchen video side and the helpers that build or
' read them. cQSRStatus and cKVM2Status each flatten a status into one string of fields separated
' by ChrW(31) and ended by ChrW(2). cKVLine reads such a ChrW(31)-separated line back into its
' fields, with a fallback for each field, and can also render itself as a fixed-width byte record.
' cKVSendCat groups lines for one category, and condiment lines can only attach to main lines that
' were added before them.
Imports EposDatabase.cTransaction.eTrackType
Imports EposDatabase.cTransaction

Partial Public Class cKVDocument

    Public Enum enumQSRStatus
        eNone = 0
        eBillPrinted = 1
        eTendered = 2
        eClosed = 3
        eCancelCheck = 4
        eOpenTable = 5
        eSetPagerNo = 6
        eSetCustomerName = 7
        eSetCheckDestinationEx = 8
        eSetCheckTableName = 9
        eSetWebOrderName = 10
        eMoveTable = 11
        eCourseAway = 12
        eSetMobileNumber = 13
        eSetOrderStatus = 14
        eCustomerPaid = 12
        eCustomerCollected = 13
    End Enum

    ''' <summary>
    ''' The order status sent with eSetOrderStatus: 2 when an order is ready (dispensed), 3 when it
    ''' is collected, as the kiosk orders' screen sends them.
    ''' </summary>
    Public Enum enumQSRStatusValue
        eOrderRollACorn = 2
        eRollASale = 3
    End Enum

    Public Class cQSRStatus

        ''' <summary>
        ''' Written as its integer value in the first field of PosLinkQSRLine.
        ''' </summary>
        Public m_eStatusType As enumQSRStatus
        Public m_szItemData1 As String = String.Empty
        Public m_szItemData2 As String = String.Empty
        Public m_szItemData3 As String = String.Empty
        Public m_szItemData4 As String = String.Empty
        Public m_szItemData5 As String = String.Empty
        Public m_szItemData6 As String = String.Empty
        Public m_szItemData7 As String = String.Empty
        Public m_szItemData8 As String = String.Empty


        ''' <summary>
        ''' Always yields nine fields, each followed by ChrW(31), then ChrW(2). For example,
        ''' eTendered with only m_szItemData1 = "12" gives "2", US, "12", US, then seven empty
        ''' fields each followed by US, then STX. The item data must not contain ChrW(31) or
        ''' ChrW(2), or the receiver will see the fields shifted.
        ''' </summary>
        Public ReadOnly Property PosLinkQSRLine As String
            Get

                Return String.Empty & CStr(CInt(m_eStatusType)) & ChrW(31) _
                    & m_szItemData1 & ChrW(31) _
                    & m_szItemData2 & ChrW(31) _
                    & m_szItemData3 & ChrW(31) _
                    & m_szItemData4 & ChrW(31) _
                    & m_szItemData5 & ChrW(31) _
                    & m_szItemData6 & ChrW(31) _
                    & m_szItemData7 & ChrW(31) _
                    & m_szItemData8 & ChrW(31) _
                    & ChrW(2)


            End Get
        End Property
    End Class


    Public Enum eOrderStatus
        eNone = 0
        eInPreparation = 1
        eReadyToCollect = 2
        eCollected = 3
    End Enum

    Public Enum eSalesType
        eNormal = 0
        eTraining = 1
        eEngineer = 2
    End Enum
    Public Enum eNumWebOrderType
        eNone = 0
        eDelivery = 1
        eCollection = 2
        eInStoreAtTable = 3
        eKiosk = 4
    End Enum
    Partial Public Class cKVLine

        Public Enum eKVLineType
            eItemLine = 1
            eGroupLine = 2
            eErrorCorrectMarker = 3
            eCompletedLine = 4
            eTextLine = 5
            eOrderArivedLine = 6
            eLastBumpedTime = 7
            eFirstBumpedTime = 8
        End Enum

        ''' <summary>
        ''' True only for eItemLine. Every other line type, including group, text and timing lines,
        ''' gives False.
        ''' </summary>
        Public ReadOnly Property IsKPItemLine As Boolean
            Get

                Select Case Me.m_eLineType
                    Case eKVLineType.eItemLine
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property


        Public m_szDesc As String = String.Empty
        Public m_szClerkName As String = String.Empty
        Public m_lClerkID As Long = 0
        Public m_szLocation As String = String.Empty

        Public m_szTillDesc As String = String.Empty
        Public m_szTimeSold As String = String.Empty
        Public m_szDateSold As String = String.Empty
        Public m_szOrderBumpedTime As String = String.Empty
        Private m_szTransItemGUID As String = String.Empty
        Private m_szGUID As String = String.Empty

        Private m_szDocumentGUID As String = String.Empty

        ''' <summary>
        ''' Each field is parsed in its own Try. A field that is missing (the index is past the end
        ''' of the split) or fails conversion only affects that one member. The remaining fields are
        ''' still read.
        ''' </summary>
        Public Sub DecdodeKvLineString(ByVal szData As String)

            ' A string with no ChrW(31) gives a one-element array. Only the PLU number can then be
            ' set, and every later index throws into its own Catch.
            Dim arrFields() As String = szData.Split(ChrW(31))

            Try
                ' Fields 0 to 14 fall back to zero, empty or False when missing or invalid.
                m_lPluNo = CType(arrFields(0), Long)
            Catch e As Exception
                m_lPluNo = 0
            End Try
            Try
                m_szDesc = arrFields(1)
            Catch e As Exception
                m_szDesc = String.Empty
            End Try
            Try
                m_iQty = CType(arrFields(2), Integer)
            Catch e As Exception
                m_iQty = 0
            End Try
            Try
                m_iTillNo = CType(arrFields(3), Integer)
            Catch e As Exception
                m_iTillNo = 0
            End Try
            Try
                m_szClerkName = arrFields(4)
            Catch e As Exception
                m_szClerkName = String.Empty
            End Try
            Try
                m_iLineNo = CType(arrFields(5), Integer)
            Catch e As Exception
                m_iLineNo = 0
            End Try
            Try
                m_lTransactionNo = CType(arrFields(6), Long)
            Catch e As Exception
                m_lTransactionNo = 0
            End Try
            Try
                m_dValue = CType(arrFields(7), Double)
            Catch e As Exception
                m_dValue = 0
            End Try
            Try
                m_lBillNo = CType(arrFields(8), Long)
            Catch e As Exception
                m_lBillNo = 0
            End Try
            Try
                m_lTransOffset = CType(arrFields(9), Long)
            Catch e As Exception
                m_lTransOffset = 0
            End Try
            Try
                m_eTrackType = CType(arrFields(10), eTrackType)
            Catch e As Exception
                ' Nothing assigned to an enum is its zero value.
                m_eTrackType = Nothing
            End Try
            Try
                m_bTraining = CType(arrFields(11), Boolean)
            Catch e As Exception
                m_bTraining = False
            End Try
            Try
                m_bSoldAsCondiment = CType(arrFields(12), Boolean)
            Catch e As Exception
                m_bSoldAsCondiment = False
            End Try
            Try
                m_bErrorCorrected = CType(arrFields(13), Boolean)
            Catch e As Exception
                m_bErrorCorrected = False
            End Try
            Try
                m_szLocation = arrFields(14)
            Catch e As Exception
                m_szLocation = String.Empty
            End Try

            ' Fields 15 to 23 have empty Catch blocks. When these fields are missing or invalid,
            ' whatever the member already held is kept, unlike the fields before and after them.
            Try
                m_lPrintGroup = CType(arrFields(15), Long)
            Catch e As Exception
            End Try

            Try
                m_eLineType = CType(arrFields(16), eKVLineType)
            Catch e As Exception
            End Try

            Try
                m_bDBLWidth = CType(arrFields(17), Boolean)
            Catch e As Exception
            End Try

            Try
                m_bDBLHeight = CType(arrFields(18), Boolean)
            Catch e As Exception
            End Try

            Try
                m_bBold = CType(arrFields(19), Boolean)
            Catch e As Exception
            End Try

            Try
                m_bRed = CType(arrFields(20), Boolean)
            Catch e As Exception
            End Try

            Try
                m_bHasCondiments = CType(arrFields(21), Boolean)
            Catch e As Exception
            End Try

            Try
                m_lModifierNo = CType(arrFields(22), Long)
            Catch e As Exception
            End Try

            Try
                m_szTillDesc = arrFields(23)
            Catch e As Exception
            End Try

            ' From field 24 on, fallbacks are set explicitly again. These are not always zero:
            ' price level 1, show price True and KV number 1.
            Try
                m_bAddToStats = CType(arrFields(24), Boolean)
            Catch e As Exception
                m_bAddToStats = False
            End Try

            Try
                m_bDontShowQtyLessThan1 = CType(arrFields(25), Boolean)
            Catch e As Exception
                m_bDontShowQtyLessThan1 = False
            End Try

            Try
                m_lPriceLevel = CType(arrFields(26), Long)
            Catch e As Exception
                m_lPriceLevel = 1
            End Try

            Try
                m_bShowPrice = CType(arrFields(27), Boolean)
            Catch e As Exception
                m_bShowPrice = True
            End Try

            Try
                m_lKvNumber = CType(arrFields(28), Long)
            Catch e As Exception
                m_lKvNumber = 1
            End Try

            Try
                ' An empty or missing field leaves these strings empty. The check at the end of
                ' the method then fills in the current date or time.
                m_szTimeSold = arrFields(29)
            Catch e As Exception
                m_szTimeSold = String.Empty
            End Try

            Try
                m_szDateSold = arrFields(30)
            Catch e As Exception
                m_szDateSold = String.Empty
            End Try

            Try
                m_szOrderBumpedTime = arrFields(31)
            Catch e As Exception
                m_szOrderBumpedTime = String.Empty
            End Try

            Try
                m_lClerkID = CType(arrFields(32), Long)
            Catch e As Exception
                m_lClerkID = 0
            End Try

            Try
                m_bRefund = CType(arrFields(33), Boolean)
            Catch e As Exception
                m_bRefund = False
            End Try
            Try
                m_bDontShowCondQtyLessThan1 = CType(arrFields(34), Boolean)
            Catch e As Exception
                m_bDontShowCondQtyLessThan1 = False
            End Try
            Try
                DocumentGUID = arrFields(35)
            Catch e As Exception
                DocumentGUID = String.Empty
            End Try
            Try
                TransItemGUID = arrFields(36)
            Catch e As Exception
                TransItemGUID = String.Empty
            End Try
            ' Fields 37 to 39 have two outcomes. An empty value is skipped and keeps the member's
            ' current value. A missing or unconvertible value resets the member to False or 0.
            Try
                If arrFields(37).Length > 0 Then
                    m_bCourseComplete = CType(arrFields(37), Boolean)
                End If
            Catch e As Exception
                m_bCourseComplete = False
            End Try
            Try
                If arrFields(38).Length > 0 Then
                    m_dWeight = CType(arrFields(38), Double)
                End If
            Catch e As Exception
                m_dWeight = 0
            End Try
            Try
                If arrFields(39).Length > 0 Then
                    m_iSeatNo = CType(arrFields(39), Integer)
                End If
            Catch e As Exception
                m_iSeatNo = 0
            End Try

            ' Builds day/month/year with two-digit day and month. For example, day 5 of month 3
            ' gives "05/03/" followed by the four-digit year.
            If m_szDateSold.Length = 0 Then m_szDateSold = Date.Now.Day.ToString.PadLeft(2, "0"c) & "/" & Date.Now.Month.ToString.PadLeft(2, "0"c) & "/" & Date.Now.Year

            ' ToShortTimeString follows the current culture, so the format of this fallback
            ' depends on the machine's settings.
            If m_szTimeSold.Length = 0 Then m_szTimeSold = Date.Now.ToShortTimeString
        End Sub

        ''' <summary>
        ''' Produces one byte per character using Asc, so the array length always equals the string
        ''' length. The byte values follow the current ANSI code page.
        ''' </summary>
        Private Function ConvertStringToByteArray(stringToConvert As String) As Byte()
            Dim theBytes(stringToConvert.Length - 1) As Byte
            Dim theChars() As Char = stringToConvert.ToCharArray
            Dim c As Long = 0
            For Each theChar In theChars
                theBytes(c) = CByte(Asc(theChar))
                c += 1
            Next

            Return theBytes
        End Function


        ''' <summary>
        ''' Builds one fixed-width record. The fields are: till (2), transaction (4), "11111", clerk
        ''' (9), "011", line count (16), description (16), quantity (8), "+000005", line number (9)
        ''' and "0", followed by CR LF. That totals 82 bytes when the till number fits in two
        ''' digits.
        ''' </summary>
        Public Function PluByteArray() As Byte()
            Dim szline As String = ""

            ' The till number is padded but never truncated. A three-digit till makes the record
            ' one character longer and shifts every later field.
            Dim szWork As String = m_iTillNo
            szWork = szWork.PadLeft(2, "0"c)
            szline &= szWork

            ' Mid keeps the leading digits. Transaction 123456 becomes "1234", while 42 is padded
            ' to "0042".
            szWork = m_lTransactionNo
            If szWork.Length > 4 Then
                szWork = Mid(szWork, 1, 4)
            End If

            szWork = szWork.PadLeft(4, "0"c)

            szline &= szWork

            szline &= "11111"

            If m_szClerkName.Length > 9 Then
                ' Truncates and pads the member itself rather than a copy. After this call
                ' m_szClerkName holds the 9-character padded value, and m_szDesc is changed the
                ' same way below.
                m_szClerkName = Mid(m_szClerkName, 1, 9)
            End If

            m_szClerkName = m_szClerkName.PadRight(9, " "c)

            szline &= m_szClerkName

            szline &= "011" 'ID zone no

            szline &= "0000000000000001" 'no of lines

            If m_szDesc.Length > 16 Then
                m_szDesc = Mid(m_szDesc, 1, 16)
            End If

            m_szDesc = m_szDesc.PadRight(16, " "c)


            szline &= m_szDesc

            ' A negative quantity pads after its sign. For example, -3 becomes "000000-3".
            szWork = m_iQty
            If szWork.Length > 8 Then
                szWork = Mid(szWork, 1, 8)
            End If

            szWork = szWork.PadLeft(8, "0"c)

            szline &= szWork

            szline &= "+000005" 'bogus price

            szWork = m_iLineNo
            If szWork.Length > 9 Then
                szWork = Mid(szWork, 1, 9)
            End If
            szWork = szWork.PadLeft(9, "0"c)
            szline &= szWork

            szline &= "0"

            szline &= vbCr

            szline &= vbLf

            Return ConvertStringToByteArray(szline)
        End Function
        ''' <summary>
        ''' Stamps the current date and time so a new line always has both. DecdodeKvLineString
        ''' replaces them only when its fields 29 and 30 are non-empty.
        ''' </summary>
        Public Sub New()
            m_szTimeSold = Date.Now.ToShortTimeString

            m_szDateSold = Date.Now.Day.ToString.PadLeft(2, "0"c) & "/" & Date.Now.Month.ToString.PadLeft(2, "0"c) & "/" & Date.Now.Year
        End Sub
    End Class

    Public Class cKVM2Status

        Public m_eStatusType As enumQSRStatus
        ''' <summary>
        ''' Each element becomes one part of the data field, joined by ChrW(5). When this is
        ''' Nothing, the data field is sent empty.
        ''' </summary>
        Public m_arrData() As String

        Public m_lKVDocID As Long
        Public m_lLineKey As Long

        ''' <summary>
        ''' The record starts with "S", then the status type, document ID, joined data and line key,
        ''' each followed by ChrW(31), and ends with ChrW(2). For example, data {"a","b"} gives the
        ''' data field "a", ChrW(5), "b".
        ''' </summary>
        Public ReadOnly Property PosLinkKV2Line As String
            Get
                Dim szData As String = String.Empty
                If Not m_arrData Is Nothing Then
                    Dim bFirst As Boolean = True
                    ' bFirst puts the ChrW(5) separator only between elements, so a single element
                    ' is sent without one.
                    For Each szLine As String In m_arrData
                        If Not bFirst Then
                            szData &= ChrW(5)
                        End If
                        bFirst = False
                        szData &= szLine
                    Next
                End If

                Return String.Empty & "S" & ChrW(31) _
                   & CStr(CInt(m_eStatusType)) & ChrW(31) _
                   & CStr(m_lKVDocID) & ChrW(31) _
                   & szData & ChrW(31) _
                   & CStr(m_lLineKey) & ChrW(31) _
                   & ChrW(2)
            End Get
        End Property
    End Class

    Public Class cSendToKVResult

        Public m_bOK As Boolean
        Public m_szError As String
        Public m_bOKToPrint As Boolean

    End Class

    ''' <summary>
    ''' m_szError starts empty, unlike in the other result classes, where it stays Nothing until it
    ''' is assigned.
    ''' </summary>
    Public Class cUpdateDetailProcResult

        Public m_bResult As Boolean
        Public m_szError As String = String.Empty

    End Class

    Public Class cUpdateOrderStatusResult

        Public m_bError As Boolean
        Public m_szError As String

    End Class

    Public Class cGetKVOrdersResult

        Public m_szError As String
        Public m_bResult As Boolean

        Public m_arrOrders() As cKVDocHeadRec

    End Class


    ''' <summary>
    ''' Pairs one main line with the condiment lines that AddCondimentLine attaches to it.
    ''' </summary>
    Public Class cKVMainLine

        Public m_objLine As cKVLine2
        Public m_arrCondLines As New ArrayList

    End Class
    ''' <summary>
    ''' Collects the lines for one category, m_lKPCat. Main lines are kept in the order they were
    ''' added, and each carries its own condiments.
    ''' </summary>
    Private Class cKVSendCat

        Public m_lKPCat As Long

        Public m_objCourseLine As cKVLine2
        Public m_arrMainLines() As cKVMainLine

        ''' <summary>
        ''' Grows the array by exactly one slot per call. ReDim Preserve copies the existing
        ''' elements each time, and the new line is placed at the end.
        ''' </summary>
        Public Sub AddMainLine(ByVal objLine As cKVLine2)
            Dim lLine As Integer
            If m_arrMainLines Is Nothing Then
                lLine = 0
            Else
                lLine = m_arrMainLines.Length
            End If

            ' With no lines yet, lLine is 0. ReDim Preserve on Nothing then creates a one-element
            ' array.
            ReDim Preserve m_arrMainLines(lLine)

            m_arrMainLines(lLine) = New cKVMainLine
            m_arrMainLines(lLine).m_objLine = objLine
        End Sub

        ''' <summary>
        ''' Attaches the condiment to the first main line whose line number equals the condiment's
        ''' linked line number. It returns False when there are no main lines or none match, and the
        ''' line is then not stored here. Main lines must therefore be added before their
        ''' condiments. If several main lines share a number, only the earliest gets the condiment.
        ''' </summary>
        Public Function AddCondimentLine(ByVal objLine As cKVLine2) As Boolean
            If Not m_arrMainLines Is Nothing Then
                For Each objMainLine As cKVMainLine In m_arrMainLines
                    If objMainLine.m_objLine.m_lLineNo = objLine.m_lLinkedLineNo Then
                        objMainLine.m_arrCondLines.Add(objLine)
                        Return True
                    End If
                Next
            End If
            Return False
        End Function
    End Class
End Class

' Holds one kitchen-video line as a set of public fields that callers fill in directly, and
' derives text and values from them on demand. TransactionDescription and OrderBumpedTime turn the
' tracking and bump-time fields into a readable label and a Date. GetGUID and the two GUID
' properties fill in empty text or a fresh identifier the first time they are read, then keep that
' value on the object. PosLinkKVLine flattens the fields into one delimited string whose field
' order is fixed.
Imports EposDatabase
Imports EposDatabase.cRecordset

Partial Public Class cKVDocument

#Region "Core KV Line"
    Partial Public Class cKVLine

        Public m_lPluNo As Long
        Public m_iQty As Integer
        Public m_iTillNo As Integer
        Public m_iLineNo As Integer
        Public m_lTransactionNo As Long
        Public m_dValue As Double
        Public m_dCompValue As Double
        Public m_dTotalValueExcludingComps As Double
        Public m_lBillNo As Long
        Public m_lTransOffset As Long
        ''' <summary>
        ''' Picks which label TransactionDescription uses, and is written into PosLinkKVLine as its
        ''' integer value rather than its name.
        ''' </summary>
        Public m_eTrackType As cTransaction.eTrackType
        Public m_bTraining As Boolean
        ''' <summary>
        ''' This flag and m_bHasCondiments are the two inputs to NonConsolidateItem.
        ''' </summary>
        Public m_bSoldAsCondiment As Boolean
        Public m_bAdHocCondiment As Boolean
        Public m_bErrorCorrected As Boolean
        Public m_eCorrectionType As cTransItem.eCorrectionType
        Public m_lPrintGroup As Long
        Public m_eLineType As eKVLineType
        Public m_bDBLWidth As Boolean
        Public m_bDBLHeight As Boolean
        Public m_bBold As Boolean
        Public m_bRed As Boolean
        Public m_bHasCondiments As Boolean
        Public m_lModifierNo As Long
        Public m_bAddToStats As Boolean
        Public m_bDontShowQtyLessThan1 As Boolean
        Public m_bDontShowCondQtyLessThan1 As Boolean
        Public m_lPriceLevel As Long
        Public m_bRefund As Boolean
        Public m_dWeight As Double
        Public m_iSeatNo As Integer
        Public m_bCourseComplete As Boolean
        Public m_bShowPrice As Boolean
        Public m_lKvNumber As Long

        ''' <summary>
        ''' The getter replaces a Nothing backing field with an empty string and stores it, so every
        ''' later read and the serialized line see text rather than Nothing.
        ''' </summary>
        Public Property TransItemGUID() As String
            Get
                If m_szTransItemGUID Is Nothing Then
                    m_szTransItemGUID = String.Empty
                End If
                Return m_szTransItemGUID
            End Get
            Set(ByVal Value As String)
                m_szTransItemGUID = Value
            End Set
        End Property
        Public m_lLineKey As Long
        Public m_lLinkedLineKey As Long
        ''' <summary>
        ''' Same lazy Nothing-to-empty rule as TransItemGUID, applied to the document identifier.
        ''' </summary>
        Public Property DocumentGUID() As String
            Get
                If m_szDocumentGUID Is Nothing Then
                    m_szDocumentGUID = String.Empty
                End If
                Return m_szDocumentGUID
            End Get
            Set(ByVal Value As String)
                m_szDocumentGUID = Value
            End Set
        End Property
        ''' <summary>
        ''' ASCII unit separator (code 31), placed after every field in PosLinkKVLine, including the
        ''' last one.
        ''' </summary>
        Private Const SEPARATOR As String = ChrW(31)

        ''' <summary>
        ''' Chooses a translated label from the track type, then appends the transaction offset
        ''' after a space. For example, a table track with offset 12 gives the translated "Table"
        ''' followed by " 12".
        ''' </summary>
        Public ReadOnly Property TransactionDescription() As String
            Get
                Dim szReturn As String
                Dim szText As String = String.Empty

                Select Case m_eTrackType
                    Case cTransaction.eTrackType.eClerk
                        szText = cUsrTxt.Txt("Clerk")
                        ' A clerk track whose offset is exactly 999999999 returns only the
                        ' translated Engineer label and skips the number.
                        If m_lTransOffset = 999999999 Then
                            szReturn = cUsrTxt.Txt("Engineer")
                            Return szReturn

                        End If

                    Case cTransaction.eTrackType.eTable
                        szText = cUsrTxt.Txt("Table")

                    Case cTransaction.eTrackType.eTab
                        szText = cUsrTxt.Txt("Tab")

                    Case Else
                        szText = cUsrTxt.Txt("Order")

                End Select

                ' The number is only appended when the looked-up label is non-empty, so an empty
                ' translation yields an empty description instead of a bare number.
                If szText.Length > 0 Then
                    szText &= " " & CStr(m_lTransOffset)

                End If
                szReturn = szText

                TransactionDescription = szReturn

            End Get
        End Property


        ''' <summary>
        ''' Expects the stored bump time as six colon-separated numbers in the order year, month,
        ''' day, hour, minute, second. An empty string, or any split that does not give exactly six
        ''' parts, returns the default value. A non-numeric part makes CInt throw, and an
        ''' out-of-range part makes the Date constructor throw.
        ''' </summary>
        Public ReadOnly Property OrderBumpedTime() As Date
            Get
                Dim dtReturn As Date = #01/01/1900# 'default date
                Dim arrParts() As String
                Dim iYear As Integer
                Dim iMonth As Integer
                Dim iDay As Integer
                Dim iHour As Integer
                Dim iMins As Integer
                Dim iSecs As Integer

                If m_szOrderBumpedTime.Length > 0 Then
                    'split out the date and time into individual parts:
                    arrParts = m_szOrderBumpedTime.Split(CChar(":"))
                    If arrParts.Length = 6 Then
                        iYear = CInt(arrParts(0))
                        iMonth = CInt(arrParts(1))
                        iDay = CInt(arrParts(2))
                        iHour = CInt(arrParts(3))
                        iMins = CInt(arrParts(4))
                        iSecs = CInt(arrParts(5))
                        dtReturn = New Date(iYear, iMonth, iDay, iHour, iMins, iSecs)

                    End If

                End If
                OrderBumpedTime = dtReturn

            End Get
        End Property

        'used when adding a kv line in the cdocumentmanager to assign a new primay key so 
        'that all the kv lines within a transaction can be linked to each other.
        Public ReadOnly Property GetGUID() As String
            Get
                ' The identifier is created only on the first read and then cached, so every later
                ' read returns the same value for this line.
                If m_szGUID.Length = 0 Then
                    m_szGUID = System.Guid.NewGuid.ToString

                End If
                GetGUID = m_szGUID

            End Get
        End Property

        ''' <summary>
        ''' Either flag alone makes the result True; it is False only when the line is neither sold
        ''' as a condiment nor has condiments of its own.
        ''' </summary>
        Public ReadOnly Property NonConsolidateItem() As Boolean
            Get
                Dim bReturn As Boolean = False

                If m_bSoldAsCondiment Then
                    bReturn = True

                End If

                If m_bHasCondiments Then
                    bReturn = True

                End If

                NonConsolidateItem = bReturn

            End Get
        End Property

        ''' <summary>
        ''' Joins the fields in a fixed order with SEPARATOR after each one, so a reader must split
        ''' and parse them by position. Inserting or reordering a field shifts the position of every
        ''' field after it. Booleans are written as True or False, enums as integers via CInt, and
        ''' doubles in the current culture's number format.
        ''' </summary>
        Public ReadOnly Property PosLinkKVLine() As String
            Get
                Return "" &
                        m_lPluNo & SEPARATOR &
                        m_szDesc & SEPARATOR &
                        m_iQty & SEPARATOR &
                        m_iTillNo & SEPARATOR &
                        m_szClerkName & SEPARATOR &
                        m_iLineNo & SEPARATOR &
                        m_lTransactionNo & SEPARATOR &
                        m_dValue & SEPARATOR &
                        m_lBillNo & SEPARATOR &
                        m_lTransOffset & SEPARATOR &
                        CInt(m_eTrackType) & SEPARATOR &
                        m_bTraining & SEPARATOR &
                        m_bSoldAsCondiment & SEPARATOR &
                        m_bErrorCorrected & SEPARATOR &
                        m_szLocation & SEPARATOR &
                        m_lPrintGroup & SEPARATOR &
                        CInt(m_eLineType) & SEPARATOR &
                        m_bDBLWidth & SEPARATOR &
                        m_bDBLHeight & SEPARATOR &
                        m_bBold & SEPARATOR &
                        m_bRed & SEPARATOR &
                        m_bHasCondiments & SEPARATOR &
                        m_lModifierNo & SEPARATOR &
                        m_szTillDesc & SEPARATOR &
                        m_bAddToStats & SEPARATOR &
                        m_bDontShowQtyLessThan1 & SEPARATOR &
                        m_lPriceLevel & SEPARATOR &
                        m_bShowPrice & SEPARATOR &
                        m_lKvNumber & SEPARATOR &
                        m_szTimeSold & SEPARATOR &
                        m_szDateSold & SEPARATOR &
                        m_szOrderBumpedTime & SEPARATOR &
                        m_lClerkID & SEPARATOR &
                        m_bRefund & SEPARATOR &
                        m_bDontShowCondQtyLessThan1 & SEPARATOR &
                        DocumentGUID & SEPARATOR &
                        TransItemGUID & SEPARATOR &
                        m_bCourseComplete & SEPARATOR &
                        m_dWeight & SEPARATOR &
                        m_iSeatNo & SEPARATOR
            End Get
        End Property


    End Class

#End Region

End Class

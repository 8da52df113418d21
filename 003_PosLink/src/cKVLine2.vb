' Declares the nested cKVLine2 line record of cKVDocument. Almost all of its data sits in public
' fields for item, quantity, value, formatting, timing, course and seat details, and callers read
' and write those fields directly. The one piece of behaviour is the Description property, which
' wraps the private description field and turns an unset value into an empty string.
Imports EposDatabase
Imports EposDatabase.cUtilities


Partial Public Class cKVDocument


  Partial Public Class cKVLine2
    Implements ICloneable

    ''' <summary>
    ''' This is the same Chr(31) unit separator that cKVDocDetRec.DecodePacket splits on.
    ''' </summary>
    Private Const SEPARATOR As String = Chr(31)

    Private m_llKVDocID As Long
    Private m_dtOrderDate As Date
    Public m_lPluNo As Long
    Private m_szDesc As String
    Public m_iSalesGroup As Integer
    Public m_lMajorGroup As Long

    Public m_iQty As Integer
    Public m_lLineNo As Long
    Public m_iQSRItemNumber As Integer
    Public m_iQSRParentItemNumber As Integer
    Public m_iQSRCheckNo As Integer
    Public m_iQSRItemType As Integer
    Public m_iQSRCourseNo As Integer
    Public m_dValue As Double
    Public m_dCompValue As Double
    Public m_dTotalValueExcludingComps As Double
    Public m_bSoldAsCondiment As Boolean
    Public m_bErrorCorrected As Boolean
    Public m_eCorrectionType As cTransItem.eCorrectionType
    Public m_lPrintGroup As Long
    Public m_eLineType As eNumKV2LineType
    Public m_bDBLWidth As Boolean
    Public m_bDBLHeight As Boolean
    Public m_bBold As Boolean
    Public m_bRed As Boolean
    Public m_bHasCondiments As Boolean
    Public m_lModifierNo As Long
    Public m_bAddToStats As Boolean
    Public m_lPriceLevel As Long
    Public m_dWeight As Double
    Public m_dItemPrice As Double
    Public m_iSeatNo As Integer
    Public m_dtDateTimeSold As Date
    Public m_dCookingTimeMins As Double
    Public m_lLinkedLineNo As Long
    Public m_lKPCatLinkedLineNo As Long
    Public m_iQtyPos As Integer 'Position of the qty in the full qty
    Public m_eCourseStatus As eNumCourseStatus
    Public m_dtDisplayStartTime As Date


    '*******************************************************************************
    'The line sequence. This is used on the manual message line when the LineSeq of 
    'manual message is > LineSeq of associated line then the manual message appears 
    'below the line othewise the manual message appears above the line.
    '
    '*******************************************************************************
    Public m_iLineSeq As Integer
    Public m_bAdHocCondiment As Boolean
    Public m_szPluModGUID As String
    Public m_iQSRSendSequence As Integer
    Public m_bCourseAway As Boolean
    Public m_szLinkedPluModGUID As String
    Public m_bManualMessage As Boolean
    Public m_iPriorityPrinter As Integer
    Public m_lBackColour As Long

    ''' <summary>
    ''' The getter never returns Nothing, because an unset description comes back as String.Empty;
    ''' the setter stores whatever it is given, including Nothing.
    ''' </summary>
    Public Property Description As String
      Get
        If m_szDesc Is Nothing Then
          Return String.Empty
        Else
          Return m_szDesc
        End If

      End Get
      Set(ByVal value As String)
        m_szDesc = value
      End Set
    End Property

  End Class


#Region "Enumerators"


#End Region


End Class

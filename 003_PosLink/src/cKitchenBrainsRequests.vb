''' <summary>
''' Events sent to the Kitchen Brains interface: the products of a bill as it is taken, modified
''' and paid, and the day's sales summary at end of day.
''' </summary>
Public Class cKitchenBrainsRequests

#Region "Enums"
    Public Enum Stages
        Order_Taken
        Order_Modified
        Payment
    End Enum

    Public Enum ProductEventTypes
        Sold
    End Enum
#End Region

#Region "Records"
    ''' <summary>One product of a bill; lines of the same product offset are merged into one.</summary>
    Public Class ProductRec
        Public ID As String = String.Empty
        Public Name As String = String.Empty
        Public Qty As Integer
        Public UnitCost As Decimal
        Public ItemTotal As Decimal
        Public TaxTotal As Decimal
    End Class

    ''' <summary>A bill's products at one stage, with its totals.</summary>
    Public Class ProductEventRec
        Public EventID As String = String.Empty
        Public DeviceID As String = String.Empty
        Public ServerID As String = String.Empty
        Public Currency As String = String.Empty
        Public DateAndTime As Date
        Public PosSystemIdentifier As Integer
        Public ProductEventType As ProductEventTypes
        Public Stage As Stages
        Public Products As New List(Of ProductRec)
        Public Total As Decimal
        Public SubTotal As Decimal
        Public Tax As Decimal
    End Class

    ''' <summary>The sales total of a closed business day.</summary>
    Public Class SaleSummaryRec
        Public DateAndTime As Date
        Public Currency As String = String.Empty
        Public SiteName As String = String.Empty
        Public ChainName As String = String.Empty
        Public SalesTotal As Decimal
    End Class
#End Region

    ''' <summary>
    ''' Sends one event to the interface URL: StartSend a bill's product event, StartEndOfDay the
    ''' day's sales summary.
    ''' </summary>
    Public Class SendEvent
        Private m_szAppPath As String = String.Empty
        Private m_szURL As String = String.Empty
        Private m_iTimeOut As Integer
        Private m_bThreaded As Boolean

        Public Sub New(ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeOut As Integer, ByVal bThreaded As Boolean)
            m_szAppPath = szAppPath
            m_szURL = szURL
            m_iTimeOut = iTimeOut
            m_bThreaded = bThreaded
        End Sub
    End Class

End Class

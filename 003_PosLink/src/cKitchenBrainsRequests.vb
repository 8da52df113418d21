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

        ''' <summary>Sends a bill's product event (on its own thread when made threaded).</summary>
        Public Sub StartSend(ByVal objEvent As ProductEventRec)
            Start(Newtonsoft.Json.JsonConvert.SerializeObject(objEvent), "ProductEvent " & objEvent.EventID & " " & objEvent.Stage.ToString)
        End Sub

        ''' <summary>Sends the closed day's sales summary (on its own thread when made threaded).</summary>
        Public Sub StartEndOfDay(ByVal objSummary As SaleSummaryRec)
            Start(Newtonsoft.Json.JsonConvert.SerializeObject(objSummary), "SaleSummary " & objSummary.DateAndTime.ToString("yyyy-MM-dd"))
        End Sub

        Private Sub Start(ByVal szJSON As String, ByVal szWhat As String)
            If m_bThreaded Then
                Dim objThread As New System.Threading.Thread(Sub() Send(szJSON, szWhat))
                objThread.IsBackground = True
                objThread.Name = "KitchenBrains Send"
                objThread.Start()
            Else
                Send(szJSON, szWhat)
            End If
        End Sub

        ''' <summary>Posts the event as JSON to the interface URL; the outcome is logged.</summary>
        Private Sub Send(ByVal szJSON As String, ByVal szWhat As String)
            Try
                Dim objRequest As New EposWebComms.cWebRequest(m_szAppPath, gblOptions.szVersionString)
                If m_iTimeOut > 0 Then objRequest.TimeOutSeconds = m_iTimeOut
                Dim objReply As EposWebComms.cWebRequest.cWebRequestResult = objRequest.DoPostRequest(m_szURL, New EposWebComms.cWebRequest.cHeaderInfo, szJSON, "application/json", "application/json")
                If objReply.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Interfaces, "KitchenBrains " & szWhat & " Error: " & objReply.m_szError)
                Else
                    EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.Interfaces, "KitchenBrains " & szWhat & " Sent")
                End If
            Catch ex As Exception
                EposDatabase.cUtilities.DoAssert(ex, EposDatabase.cLog.eLogType.Interfaces, m_szAppPath, "KitchenBrains " & szWhat)
            End Try
        End Sub
    End Class

End Class

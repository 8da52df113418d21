''' <summary>
''' Hands out codes of one type one at a time, from a local queue that is refilled in batches from
''' the tracking server. GetCode only contacts the server when the queue is empty and the system is
''' not in local mode. It then asks for m_iCodesToGet codes within m_iMin to m_iMax and disconnects
''' straight afterwards. Reset empties the queue, so the next GetCode fetches a fresh batch.
''' </summary>
Public Class cRandomCodes
    Private m_szCodeType As String
    Private m_szAppPath As String
    Private m_iMin As Integer
    Private m_iMax As Integer
    Private m_iCodesToGet As Integer
    Private m_arrCodes As New ArrayList

    Public Sub New(ByVal szCodeType As String, ByVal szAppPath As String, ByVal iMin As Integer, ByVal iMax As Integer, ByVal iCodesToGet As Integer)
        m_szCodeType = szCodeType
        m_szAppPath = szAppPath
        m_iMin = iMin
        m_iMax = iMax
        m_iCodesToGet = iCodesToGet
    End Sub

    Public Sub Reset()
        m_arrCodes.Clear()
    End Sub

    Public Function GetCode(objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean) As String
        Dim szCode As String = String.Empty

        ' With iCodesToGet of 10 and a full reply, the first call fetches ten codes and returns
        ' one, and the next nine calls are served from the queue without a connection.
        If m_arrCodes.Count <= 0 Then

            If Not gblOptions.bSystemInLocalMode Then

                Dim objTracking As New cTracking
                Dim objGetRandomCodeResult As EposComms.cTCPClient2.cGetRandomCodesResult

                objGetRandomCodeResult = objTracking.GetRandomCodes(objThisEcr, m_szCodeType, m_iCodesToGet, m_iMin, m_iMax, bUnattended, m_szAppPath)
                objTracking.Disconnect()

                If objGetRandomCodeResult IsNot Nothing Then

                    If objGetRandomCodeResult.m_arrCodes IsNot Nothing Then

                        If objGetRandomCodeResult.m_arrCodes.Length > 0 Then

                            For Each szRCode As String In objGetRandomCodeResult.m_arrCodes

                                m_arrCodes.Add(szRCode)

                            Next

                        End If

                    End If

                End If

            End If

        End If

        ' Codes are handed out in the order the server sent them. When nothing could be fetched,
        ' for example in local mode or on an empty or missing reply, the caller gets String.Empty.
        If m_arrCodes.Count > 0 Then
            szCode = CStr(m_arrCodes(0))
            m_arrCodes.RemoveAt(0)
        End If

        Return szCode

    End Function

End Class

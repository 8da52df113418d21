''' <summary>
''' The fiscalisation service's client for each terminal (FiscalisationClientID table): found by
''' the identification type and text searched with, the location and the terminal; the client id
''' the service gave and whether its security module (TSS) was initialised.
''' </summary>
Public Class cFiscalisationClientID
    Inherits cRecordset

    Public Class cFiscalisationClientIDRec

        Public m_bTssInit As Boolean
        Public m_iEcrNo As Integer
        Public m_szLocation As String = String.Empty
        Public m_eType As cInterfaces.cRetailForceInterface.eIdentificationType
        ''' <summary>The identification text the client was searched by.</summary>
        Public Property SearchType As String = String.Empty
        Public Property ClientId As String = String.Empty

        ''' <summary>This record's row, or False when it has none.</summary>
        Private Function FindRow(ByVal objRs As cFiscalisationClientID) As Boolean
            Return objRs.FindKey(CInt(m_eType), SearchType, m_szLocation, m_iEcrNo)
        End Function

        ''' <summary>Reads the stored record of that type, search text, location and terminal; False when there is none.</summary>
        Public Function Load(ByVal szType As String, ByVal szSearchText As String, ByVal szLocation As String, ByVal iEcrNo As Integer) As Boolean
            m_eType = CType(cUtilities.StringToInt(szType), cInterfaces.cRetailForceInterface.eIdentificationType)
            SearchType = If(szSearchText, String.Empty)
            m_szLocation = If(szLocation, String.Empty)
            m_iEcrNo = iEcrNo
            Dim objRs As New cFiscalisationClientID
            Dim bFound As Boolean = FindRow(objRs)
            If bFound Then
                ClientId = objRs.StringValue("ClientId")
                m_bTssInit = objRs.BoolValue("TssInit")
            End If
            objRs.Close()
            Return bFound
        End Function

        ''' <summary>Takes the TSS state stored for this client (False when none is stored).</summary>
        Public Sub GetTssInit()
            Dim objRs As New cFiscalisationClientID
            m_bTssInit = FindRow(objRs) AndAlso objRs.StringValue("ClientId") = ClientId AndAlso objRs.BoolValue("TssInit")
            objRs.Close()
        End Sub

        Public Sub SetTssInit(ByVal bInit As Boolean)
            m_bTssInit = bInit
            Update()
        End Sub

        Public Function Update() As Boolean
            Dim objRs As New cFiscalisationClientID
            If Not FindRow(objRs) Then
                objRs.AddNew()
                objRs.SetFields("IdType", CInt(m_eType))
                objRs.SetFields("SearchText", SearchType)
                objRs.SetFields("Location", m_szLocation)
                objRs.SetFields("EcrNo", m_iEcrNo)
            End If
            objRs.SetFields("ClientId", ClientId)
            objRs.SetFields("TssInit", m_bTssInit)
            Dim bOK As Boolean = objRs.Update()
            objRs.Close()
            Return bOK
        End Function

        ''' <summary>Forgets the client: the stored row goes and the next use looks the client up again.</summary>
        Public Sub Reset()
            Dim objRs As New cFiscalisationClientID
            objRs.DeleteKey(CInt(m_eType), SearchType, m_szLocation, m_iEcrNo)
            ClientId = String.Empty
            m_bTssInit = False
        End Sub

    End Class

    Public Sub New()
        MyBase.New("FiscalisationClientID")
    End Sub

    Private Const KEY_WHERE As String = " WHERE IdType=@p0 AND SearchText=@p1 AND Location=@p2 AND EcrNo=@p3"

    Private Function FindKey(ByVal iType As Integer, ByVal szSearch As String, ByVal szLocation As String, ByVal iEcrNo As Integer) As Boolean
        Return Query("SELECT * FROM " & TableName & KEY_WHERE, False, iType, szSearch, szLocation, iEcrNo) AndAlso Not EOF
    End Function

    Private Function DeleteKey(ByVal iType As Integer, ByVal szSearch As String, ByVal szLocation As String, ByVal iEcrNo As Integer) As Boolean
        Return Query("DELETE FROM " & TableName & KEY_WHERE, False, iType, szSearch, szLocation, iEcrNo)
    End Function

End Class

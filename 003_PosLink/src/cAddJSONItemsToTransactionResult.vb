''' <summary>
''' Gathers what adding JSON items to a transaction produced: the new items, payment, media and
''' customer lines, total payments, change counters, the original transaction and errors. AddError
''' is the one member that records an error. It sets the latest message, appends a keyed error item
''' and writes a log entry in that order, so all three stay in step.
''' </summary>
Public Class cAddJSONItemsToTransactionResult
    Public m_arrItems As ArrayList = New ArrayList
    Public m_objPaymentItem As EposDatabase.cTransItem
    Public m_objMediaRec As EposDatabase.cMediaRec
    Public m_objPepperCustomer As EposDatabase.cTransItem
    Public m_dTotalPayments As Decimal
    Public m_szError As String = String.Empty
    Public m_iChanges As Integer = 0
    Public m_iMediaChanges As Integer = 0
    Public m_iItemEdits As Integer = 0
    Public m_objOriginalTrans As EposDatabase.cTransaction
    Public m_arrErrors As List(Of EposDatabase.JsonErrorsItem) = New List(Of EposDatabase.JsonErrorsItem)

    ''' <summary>
    ''' True once AddError has run at least once. Setting m_szError directly leaves this False.
    ''' </summary>
    Public ReadOnly Property HasError As Boolean
        Get
            If m_arrErrors.Count > 0 Then Return True
            Return False
        End Get
    End Property

    Public Sub AddError(ByVal szAppPath As String, ByVal eLogId As EposDatabase.cLog.eLogType, ByVal szLineKey As String, ByVal szErrorType As String, ByVal szError As String)
        m_szError = szError
        m_arrErrors.Add(New EposDatabase.JsonErrorsItem(szLineKey, szErrorType, szError))
        EposDatabase.cLog.Log(szAppPath, eLogId, szError)
    End Sub

End Class

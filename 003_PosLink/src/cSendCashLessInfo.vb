' Exports a transaction's cashless details to a "TRN" sales file on a low-priority background
' thread. The main constructor copies the sale, service and top-up lines from the transaction's
' cloned items into m_arrItems and keeps the caller's media list. Start launches DoProcess only
' when those lines exist. DoProcess writes one TRANHEAD record per media item that carries
' StringData1, then one TRANDET record per stored line. All fields are separated by Chr(31).
Imports EposDatabase.cConstants


Public Class cSendCashLessInfo

#Region "Declarations"

  Private m_szCompany As String
  Private m_dtBusDate As Date
  Private m_iSessionNo As Integer
  Private m_szLocation As String
  Private m_iEcrNo As Integer
  Private m_bOffLineSchemeType As Boolean
  Private m_iTransNo As Integer
  ''' <summary>
  ''' Filled only by the main constructor, and only with lines of the four exported types. It stays
  ''' Nothing when the transaction has none, which stops Start from launching the thread.
  ''' </summary>
  Private m_arrItems As ArrayList
  Private m_objTrans As EposDatabase.cTransaction

  ''' <summary>
  ''' Replaced by the constructor's arrMediaItems reference, so the caller's list is shared rather
  ''' than copied.
  ''' </summary>
  Private m_arrMediaItems As New ArrayList

#End Region

  Public Sub Start()

    ' m_arrItems is only set when m_arrMediaItems was non-null, so passing this check also means
    ' the media loop in DoProcess has a list to enumerate.
    If m_szCompany.Length > 0 AndAlso m_szLocation.Length > 0 AndAlso m_iEcrNo > 0 AndAlso m_arrItems IsNot Nothing AndAlso m_arrItems IsNot Nothing Then
      Dim myThread As New Threading.Thread(AddressOf DoProcess)
      myThread.Name = "SendCashLessInfo"
      myThread.Priority = Threading.ThreadPriority.Lowest
      myThread.Start()
    End If

  End Sub

#Region "Send Sales Item"
  Private Sub DoProcess()

    Threading.Thread.Sleep(1000)
    Dim objSalesFileWriter As New EposDatabase.cSalesFileWriter(EposDatabase.cSalesFileWriter.eNumType.CS_IP, gblOptions.szAppPath, Me.m_dtBusDate, Me.m_iEcrNo, Me.m_iSessionNo, "TRN")

    If objSalesFileWriter.OpenFile Then

      Dim szSaleData As String = String.Empty

      ' Every header record has to be written before any detail record, so the file lists all
      ' TRANHEAD lines first.
      For Each oTransItem As EposDatabase.cTransItem In m_arrMediaItems
        If oTransItem.StringData1.Length > 0 Then
          szSaleData = String.Empty
          szSaleData &= "TRANHEAD" & Chr(31)
          ' StringData1 must hold at least six comma-separated tokens. Indices 0 to 5 are read
          ' unchecked, and fewer tokens throw an IndexOutOfRangeException.
          Dim arrStringTokens() As String = oTransItem.StringData1.Split(","c)
          szSaleData &= oTransItem.CardNoUsed & Chr(31)
          szSaleData &= arrStringTokens(0) & Chr(31)
          szSaleData &= arrStringTokens(1) & Chr(31)
          szSaleData &= arrStringTokens(2) & Chr(31)
          szSaleData &= oTransItem.TotalValue & Chr(31)
          szSaleData &= oTransItem.ClerkSoldItem & Chr(31)
          ' Date parts are written as unpadded integers, so a time of 09:07:03 gives the fields 9,
          ' 7 and 3.
          szSaleData &= oTransItem.DateTimeSold.Day & Chr(31)
          szSaleData &= oTransItem.DateTimeSold.Month & Chr(31)
          szSaleData &= oTransItem.DateTimeSold.Year & Chr(31)
          szSaleData &= oTransItem.DateTimeSold.Hour & Chr(31)
          szSaleData &= oTransItem.DateTimeSold.Minute & Chr(31)
          szSaleData &= oTransItem.DateTimeSold.Second & Chr(31)
          szSaleData &= arrStringTokens(3) & Chr(31)
          szSaleData &= arrStringTokens(4) & Chr(31)
          szSaleData &= arrStringTokens(5) & Chr(31)
          ' Only header records end with Chr(2) after the trailing separator. Detail records end
          ' with the separator alone.
          szSaleData &= Chr(2)
          objSalesFileWriter.WriteLine(szSaleData)
        End If
      Next

      For Each objTransItem As EposDatabase.cTransItem In m_arrItems
        szSaleData = String.Empty

        szSaleData &= "TRANDET" & Chr(31)
        ' The line type is written as its numeric code, not the enum value.
        szSaleData &= GetServiceLineType(objTransItem.LineType) & Chr(31)
        szSaleData &= objTransItem.Offset & Chr(31)
        szSaleData &= objTransItem.Quantity & Chr(31)
        szSaleData &= objTransItem.TotalValue & Chr(31)
        objSalesFileWriter.WriteLine(szSaleData)
      Next

      objSalesFileWriter.CloseFile()
    End If

  End Sub

  ''' <summary>
  ''' Maps the four exported line types to the codes 0 to 3. Any other type also yields 0, the same
  ''' code as SALEITEM.
  ''' </summary>
  Private Function GetServiceLineType(ByVal eLineType As EposDatabase.cTransItem.eLineTypes) As Integer

    Select Case eLineType
      Case EposDatabase.cTransItem.eLineTypes.SALEITEM
        Return 0
      Case EposDatabase.cTransItem.eLineTypes.TOp_UP
        Return 1
      Case EposDatabase.cTransItem.eLineTypes.SERVICEITEM
        Return 2
      Case EposDatabase.cTransItem.eLineTypes.IN_STORE_TOp_UP
        Return 3
      Case Else
        Return 0
    End Select

  End Function

  Public Sub New(ByRef objTrans As EposDatabase.cTransaction, ByVal iTransactionPos As Integer, ByVal lTransNo As Long, _
                  ByVal arrMediaItems As ArrayList, ByVal dtBusDate As Date, ByVal szCompanyCode As String, _
                  ByVal szLocation As String, ByVal iEcrNo As Integer, ByVal iSessionNo As Integer)


    Me.m_dtBusDate = dtBusDate
    Me.m_iSessionNo = iSessionNo
    Me.m_szCompany = szCompanyCode
    Me.m_szLocation = szLocation
    Me.m_iEcrNo = iEcrNo

    If objTrans IsNot Nothing Then
      Me.m_objTrans = objTrans
      m_arrMediaItems = arrMediaItems
      If m_arrMediaItems IsNot Nothing Then
        ' Iterates the transaction's cloned items, so the list stores those clones and not the
        ' transaction's own item objects.
        For Each objTransItem As EposDatabase.cTransItem In objTrans.ClonedItemsArray
          Select Case objTransItem.LineType
            Case EposDatabase.cTransItem.eLineTypes.SALEITEM
              If m_arrItems Is Nothing Then m_arrItems = New ArrayList
              m_arrItems.Add(objTransItem)
            Case EposDatabase.cTransItem.eLineTypes.SERVICEITEM
              If m_arrItems Is Nothing Then m_arrItems = New ArrayList
              m_arrItems.Add(objTransItem)
            Case EposDatabase.cTransItem.eLineTypes.TOp_UP
              If m_arrItems Is Nothing Then m_arrItems = New ArrayList
              m_arrItems.Add(objTransItem)
            Case EposDatabase.cTransItem.eLineTypes.IN_STORE_TOp_UP
              If m_arrItems Is Nothing Then m_arrItems = New ArrayList
              m_arrItems.Add(objTransItem)
          End Select
        Next
      End If

    End If


  End Sub

  ''' <summary>
  ''' Leaves every field at its default, with m_arrItems Nothing and m_arrMediaItems an empty list.
  ''' </summary>
  Public Sub New()

  End Sub

#End Region
End Class

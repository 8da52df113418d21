''' <summary>The countdown stock of PLUs and countdown groups (PluStock table: a row a type and offset) and its cache.</summary>
Public Class cPluStock
    Inherits cRecordset

    Private Shared ReadOnly m_objCache As New cTableCache(Of cPluStockRec)(Function() New cPluStock, Function(objRec) objRec.KEY, Sub(objRec, objRs) objRec.InitFromDatabase(objRs), True)

    Public Sub New()
        MyBase.New("PluStock")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.PLU, .Description = "PLU Stock", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramStock, .Description = "PLU Stock", .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "PluNo"
    End Sub

    Public Overrides Sub Cache()
        m_objCache.Load()
    End Sub

    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        m_objCache.Clear()
    End Sub

    Public Function FindCache(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lOffset As Long) As cPluStockRec
        Return m_objCache.Find(cPluStockRec.MakeKey(eType, lOffset))
    End Function

    ''' <summary>Opens the row of a type and offset; True when it exists.</summary>
    Private Function FindStock(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lOffset As Long, ByVal bReadOnly As Boolean) As Boolean
        Return Query("SELECT * FROM " & TableName & " WHERE PluNo=@p0 AND CountDownType=@p1", bReadOnly, lOffset, CInt(eType)) AndAlso Not EOF
    End Function

    ''' <summary>The stock of a type and offset as the table holds it now, or Nothing.</summary>
    Public Function GetStockRec(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lOffset As Long) As cPluStockRec
        Dim objRec As cPluStockRec = Nothing
        If FindStock(eType, lOffset, True) Then
            objRec = New cPluStockRec
            objRec.InitFromDatabase(Me)
        End If
        Close()
        Return objRec
    End Function

    ''' <summary>Writes a stock record, adding its row when it is new.</summary>
    Public Function UpdateDatabase(ByVal objRec As cPluStockRec) As Boolean
        If FindStock(objRec.m_eType, objRec.m_lOffset, False) Then Edit() Else AddNew()
        objRec.SetFields(Me)
        Dim bOK As Boolean = Update()
        Close()
        m_objCache.Clear()
        Return bOK
    End Function

    ''' <summary>Writes a stock record changed on screen or by a sale.</summary>
    Public Function UpdateRec(ByVal objRec As cPluStockRec) As Boolean
        Return UpdateDatabase(objRec)
    End Function

    ''' <summary>Sets the quantity of a stock row that exists.</summary>
    Public Function UpdateCountDownQty(ByVal lOffset As Long, ByVal dQty As Double, ByVal eType As cPluStockRec.eNumCountDownType) As Boolean
        Dim objRec As cPluStockRec = GetStockRec(eType, lOffset)
        If objRec Is Nothing Then Return False
        objRec.PluCountDownQty = dQty
        objRec.SetDate(Date.Now)
        Return UpdateDatabase(objRec)
    End Function

    ''' <summary>Sets a countdown quantity given by the master, adding the row (countdown on) when it is new; the record written.</summary>
    Public Function SetQty(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lOffset As Long, ByVal dQty As Double) As cPluStockRec
        Dim objRec As cPluStockRec = GetStockRec(eType, lOffset)
        If objRec Is Nothing Then
            objRec = New cPluStockRec
            objRec.m_eType = eType
            objRec.m_lOffset = lOffset
            objRec.m_bEnablePluCountdown = True
        End If
        objRec.PluCountDownQty = dQty
        objRec.SetDate(Date.Now)
        UpdateDatabase(objRec)
        Return objRec
    End Function

    ''' <summary>Takes dQty off a countdown that is on, dated when it was sold; the record written, or Nothing when there is no countdown.</summary>
    Public Function DeductQtyIfExists(ByVal eType As cPluStockRec.eNumCountDownType, ByVal lOffset As Long, ByVal dQty As Double, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer,
                                      ByVal iHour As Integer, ByVal iMinute As Integer, ByVal iSecond As Integer) As cPluStockRec
        Dim objRec As cPluStockRec = GetStockRec(eType, lOffset)
        If objRec Is Nothing OrElse Not objRec.m_bEnablePluCountdown Then Return Nothing
        objRec.PluCountDownQty -= dQty
        objRec.SetDate(New Date(iYear, iMonth, iDay, iHour, iMinute, iSecond))
        UpdateDatabase(objRec)
        Return objRec
    End Function

    ''' <summary>Adds the stock balance of a PLU or countdown group (as the keyboards name them) with its countdown on or off.</summary>
    Public Function AddRec(ByVal lOffset As Long, ByVal eType As CustomControl.KeyboardControl.eNumCountDownType, ByVal dQty As Double, ByVal bEnableCountDown As Boolean) As Boolean
        Dim objRec As New cPluStockRec
        objRec.m_lOffset = lOffset
        Select Case eType
            Case CustomControl.KeyboardControl.eNumCountDownType.eCDGROUP
                objRec.m_eType = cPluStockRec.eNumCountDownType.Group
            Case CustomControl.KeyboardControl.eNumCountDownType.eADJUSTMENT
                objRec.m_eType = cPluStockRec.eNumCountDownType.eAdjustment
            Case Else
                objRec.m_eType = cPluStockRec.eNumCountDownType.Plu
        End Select
        objRec.m_bEnablePluCountdown = bEnableCountDown
        objRec.PluCountDownQty = dQty
        objRec.SetDate(Date.Now)
        Return UpdateDatabase(objRec)
    End Function

    ''' <summary>Drops the countdown of a type and offset; True when the row is gone.</summary>
    Public Function ClearStockLevels(ByVal lOffset As Long, ByVal eType As cPluStockRec.eNumCountDownType) As Boolean
        m_objCache.Clear()
        Return Query("DELETE FROM " & TableName & " WHERE PluNo=@p0 AND CountDownType=@p1", False, lOffset, CInt(eType))
    End Function

End Class

' Sends a stock count, an order or a set of product updates to the remote stock-taker service on a
' background thread while this modal popup shows progress. Each public Send method stores its
' input in member fields, sets the send mode, starts DoWork on a new thread and then blocks in
' ShowDialog. DoWork logs on, runs the branch for the mode, writes status text to Prompt, logs off
' and disposes the request object. On success it closes the dialog with OK; on any failure it
' shows a single OK button instead, and the caller reads HasError once the Send method returns.
Imports SoapApis.EposDataImport
Imports EposDatabase

Public Class frmSendStockTakingUpdates
    Inherits frmPopupBase

#Region "Member Vars"
    ''' <summary>
    ''' Chooses which branch DoWork runs; eNone matches no Case, so logon and logoff still happen
    ''' but nothing is sent and the dialog closes with OK.
    ''' </summary>
    Public Enum enumSendMode
        eNone
        eStockCount
        eOrder
        eProductUpdates
    End Enum
    Private m_eSendMode As enumSendMode

    ''' <summary>
    ''' The inputs are held in fields so the worker thread can read them after the Send method hands
    ''' over.
    ''' </summary>
    Private m_objStockRec As cStockCountRec
    Private m_arrProductUpdates() As cProductUpdateRec
    Private m_objOrderHeader As cOrderHeaderRec
    Private m_arrOrderDetails() As cOrderDetRec

    ''' <summary>
    ''' Only ever set to True in the code shown, by DoWork on a logon failure, a failed reply or a
    ''' Nothing reply.
    ''' </summary>
    Private m_bError As Boolean

    Private m_lCategory As Long
    Private m_szLocation As String

#End Region
#Region "Properties"
    ''' <summary>
    ''' Meaningful only after a Send method returns, because ShowDialog blocks until DoWork or the
    ''' OK button closes the form.
    ''' </summary>
    Public ReadOnly Property HasError() As Boolean
        Get
            Return m_bError
        End Get
    End Property
    ''' <summary>
    ''' Called from the worker thread: when Invoke is needed it re-enters itself on the UI thread,
    ''' where the Else branch runs. Any exception from Invoke is ignored, so the button may then not
    ''' appear.
    ''' </summary>
    Public Sub SafeShowButton(ByVal szText As String)
        If KeyPadControl1.InvokeRequired Then
            Dim d As New DelegateSafeShowButton(AddressOf Me.SafeShowButton)
            Try
                KeyPadControl1.Invoke(d, New Object() {szText})
            Catch Excpt As Exception

            End Try
        Else
            ButtonText(1, szText)
            KeyPadControl1.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Button 1 resets the keypad to a single column, which gives a fresh layout; a higher number
    ''' only widens Cols to fit, e.g. button 3 on a 1-column pad sets Cols to 3.
    ''' </summary>
    Private Sub ButtonText(ByVal iButton As Long, ByVal szCaption As String)
        If iButton = 1 Then
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
        End If
        If KeyPadControl1.Cols < iButton Then KeyPadControl1.Cols = iButton
        KeyPadControl1.InitKey(iButton, 1, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.eFunction, szCaption, Nothing, CustomControl.Theme.ImagePosition.Top, False, 1, String.Empty, Nothing, 0)
    End Sub
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' The mode comes from the caller here, so DoWork runs whichever branch it names rather than
    ''' always the order branch.
    ''' </summary>
    Public Sub SendOrder(ByVal objOrderHeader As cOrderHeaderRec, ByVal arrDetails() As cOrderDetRec, ByVal eMode As enumSendMode)
        m_objOrderHeader = objOrderHeader
        m_arrOrderDetails = arrDetails
        m_eSendMode = eMode
        ' The thread starts before ShowDialog so that the work runs while the modal loop is
        ' active.
        Dim thdSend As New Threading.Thread(AddressOf DoWork)
        thdSend.Start()
        ShowDialog()
    End Sub
    Public Sub SendProductUpdates(ByVal arrProdUpdates() As cProductUpdateRec)
        m_arrProductUpdates = arrProdUpdates
        m_eSendMode = enumSendMode.eProductUpdates
        Dim thdSend As New Threading.Thread(AddressOf DoWork)
        thdSend.Start()
        ShowDialog()
    End Sub
    Public Sub SendStockCount(ByVal objStockCountRec As cStockCountRec)
        m_objStockRec = objStockCountRec
        m_eSendMode = enumSendMode.eStockCount
        Dim thdSend As New Threading.Thread(AddressOf DoWork)
        thdSend.Start()
        ShowDialog()
    End Sub
    ''' <summary>
    ''' The keypad stays hidden until DoWork reports an error.
    ''' </summary>
    Public Sub New(ByVal szLocation As String)
        InitializeComponent()
        m_szLocation = szLocation
        KeyPadControl1.Visible = False
        AllowMoveDialog = False
    End Sub
#End Region
#Region "Private Methods"
    Private Delegate Sub DelegateSafeShowButton(ByVal szText As String)
    Private Delegate Sub DelegateSafeShowList()

    Private Sub DoWork()
        Threading.Thread.Sleep(100)

        ' Built from the global options; it is disposed at the end of DoWork on every path.
        Dim objEPOSDataImport As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objLogon As cStockTakerLogonResult = Nothing
        Dim szError As String = String.Empty
        Dim iSent As Integer = 0
        Try
            objLogon = objEPOSDataImport.StockTaker_Logon(gblOptions.cThisECR)
        Catch Excpt As Exception
            szError = Excpt.Message
            objLogon = Nothing
        End Try
        ' A Nothing logon result, including one after an exception, is reported through
        ' LastException further down.
        If Not objLogon Is Nothing Then
            If objLogon.m_eErrorCode = eNumStockTakerErrorCodes.eNone Then
                Select Case m_eSendMode
                    Case enumSendMode.eProductUpdates
                        Prompt = "Sending Product Updates"
                        ' A Nothing array sends nothing and sets no error, so the dialog closes
                        ' with OK.
                        If Not m_arrProductUpdates Is Nothing Then
                            Dim objProductUpdates As cStockTaker_SendProductUpdatesResult = Nothing
                            objProductUpdates = objEPOSDataImport.StockTaker_SendProductUpdates(objLogon.m_szToken, m_arrProductUpdates)
                            If Not objProductUpdates Is Nothing Then
                                If objProductUpdates.m_bError Then
                                    Prompt = objProductUpdates.m_szError
                                    m_bError = True
                                Else
                                    Prompt = "Sent OK"
                                    iSent += 1
                                End If
                            Else
                                Prompt = objEPOSDataImport.LastException
                                m_bError = True
                            End If
                        End If

                    Case enumSendMode.eOrder
                        Prompt = "Sending Order"
                        Dim arrSent As New ArrayList
                        Dim objReply As cStockTaker_SendOrderResult = Nothing
                        ' Both the header and the details are required; if either is missing,
                        ' nothing is sent and no error is set.
                        If Not m_objOrderHeader Is Nothing AndAlso Not m_arrOrderDetails Is Nothing Then
                            objReply = objEPOSDataImport.StockTaker_SendOrder(objLogon.m_szToken, m_objOrderHeader, m_arrOrderDetails)
                            If Not objReply Is Nothing Then
                                If objReply.m_bError Then
                                    Prompt = objReply.m_szError
                                    m_bError = True
                                Else
                                    Prompt = "Sent OK"
                                    iSent += 1
                                End If
                            Else
                                Prompt = objEPOSDataImport.LastException
                                m_bError = True
                            End If

                        End If
                    ' Lines are split into blocks of at most 50, each a new cStockCountRec with
                    ' the original location and category. For example, 120 lines become blocks of
                    ' 50, 50 and 20, sent with iSent as block index 0, 1 and 2.
                    Case enumSendMode.eStockCount
                        Prompt = "Sending Stock Count"
                        Dim objReply As cStockTaker_SendStockCountResult
                        Dim arrToSend As New ArrayList
                        Dim objStockLines As cStockCountRec = Nothing
                        Dim iLinesThisBlock As Integer = 0
                        ' With no items, arrToSend stays empty, so nothing is sent and no error is
                        ' set.
                        If Not m_objStockRec.m_arrItems Is Nothing Then
                            For Each objLine As cStockLineRec In m_objStockRec.m_arrItems
                                If iLinesThisBlock = 0 Then
                                    objStockLines = New cStockCountRec
                                    objStockLines.m_szLocation = m_objStockRec.m_szLocation
                                    objStockLines.m_lCategory = m_objStockRec.m_lCategory
                                End If
                                ' The block's array grows by one slot for each line added.
                                ReDim Preserve objStockLines.m_arrItems(iLinesThisBlock)
                                objStockLines.m_arrItems(iLinesThisBlock) = objLine
                                iLinesThisBlock += 1
                                ' A full block is queued and the counter is reset, so the next
                                ' line starts a new block.
                                If iLinesThisBlock >= 50 Then
                                    arrToSend.Add(objStockLines)
                                    objStockLines = Nothing
                                    iLinesThisBlock = 0
                                End If
                            Next
                            ' Queues the final partial block. When the count is an exact multiple
                            ' of 50, objStockLines is already Nothing here, so 100 lines give
                            ' exactly two blocks.
                            If Not objStockLines Is Nothing Then
                                arrToSend.Add(objStockLines)
                                objStockLines = Nothing
                                iLinesThisBlock = 0
                            End If
                        End If
                        For Each toSend As cStockCountRec In arrToSend
                            objReply = objEPOSDataImport.StockTaker_SendStockCount(objLogon.m_szToken, toSend, iSent)
                            If Not objReply Is Nothing Then
                                If objReply.m_bError Then
                                    Prompt = objReply.m_szError
                                    m_bError = True
                                Else
                                    Prompt = "Sent Block " & iSent & " OK"
                                    iSent += 1
                                End If
                            Else
                                m_bError = True
                                Prompt = objEPOSDataImport.LastException
                            End If
                            ' Sending stops at the first failed block; blocks that were already
                            ' sent are not undone.
                            If m_bError Then Exit For
                        Next
                End Select
            Else
                m_bError = True
                Prompt = "Logon Error: " & objLogon.m_szError
            End If
        Else
            m_bError = True
            Prompt = objEPOSDataImport.LastException
        End If
        ' Logoff is tried whenever a token came back, even after a logon error code or a failed
        ' send, and any exception from it is ignored.
        If Not objLogon Is Nothing Then
            If Not objLogon.m_szToken Is Nothing AndAlso objLogon.m_szToken.Length > 0 Then
                Try
                    objEPOSDataImport.StockTaker_Logoff(objLogon.m_szToken)
                Catch Excpt As Exception

                End Try
            End If
        End If
        objEPOSDataImport.Dispose()
        objEPOSDataImport = Nothing
        ' On success the form closes straight away; on error the message stays in Prompt and the
        ' OK button appears.
        If m_bError Then
            SafeShowButton("OK")
        Else
            CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub

    ''' <summary>
    ''' The only button shown is OK on the error path, so a Cancel result here goes with HasError
    ''' being True.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub
#End Region

    ''' <summary>
    ''' Returns an empty string when the form was constructed with Nothing.
    ''' </summary>
    Public ReadOnly Property LocationCode() As String
        Get
            If m_szLocation Is Nothing Then Return String.Empty
            Return m_szLocation
        End Get

    End Property

    Public ReadOnly Property Category() As Long
        Get
            Return m_lCategory
        End Get

    End Property


End Class

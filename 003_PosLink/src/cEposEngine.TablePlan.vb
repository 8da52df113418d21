' Shows and hides the main menu control, loads the table plan screen, switches HTTPS
' certificate-error handling, and sends a kiosk back to its home keyboard once a key succeeds.
' LoadTablePlan hides the keyboards and journal and builds the function bar for the current view.
' It then calls SafeInitPlan to rebuild levels and tables from TablePlanHead and TablePlanDet,
' applies table statuses, reselects the transaction's table and fills the key panel. SafeInitPlan
' runs on the plan control's thread and holds m_objInitTablePlanLock while it rebuilds.
Imports EposDatabase
Imports EposComms
Imports CustomControl
Imports System.ServiceModel
Imports SoapApis
Imports EposWebComms
Imports EposDatabase.cFunctionBarDet
Imports EposDatabase.cTransaction
Imports EposDatabase.cGlobalOptions
Imports SpeechLib
Imports System.Drawing

Imports BarcodeScanner
Imports EposWebComms.cWebRequestServices.sSaleForcePointsResponse
Imports EposDatabase.cEventDetails
Imports EposWebComms.cWeb_CDS
Imports PosLink.cWebBrowser_Base
Imports PosLink.cWebBrowser_MenuBuilder
Imports PosLink.clsPaymentProvider
Imports SoapApis.ServiceReference_ThinkerPOSApiV1
Imports SessionReferences.ServiceReference_Session_ReferenceService
Imports System.Xml.Serialization
Imports PosLink.cBenefitsSmartCode
Imports EposWebComms.cWeb_VivaWallet
Imports SoapApis.ServiceReference_ThinkerPOSApiV2
Imports SoapApis.ServiceReference_ThinkerPOSApiV3
Imports BioMetricsV2
Imports EposWebComms.cWebRequestServices.sGetPOSWaveSettingsResponse
Imports PosLink.ServiceReference_NWML
Imports PosLink.cOnTheFlyButton
Imports PosLink.EngineEnums
Imports PosLink.clsReceiptDispenser
Imports EposComms.cDH_RECEIPT_PRINTER.eGetStatusReturn
Imports EposDatabase.cPaymentMethods
Imports EposWebComms.cWeb_Smartcom
Imports System.Data.SqlClient


Partial Public Class cEposEngine
    Inherits cEngineBase



#Region "Command functions"

    ''' <summary>
    ''' When MainMenuKeyboard is above zero, both menu controls are hidden whatever bEnable is.
    ''' Otherwise only one control is changed, and the other keeps its current visibility.
    ''' </summary>
    Public Sub EnableMenuPad(bEnable As Boolean)
        'enable/disable main menu control
        If gblOptions.cThisECR.MainMenuKeyboard > 0 Then
            If Not m_objNewMenu Is Nothing Then m_objNewMenu.Visible = False
            If Not m_objMenuPad Is Nothing Then m_objMenuPad.Visible = False
        Else

            Dim bNewMenu As Boolean = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.UseNewMenu)

            ' The new menu is also chosen when the licence product is the table-plan product, even
            ' if the UseNewMenu flag is off.
            If bNewMenu = False Then
                If Not gblOptions.objLicenceInfo Is Nothing Then
                    If gblOptions.objLicenceInfo.Product = EposDatabase.cLicenceInfo.eProduct.ePosLinkTablePlan Then
                        bNewMenu = True
                    End If
                End If
            End If

            ' This falls back to the old menu pad when the new menu control was never created, so
            ' there is always a control to toggle.
            If m_objNewMenu Is Nothing Then
                bNewMenu = False
            End If

            If bNewMenu = True Then
                If Not m_objNewMenu Is Nothing Then
                    m_objNewMenu.Visible = bEnable
                End If
            Else
                If Not m_objMenuPad Is Nothing Then
                    m_objMenuPad.Visible = bEnable
                End If
            End If
        End If


    End Sub

    Public Sub LoadTablePlan(ByRef objJournal As CustomControl.CustomJournal, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction, bUnattended As Boolean)
        'load and display table plan
        MainKeyboard.Visible = False
        NumericKeyboard.Visible = False
        objJournal.Visible = False
        FunctionBar.TitleBar = False
        ' The bookings and next-free-tables views share one bar. Any other view value leaves the
        ' function bar as it was.
        Select Case m_eTablePlanFunctionView
            Case eTablePlanFunctionView.eFunctionBar
                SafeInitFunctionBar(eFunctionBarTypes.eFunctionBar, False, objTrans, False)
            Case eTablePlanFunctionView.eBookings
                InitTableBookingsFunctionBar()
            Case eTablePlanFunctionView.eNextFreeTables
                InitTableBookingsFunctionBar()
        End Select


        ' The plan's tables first: loading them anew drops the statuses they had.
        SafeInitPlan(Nothing)


        InitTableStatus(False, True, objCurrentClerk, objTrans, bUnattended)

        ' Any earlier selection is cleared first. When the transaction is tracked by table number,
        ' its Offset holds that table number, and that table is then selected.
        m_objTablePlan.unselectALL(False)
        If (Not objTrans Is Nothing) Then
            If (objTrans.TrackType = EposDatabase.cTransaction.eTrackType.eTableNumber) Then
                m_objTablePlan.SelectedTableNo(objTrans.Offset)
            End If
        End If

        m_objTablePlanKey.Visible = True
        FunctionBar.Visible = True
        m_objTablePlan.Visible = True
        ' The key panel is reset after the plan is loaded, so LevelName reflects the level the
        ' freshly rebuilt plan is showing.
        m_objTablePlanKey.ClearItems()
        m_objTablePlanKey.TableText = String.Empty
        m_objTablePlanKey.LevelName = m_objTablePlan.CurrentLevelName

        ' The wait time is shown only when a formatted value exists. Otherwise the right text is
        ' blanked, so text from an earlier load is not left showing.
        If FormattedTableWaitTime.Length > 0 Then
            m_objTablePlanKey.RightText = EposDatabase.cUsrTxt.Txt("Current Wait Time") & ": " & FormattedTableWaitTime
        Else
            m_objTablePlanKey.RightText = String.Empty
        End If

        ' The timer is enabled only after the plan and its statuses are in place.
        m_objTablePlan.EnableTimer = True


    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The setter acts only when the value changes, so setting the same value again makes no call
    ''' to cHttpsCerts. True calls HandleCert and false calls DontHandleCerts.
    ''' </summary>
    Public Property IgnoreCertErrors As Boolean
        Get
            Return m_bIgnoreCertErrors
        End Get
        Set(value As Boolean)
            If m_bIgnoreCertErrors <> value Then
                If value Then
                    cHttpsCerts.HandleCert()
                Else
                    cHttpsCerts.DontHandleCerts()
                End If

                m_bIgnoreCertErrors = value
            End If
        End Set
    End Property


#End Region

#Region "Functions"

    ''' <summary>
    ''' Nothing happens unless the till is in kiosk mode, the key returned ResultOK and event
    ''' dispatch was not suppressed. The first successful key marks the transaction as past the
    ''' kiosk start. In every branch, if the main keyboard is still on the configured kiosk start
    ''' keyboard (a value above zero), the home keyboard is loaded.
    ''' </summary>
    Private Sub SetPastKioskStartScreen(objRetValue As KEYRETURN_STRUCT, ByRef objTrans As EposDatabase.cTransaction)
        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.eKiosk Then
            If objRetValue.iRetCode = eNumRetCode.ResultOK AndAlso objRetValue.bIgnoreEventsDispatch = False Then
                If Not objTrans Is Nothing Then
                    If objTrans.PastKioskStart = False Then
                        objTrans.PastKioskStart = True
                        If EposDatabase.cGlobalOptions.GetOption.KioskStartKeyboard > 0 AndAlso MainKeyboard.KeyboardLevel = EposDatabase.cGlobalOptions.GetOption.KioskStartKeyboard Then
                            Me.LoadHomekeyboard(objTrans)
                        End If
                    Else

                        If EposDatabase.cGlobalOptions.GetOption.KioskStartKeyboard > 0 AndAlso MainKeyboard.KeyboardLevel = EposDatabase.cGlobalOptions.GetOption.KioskStartKeyboard Then
                            Me.LoadHomekeyboard(objTrans)
                        End If

                    End If
                Else
                    ' With no transaction, the home keyboard is still loaded, and Nothing is
                    ' passed on to LoadHomekeyboard.
                    If EposDatabase.cGlobalOptions.GetOption.KioskStartKeyboard > 0 AndAlso MainKeyboard.KeyboardLevel = EposDatabase.cGlobalOptions.GetOption.KioskStartKeyboard Then
                        Me.LoadHomekeyboard(objTrans)
                    End If
                End If
            End If
        End If

    End Sub


#End Region


    ''' <summary>
    ''' Loads every table plan level and its tables into the table plan, on the plan's thread; the plan rebuilt,
    ''' ReInitTablePan is cleared, so the plan's timer does not rebuild it again.
    ''' </summary>
    Private Sub SafeInitPlan(ByRef objLabel As Windows.Forms.Label)
        ' Without a table plan control there is nothing to fill, and ReInitTablePan is left
        ' unchanged.
        If m_objTablePlan Is Nothing Then Exit Sub

        ' Off the UI thread, the method re-invokes itself synchronously on the plan's thread with
        ' the same label. An exception from Invoke goes to DoAssert and is not rethrown, so the
        ' caller carries on.
        If m_objTablePlan.InvokeRequired Then
            Try
                m_objTablePlan.Invoke(New DelegateInitTablePlan(AddressOf SafeInitPlan), New Object() {objLabel})
            Catch ex As Exception
                DoAssert(ex)
            End Try
            ' Returning here stops the body from running a second time on the calling thread after
            ' the invoked call has finished.
            Exit Sub
        End If

        ' The lock keeps two rebuilds from adding headers and tables to the plan at the same time.
        SyncLock m_objInitTablePlanLock
            UpdateControlText(objLabel, "Initializing Table Plan")

            Dim rstTableHead As New cTablePlanHead
            ' Level headers are added before any table and in LevelNo order. If Open fails, no
            ' headers are added, but Close is still called.
            If rstTableHead.Open("SELECT * From TablePlanHead Order By LevelNo", True) Then
                While Not rstTableHead.EOF
                    Dim objTableHeadRec As New cTablePlanHeadRec
                    rstTableHead.InitHeadRec(objTableHeadRec)
                    m_objTablePlan.AddHeader(gblOptions.szAppPath, CInt(objTableHeadRec.m_Level), objTableHeadRec.m_ScreenHeight, objTableHeadRec.m_ScreenWidth,
                                             objTableHeadRec.BackImage, objTableHeadRec.Description, objTableHeadRec.m_bIgnoreTableReservations)
                    rstTableHead.MoveNext()
                End While
            End If
            rstTableHead.Close()

            Dim rstTablePlanDet As New cTablePlanDet
            ' Rows come in level, then table number, order. Each row is copied field by field into
            ' a new record, which is then passed to SetTable with its level and table number.
            If rstTablePlanDet.Open("SELECT * From TablePlanDet Order By LevelNo, TableNo", True) Then
                While Not rstTablePlanDet.EOF
                    Dim objTable As New TablePlanDetRec
                    objTable.m_lTableNo = rstTablePlanDet.LongValue("TableNo")
                    objTable.m_lLevelNo = rstTablePlanDet.LongValue("LevelNo")
                    objTable.m_X1 = rstTablePlanDet.IntValue("xPos")
                    objTable.m_Y1 = rstTablePlanDet.IntValue("yPos")
                    objTable.m_lHeight = rstTablePlanDet.IntValue("Height")
                    objTable.m_lWidth = rstTablePlanDet.IntValue("Width")
                    objTable.m_TblType = rstTablePlanDet.IntValue("TableType")
                    objTable.Caption = rstTablePlanDet.StringValue("Description")
                    objTable.m_iSeatsAccross = rstTablePlanDet.IntValue("SeatsAccross")
                    objTable.m_iSeatsDown = rstTablePlanDet.IntValue("SeatsDown")
                    objTable.m_bAutoSizeTable = rstTablePlanDet.BoolValue("AutoSizeTable")
                    objTable.m_lJoinedToTableNo = rstTablePlanDet.LongValue("TableJoinNo")
                    objTable.ResTableRef = rstTablePlanDet.StringValue("ResTableRef")
                    m_objTablePlan.SetTable(objTable.m_lLevelNo, objTable.m_lTableNo, 0, objTable)
                    rstTablePlanDet.MoveNext()
                End While
            End If
            rstTablePlanDet.Close()
            ' This is cleared once both reads are done, even when either Open returned False and
            ' nothing was loaded.
            ReInitTablePan = False
        End SyncLock
    End Sub
End Class

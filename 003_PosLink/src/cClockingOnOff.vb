' Runs the clock-on, clock-off and break-in/break-out flows for a clerk against whichever
' time-and-attendance system the configured interface names: a web service reached through
' cEPOSDataImportRequests, the cQuinyxService client, a master terminal reached over cTCPClient2,
' a web page in an embedded window, or an external program. The public TaLogonLogoff and
' TaBreakInBreakOut read the interface settings, obtain a clerk (prompting for one when none is
' passed) and hand off to a private routine for that system, which reads the current status, picks
' the punch, confirms it with the user and sends it. Those routines share helpers for open-sale
' checks, break questions and authorisation, journal entries and printing. They report back
' through cClockOnResult or cBreakInBreakOutResult, and TaLogonLogoff then stores the new status
' with cTAClerkStatus. GetTARecords and TALogoffByID list existing attendance records and close
' one by its database ID.
Imports PosLink.cQuinyxService
Imports EposComms.cTAClerkStatus.cTAClerkStatusRec
Imports EposDatabase.FunctionFlags

''' <summary>
''' Every method here is Shared, so no instance state survives between calls; everything a flow
''' needs travels in parameters, in the gblOptions globals or in the result objects passed back.
''' </summary>
Public Class cClockingOnOff
    ''' <summary>
    ''' Carries the outcome of one clock-on or clock-off attempt back to TaLogonLogoff and its
    ''' caller: the return code, the user-facing text and title, hints for the till (reset function
    ''' bar page, log off clerk, continue on error), the employee the time system matched, and the
    ''' attendance status to store for the clerk.
    ''' </summary>
    Public Class cClockOnResult
        Private m_szText As String = String.Empty
        ''' <summary>
        ''' Starts as ResultError, so every success path has to set ResultOK explicitly; the logon
        ''' routines set it first thing and then lower it on each failure, while GetEmployeeDetails
        ''' sets it on every branch.
        ''' </summary>
        Private m_eRetCode As eNumRetCode = eNumRetCode.ResultError
        ''' <summary>
        ''' Only the webserver branch of TaLogonLogoff sets this, to True; nothing in this class
        ''' reads it back.
        ''' </summary>
        Private m_bContineOnError As Boolean
        Private m_bResetFunctionBarPage As Boolean
        Private m_szMsgBoxTitle As String
        Private m_bLogoffClerk As Boolean
        Private m_bBioMetricOnlyError As Boolean
        Private m_lClerkID As Long = 0
        ''' <summary>
        ''' A public field rather than a property; it is set when the user backs out of a dialog,
        ''' and TaLogonLogoff skips storing the clerk status whenever it is True.
        ''' </summary>
        Public m_bCancel As Boolean = False
        Private m_szEmployeeCode As String = String.Empty
        Private m_szEmployeeName As String = String.Empty
        ''' <summary>
        ''' The status TaLogonLogoff hands to cTAClerkStatus.SetClerkStatus; the routines set
        ''' eClockedOn or eClockedOff once the user confirms or an Already message applies, and
        ''' eUnknown when the outcome cannot be read.
        ''' </summary>
        Public m_eNewStatus As EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus
        Enum eNumRetCode
            ResultOK = 0
            ResultError = 1
            AppKill = 2
        End Enum
        ''' <summary>
        ''' Never returns Nothing: an unset title reads as an empty string, so callers can test
        ''' Length directly.
        ''' </summary>
        Public Property MsgBoxTitleText As String
            Get
                If m_szMsgBoxTitle Is Nothing Then Return String.Empty
                Return m_szMsgBoxTitle
            End Get
            Set(value As String)
                m_szMsgBoxTitle = value
            End Set
        End Property

        ''' <summary>
        ''' Filled from the employee lookup or, for the web window, from the employee the window
        ''' used; the cQuinyxService routine sends it with every call and the printouts show it.
        ''' </summary>
        Public Property EmployeeCode As String
            Get
                Return m_szEmployeeCode
            End Get
            Set(value As String)
                m_szEmployeeCode = value
            End Set
        End Property
        ''' <summary>
        ''' Filled only from the web window in ExterNalWebLogonLogOff; TaLogonLogoff reloads the
        ''' clerk record from it when it is above zero, so the status can be stored even when no
        ''' clerk was passed in.
        ''' </summary>
        Public Property ClerkID As Long
            Get
                Return m_lClerkID
            End Get
            Set(value As Long)
                m_lClerkID = value
            End Set
        End Property

        ''' <summary>
        ''' Printed on confirmation slips; WebTALogonLogOff takes the name for its slips from the
        ''' punch reply instead.
        ''' </summary>
        Public Property EmployeeName As String
            Get
                Return m_szEmployeeName
            End Get
            Set(value As String)
                m_szEmployeeName = value
            End Set
        End Property
        ''' <summary>
        ''' Set when the interface demands biometric sign-on and the clerk identified another way;
        ''' on failure TaLogonLogoff then leaves the stored clerk status untouched.
        ''' </summary>
        Public Property BioMetricOnlyError As Boolean
            Get
                Return m_bBioMetricOnlyError
            End Get
            Set(value As Boolean)
                m_bBioMetricOnlyError = value
            End Set
        End Property
        ''' <summary>
        ''' Set to True only after a confirmed clock-off has been recorded, telling the caller to
        ''' sign the clerk out of the till.
        ''' </summary>
        Public Property LogOffClerk As Boolean
            Get
                Return m_bLogoffClerk
            End Get
            Set(value As Boolean)
                m_bLogoffClerk = value
            End Set
        End Property
        ''' <summary>
        ''' Every failure path sets this to False and no code here sets it to True, so callers see
        ''' False unless the Boolean default is changed.
        ''' </summary>
        Public Property ResetFunctionBarPage As Boolean
            Get
                Return m_bResetFunctionBarPage
            End Get
            Set(value As Boolean)
                m_bResetFunctionBarPage = value
            End Set
        End Property
        ''' <summary>
        ''' The only value callers compare against is ResultOK; anything else is handled as a
        ''' failure.
        ''' </summary>
        Public Property ReturnCode As eNumRetCode
            Get
                Return m_eRetCode
            End Get
            Set(value As eNumRetCode)
                m_eRetCode = value
            End Set
        End Property
        Public Property ContineOnError As Boolean
            Get
                Return m_bContineOnError
            End Get
            Set(value As Boolean)
                m_bContineOnError = value
            End Set
        End Property
        ''' <summary>
        ''' User-facing message; several failure paths set it empty because a message box has
        ''' already been shown, and some fixed texts here are not passed through cUsrTxt.Txt.
        ''' </summary>
        Public Property Text As String
            Get
                Return m_szText
            End Get
            Set(value As String)
                m_szText = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Outcome of a break-in or break-out attempt, shaped like cClockOnResult but with the cancel
    ''' flag behind CancelPressed and without status, clerk ID or continue-on-error members.
    ''' </summary>
    Public Class cBreakInBreakOutResult
        Private m_szText As String = String.Empty
        ''' <summary>
        ''' Defaults to ResultError: TaBreakInBreakOut returns it untouched, with empty text, for
        ''' any attendance system its Select does not name, such as the API or external-application
        ''' systems.
        ''' </summary>
        Private m_eRetCode As eNumRetCode = eNumRetCode.ResultError
        Private m_bResetFunctionBarPage As Boolean
        Private m_szMsgBoxTitle As String
        Private m_bLogoffClerk As Boolean
        Private m_bBioMetricOnlyError As Boolean
        Private m_bCancel As Boolean
        Private m_szEmployeeCode As String = String.Empty
        Private m_szEmployeeName As String = String.Empty
        Enum eNumRetCode
            ResultOK = 0
            ResultError = 1
            AppKill = 2
        End Enum
        ''' <summary>
        ''' Set when the user cancels the clerk entry or a break confirmation; TaBreakInBreakOut
        ''' does not copy it from the result WebTABreakinBreakOut returns.
        ''' </summary>
        Public Property CancelPressed As Boolean
            Get
                Return m_bCancel
            End Get
            Set(value As Boolean)
                m_bCancel = value
            End Set
        End Property

        Public Property MsgBoxTitleText As String
            Get
                If m_szMsgBoxTitle Is Nothing Then Return String.Empty
                Return m_szMsgBoxTitle
            End Get
            Set(value As String)
                m_szMsgBoxTitle = value
            End Set
        End Property

        Public Property EmployeeCode As String
            Get
                Return m_szEmployeeCode
            End Get
            Set(value As String)
                m_szEmployeeCode = value
            End Set
        End Property

        Public Property EmployeeName As String
            Get
                Return m_szEmployeeName
            End Get
            Set(value As String)
                m_szEmployeeName = value
            End Set
        End Property
        Public Property BioMetricOnlyError As Boolean
            Get
                Return m_bBioMetricOnlyError
            End Get
            Set(value As Boolean)
                m_bBioMetricOnlyError = value
            End Set
        End Property
        Public Property LogOffClerk As Boolean
            Get
                Return m_bLogoffClerk
            End Get
            Set(value As Boolean)
                m_bLogoffClerk = value
            End Set
        End Property
        Public Property ResetFunctionBarPage As Boolean
            Get
                Return m_bResetFunctionBarPage
            End Get
            Set(value As Boolean)
                m_bResetFunctionBarPage = value
            End Set
        End Property
        Public Property ReturnCode As eNumRetCode
            Get
                Return m_eRetCode
            End Get
            Set(value As eNumRetCode)
                m_eRetCode = value
            End Set
        End Property
        Public Property Text As String
            Get
                Return m_szText
            End Get
            Set(value As String)
                m_szText = value
            End Set
        End Property

    End Class
    ''' <summary>
    ''' Returned by HandleBreakSystem and later handed to RecordBreakTime: m_objBreakTime is the
    ''' break length chosen, m_dtOn and m_dtOff the interval to send, and m_lClerkID the clerk it is
    ''' for; the cancel and security flags tell the caller whether to abandon the clock-off.
    ''' </summary>
    Public Class cHandleBreakSystemResult
        Public m_bCancel As Boolean
        Public m_bSecurityOK As Boolean
        ''' <summary>
        ''' Stays TimeSpan.Zero when no break question was shown or the user answered No, which
        ''' RecordBreakTime treats as nothing to record.
        ''' </summary>
        Public m_objBreakTime As TimeSpan
        Public m_dtOn As DateTime
        Public m_dtOff As DateTime
        ''' <summary>
        ''' Filled only when a break passes authorisation; while it is zero RecordBreakTime sends
        ''' nothing.
        ''' </summary>
        Public m_lClerkID As Long
        ''' <summary>
        ''' ID of the clerk whose security level authorised a break shorter than the default.
        ''' </summary>
        Public m_lSecurityClerkOverride As Long
    End Class
    ''' <summary>
    ''' Result of ClerkSecurityOverride: the security record of the clerk who authorised, that
    ''' clerk's ID, and whether the entry dialog was cancelled; m_objClerkSecurity stays Nothing on
    ''' every rejection.
    ''' </summary>
    Private Class cClerkSecurityOverrideResult
        Public m_objClerkSecurity As EposDatabase.cClerkSecurityRec
        Public m_lClerkUsed As Long
        Public m_bCancelPressed As Boolean
    End Class
    ''' <summary>
    ''' Matches the signature of ClerkSecurityOverride exactly, so the method can re-run itself on
    ''' the form's UI thread through Control.Invoke.
    ''' </summary>
    Private Delegate Function DelegateClerkSecurityOverride(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal szDialogPrompt As String, ByVal objBaseform As System.Windows.Forms.Form) As cClerkSecurityOverrideResult

    ''' <summary>
    ''' Builds the set of open tracks of one type from up to three sources, keyed by m_szFileName:
    ''' the master terminal's list when this terminal uses a master for that type, the local
    ''' tracking database, and the transaction now on screen. Later sources replace earlier entries
    ''' with the same key, so the current transaction wins over local and local over master. Because
    ''' the master list starts as an empty collection, the result is an empty collection rather than
    ''' Nothing when no master is used; it can be Nothing when objThisECR is Nothing, or when the
    ''' master call gave back Nothing and nothing else was added.
    ''' </summary>
    Private Shared Function GetTracksList(ByVal objThisECR As EposDatabase.cECRRec, ByVal eType As EposDatabase.cTransaction.eTrackType, ByVal lOffset As Long, ByVal lBillNo As Long, ByRef objCurrentTransaction As EposDatabase.cTransaction, ByVal objMasterEcr As EposDatabase.cECRRec) As Microsoft.VisualBasic.Collection

        ' Gets list of TrackMasterRecs from the local and master

        Dim bRet As Boolean

        ' obcLocalAndMasterTracks starts as an empty collection, so the merge below creates the
        ' output collection even when the master is never asked.
        Dim obcLocalAndMasterTracks As New Microsoft.VisualBasic.Collection, bFindMasterData As Boolean = False, bRemoveTracksOnMasterIfNotOnLocal As Boolean
        Dim obcLocalTracks As Microsoft.VisualBasic.Collection = Nothing
        Dim objLocalAndMasterTrackList As Microsoft.VisualBasic.Collection = Nothing

        ' Location of this terminal; both the master and the local query are narrowed to it.
        Dim lLocalEcr As Long = 0
        If objThisECR IsNot Nothing Then

            lLocalEcr = objThisECR.EcrLocation
            ' Each track type reads its own pair of settings: a terminal flag saying whether a
            ' master holds that type, and a global option forwarded to both the master and the
            ' local query. Types other than table, tab and sale leave both False, so only local
            ' data and the current transaction are used.
            Select Case eType
                Case EposDatabase.cTransaction.eTrackType.eOnTable
                    bFindMasterData = objThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.MasterTerminalForTables)
                    bRemoveTracksOnMasterIfNotOnLocal = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DeleteMasterTracksIfNotOnLocalDB)
                Case EposDatabase.cTransaction.eTrackType.eTab
                    bFindMasterData = objThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.MasterTerminalForTabs)
                    bRemoveTracksOnMasterIfNotOnLocal = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DeleteMasterTabsIfNotOnLocalDB)
                Case EposDatabase.cTransaction.eTrackType.eSale
                    bFindMasterData = objThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.MasterTerminalForTakeOuts)
                    bRemoveTracksOnMasterIfNotOnLocal = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DeleteMasterTakeTypeIfNotOnLocalDB)
            End Select

        Else
            ' Without this terminal's record there is no location to query, so the caller gets
            ' Nothing.
            Return Nothing
        End If

        If bFindMasterData Then
            ' A fresh client for this call; it is disconnected whether or not Connect succeeded,
            ' and when Connect fails the master's share stays the empty collection.
            Dim objMaster As New EposComms.cTCPClient2(gblOptions.szAppPath, objThisECR)
            If objMaster.Connect(objMasterEcr, 16000) Then
                ' The bill number goes to the master as -1 but to the local query as lBillNo, so
                ' the master list is not narrowed by bill.
                obcLocalAndMasterTracks = objMaster.GetTracksList(lLocalEcr, eType, lOffset, -1, bRemoveTracksOnMasterIfNotOnLocal)
            End If
            objMaster.Disconnect()
            objMaster = Nothing
        End If

        Dim objLocalTrack As New EposDatabase.cTrackingMaster, strText As String = String.Empty, bFindLocal As Boolean

        ' Reads local track rows for the same location, type, offset and bill; the remaining flags
        ' are forwarded as given.
        If objLocalTrack.FindTrack(lLocalEcr, eType, lOffset, lBillNo, False, True, bRemoveTracksOnMasterIfNotOnLocal, True) Then
            While (objLocalTrack.EOF = False)
                Dim objRec As New EposDatabase.cTrackMasterRec
                objRec.InitFromDatabase(objLocalTrack)

                ' Keeps only rows whose record reports a valid open track and has m_bLocal set;
                ' other rows are skipped, but the cursor still advances below.
                Dim bValid As Boolean = True
                If objRec.ValidOpenTrack = False Then bValid = False
                If objRec.m_bLocal = False Then bValid = False

                If bValid Then

                    ' The local list is created lazily, so it stays Nothing when no row passed the
                    ' tests.
                    If obcLocalTracks Is Nothing Then obcLocalTracks = New Microsoft.VisualBasic.Collection
                    obcLocalTracks.Add(objRec)

                End If
                objLocalTrack.MoveNext()
            End While

        End If

        ' The cursor is closed even when FindTrack found nothing.
        objLocalTrack.Close()


        ' Master entries go in first; removing an existing key before Add avoids the duplicate-key
        ' exception the VB Collection raises and keeps the last entry seen for each key.
        If obcLocalAndMasterTracks IsNot Nothing Then
            If objLocalAndMasterTrackList Is Nothing Then objLocalAndMasterTrackList = New Microsoft.VisualBasic.Collection
            For Each objMasterTrack As EposDatabase.cTrackMasterRec In obcLocalAndMasterTracks
                If objLocalAndMasterTrackList.Contains(objMasterTrack.m_szFileName) Then objLocalAndMasterTrackList.Remove(objMasterTrack.m_szFileName)
                objLocalAndMasterTrackList.Add(objMasterTrack, objMasterTrack.m_szFileName)
            Next
        End If

        ' Local entries are merged after the master ones, so a track present in both ends up as
        ' the local copy. Example: master returns A and B, local returns B; the result holds
        ' master A and local B.
        If obcLocalTracks IsNot Nothing Then
            If objLocalAndMasterTrackList Is Nothing Then objLocalAndMasterTrackList = New Microsoft.VisualBasic.Collection
            For Each objLocalTrackRec As EposDatabase.cTrackMasterRec In obcLocalTracks
                If objLocalAndMasterTrackList.Contains(objLocalTrackRec.m_szFileName) Then objLocalAndMasterTrackList.Remove(objLocalTrackRec.m_szFileName)
                objLocalAndMasterTrackList.Add(objLocalTrackRec, objLocalTrackRec.m_szFileName)
            Next
        End If

        ' The on-screen transaction is added as a track of its own when it has the requested type,
        ' so a sale not yet stored anywhere still counts. With lOffset above zero its offset must
        ' also match; zero or a negative offset, such as the -1 callers pass for tables, accepts
        ' any offset.
        If objCurrentTransaction IsNot Nothing Then
            If objCurrentTransaction.TrackType = eType Then
                bRet = True
                If lOffset > 0 Then
                    If objCurrentTransaction.Offset <> lOffset Then bRet = False
                End If

                If bRet Then
                    ' Copies the transaction's identity, totals, covers, item count and times into
                    ' a track record so it looks like one read from the database; its GUID becomes
                    ' the key, so it replaces any stored entry with the same key.
                    Dim objRec As New EposDatabase.cTrackMasterRec

                    objRec.m_szFileName = objCurrentTransaction.TransactionGUID
                    objRec.m_Type = objCurrentTransaction.TrackType
                    objRec.m_Offset = objCurrentTransaction.Offset
                    objRec.m_bTraining = objCurrentTransaction.TrainingTrack
                    objRec.m_bSaleSuspend = objCurrentTransaction.SuspendedSale
                    objRec.m_lBillNo = objCurrentTransaction.BillNo
                    objRec.m_ObjTransaction = objCurrentTransaction
                    objRec.m_dSubTotal = objCurrentTransaction.SaleTotal(True, False)
                    objRec.m_dtTimeBillPrinted = objCurrentTransaction.BillPrintTime
                    objRec.m_dtTimeLastStored = objCurrentTransaction.LastStoredTime
                    objRec.m_dtTimeOpened = objCurrentTransaction.TimeCreated
                    objRec.TrackDescription = objCurrentTransaction.TrackName
                    objRec.m_lCovers = objCurrentTransaction.Covers(True)
                    objRec.PLUCount = objCurrentTransaction.PluCount(True, True)
                    ' objThisECR cannot be Nothing here because the method returned at the start
                    ' in that case.
                    objRec.m_iOnEcr = objThisECR.EcrNo
                    ' The same validity test used for local rows decides whether the current
                    ' transaction is added.
                    If objRec.ValidOpenTrack Then

                        If objLocalAndMasterTrackList Is Nothing Then objLocalAndMasterTrackList = New Microsoft.VisualBasic.Collection
                        If objLocalAndMasterTrackList.Contains(objRec.m_szFileName) Then
                            objLocalAndMasterTrackList.Remove(objRec.m_szFileName)
                        End If
                        objLocalAndMasterTrackList.Add(objRec, objRec.m_szFileName)
                    End If
                End If
            End If
        End If
        Return objLocalAndMasterTrackList
    End Function

    ''' <summary>
    ''' Looks up the employee code and name linked to a clerk through the data-import web service
    ''' and writes them into objRetValue, setting its return code on every branch. A clerk with a
    ''' missing or empty employee code is an error with a fixed message; an error the service
    ''' reports uses the service's text; no reply at all uses the import object's last exception and
    ''' marks the status unknown. A Nothing clerk is treated as success, leaving code and name
    ''' unchanged.
    ''' </summary>
    Private Shared Sub GetEmployeeDetails(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByRef objRetValue As cClockOnResult)
        If objCurrentClerk IsNot Nothing Then
            ' Built from the global company, location, terminal, credentials, licence, version and
            ' proxy settings; it is disposed before this method returns.
            Dim objImport As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                   EposDatabase.cGlobalOptions.GetOption.TALocationCode, gblOptions.cThisECR, gblOptions.szAppPath, _
                                                                   EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                                   EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

            ' The lookup is keyed by clerk ID, not by clerk number or name.
            Dim objClerkTemp As SoapApis.EposDataImport.cGetClerkDetailsResult = objImport.GetClerkDetails(SoapApis.EposDataImport.enumClerkDataType.eClerkID, objCurrentClerk.ClerkID)

            If objClerkTemp IsNot Nothing Then
                If objClerkTemp.m_bError = False Then
                    If objClerkTemp.m_szEmployeeCode IsNot Nothing Then
                        ' Nothing and an empty code both count as not linked; only a non-empty
                        ' code moves the result to OK.
                        If objClerkTemp.m_szEmployeeCode.Length > 0 Then
                            objRetValue.EmployeeCode = objClerkTemp.m_szEmployeeCode
                            objRetValue.EmployeeName = objClerkTemp.m_szEmployeeName
                            objRetValue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK
                        Else
                            objRetValue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                            objRetValue.Text = "Employee Not Linked To Clerk"
                        End If
                    Else
                        objRetValue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                        objRetValue.Text = "Employee Not Linked To Clerk"
                    End If

                Else
                    objRetValue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    ' The service's own error text is passed through as the message.
                    objRetValue.Text = objClerkTemp.m_szError
                End If
            Else
                objRetValue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                ' No reply object at all: the last exception recorded by the import object becomes
                ' the message.
                objRetValue.Text = objImport.LastException
                objRetValue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
            End If
            objImport.Dispose()
            objImport = Nothing
        Else ' Walk upto system
            objRetValue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK
        End If
    End Sub
    ''' <summary>
    ''' Produces day-month followed by hour:minute, each part padded to two digits, and appends
    ''' :seconds only when the seconds are not zero; the year is never shown. Example: hour 9,
    ''' minute 7 and second 0 end in 09:07, while second 30 makes it end in 09:07:30. Callers that
    ''' pass a time truncated to the minute therefore never see seconds.
    ''' </summary>
    Private Shared Function HoursMinsString(ByVal dtDate As DateTime) As String
        ' Format minutes/hours 
        Dim szRet As String = String.Empty
        ' Day comes before month, joined by a hyphen and followed by a space before the time.
        szRet = szRet & dtDate.Day.ToString.PadLeft(2, "0") & "-" & dtDate.Month.ToString.PadLeft(2, "0") & " "
        szRet = szRet & dtDate.Hour.ToString.PadLeft(2, "0") & ":" & dtDate.Minute.ToString.PadLeft(2, "0")

        Dim szSec As String = dtDate.Second.ToString.PadLeft(2, "0")
        ' A zero seconds value is dropped rather than shown as :00.
        If szSec = "00" Then
            szSec = String.Empty
        Else
            szSec = ":" & szSec
        End If

        Return szRet & szSec
    End Function
    ''' <summary>
    ''' Same layout as the DateTime overload, built from separate parts so break times carried as
    ''' integers can be shown without building a DateTime, which also means out-of-range parts do
    ''' not throw; iYear is accepted but not printed.
    ''' </summary>
    Private Shared Function HoursMinsString(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, _
                                            ByVal iMin As Integer, ByVal iSec As Integer) As String
        ' Format minutes/hours 
        Dim szRet As String = String.Empty
        szRet = szRet & iDay.ToString.PadLeft(2, "0") & "-" & iMonth.ToString.PadLeft(2, "0") & " "
        szRet = szRet & iHour.ToString.PadLeft(2, "0") & ":" & iMin.ToString.PadLeft(2, "0")

        Dim szSec As String = iSec.ToString.PadLeft(2, "0")
        If szSec = "00" Then
            szSec = String.Empty
        Else
            szSec = ":" & szSec
        End If

        Return szRet & szSec
    End Function

    ''' <summary>
    ''' Clock-on and clock-off handled by an outside program: once the clerk is found to be linked
    ''' to an employee, it runs szApplication with szArgs inside frmRunAppInWindow as a modal
    ''' window. This routine learns only whether that window closed with OK, so the new status is
    ''' eUnknown on both outcomes; a close other than OK becomes ResultError with empty text.
    ''' </summary>
    Private Shared Function ExterNalApplicationLogonLogOff(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal eMode As EposComms.cTCPClient2.eTALogonType, _
                                                           ByVal bPrintConfirmation As Boolean, ByVal bShortTimeOut As Boolean, ByVal bPromptLocalIfFail As Boolean, _
                                                           ByVal objMasterEcr As EposDatabase.cECRRec, ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                                           ByVal objBaseform As Windows.Forms.Form, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objPosError As EposDatabase.cPosError, _
                                                           ByVal bBioMetricOnlyClockOnClockOff As Boolean, _
                                                           ByVal bDontAllowClockOffIfOpenTrack As Boolean, _
                                                           ByVal szApplication As String, ByVal szArgs As String) As cClockOnResult


        Dim objRetvalue As New cClockOnResult
        ' eNone is turned into eAuto, the same default the other routines apply.
        If eMode = EposComms.cTCPClient2.eTALogonType.eNone Then eMode = EposComms.cTCPClient2.eTALogonType.eAuto

        ' A failure here, such as a clerk not linked to an employee, skips launching the program
        ' and is returned as it stands.
        GetEmployeeDetails(objCurrentClerk, objRetvalue)

        If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
            Dim frm As New frmRunAppInWindow(szApplication, szArgs, True, True, EposDatabase.FunctionFlags.cLaunchApp.eOSKType.eBBOSK, True)
            ' Modal over objBaseform; the call blocks the till until the program's window closes.
            frm.ShowDialog(objBaseform)

            If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
            Else
                objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                objRetvalue.Text = String.Empty
            End If

            ' Disposed only after DialogResult has been read.
            frm.Dispose()

        End If

        Return objRetvalue

    End Function
    ''' <summary>
    ''' Clock-on and clock-off through a web page shown in frmTAWebWindow. It resolves the employee,
    ''' then issues a plain GET to szURL so that an unreachable site is reported as an error without
    ''' opening the window. The window decides whether it was a clock-on or clock-off and which
    ''' employee and clerk acted; those are copied into the result, and TaLogonLogoff uses ClerkID
    ''' to reload the clerk record.
    ''' </summary>
    Private Shared Function ExterNalWebLogonLogOff(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal eMode As EposComms.cTCPClient2.eTALogonType, _
                                                   ByVal bPrintConfirmation As Boolean, ByVal bShortTimeOut As Boolean, ByVal bPromptLocalIfFail As Boolean, _
                                                   ByVal objMasterEcr As EposDatabase.cECRRec, ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                                   ByVal objBaseform As Windows.Forms.Form, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objPosError As EposDatabase.cPosError, _
                                                   ByVal bBioMetricOnlyClockOnClockOff As Boolean, _
                                                   ByVal bDontAllowClockOffIfOpenTrack As Boolean, _
                                                   ByVal szURL As String, ByVal szUser As String, ByVal szPassword As String) As cClockOnResult

        ' Web server time attendance

        Dim objRetvalue As New cClockOnResult
        If eMode = EposComms.cTCPClient2.eTALogonType.eNone Then eMode = EposComms.cTCPClient2.eTALogonType.eAuto

        GetEmployeeDetails(objCurrentClerk, objRetvalue)

        ' Check within site, if not site, return error
        If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
            ' Only the eError code of the reply is acted on; its body is ignored and any other
            ' code lets the window open.
            Dim objRequest As EposWebComms.cWebRequest.cWebRequestResult = New EposWebComms.cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString).DoGETRequest(szURL, Nothing, String.Empty, String.Empty)

            ' A failed GET leaves the status eUnknown, so TaLogonLogoff stores eUnknown for a
            ' known clerk.
            If objRequest.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                objRetvalue.Text = objRequest.m_szError
                objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
            End If
        End If

        If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
            ' The user and password here are the interface's API user and key, passed through by
            ' TaLogonLogoff.
            Dim frmWeb As New frmTAWebWindow(szURL, objCurrentClerk, szUser, szPassword)
            frmWeb.ShowDialog(objBaseform)

            If frmWeb.DialogResult = Windows.Forms.DialogResult.OK Then

                ' An OK close with a mode other than clock-on or clock-off leaves the status as it
                ' was.
                Select Case frmWeb.m_eMode
                    Case frmTAWebWindow.eMode.eClockOn
                        objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn
                    Case frmTAWebWindow.eMode.eClockOff
                        objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff
                End Select

                ' The employee and clerk come from the window, not from the clerk passed in,
                ' because the page may be used by someone else.
                objRetvalue.EmployeeCode = frmWeb.EmployeeCodeUsed
                objRetvalue.EmployeeName = frmWeb.EmployeeNameUsed
                objRetvalue.ClerkID = frmWeb.m_lClerkID
            Else
                ' A cancelled window counts as a user cancel, so TaLogonLogoff will not touch the
                ' stored status; a site error is an ordinary failure, and its eUnknown status is
                ' then stored for a known clerk.
                If frmWeb.SiteError = False Then objRetvalue.m_bCancel = True
                objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                objRetvalue.Text = String.Empty
            End If

            frmWeb.Dispose()
            frmWeb = Nothing
        End If

        Return objRetvalue

    End Function

    ''' <summary>
    ''' Writes the journal line for a clock or break event and, for clock-on and clock-off only,
    ''' also creates and sends a separate transaction holding the clock data for dtTime, the job
    ''' code and the employee ID. The journal line uses the global terminal and global current
    ''' clerk, while the clock transaction uses objThisEcr and the affected clerk's ID. Break events
    ''' get only the journal line, and any other journal type does nothing.
    ''' </summary>
    Private Shared Sub AddJournalEntry(ByVal objClerkRec As EposDatabase.cClerkRec, ByVal eType As EposDatabase.cTransaction.eManualJournalTypes, _
                                           ByVal objPosError As EposDatabase.cPosError, ByVal objThisEcr As EposDatabase.cECRRec, ByVal dtTime As DateTime, _
                                           ByVal szEmployeeID As String, ByVal lJobCode As Long, ByRef objTransaction As EposDatabase.cTransaction, ByVal iSessionNo As Integer)
        Select Case eType
            Case EposDatabase.cTransaction.eManualJournalTypes.eClockOn
                ' The text combines the clerk's description with a fixed phrase, and the journal
                ' line is attached to objTransaction, the sale the caller passes in.
                EposDatabase.cJournalFile.AddJournalEntry(gblOptions.szAppPath, objClerkRec.Description & " Clocked On", EposDatabase.cTransaction.eManualJournalTypes.eClockOn, gblOptions.cThisECR, gblOptions.objCurrentClerk, objTransaction, True, 0, 0, objPosError, iSessionNo, 0)
                ' A fresh transaction of track type eNone owned by the affected clerk, so the
                ' clock record does not join the sale in objTransaction.
                Dim objTrans As New EposDatabase.cTransaction(EposDatabase.cTransaction.eTrackType.eNone, 0, objClerkRec.ClerkID, objThisEcr.EcrNo, False, objThisEcr.EcrLocation, False, 0)
                ' Dated to the event time rather than to when the object was built, so a clock
                ' time returned by the time service carries through.
                objTrans.SetDateTimeCreated(dtTime)
                ' The line type, eClockOnData or eClockOffData, is what tells the two records
                ' apart; the description repeats the journal text.
                objTrans.AddClockOnClockOffInfo(objClerkRec, objThisEcr, dtTime, lJobCode, objClerkRec.Description & " Clocked On", EposDatabase.cTransItem.eLineTypes.eClockOnData, szEmployeeID)
                ' Saved with a .TXT extension and sent under the location code from the global
                ' options and the given session number.
                objTrans.CreateSendTransaction(gblOptions.szAppPath, objThisEcr, 0, False, ".TXT", EposDatabase.cGlobalOptions.GetOption.LocationCode, False, True, iSessionNo, EposDatabase.cTransItem.eAddSource.eNone)

            Case EposDatabase.cTransaction.eManualJournalTypes.eClockOff
                EposDatabase.cJournalFile.AddJournalEntry(gblOptions.szAppPath, objClerkRec.Description & " Clocked Off", EposDatabase.cTransaction.eManualJournalTypes.eClockOff, gblOptions.cThisECR, gblOptions.objCurrentClerk, objTransaction, True, 0, 0, objPosError, iSessionNo, 0)
                Dim objTrans As New EposDatabase.cTransaction(EposDatabase.cTransaction.eTrackType.eNone, 0, objClerkRec.ClerkID, objThisEcr.EcrNo, False, objThisEcr.EcrLocation, False, 0)
                objTrans.SetDateTimeCreated(dtTime)
                objTrans.AddClockOnClockOffInfo(objClerkRec, objThisEcr, dtTime, lJobCode, objClerkRec.Description & " Clocked Off", EposDatabase.cTransItem.eLineTypes.eClockOffData, szEmployeeID)
                objTrans.CreateSendTransaction(gblOptions.szAppPath, objThisEcr, 0, False, ".TXT", EposDatabase.cGlobalOptions.GetOption.LocationCode, False, True, iSessionNo, EposDatabase.cTransItem.eAddSource.eNone)

            ' Break events only get a journal line.
            Case EposDatabase.cTransaction.eManualJournalTypes.eBreakIn
                EposDatabase.cJournalFile.AddJournalEntry(gblOptions.szAppPath, objClerkRec.Description & " Break In", EposDatabase.cTransaction.eManualJournalTypes.eBreakIn, gblOptions.cThisECR, gblOptions.objCurrentClerk, objTransaction, True, 0, 0, objPosError, iSessionNo, 0)
            Case EposDatabase.cTransaction.eManualJournalTypes.eBreakOut
                EposDatabase.cJournalFile.AddJournalEntry(gblOptions.szAppPath, objClerkRec.Description & " Break Out", EposDatabase.cTransaction.eManualJournalTypes.eBreakOut, gblOptions.cThisECR, gblOptions.objCurrentClerk, objTransaction, True, 0, 0, objPosError, iSessionNo, 0)

        End Select

    End Sub
    ''' <summary>
    ''' Clock-on and clock-off against the cQuinyxService client. After checking the clerk and the
    ''' company and location codes, it resolves the employee code, asks the service for the current
    ''' punch status and derives the punch: an explicit mode is refused when already in that state,
    ''' and eAuto toggles. A clock-on is confirmed and sent at the current minute; a clock-off first
    ''' passes the open-sale checks, the break system and an optional prompt, then is confirmed,
    ''' sent and journaled. Any error the service reports on the punch overrides the result at the
    ''' end.
    ''' </summary>
    Private Shared Function QuinyxTALogonLogOff(ByVal objClerkRec As EposDatabase.cClerkRec, ByVal eMode As EposComms.cTCPClient2.eTALogonType, _
                                                ByVal bPrintConfirmation As Boolean, ByVal bShortTimeOut As Boolean, ByVal bPromptLocalIfFail As Boolean, _
                                                ByVal objMasterEcr As EposDatabase.cECRRec, ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                                ByVal objBaseform As Windows.Forms.Form, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objPosError As EposDatabase.cPosError, _
                                                ByVal bBioMetricOnlyClockOnClockOff As Boolean, _
                                                ByVal bDontAllowClockOffIfOpenTrack As Boolean, _
                                                ByVal iSessionNo As Integer, ByVal objTAInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface) As cClockOnResult

        Dim objRetvalue As New cClockOnResult
        Dim eErrOverrideMode As EposComms.cTCPClient2.eTALogonType = EposComms.cTCPClient2.eTALogonType.eNone

        ' Starts as OK with status eUnknown, so the checks below only need to turn it into an
        ' error.
        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK
        objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
        If eMode = EposComms.cTCPClient2.eTALogonType.eNone Then eMode = EposComms.cTCPClient2.eTALogonType.eAuto

        ' Each setup failure returns at once without contacting the service; LogOffClerk is set
        ' False so the clerk stays signed in.
        If objClerkRec Is Nothing Then
            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Clerk Record"
            Return objRetvalue

        ElseIf EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length = 0 Then
            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Company Code Set"
            Return objRetvalue
        ElseIf EposDatabase.cGlobalOptions.GetOption.TALocationCode.Length = 0 Then
            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Location Code Set"
            Return objRetvalue
        End If

        Dim szText As String = String.Empty
        Dim objNow As DateTime = New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, 0)
        Dim objInterfaces As New EposDatabase.cInterfaces

        ' URL, time-out and API key come from the interface settings passed by TaLogonLogoff; the
        ' client is disposed at the end on every path that gets this far.
        Dim quinyxService1 As New cQuinyxService(gblOptions.cThisECR, gblOptions.szAppPath, objTAInterface.URL, _
                                                 objTAInterface.TimeOut, objTAInterface.APIKey, gblOptions.objProxyDetails)

        Dim objResult As cQuinyxService.cTAStatusResult = Nothing
        Dim objResult2 As cQuinyxService.cClockOnResult = Nothing

        ' Get ID
        GetEmployeeDetails(objClerkRec, objRetvalue)

        ' Without a linked employee code there is nothing to send, so the whole flow is skipped
        ' and the error from GetEmployeeDetails is returned.
        If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
            ' bShortTimeOut is forwarded to every service call, so the caller decides how long the
            ' service may hold up the till.
            objResult = quinyxService1.TAStatus(objRetvalue.EmployeeCode, bShortTimeOut)
            Dim bExceptionOccured As Boolean = quinyxService1.ExceptionOccured

            ' An eError status means the service could not answer; its error text becomes the
            ' result in the final Else.
            If objResult.m_eCurrentStatus <> cQuinyxService.ePunchAction.eError Then

                Dim ePunchAction As cQuinyxService.ePunchAction = cQuinyxService.ePunchAction.eNone

                ' Bio metrics only check code start
                If objRetvalue.BioMetricOnlyError = False Then
                    ' An explicit mode is refused with an Already message when the service status
                    ' matches it, and the status is set to that state so TaLogonLogoff stores it;
                    ' otherwise that punch goes ahead. eAuto toggles: clocked on gives a clock-off
                    ' and clocked off gives a clock-on, while any other status leaves the action
                    ' at eNone, which ends the flow with ResultOK and status eUnknown.
                    Select Case eMode
                        Case EposComms.cTCPClient2.eTALogonType.eClockOn
                            If objResult.m_eCurrentStatus = cQuinyxService.ePunchAction.eClockOn Then
                                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Already Clocked On")
                                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                objRetvalue.ResetFunctionBarPage = False
                                objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn
                            Else
                                ePunchAction = cQuinyxService.ePunchAction.eClockOn
                            End If
                        Case EposComms.cTCPClient2.eTALogonType.eClockOff
                            If objResult.m_eCurrentStatus = cQuinyxService.ePunchAction.eClockOff Then
                                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Already Clocked Off")
                                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                objRetvalue.ResetFunctionBarPage = False
                                objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff
                            Else
                                ePunchAction = cQuinyxService.ePunchAction.eClockOff
                            End If
                        Case EposComms.cTCPClient2.eTALogonType.eAuto
                            Select Case objResult.m_eCurrentStatus
                                Case cQuinyxService.ePunchAction.eClockOn
                                    ePunchAction = cQuinyxService.ePunchAction.eClockOff
                                Case cQuinyxService.ePunchAction.eClockOff
                                    ePunchAction = cQuinyxService.ePunchAction.eClockOn
                            End Select
                    End Select

                    ' The biometric rule is checked only once a punch is actually going to happen,
                    ' so an Already refusal is reported as such rather than as a biometric error.
                    If ePunchAction <> cQuinyxService.ePunchAction.eNone AndAlso objClerkRec IsNot Nothing Then
                        If bBioMetricOnlyClockOnClockOff Then
                            If objClerkRec.SignedOnUsing <> EposDatabase.cClerkRec.eLogonType.eBiometric Then
                                objRetvalue.BioMetricOnlyError = True
                            End If
                        End If
                    End If

                    If objRetvalue.BioMetricOnlyError = False Then

                        Select Case ePunchAction
                            Case cQuinyxService.ePunchAction.eClockOn
                                ' dtNowDate is truncated to the minute and is the time shown and
                                ' sent; lJobCode and szJobDescription stay at their initial values
                                ' here, so no job line is shown and job code 0 is recorded.
                                Dim lJobCode As Long = 0, szJobDescription As String = String.Empty, dtNowDate As New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, 0)

                                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                    szText = String.Empty
                                    ' A flag in the status reply about a shift left open adds a
                                    ' warning line above the details.
                                    If objResult.m_bWasNotClockedOFF Then
                                        szText &= "*** " & EposDatabase.cUsrTxt.Txt("You Did Not Sign Off Before") & " ***" & vbNewLine
                                    End If
                                    szText &= EposDatabase.cUsrTxt.Txt("Clock On As") & " " & objClerkRec.Description & vbNewLine
                                    If lJobCode > 0 And szJobDescription.Length > 0 Then
                                        szText &= EposDatabase.cUsrTxt.Txt("Job") & " " & szJobDescription & vbNewLine
                                    End If
                                    szText &= EposDatabase.cUsrTxt.Txt("Date/Time") & " " & HoursMinsString(dtNowDate)
                                    ' Only the first button confirms; any other button, or closing
                                    ' the box, is a user cancel that sends nothing and keeps the
                                    ' status eUnknown.
                                    Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock On"), szText)
                                    frmMsg.initOKCancel()
                                    frmMsg.BringToFront()
                                    frmMsg.ShowDialog(objBaseform)

                                    If frmMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                                        ' The status becomes clocked on as soon as the user
                                        ' confirms, before the service replies; a failed punch is
                                        ' caught by the check after the Select, which turns the
                                        ' result into an error while this status stays set.
                                        objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn

                                        If eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone Then
                                            objResult2 = quinyxService1.ClockOnClockOff(objRetvalue.EmployeeCode, dtNowDate, ePunchAction, bShortTimeOut)
                                            bExceptionOccured = quinyxService1.ExceptionOccured
                                        Else
                                            Dim szCommand As String = String.Empty
                                            szCommand &= objClerkRec.ClerkID & ChrW(31)
                                            szCommand &= lJobCode & ChrW(31)
                                            szCommand &= dtNowDate.Year & ChrW(31)
                                            szCommand &= dtNowDate.Month & ChrW(31)
                                            szCommand &= dtNowDate.Day & ChrW(31)
                                            szCommand &= dtNowDate.Hour & ChrW(31)
                                            szCommand &= dtNowDate.Minute & ChrW(31)
                                            szCommand &= dtNowDate.Second & ChrW(31)

                                            EposDatabase.cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, EposDatabase.cReportTotals.eNumStockNetCommands.eClockOn, szCommand, iSessionNo)
                                            objResult2 = New cQuinyxService.cClockOnResult
                                            objResult2.m_dtTimeOn = dtNowDate
                                            objResult2.m_eCurrentStatus = cQuinyxService.ePunchAction.eClockOn

                                        End If

                                        ' Journal and printout happen only when the service
                                        ' confirms the clock-on, and they use the time the service
                                        ' returned rather than dtNowDate.
                                        If objResult2.m_eCurrentStatus = cQuinyxService.ePunchAction.eClockOn Then
                                            AddJournalEntry(objClerkRec, EposDatabase.cTransaction.eManualJournalTypes.eClockOn, objPosError, objThisEcr, objResult2.m_dtTimeOn, objRetvalue.EmployeeCode, 0, objCurrentTransaction, iSessionNo)
                                            If bPrintConfirmation Then
                                                ' The slip record is filled from the service reply
                                                ' plus the employee code and name resolved earlier;
                                                ' the job code is zero for this system.
                                                Dim objTa As New EposDatabase.cTimeAttendanceRec
                                                objTa.m_lClerkID = objClerkRec.ClerkID
                                                objTa.m_dtTimeOn = objResult2.m_dtTimeOn
                                                objTa.m_dtTimeOff = objResult2.m_dtTimeOff
                                                objTa.m_lJobCode = 0
                                                objTa.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eLogon
                                                objTa.m_szEmployeeCode = objRetvalue.EmployeeCode
                                                objTa.m_szEmployeeName = objRetvalue.EmployeeName
                                                Call cPrinting.PrintTAData(objTa, objThisEcr, objClerkRec)
                                            End If
                                        End If
                                    Else
                                        objRetvalue.m_bCancel = True
                                    End If

                                    frmMsg.Dispose()
                                End If

                            Case cQuinyxService.ePunchAction.eClockOff
                                ' Clock-off builds its summary text from scratch.
                                szText = String.Empty

                                ' Do they have an open sale ??
                                If bDontAllowClockOffIfOpenTrack Then

                                    ' Tabs are searched with the clerk ID passed as the offset, so
                                    ' only tabs whose offset equals the clerk ID count, together
                                    ' with the on-screen transaction when it is such a tab.
                                    Dim objTracks As Microsoft.VisualBasic.Collection = GetTracksList(gblOptions.cThisECR, EposDatabase.cTransaction.eTrackType.eTab, objClerkRec.ClerkID, -1, objCurrentTransaction, objMasterEcr)

                                    ' Any open tab blocks the clock-off: the message box
                                    ' auto-closes after the configured dialog time-out and the
                                    ' result becomes an error with empty text, since the message
                                    ' has already been shown.
                                    If objTracks.Count > 0 Then
                                        Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off Error"), EposDatabase.cUsrTxt.Txt("Cannot ClockOff When Sale Is Active"))
                                        frmMsg.initOK()
                                        frmMsg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                                        frmMsg.BringToFront()
                                        frmMsg.ShowDialog(objBaseform)
                                        frmMsg.Dispose()

                                        objRetvalue.ResetFunctionBarPage = False
                                        objRetvalue.Text = String.Empty
                                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                    End If

                                    If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                        Dim iAllTracksCount As Integer = 0

                                        ' Tables are fetched for every offset and without the
                                        ' current transaction, then counted only where this clerk
                                        ' sold the first item, so tables opened by someone else do
                                        ' not block the clerk.
                                        objTracks = GetTracksList(gblOptions.cThisECR, EposDatabase.cTransaction.eTrackType.eOnTable, -1, -1, Nothing, objMasterEcr)
                                        If objTracks.Count > 0 Then
                                            Dim objTrackMaster As EposDatabase.cTrackMasterRec
                                            For Each objTrackMaster In objTracks
                                                If objTrackMaster.m_lFirstClerkSoldItem = objClerkRec.ClerkID Then
                                                    iAllTracksCount += 1
                                                End If
                                            Next

                                        End If


                                        ' Any such table blocks the clock-off in the same way as
                                        ' an open tab.
                                        If iAllTracksCount > 0 Then
                                            Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off Error"), EposDatabase.cUsrTxt.Txt("Cannot ClockOff When Sale Is Active On Clerk Owned Table"))
                                            frmMsg.initOK()
                                            frmMsg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                                            frmMsg.BringToFront()
                                            frmMsg.ShowDialog(objBaseform)
                                            frmMsg.Dispose()

                                            objRetvalue.ResetFunctionBarPage = False
                                            objRetvalue.Text = String.Empty
                                            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                        End If
                                    End If

                                End If

                                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                    Dim szBreakTime As String = String.Empty
                                    ' RoundDownTime is applied to the clock-off time that is
                                    ' shown, sent and handed to the break system.
                                    Dim dtNowDate As DateTime = EposDatabase.cUtilities.RoundDownTime(DateTime.Now)

                                    Dim objTa As New EposDatabase.cTimeAttendanceRec()
                                    ' Clock-on time comes from the status reply, so the
                                    ' confirmation can show time worked.
                                    objTa.m_dtTimeOn = objResult.m_dtTimeOn
                                    objTa.m_dtTimeOff = dtNowDate

                                    If eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone Then
                                        szBreakTime = objTa.FormattedHoursMinsWorked()
                                    End If


                                    ' Kept for RecordBreakTime, which runs only once the user
                                    ' confirms the clock-off.
                                    Dim objBreakTimeResult As cHandleBreakSystemResult = Nothing

                                    ' break checking start
                                    If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                        ' May show the break question and an authorisation prompt;
                                        ' a cancel in either abandons the clock-off as a user
                                        ' cancel.
                                        objBreakTimeResult = HandleBreakSystem(objRetvalue, objResult.m_dtTimeOn, dtNowDate, objClerkRec, objBaseform)
                                        If objBreakTimeResult.m_bCancel Then
                                            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                            objRetvalue.m_bCancel = True
                                        End If
                                    End If
                                    ' break checking end

                                    If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then


                                        ' An optional message from the interface settings is shown
                                        ' before the summary; it auto-closes after 30 seconds on
                                        ' its only button, and its answer is not checked.
                                        If objTAInterface.ClockOffPrompt.Length > 0 Then
                                            Dim objClockoffPromptForm As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off"), objTAInterface.ClockOffPrompt)
                                            objClockoffPromptForm.initOK()
                                            objClockoffPromptForm.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton1)
                                            objClockoffPromptForm.ShowDialog(objBaseform)
                                            objClockoffPromptForm.Dispose()
                                        End If

                                        If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                            ' The summary starts with the clerk's description,
                                            ' then clock-on and clock-off times and, when known,
                                            ' total worked.
                                            szText = szText & EposDatabase.cUsrTxt.Txt("Clock Off As") & " " & objClerkRec.Description & vbNewLine
                                            If eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone Then
                                                szText = szText & EposDatabase.cUsrTxt.Txt("Clock On Time") & " " & objTa.FormattedClockOn & vbNewLine
                                            End If
                                            szText = szText & EposDatabase.cUsrTxt.Txt("Clock Off Time") & " " & objTa.FormattedClockOff & vbNewLine

                                            ' Total worked appears only when it was computed
                                            ' above.
                                            If szBreakTime.Length > 0 Then
                                                szText = szText & EposDatabase.cUsrTxt.Txt("Total Worked") & " " & szBreakTime
                                            End If

                                            Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off"), szText)
                                            frmMsg.initOKCancel()

                                            ' The security system will have been called by this point possibly
                                            ' Causing the TS appication to be deleted
                                            ' So make sure we show the form, otherwise, we end up having an invisible button click
                                            frmMsg.ShowDialog(objBaseform)

                                            ' RecordBreakTime runs before the clock-off is sent
                                            ' and uses the data-import web service, so the break
                                            ' interval goes out even when the punch then fails.
                                            If frmMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                                                Call RecordBreakTime(objBaseform, objBreakTimeResult)
                                                ' As with clock-on, the status is set on
                                                ' confirmation; a failed punch is turned into an
                                                ' error after the Select.
                                                objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff

                                                If eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone Then
                                                    objResult2 = quinyxService1.ClockOnClockOff(objRetvalue.EmployeeCode, dtNowDate, ePunchAction, bShortTimeOut)
                                                    bExceptionOccured = quinyxService1.ExceptionOccured
                                                Else
                                                    Dim szCommand As String = String.Empty
                                                    szCommand &= objClerkRec.ClerkID & ChrW(31)
                                                    szCommand &= dtNowDate.Year & ChrW(31)
                                                    szCommand &= dtNowDate.Month & ChrW(31)
                                                    szCommand &= dtNowDate.Day & ChrW(31)
                                                    szCommand &= dtNowDate.Hour & ChrW(31)
                                                    szCommand &= dtNowDate.Minute & ChrW(31)
                                                    szCommand &= dtNowDate.Second & ChrW(31)

                                                    EposDatabase.cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, EposDatabase.cReportTotals.eNumStockNetCommands.eClockOff, szCommand, iSessionNo)
                                                    objResult2 = New cQuinyxService.cClockOnResult
                                                    objResult2.m_dtTimeOff = dtNowDate
                                                    objResult2.m_eCurrentStatus = cQuinyxService.ePunchAction.eClockOff
                                                End If

                                                ' Only a clock-off the service confirms is journaled
                                                ' and printed and asks the caller to sign the clerk
                                                ' out.
                                                If objResult2.m_eCurrentStatus = cQuinyxService.ePunchAction.eClockOff Then
                                                    ' Add journal 
                                                    AddJournalEntry(objClerkRec, EposDatabase.cTransaction.eManualJournalTypes.eClockOff, objPosError, objThisEcr, objResult2.m_dtTimeOff, objRetvalue.EmployeeCode, 0, objCurrentTransaction, iSessionNo)
                                                    ' The slip carries the times from the punch reply
                                                    ' and the employee code and name resolved earlier.
                                                    If bPrintConfirmation Then
                                                        Dim objTaPrint As New EposDatabase.cTimeAttendanceRec
                                                        objTaPrint.m_lClerkID = objClerkRec.ClerkID
                                                        objTaPrint.m_dtTimeOn = objResult2.m_dtTimeOn
                                                        objTaPrint.m_dtTimeOff = objResult2.m_dtTimeOff
                                                        objTaPrint.m_lJobCode = 0
                                                        objTaPrint.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eLogOff
                                                        objTaPrint.m_szEmployeeCode = objRetvalue.EmployeeCode
                                                        objTaPrint.m_szEmployeeName = objRetvalue.EmployeeName
                                                        Call cPrinting.PrintTAData(objTaPrint, objThisEcr, objClerkRec)
                                                    End If

                                                    objRetvalue.LogOffClerk = True
                                                End If

                                            End If
                                            frmMsg.Dispose()
                                        End If
                                    End If

                                End If
                            Case cQuinyxService.ePunchAction.eNone

                        End Select
                        ' Checked after either punch: a service error on the punch replaces the
                        ' text and code, while the status set on confirmation stays.
                        If objResult2 IsNot Nothing AndAlso objResult2.m_eCurrentStatus = cQuinyxService.ePunchAction.eError Then
                            objRetvalue.Text = objResult2.m_szError
                            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                            objRetvalue.ResetFunctionBarPage = False
                        End If
                    Else
                        objRetvalue.ResetFunctionBarPage = False
                        objRetvalue.Text = "You Can Only ClockOn/Off Using BioMetrics"
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    End If
                Else
                    objRetvalue.ResetFunctionBarPage = False
                    objRetvalue.Text = "You Can Only ClockOn/Off Using BioMetrics"
                    objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                End If

            Else
                ' A failed status query: the service's error text is shown and the status stays
                ' eUnknown.
                objRetvalue.Text = objResult.m_szError
                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                objRetvalue.ResetFunctionBarPage = False
            End If

        End If
        ' Disposed on every path that reaches this point, including after a failed employee
        ' lookup.
        quinyxService1.Dispose()
        quinyxService1 = Nothing

        Return objRetvalue

    End Function
    ''' <summary>
    ''' Clock-on and clock-off against the data-import web service, keyed by clerk ID. A first call
    ''' in eStatus mode reads whether the clerk is on or off, the times and the job codes; the punch
    ''' is derived from that and the mode, confirmed with the user and sent with the same objNow.
    ''' When the status call fails with an exception, the user may continue offline: the punch is
    ''' then queued locally with CreateStockNetCommand and the flow runs on a status built here. An
    ''' error reported on the punch replaces the result at the end.
    ''' </summary>
    Private Shared Function WebTALogonLogOff(ByVal objClerkRec As EposDatabase.cClerkRec, ByVal eMode As EposComms.cTCPClient2.eTALogonType, _
                                            ByVal bPrintConfirmation As Boolean, ByVal bShortTimeOut As Boolean, ByVal bPromptLocalIfFail As Boolean, _
                                            ByVal objMasterEcr As EposDatabase.cECRRec, ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                            ByVal objBaseform As Windows.Forms.Form, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objPosError As EposDatabase.cPosError, _
                                            ByVal bBioMetricOnlyClockOnClockOff As Boolean, _
                                            ByVal bDontAllowClockOffIfOpenTrack As Boolean, _
                                            ByVal iSessionNo As Integer, ByVal objTAInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface) As cClockOnResult

        ' Web server time attendance

        Dim objRetvalue As New cClockOnResult
        ' Stays eNone unless the user picks an offline action after a communication failure; the
        ' later branches test it to choose between calling the service and queuing a local
        ' command, and to leave out figures that are not known offline.
        Dim eErrOverrideMode As EposComms.cTCPClient2.eTALogonType = EposComms.cTCPClient2.eTALogonType.eNone

        ' Starts as OK with status eUnknown, so each check below only has to turn it into an
        ' error.
        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK
        objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
        If eMode = EposComms.cTCPClient2.eTALogonType.eNone Then eMode = EposComms.cTCPClient2.eTALogonType.eAuto

        ' Each setup failure returns at once without contacting the service, and the clerk stays
        ' signed in.
        If objClerkRec Is Nothing Then
            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Clerk Record"
            Return objRetvalue

        ElseIf EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length = 0 Then
            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Company Code Set"
            Return objRetvalue
        ElseIf EposDatabase.cGlobalOptions.GetOption.TALocationCode.Length = 0 Then
            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Location Code Set"
            Return objRetvalue
        End If

        Dim szText As String = String.Empty
        ' One timestamp, seconds included, is used for the status query, the punch, any queued
        ' command and the journal.
        Dim objNow As DateTime = DateTime.Now
        Dim objImport As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                       EposDatabase.cGlobalOptions.GetOption.TALocationCode, gblOptions.cThisECR, gblOptions.szAppPath, _
                                       EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                       EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        Dim objResult As SoapApis.EposDataImport.cTimeAttendanceRec = Nothing
        Dim objResult2 As SoapApis.EposDataImport.cTimeAttendanceRec = Nothing
        ' Called with eStatus and zero or empty job, employee and rate values; the reply supplies
        ' the current type, times, employee ID, job codes and open-shift job used below.
        objResult = objImport.TaLogonLogoff(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.TALocationCode, _
                                            objClerkRec.ClerkID, SoapApis.EposDataImport.eTAMode.eStatus, 0, String.Empty, 0, objNow, bShortTimeOut, False, gblOptions.cThisECR.BusinessDate)
        ' Distinguishes a call that failed with an exception from an error the service reported.
        Dim bExceptionOccured As Boolean = objImport.ExceptionOccured

        ' Offline fallback is offered only when the caller allows it, the clerk has a job code
        ' with a rate, and the failure was an exception rather than an error the service reported.
        If objResult.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eError Then
            If bPromptLocalIfFail Then
                If objClerkRec IsNot Nothing AndAlso objClerkRec.HasJobCodeWithRate = False Then bPromptLocalIfFail = False
            End If

            ' Both conditions must hold; with either missing, the reply keeps its error and the
            ' flow ends with the service's text.
            If bPromptLocalIfFail And bExceptionOccured Then

                ' This uses local TA records
                Dim objMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock On Error"), EposDatabase.cUsrTxt.Txt("Failed To Communicate With WebServer") & " " & objImport.LastException)
                ' Buttons follow the mode: eAuto offers clock-on, clock-off and cancel, while an
                ' explicit mode offers only that action and cancel. Any answer other than an
                ' action leaves the override at eNone.
                Select Case eMode
                    Case EposComms.cTCPClient2.eTALogonType.eAuto
                        objMsg.ButtonText(1, EposDatabase.cUsrTxt.Txt("Clock On"))
                        objMsg.ButtonText(2, EposDatabase.cUsrTxt.Txt("Clock Off"))
                        objMsg.ButtonText(3, EposDatabase.cUsrTxt.Txt("Cancel"))
                        objMsg.ShowDialog(objBaseform)

                        Select Case objMsg.ButtonSelected
                            Case frmPopupBase.eButtonSelected.eButton1
                                eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eClockOn
                            Case frmPopupBase.eButtonSelected.eButton2
                                eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eClockOff
                            Case Else
                                eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone
                        End Select

                    Case EposComms.cTCPClient2.eTALogonType.eClockOn

                        objMsg.ButtonText(1, EposDatabase.cUsrTxt.Txt("Clock On"))
                        objMsg.ButtonText(2, EposDatabase.cUsrTxt.Txt("Cancel"))
                        objMsg.ShowDialog(objBaseform)
                        Select Case objMsg.ButtonSelected
                            Case frmPopupBase.eButtonSelected.eButton1
                                eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eClockOn
                            Case Else
                                eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone
                        End Select

                    Case EposComms.cTCPClient2.eTALogonType.eClockOff
                        objMsg.ButtonText(1, EposDatabase.cUsrTxt.Txt("Clock Off"))
                        objMsg.ButtonText(2, EposDatabase.cUsrTxt.Txt("Cancel"))
                        objMsg.ShowDialog(objBaseform)
                        Select Case objMsg.ButtonSelected
                            Case frmPopupBase.eButtonSelected.eButton1
                                eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eClockOff
                            Case Else
                                eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone
                        End Select

                End Select
                objMsg.Dispose()
                objMsg = Nothing

                ' The chosen offline action is turned into a status that steers the flow below to
                ' that punch: clock-on pretends the clerk was clocked off and clock-off pretends
                ' clocked on, and eMode is forced to match so the Already checks cannot refuse it.
                Select Case eErrOverrideMode
                    Case EposComms.cTCPClient2.eTALogonType.eClockOn
                        objResult.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eLogOff
                        eMode = EposComms.cTCPClient2.eTALogonType.eClockOn
                        ' Clock-on time is the current minute with seconds zeroed; the job list is
                        ' built from the clerk's local job codes because the failed reply carries
                        ' none.
                        objResult.m_dtTimeOn = New DateTime(objNow.Year, objNow.Month, objNow.Day, objNow.Hour, objNow.Minute, 0)
                        ' Need job info
                        Dim dhtJobCodes As New SortedList
                        Dim objReason As New EposDatabase.cReasonCodes
                        If objClerkRec IsNot Nothing Then
                            Dim i As Integer
                            Dim iJobIndex As Integer = 0
                            ' Only positive codes found in the reason-code cache with a positive
                            ' code number are added, each once; the SortedList keyed by code
                            ' guards against repeats in the clerk's list. Example: codes 3, 0, 3
                            ' and 7, with 7 missing from the cache, give a single job 3.
                            For i = 0 To objClerkRec.m_arrJobCodes.Length - 1
                                If objClerkRec.m_arrJobCodes(i) > 0 Then
                                    If dhtJobCodes.Contains(objClerkRec.m_arrJobCodes(i)) = False Then
                                        Dim objRecT As EposDatabase.cReasonCodesRec
                                        Dim objJobT As SoapApis.EposDataImport.cReasonCodesRec
                                        objRecT = objReason.FindCache(EposDatabase.cReasonCodes.eReasonCodes.eJobCode, objClerkRec.m_arrJobCodes(i))
                                        If objRecT IsNot Nothing Then
                                            If objRecT.m_lCodeNo > 0 Then
                                                If dhtJobCodes.ContainsKey(objClerkRec.m_arrJobCodes(i)) = False Then
                                                    dhtJobCodes.Add(objClerkRec.m_arrJobCodes(i), objRecT)
                                                    objJobT = New SoapApis.EposDataImport.cReasonCodesRec
                                                    objJobT.m_lCodeNo = objRecT.m_lCodeNo
                                                    objJobT.m_szDescription = objRecT.Description
                                                    objJobT.m_szItemData = objRecT.ItemData
                                                    ' The array grows by one slot per accepted job;
                                                    ' ReDim Preserve keeps the earlier entries.
                                                    ReDim Preserve objResult.m_arrJobCodes(iJobIndex)
                                                    objResult.m_arrJobCodes(iJobIndex) = objJobT
                                                    iJobIndex += 1
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                        End If
                    ' Offline clock-off stamps time off with the current minute; the clock-on line
                    ' is left out of the summary in this mode.
                    Case EposComms.cTCPClient2.eTALogonType.eClockOff
                        objResult.m_dtTimeOff = New DateTime(objNow.Year, objNow.Month, objNow.Day, objNow.Hour, objNow.Minute, 0)
                        objResult.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eLogon
                        eMode = EposComms.cTCPClient2.eTALogonType.eClockOff
                    ' Cancelling keeps the error type, so nothing is punched and the reply's error
                    ' text is returned.
                    Case Else
                        objResult.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eError
                End Select
            Else
                ' An error the service reported with no description gets a generic translated
                ' text, so the result text is not blank.
                If objResult.m_szErrorDesc Is Nothing Then objResult.m_szErrorDesc = String.Empty
                If objResult.m_szErrorDesc.Length = 0 Then objResult.m_szErrorDesc = EposDatabase.cUsrTxt.Txt("Web Service Error")
            End If
        End If

        ' Reached with a live status, or with an offline override that rewrote the status type; a
        ' cancelled offline prompt keeps eError and goes to the final Else.
        If objResult.m_eCurrentType <> SoapApis.EposDataImport.eLogonLogOffType.eError Then
            Dim ePunchAction As SoapApis.EposDataImport.eTAMode = SoapApis.EposDataImport.eTAMode.eNone


            ' Bio metrics only check code start

            If objRetvalue.BioMetricOnlyError = False Then
                ' Same derivation as the cQuinyxService routine: an explicit mode matching the
                ' current state is refused with an Already message, eAuto toggles between logged
                ' on and logged off, and any other status type leaves eNone, which ends with
                ' ResultOK and status eUnknown.
                Select Case eMode
                    Case EposComms.cTCPClient2.eTALogonType.eClockOn
                        If objResult.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eLogon Then
                            objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Already Clocked On")
                            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                            objRetvalue.ResetFunctionBarPage = False
                            objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn
                        Else
                            ePunchAction = SoapApis.EposDataImport.eTAMode.eClockOn
                        End If
                    Case EposComms.cTCPClient2.eTALogonType.eClockOff
                        If objResult.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eLogOff Then
                            objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Already Clocked Off")
                            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                            objRetvalue.ResetFunctionBarPage = False
                            objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff
                        Else
                            ePunchAction = SoapApis.EposDataImport.eTAMode.eClockOff
                        End If
                    Case EposComms.cTCPClient2.eTALogonType.eAuto
                        Select Case objResult.m_eCurrentType
                            Case SoapApis.EposDataImport.eLogonLogOffType.eLogon
                                ePunchAction = SoapApis.EposDataImport.eTAMode.eClockOff
                            Case SoapApis.EposDataImport.eLogonLogOffType.eLogOff
                                ePunchAction = SoapApis.EposDataImport.eTAMode.eClockOn
                        End Select
                End Select

                ' Checked only when a punch will happen; the flag passed in comes from the
                ' interface's biometrics-only setting.
                If ePunchAction <> SoapApis.EposDataImport.eTAMode.eNone AndAlso objClerkRec IsNot Nothing Then
                    If bBioMetricOnlyClockOnClockOff Then
                        If objClerkRec.SignedOnUsing <> EposDatabase.cClerkRec.eLogonType.eBiometric Then
                            objRetvalue.BioMetricOnlyError = True
                        End If
                    End If
                End If

                If objRetvalue.BioMetricOnlyError = False Then

                    Select Case ePunchAction
                        Case SoapApis.EposDataImport.eTAMode.eClockOn
                            ' dHoursRate comes from the chosen job's item data and is sent with
                            ' the punch; with no job list it stays zero and job code 0 is sent.
                            Dim lJobCode As Long = 0, szJobDescription As String = String.Empty, dHoursRate As Double = 0
                            If objResult.m_arrJobCodes IsNot Nothing Then
                                ' Does not uses local data, we get from result

                                ' Need to de-dup, hence hash table
                                Dim dhtJobCodes As New System.Collections.SortedList
                                For Each objTemp As SoapApis.EposDataImport.cReasonCodesRec In objResult.m_arrJobCodes
                                    Dim objRecT As New EposDatabase.cReasonCodesRec
                                    objRecT.m_lCodeNo = objTemp.m_lCodeNo
                                    objRecT.Description = objTemp.m_szDescription
                                    objRecT.ItemData = objTemp.m_szItemData

                                    ' Later duplicates of a code are dropped; the first
                                    ' description and item data seen for it are kept.
                                    If dhtJobCodes.ContainsKey(objRecT.m_lCodeNo) = False Then dhtJobCodes.Add(objRecT.m_lCodeNo, objRecT)

                                Next

                                ' Exactly one distinct job is taken without asking; two or more
                                ' open a picker below.
                                If dhtJobCodes.Count = 1 Then
                                    For Each objEntry As DictionaryEntry In dhtJobCodes
                                        Dim objRecT As EposDatabase.cReasonCodesRec = objEntry.Value
                                        lJobCode = objRecT.m_lCodeNo
                                        szJobDescription = objRecT.Description
                                        Try
                                            ' Val reads the leading number of the item data, so
                                            ' 12.50 gives 12.5 and text without leading digits
                                            ' gives 0.
                                            dHoursRate = Val(objRecT.ItemData)
                                        Catch ex As Exception
                                            dHoursRate = 0
                                        End Try
                                    Next
                                End If

                                ' The picker closes itself after the configured dialog time-out;
                                ' anything but OK is a user cancel.
                                If dhtJobCodes.Count > 1 Then
                                    Dim frmSelect As New frmSelectReasonCode
                                    frmSelect.InitList(dhtJobCodes, EposDatabase.cUsrTxt.Txt("Select Job Code"))
                                    frmSelect.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                                    frmSelect.ShowDialog(objBaseform)
                                    If frmSelect.DialogResult = Windows.Forms.DialogResult.OK Then
                                        ' The picker returns only the code, so description and
                                        ' rate are found again in the same list.
                                        lJobCode = frmSelect.SelectedReason
                                        For Each objEntry As DictionaryEntry In dhtJobCodes
                                            Dim objRecT As EposDatabase.cReasonCodesRec = objEntry.Value
                                            If lJobCode = objRecT.m_lCodeNo Then
                                                szJobDescription = objRecT.Description
                                                Try
                                                    dHoursRate = Val(objRecT.ItemData)
                                                Catch ex As Exception
                                                    dHoursRate = 0
                                                End Try
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        ' Cancelling the job picker means nothing is confirmed or
                                        ' sent, and the stored status stays as it was.
                                        objRetvalue.m_bCancel = True
                                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                    End If

                                    frmSelect.Dispose()
                                    frmSelect = Nothing
                                End If
                            End If

                            If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                szText = String.Empty
                                If objResult.m_bWasNotClockedOFF Then
                                    szText &= "*** " & EposDatabase.cUsrTxt.Txt("You Did Not Sign Off Before") & " ***" & vbNewLine
                                End If
                                szText &= EposDatabase.cUsrTxt.Txt("Clock On As") & " " & objClerkRec.Description & vbNewLine
                                ' The job line is shown only when both a code and a description
                                ' are present.
                                If lJobCode > 0 And szJobDescription.Length > 0 Then
                                    szText &= EposDatabase.cUsrTxt.Txt("Job") & " " & szJobDescription & vbNewLine
                                End If
                                ' Shows the time on from the status reply, which in offline mode
                                ' is objNow truncated to the minute.
                                szText &= EposDatabase.cUsrTxt.Txt("Date/Time") & " " & HoursMinsString(objResult.m_dtTimeOn)
                                Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock On"), szText)
                                ' After 30 seconds an unattended prompt resolves to the second
                                ' button, which does not confirm and so counts as a cancel.
                                frmMsg.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
                                frmMsg.initOKCancel()
                                frmMsg.BringToFront()
                                frmMsg.ShowDialog(objBaseform)

                                If frmMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                                    ' Status is set on confirmation, before the service replies; a
                                    ' failed punch is turned into an error after the Select.
                                    objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn

                                    If eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone Then
                                        ' The live punch repeats objNow and sends the selected
                                        ' job, the employee ID from the status reply and the rate.
                                        objResult2 = objImport.TaLogonLogoff(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                               EposDatabase.cGlobalOptions.GetOption.TALocationCode, objClerkRec.ClerkID, _
                                                                               ePunchAction, lJobCode, objResult.m_szEmployeeID, dHoursRate, objNow, _
                                                                               bShortTimeOut, False, gblOptions.cThisECR.BusinessDate)
                                        bExceptionOccured = objImport.ExceptionOccured
                                    Else
                                        ' Offline clock-on is queued as a local command: clerk ID,
                                        ' job code, then year, month, day, hour, minute and second
                                        ' of objNow, each followed by ChrW(31). Example: clerk 12
                                        ' and job 3 at 9:05:40 give 12, 3, the three date parts,
                                        ' then 9, 5 and 40, each ended by that character. A reply
                                        ' marked logged on is then built so the journal and slip
                                        ' steps run as if the service had confirmed.
                                        Dim szCommand As String = String.Empty
                                        szCommand &= objClerkRec.ClerkID & ChrW(31)
                                        szCommand &= lJobCode & ChrW(31)
                                        szCommand &= objNow.Year & ChrW(31)
                                        szCommand &= objNow.Month & ChrW(31)
                                        szCommand &= objNow.Day & ChrW(31)
                                        szCommand &= objNow.Hour & ChrW(31)
                                        szCommand &= objNow.Minute & ChrW(31)
                                        szCommand &= objNow.Second & ChrW(31)

                                        EposDatabase.cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, EposDatabase.cReportTotals.eNumStockNetCommands.eClockOn, szCommand, iSessionNo)
                                        objResult2 = New SoapApis.EposDataImport.cTimeAttendanceRec
                                        objResult2.m_lClerkID = objClerkRec.ClerkID
                                        objResult2.m_dtTimeOn = objNow
                                        objResult2.m_lJobCode = CInt(lJobCode)
                                        objResult2.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eLogon
                                    End If
                                    ' Journal and slip use the reply's times, employee ID, job and
                                    ' name; offline the employee ID and name are not set on the
                                    ' built reply.
                                    If objResult2.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eLogon Then
                                        AddJournalEntry(objClerkRec, EposDatabase.cTransaction.eManualJournalTypes.eClockOn, objPosError, objThisEcr, objResult2.m_dtTimeOn, objResult2.m_szEmployeeID, objResult2.m_lJobCode, objCurrentTransaction, iSessionNo)
                                        If bPrintConfirmation Then
                                            Dim objTa As New EposDatabase.cTimeAttendanceRec
                                            objTa.m_lClerkID = objResult2.m_lClerkID
                                            objTa.m_dtTimeOn = objResult2.m_dtTimeOn
                                            objTa.m_dtTimeOff = objResult2.m_dtTimeOff
                                            objTa.m_lJobCode = objResult2.m_lJobCode
                                            objTa.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eLogon
                                            objTa.m_szEmployeeCode = objResult2.m_szEmployeeID
                                            objTa.m_szEmployeeName = objResult2.m_szEmployeeName
                                            Call cPrinting.PrintTAData(objTa, objThisEcr, objClerkRec)
                                        End If
                                    End If
                                Else
                                    ' A declined confirmation is a user cancel, so TaLogonLogoff
                                    ' leaves the stored status alone.
                                    objRetvalue.m_bCancel = True
                                End If

                                frmMsg.Dispose()

                            End If
                        Case SoapApis.EposDataImport.eTAMode.eClockOff
                            szText = String.Empty

                            ' Do they have an open sale ??
                            If bDontAllowClockOffIfOpenTrack Then

                                ' Same open-sale checks as the cQuinyxService routine: tabs whose
                                ' offset is the clerk ID, then tables whose first item was sold by
                                ' the clerk, each shown in a box that closes after the dialog
                                ' time-out.
                                Dim objTracks As Microsoft.VisualBasic.Collection = GetTracksList(gblOptions.cThisECR, EposDatabase.cTransaction.eTrackType.eTab, objClerkRec.ClerkID, -1, objCurrentTransaction, objMasterEcr)

                                If objTracks.Count > 0 Then
                                    Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off Error"), EposDatabase.cUsrTxt.Txt("Cannot ClockOff When Sale Is Active"))
                                    frmMsg.initOK()
                                    frmMsg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                                    frmMsg.BringToFront()
                                    frmMsg.ShowDialog(objBaseform)
                                    frmMsg.Dispose()

                                    objRetvalue.ResetFunctionBarPage = False
                                    objRetvalue.Text = String.Empty
                                    objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                End If

                                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                    Dim iAllTracksCount As Integer = 0

                                    objTracks = GetTracksList(gblOptions.cThisECR, EposDatabase.cTransaction.eTrackType.eOnTable, -1, -1, Nothing, objMasterEcr)
                                    If objTracks.Count > 0 Then
                                        Dim objTrackMaster As EposDatabase.cTrackMasterRec
                                        For Each objTrackMaster In objTracks
                                            If objTrackMaster.m_lFirstClerkSoldItem = objClerkRec.ClerkID Then
                                                iAllTracksCount += 1
                                            End If
                                        Next

                                    End If


                                    If iAllTracksCount > 0 Then
                                        Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off Error"), EposDatabase.cUsrTxt.Txt("Cannot ClockOff When Sale Is Active On Clerk Owned Table"))
                                        frmMsg.initOK()
                                        frmMsg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                                        frmMsg.BringToFront()
                                        frmMsg.ShowDialog(objBaseform)
                                        frmMsg.Dispose()

                                        objRetvalue.ResetFunctionBarPage = False
                                        objRetvalue.Text = String.Empty
                                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                    End If
                                End If

                            End If

                            If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                Dim szBreakTime As String = String.Empty
                                ' Summary times come from the status reply; offline, time off is
                                ' the current minute set above.
                                Dim objTa As New EposDatabase.cTimeAttendanceRec()
                                objTa.m_dtTimeOn = objResult.m_dtTimeOn
                                objTa.m_dtTimeOff = objResult.m_dtTimeOff

                                ' Worked time is computed only for a live reply, since offline the
                                ' clock-on time is not known.
                                If eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone Then
                                    szBreakTime = objTa.FormattedHoursMinsWorked()
                                End If

                                Dim objBreakTimeResult As cHandleBreakSystemResult = Nothing


                                ' break checking start
                                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                                    ' Unlike the other routines, a break refused for lack of
                                    ' authority gets its own title and message here.
                                    objBreakTimeResult = HandleBreakSystem(objRetvalue, objResult.m_dtTimeOn, objResult.m_dtTimeOff, objClerkRec, objBaseform)
                                    If objBreakTimeResult.m_bCancel Then
                                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                        objRetvalue.m_bCancel = True
                                        If objBreakTimeResult.m_bSecurityOK = False Then
                                            objRetvalue.MsgBoxTitleText = EposDatabase.cUsrTxt.Txt("Authorisation Failed")
                                            objRetvalue.Text = EposDatabase.cUsrTxt.Txt("You are not allowed to authorise breaks")
                                        End If
                                    End If
                                End If
                                ' break checking end

                                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then

                                    ' Optional interface message before the summary; it
                                    ' auto-closes after 30 seconds and its answer is not checked.
                                    If objTAInterface.ClockOffPrompt.Length > 0 Then
                                        Dim objClockoffPromptForm As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off"), objTAInterface.ClockOffPrompt)
                                        objClockoffPromptForm.initOK()
                                        objClockoffPromptForm.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton1)
                                        objClockoffPromptForm.ShowDialog(objBaseform)
                                        objClockoffPromptForm.Dispose()
                                    End If

                                    szText &= EposDatabase.cUsrTxt.Txt("Clock Off As") & " " & objClerkRec.Description & vbNewLine
                                    ' The job line uses the job and description the status reply
                                    ' carries for the open shift.
                                    If objResult.m_lJobCode > 0 And objResult.m_szJobDescription.Length > 0 Then
                                        szText &= EposDatabase.cUsrTxt.Txt("Job") & " " & objResult.m_szJobDescription & vbNewLine
                                    End If
                                    If eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone Then
                                        szText &= EposDatabase.cUsrTxt.Txt("Clock On Time") & " " & objTa.FormattedClockOn & vbNewLine
                                    End If

                                    szText &= EposDatabase.cUsrTxt.Txt("Clock Off Time") & " " & objTa.FormattedClockOff & vbNewLine

                                    If szBreakTime.Length > 0 Then
                                        szText &= EposDatabase.cUsrTxt.Txt("Total Worked") & " " & szBreakTime
                                    End If

                                    Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off"), szText)
                                    frmMsg.initOKCancel()

                                    ' The security system will have been called by this point possibly
                                    ' Causing the TS application to be deleted
                                    ' So make sure we show the form, otherwise, we end up having an invisible button click
                                    frmMsg.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
                                    ' After 30 seconds an unattended summary resolves to the
                                    ' second button, which is handled as a cancel.
                                    frmMsg.ShowDialog(objBaseform)

                                    If frmMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                                        ' The break interval is sent before the clock-off itself.
                                        Call RecordBreakTime(objBaseform, objBreakTimeResult)
                                        objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff

                                        If eErrOverrideMode = EposComms.cTCPClient2.eTALogonType.eNone Then
                                            ' The live clock-off sends zero for job code and rate,
                                            ' with the employee ID from the status reply and the
                                            ' same objNow.
                                            objResult2 = objImport.TaLogonLogoff(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                                   EposDatabase.cGlobalOptions.GetOption.TALocationCode, objClerkRec.ClerkID, _
                                                                                   ePunchAction, 0, objResult.m_szEmployeeID, 0, objNow, _
                                                                                   bShortTimeOut, False, gblOptions.cThisECR.BusinessDate)
                                            bExceptionOccured = objImport.ExceptionOccured
                                        Else
                                            ' Offline clock-off command has no job field: clerk
                                            ' ID, then year, month, day, hour, minute and second
                                            ' of objNow, each ended by ChrW(31); the eClockOff
                                            ' command type tells it apart from the clock-on
                                            ' layout.
                                            Dim szCommand As String = String.Empty
                                            szCommand &= objClerkRec.ClerkID & ChrW(31)
                                            szCommand &= objNow.Year & ChrW(31)
                                            szCommand &= objNow.Month & ChrW(31)
                                            szCommand &= objNow.Day & ChrW(31)
                                            szCommand &= objNow.Hour & ChrW(31)
                                            szCommand &= objNow.Minute & ChrW(31)
                                            szCommand &= objNow.Second & ChrW(31)

                                            EposDatabase.cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, EposDatabase.cReportTotals.eNumStockNetCommands.eClockOff, szCommand, iSessionNo)
                                            objResult2 = New SoapApis.EposDataImport.cTimeAttendanceRec
                                            objResult2.m_lClerkID = objClerkRec.ClerkID
                                            objResult2.m_dtTimeOff = objNow
                                            objResult2.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eLogOff
                                        End If

                                        ' Only a logged-off reply, live or built for offline, is
                                        ' journaled, printed and signs the clerk out.
                                        If objResult2.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eLogOff Then
                                            ' Add journal 
                                            AddJournalEntry(objClerkRec, EposDatabase.cTransaction.eManualJournalTypes.eClockOff, objPosError, objThisEcr, objResult2.m_dtTimeOff, objResult2.m_szEmployeeID, objResult2.m_lJobCode, objCurrentTransaction, iSessionNo)
                                            If bPrintConfirmation Then
                                                Dim objTaPrint As New EposDatabase.cTimeAttendanceRec
                                                objTaPrint.m_lClerkID = objResult2.m_lClerkID
                                                objTaPrint.m_dtTimeOn = objResult2.m_dtTimeOn
                                                objTaPrint.m_dtTimeOff = objResult2.m_dtTimeOff
                                                objTaPrint.m_lJobCode = objResult2.m_lJobCode
                                                objTaPrint.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eLogOff
                                                objTaPrint.m_szEmployeeCode = objResult2.m_szEmployeeID
                                                objTaPrint.m_szEmployeeName = objResult2.m_szEmployeeName
                                                Call cPrinting.PrintTAData(objTaPrint, objThisEcr, objClerkRec)
                                            End If

                                            ' Only a confirmed clock-off asks the caller to sign
                                            ' the clerk out.
                                            objRetvalue.LogOffClerk = True
                                        End If

                                    End If
                                    frmMsg.Dispose()
                                End If

                            End If
                        Case SoapApis.EposDataImport.eTAMode.eNone

                    End Select
                    ' A punch reply marked eError overrides everything set so far with its
                    ' description.
                    If objResult2 IsNot Nothing AndAlso objResult2.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.eError Then
                        objRetvalue.Text = objResult2.m_szErrorDesc
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                        objRetvalue.ResetFunctionBarPage = False
                    End If
                Else
                    objRetvalue.ResetFunctionBarPage = False
                    objRetvalue.Text = "You Can Only ClockOn/Off Using BioMetrics"
                    objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                End If
            Else
                objRetvalue.ResetFunctionBarPage = False
                objRetvalue.Text = "You Can Only ClockOn/Off Using BioMetrics"
                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            End If

        Else
            ' A status failure not taken offline: the reply's error text becomes the result.
            objRetvalue.Text = objResult.m_szErrorDesc
            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            objRetvalue.ResetFunctionBarPage = False
        End If
        ' Disposed on every path after the setup checks.
        objImport.Dispose()
        objImport = Nothing

        Return objRetvalue

    End Function
    ''' <summary>
    ''' Break-in or break-out for a clerk through the data-import web service. A first
    ''' TaBreakInBreakOut call with True returns which action applies and its times; after the user
    ''' confirms, a second call with False follows, and its reply is what gets journaled. When the
    ''' first call returns Nothing and the caller allows it, the user picks break in or break out
    ''' and the action is queued locally with CreateStockNetCommand. Confirmed actions are journaled
    ''' and optionally printed, and a confirmed break-out also asks the caller to sign the clerk
    ''' out.
    ''' </summary>
    Private Shared Function WebTABreakinBreakOut(ByVal objClerkRec As EposDatabase.cClerkRec, _
                                            ByVal bPrintConfirmation As Boolean, ByVal bPromptLocalIfFail As Boolean, _
                                            ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                            ByVal objBaseform As Windows.Forms.Form, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objPosError As EposDatabase.cPosError, _
                                            ByVal bBioMetricOnlyClockOnClockOff As Boolean, ByVal iSessionNo As Integer) As cBreakInBreakOutResult

        Dim objRetvalue As New cBreakInBreakOutResult
        ' Stays eNone unless the user chose an offline action after the service gave no reply.
        Dim eErrOverrideMode As EposComms.cTCPClient2.eTABreakType = EposComms.cTCPClient2.eTABreakType.eNone

        ' Starts as OK; the checks below turn it into an error.
        objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultOK

        ' Each setup failure returns at once without contacting the service.
        If objClerkRec Is Nothing Then
            objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Clerk Record"
            Return objRetvalue

        ElseIf EposDatabase.cGlobalOptions.GetOption.CompanyCode.Length = 0 Then
            objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Company Code Set"
            Return objRetvalue
        ElseIf EposDatabase.cGlobalOptions.GetOption.TALocationCode.Length = 0 Then
            objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
            objRetvalue.LogOffClerk = False
            objRetvalue.Text = "No Location Code Set"
            Return objRetvalue
        End If


        ' Bio metrics only check code start
        If objClerkRec IsNot Nothing Then
            ' The biometric rule is checked up front here, before any service call, and again in
            ' the break-in branch.
            If bBioMetricOnlyClockOnClockOff Then
                If objClerkRec.SignedOnUsing <> EposDatabase.cClerkRec.eLogonType.eBiometric Then
                    objRetvalue.BioMetricOnlyError = True
                End If
            End If
        End If

        If objRetvalue.BioMetricOnlyError = False Then

            Dim szText As String = String.Empty
            ' One timestamp for both calls, any queued command and the journal.
            Dim objNow As DateTime = DateTime.Now
            Dim objImport As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                           EposDatabase.cGlobalOptions.GetOption.TALocationCode, gblOptions.cThisECR, gblOptions.szAppPath, _
                                           EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                           EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

            Dim objResult As SoapApis.EposDataImport.cTaBreakInOutResult = Nothing
            Dim objResult2 As SoapApis.EposDataImport.cTaBreakInOutResult = Nothing
            Dim bExceptionOccured As Boolean = False
            ' The first call is made before asking the user anything; its mode decides which
            ' confirmation is shown.
            objResult = objImport.TaBreakInBreakOut(objClerkRec.ClerkID, objNow, True)

            ' Only a missing reply is handled as a communication failure; a reply with m_bError
            ' set is reported as an error below.
            If objResult Is Nothing Then
                ' Cannot contact 
                If bPromptLocalIfFail Then
                    Dim objMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock On Error"), EposDatabase.cUsrTxt.Txt("Failed To Communicate With WebServer") & " " & objImport.LastException)
                    objMsg.ButtonText(1, EposDatabase.cUsrTxt.Txt("Break In"))
                    objMsg.ButtonText(2, EposDatabase.cUsrTxt.Txt("Break Out"))
                    objMsg.ButtonText(3, EposDatabase.cUsrTxt.Txt("Cancel"))
                    objMsg.ShowDialog(objBaseform)

                    ' Any answer other than the two break buttons leaves the override at eNone and
                    ' objResult at Nothing.
                    Select Case objMsg.ButtonSelected
                        Case frmPopupBase.eButtonSelected.eButton1
                            eErrOverrideMode = EposComms.cTCPClient2.eTABreakType.eBreakIn
                        Case frmPopupBase.eButtonSelected.eButton2
                            eErrOverrideMode = EposComms.cTCPClient2.eTABreakType.eBreakOut
                        Case Else
                            eErrOverrideMode = EposComms.cTCPClient2.eTABreakType.eNone
                    End Select
                    objMsg.Dispose()
                    objMsg = Nothing

                    Select Case eErrOverrideMode

                        Case EposComms.cTCPClient2.eTABreakType.eBreakIn
                            ' A reply built here with the break-in fields set to the current time,
                            ' seconds included, so the confirmation shows them.
                            objResult = New SoapApis.EposDataImport.cTaBreakInOutResult
                            objResult.m_eMode = SoapApis.EposDataImport.eBreakInBreakOutMode.eBreakIn
                            objResult.m_iBreakInDay = objNow.Day
                            objResult.m_iBreakInMonth = objNow.Month
                            objResult.m_iBreakInYear = objNow.Year
                            objResult.m_iBreakInHour = objNow.Hour
                            objResult.m_iBreakInMin = objNow.Minute
                            objResult.m_iBreakInSec = objNow.Second

                        ' A reply built here with the break-out fields set to the current time.
                        Case EposComms.cTCPClient2.eTABreakType.eBreakOut
                            objResult = New SoapApis.EposDataImport.cTaBreakInOutResult

                            objResult.m_iBreakOutDay = objNow.Day
                            objResult.m_iBreakOutMonth = objNow.Month
                            objResult.m_iBreakOutYear = objNow.Year
                            objResult.m_iBreakOutHour = objNow.Hour
                            objResult.m_iBreakOutMin = objNow.Minute
                            objResult.m_iBreakOutSec = objNow.Second
                            objResult.m_eMode = SoapApis.EposDataImport.eBreakInBreakOutMode.eBreakOut
                    End Select


                End If


            End If

            ' Still Nothing when the service gave no reply and offline prompting was off or
            ' cancelled; the result then stays OK with no message.
            If objResult IsNot Nothing Then
                If objResult.m_bError = False Then

                    ' Any other mode, including eNone, does nothing and leaves the result OK.
                    Select Case objResult.m_eMode

                        Case SoapApis.EposDataImport.eBreakInBreakOutMode.eBreakIn
                            If objClerkRec IsNot Nothing Then
                                If bBioMetricOnlyClockOnClockOff Then
                                    If objClerkRec.SignedOnUsing <> EposDatabase.cClerkRec.eLogonType.eBiometric Then
                                        objRetvalue.BioMetricOnlyError = True
                                    End If
                                End If
                            End If


                            If objRetvalue.BioMetricOnlyError = False Then

                                szText = String.Empty
                                szText &= EposDatabase.cUsrTxt.Txt("Break In As") & " " & objClerkRec.Description & vbNewLine
                                ' Uses the integer overload, so the parts are shown without
                                ' building a DateTime.
                                szText &= EposDatabase.cUsrTxt.Txt("Date/Time") & " " & _
                                           HoursMinsString(objResult.m_iBreakInDay, objResult.m_iBreakInMonth, objResult.m_iBreakInYear, _
                                                           objResult.m_iBreakInHour, objResult.m_iBreakInMin, objResult.m_iBreakInSec)
                                Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Break In"), szText)
                                frmMsg.initOKCancel()
                                frmMsg.BringToFront()
                                ' Auto-close uses the configured dialog time-out.
                                frmMsg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                                frmMsg.ShowDialog(objBaseform)
                                ' The pressed button is read before the box is disposed.
                                Dim eBtn As frmPopupBase.eButtonSelected = frmMsg.ButtonSelected
                                frmMsg.Dispose()

                                If eBtn = frmPopupBase.eButtonSelected.eButton1 Then

                                    If eErrOverrideMode = EposComms.cTCPClient2.eTABreakType.eNone Then
                                        ' The second call with False is the one whose reply is
                                        ' journaled and printed.
                                        objResult2 = objImport.TaBreakInBreakOut(objClerkRec.ClerkID, objNow, False)
                                        bExceptionOccured = objImport.ExceptionOccured
                                    Else
                                        ' Offline break-in is queued as an eBreakInOut command
                                        ' whose second field is 1; break-out uses 2 in the same
                                        ' place. Fields: clerk ID, that marker, then year, month,
                                        ' day, hour, minute and second of objNow, each ended by
                                        ' ChrW(31).
                                        Dim szCommand As String = String.Empty
                                        szCommand &= objClerkRec.ClerkID & ChrW(31)
                                        szCommand &= "1" & ChrW(31)
                                        szCommand &= objNow.Year & ChrW(31)
                                        szCommand &= objNow.Month & ChrW(31)
                                        szCommand &= objNow.Day & ChrW(31)
                                        szCommand &= objNow.Hour & ChrW(31)
                                        szCommand &= objNow.Minute & ChrW(31)
                                        szCommand &= objNow.Second & ChrW(31)

                                        EposDatabase.cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, EposDatabase.cReportTotals.eNumStockNetCommands.eBreakInOut, szCommand, iSessionNo)
                                        objResult2 = New SoapApis.EposDataImport.cTaBreakInOutResult
                                        objResult2.m_iBreakInDay = objNow.Day
                                        objResult2.m_iBreakInMonth = objNow.Month
                                        objResult2.m_iBreakInYear = objNow.Year
                                        objResult2.m_iBreakInHour = objNow.Hour
                                        objResult2.m_iBreakInMin = objNow.Minute
                                        objResult2.m_iBreakInSec = objNow.Second
                                        objResult2.m_eMode = SoapApis.EposDataImport.eBreakInBreakOutMode.eBreakIn
                                    End If

                                    If Not objResult2 Is Nothing Then
                                        If objResult2.m_eMode = SoapApis.EposDataImport.eBreakInBreakOutMode.eBreakIn Then
                                            ' Journaled at objNow, not at any time carried in the
                                            ' reply.
                                            AddJournalEntry(objClerkRec, EposDatabase.cTransaction.eManualJournalTypes.eBreakIn, objPosError, objThisEcr, objNow, objResult2.m_szEmployeeID, objResult2.m_lJobCode, objCurrentTransaction, iSessionNo)
                                            If bPrintConfirmation Then
                                                ' Printing failures are swallowed, so a printer
                                                ' problem does not turn a recorded break into an
                                                ' error.
                                                Try
                                                    cPrinting.PrintBreakInBreakOut(objClerkRec, objResult2, objThisEcr)
                                                Catch
                                                End Try
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Declining the confirmation is a user cancel; nothing is sent
                                    ' and the return code stays OK.
                                    objRetvalue.CancelPressed = True
                                End If
                            Else
                                objRetvalue.ResetFunctionBarPage = False
                                objRetvalue.Text = "You Can Only ClockOn/Off Using BioMetrics"
                                objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                            End If

                        Case SoapApis.EposDataImport.eBreakInBreakOutMode.eBreakOut
                            szText = String.Empty
                            Dim szTotalTime As String = String.Empty

                            ' Break length is worked out by reusing a time-attendance record, with
                            ' break in as time on and break out as time off.
                            Dim objTa As New EposDatabase.cTimeAttendanceRec
                            Try
                                ' The DateTime constructor throws on impossible parts such as
                                ' month 0 or day 32, which is turned into an error result instead
                                ' of an exception.
                                objTa.m_dtTimeOn = New DateTime(objResult.m_iBreakInYear, objResult.m_iBreakInMonth, objResult.m_iBreakInDay, objResult.m_iBreakInHour, objResult.m_iBreakInMin, objResult.m_iBreakInSec)
                            Catch ex As Exception
                                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Error In TimeOn")
                                objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                                objRetvalue.ResetFunctionBarPage = False
                            End Try
                            Try
                                objTa.m_dtTimeOff = New DateTime(objResult.m_iBreakOutYear, objResult.m_iBreakOutMonth, objResult.m_iBreakOutDay, objResult.m_iBreakOutHour, objResult.m_iBreakOutMin, objResult.m_iBreakOutSec)
                            Catch ex As Exception
                                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Error In TimeOff")
                                objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                                objRetvalue.ResetFunctionBarPage = False
                            End Try

                            ' Either failed conversion skips the confirmation and leaves its error
                            ' text.
                            If objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultOK Then
                                ' Total break is computed only for a live reply.
                                If eErrOverrideMode = EposComms.cTCPClient2.eTABreakType.eNone Then
                                    szTotalTime = objTa.FormattedHoursMinsWorked()
                                End If

                                szText &= EposDatabase.cUsrTxt.Txt("Break Out As") & " " & objClerkRec.Description & vbNewLine
                                ' The break-in time is shown only for a live reply.
                                If eErrOverrideMode = EposComms.cTCPClient2.eTABreakType.eNone Then
                                    szText &= EposDatabase.cUsrTxt.Txt("Break In Time") & " " & objTa.FormattedClockOn & vbNewLine
                                End If

                                szText &= EposDatabase.cUsrTxt.Txt("Break Out Time") & " " & objTa.FormattedClockOff & vbNewLine

                                If szTotalTime.Length > 0 Then szText &= EposDatabase.cUsrTxt.Txt("Total Break") & " " & szTotalTime

                                Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Break Out"), szText)
                                frmMsg.initOKCancel()
                                ' Auto-close uses the configured dialog time-out.
                                frmMsg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                                frmMsg.ShowDialog(objBaseform)
                                Dim eBtn As frmPopupBase.eButtonSelected = frmMsg.ButtonSelected
                                frmMsg.Dispose()

                                If eBtn = frmPopupBase.eButtonSelected.eButton1 Then

                                    ' The second call with False is made only after the user
                                    ' confirms.
                                    If eErrOverrideMode = EposComms.cTCPClient2.eTABreakType.eNone Then
                                        objResult2 = objImport.TaBreakInBreakOut(objClerkRec.ClerkID, objNow, False)
                                    Else
                                        Dim szCommand As String = String.Empty
                                        szCommand &= objClerkRec.ClerkID & ChrW(31)
                                        szCommand &= "2" & ChrW(31)
                                        szCommand &= objNow.Year & ChrW(31)
                                        szCommand &= objNow.Month & ChrW(31)
                                        szCommand &= objNow.Day & ChrW(31)
                                        szCommand &= objNow.Hour & ChrW(31)
                                        szCommand &= objNow.Minute & ChrW(31)
                                        szCommand &= objNow.Second & ChrW(31)

                                        EposDatabase.cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, EposDatabase.cReportTotals.eNumStockNetCommands.eBreakInOut, szCommand, iSessionNo)
                                        objResult2 = New SoapApis.EposDataImport.cTaBreakInOutResult
                                        objResult2.m_iBreakOutDay = objNow.Day
                                        objResult2.m_iBreakOutMonth = objNow.Month
                                        objResult2.m_iBreakOutYear = objNow.Year
                                        objResult2.m_iBreakOutHour = objNow.Hour
                                        objResult2.m_iBreakOutMin = objNow.Minute
                                        objResult2.m_iBreakOutSec = objNow.Second
                                        objResult2.m_eMode = SoapApis.EposDataImport.eBreakInBreakOutMode.eBreakOut

                                    End If
                                    If Not objResult2 Is Nothing Then
                                        If objResult2.m_eMode = SoapApis.EposDataImport.eBreakInBreakOutMode.eBreakOut Then
                                            AddJournalEntry(objClerkRec, EposDatabase.cTransaction.eManualJournalTypes.eBreakOut, objPosError, objThisEcr, objNow, objResult2.m_szEmployeeID, objResult2.m_lJobCode, objCurrentTransaction, iSessionNo)
                                            If bPrintConfirmation Then
                                                Try
                                                    cPrinting.PrintBreakInBreakOut(objClerkRec, objResult2, objThisEcr)
                                                Catch
                                                End Try
                                            End If
                                            ' Only a confirmed break-out signs the clerk out; a
                                            ' break-in does not.
                                            objRetvalue.LogOffClerk = True
                                        End If
                                    End If
                                End If
                            End If


                        Case SoapApis.EposDataImport.eBreakInBreakOutMode.eNone

                    End Select
                    ' Whichever branch ran, an error flagged on the second reply replaces the
                    ' result.
                    If Not objResult2 Is Nothing Then
                        If objResult2.m_bError Then
                            objRetvalue.Text = objResult2.m_szError
                            objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                            objRetvalue.ResetFunctionBarPage = False
                        End If
                    End If

                Else
                    ' An error the service reported on the first call ends the flow with its text.
                    objRetvalue.Text = objResult.m_szError
                    objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                    objRetvalue.ResetFunctionBarPage = False
                End If

            End If
            objImport.Dispose()
            objImport = Nothing
        Else
            ' A biometric refusal is reported before any service object is created.
            objRetvalue.ResetFunctionBarPage = False
            objRetvalue.Text = "You Can Only ClockOn/Off Using BioMetrics"
            objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError

        End If

        Return objRetvalue
    End Function

    ''' <summary>
    ''' Sends a break chosen in HandleBreakSystem to the data-import web service as an on/off
    ''' interval for the clerk. It does nothing for Nothing, a cancelled result, a break of zero or
    ''' less, or a clerk ID not above zero, which covers every case where HandleBreakSystem skipped
    ''' or declined the break. A missing reply shows the import object's last exception and a reply
    ''' flagged as error shows its text; neither changes the caller's result.
    ''' </summary>
    Private Shared Sub RecordBreakTime(ByVal objBaseform As Windows.Forms.Form, ByVal objBreakResult As cHandleBreakSystemResult)
        If objBreakResult IsNot Nothing Then
            If Not objBreakResult.m_bCancel Then
                If objBreakResult.m_objBreakTime.TotalSeconds > 0 Then
                    If objBreakResult.m_lClerkID > 0 Then
                        Dim objImport As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                       EposDatabase.cGlobalOptions.GetOption.TALocationCode, gblOptions.cThisECR, gblOptions.szAppPath, _
                                                       EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                       EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, _
                                                       gblOptions.szVersionString, gblOptions.objProxyDetails)


                        ' Sends m_dtOn and m_dtOff as HandleBreakSystem prepared them: an interval
                        ' ending at the moment HandleBreakSystem began asking about the break.
                        Dim objResponse As SoapApis.EposDataImport.cTaBreakInOutResult = objImport.TaBreakInOutOnOff(objBreakResult.m_lClerkID, objBreakResult.m_dtOn, objBreakResult.m_dtOff)
                        objImport.Dispose()

                        If objResponse Is Nothing Then
                            Dim objForm As New frmMsgBox("Error", objImport.LastException)
                            objForm.initOK()
                            objForm.ShowDialog(objBaseform)
                            objForm.Dispose()
                            objForm = Nothing
                        Else
                            If objResponse.m_bError Then
                                Dim objForm As New frmMsgBox("Error", objResponse.m_szError)
                                objForm.initOK()
                                objForm.ShowDialog(objBaseform)
                                objForm.Dispose()
                                objForm = Nothing
                            End If

                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows a message box with up to four custom button captions and returns the button pressed.
    ''' An empty caption leaves that button as the form defines it; the box stays on top, centred on
    ''' its parent, and takes eDefaultButton once iTimeOut expires.
    ''' </summary>
    Private Shared Function ShowMsgBox(ByVal szTitle As String, ByVal szMessage As String, ByVal iTimeOut As Integer, ByVal szButton1Txt As String, ByVal szButton2Txt As String, ByVal szButton3Txt As String, ByVal szButton4Txt As String, ByVal eDefaultButton As frmPopupBase.eButtonSelected, ByVal objBaseForm As Windows.Forms.Form) As frmPopupBase.eButtonSelected

        Dim objForm As New frmMsgBox(szTitle, szMessage)

        ' Callers pass String.Empty rather than Nothing for unused captions, since Length is read
        ' directly.
        If szButton1Txt.Length > 0 Then
            objForm.ButtonText(1, szButton1Txt)
        End If

        If szButton2Txt.Length > 0 Then
            objForm.ButtonText(2, szButton2Txt)
        End If

        If szButton3Txt.Length > 0 Then
            objForm.ButtonText(3, szButton3Txt)
        End If
        If szButton4Txt.Length > 0 Then
            objForm.ButtonText(4, szButton4Txt)
        End If

        objForm.SetAutoCloseTimeOut(iTimeOut, eDefaultButton)
        objForm.TopMost = True
        objForm.StartPosition = Windows.Forms.FormStartPosition.CenterParent
        objForm.ShowDialog(objBaseForm)

        ' Read before Dispose so the answer outlives the form.
        Dim eSelected As frmPopupBase.eButtonSelected = objForm.ButtonSelected
        objForm.Dispose()
        objForm = Nothing
        Return eSelected
    End Function
    ''' <summary>
    ''' Asks for a second clerk's credentials and returns that clerk's security record and ID when
    ''' they are acceptable. When called off the UI thread of objBaseform it re-runs itself through
    ''' Invoke so the dialog is created on that thread. A disabled clerk, a training-mode mismatch
    ''' with objCurrentClerk, or a clerk with no security record each show an error box and return
    ''' with m_objClerkSecurity Nothing; cancelling sets m_bCancelPressed.
    ''' </summary>
    Private Shared Function ClerkSecurityOverride(ByVal objCurrentClerk As EposDatabase.cClerkRec, ByVal szDialogPrompt As String, ByVal objBaseform As Windows.Forms.Form) As cClerkSecurityOverrideResult

        ' bInvokeRequired stays False when no form is given, so the dialog is then shown on the
        ' calling thread.
        Dim objRetVal As New cClerkSecurityOverrideResult, bInvokeRequired As Boolean = False
        If objBaseform IsNot Nothing Then
            ' Security invokes 
            bInvokeRequired = objBaseform.InvokeRequired
        End If
        ' Any exception raised through Invoke is swallowed, leaving the empty result created
        ' above, which callers read as no authorisation.
        If bInvokeRequired Then
            Dim objFunc As New DelegateClerkSecurityOverride(AddressOf ClerkSecurityOverride)
            Try
                ' Arguments are packed in declaration order to match the delegate.
                objRetVal = objBaseform.Invoke(objFunc, New Object() {objCurrentClerk, szDialogPrompt, objBaseform})
            Catch ex As Exception
            End Try
        Else

            Dim objForm As New frmClerkOverideEntry
            Dim objClerk As EposDatabase.cClerkRec
            Dim objClerkSecurity As New EposDatabase.cClerkSecurity

            objForm.MessageText = EposDatabase.cUsrTxt.Txt(szDialogPrompt)
            objForm.Title = EposDatabase.cUsrTxt.Txt("Security Error")
            ' The entry dialog closes itself after the configured time-out; a close without OK is
            ' handled as cancel.
            objForm.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
            objForm.ShowDialog(objBaseform)
            If objForm.DialogResult = Windows.Forms.DialogResult.OK Then

                objClerk = objForm.ClerkEntered
                ' OK with no clerk matched returns the empty result without any message.
                If objClerk IsNot Nothing Then

                    If Not objClerk.ClerkDisabled Then
                        Dim bCompatibleClerkType As Boolean = True
                        ' The training check applies only when a current clerk is given;
                        ' HandleBreakSystem passes Nothing, so any clerk type may authorise a
                        ' break.
                        If objCurrentClerk IsNot Nothing Then
                            If objClerk.TrainingClerk <> objCurrentClerk.TrainingClerk Then bCompatibleClerkType = False
                        End If

                        If bCompatibleClerkType = False Then
                            Call ShowMsgBox("Error", EposDatabase.cUsrTxt.Txt("Incompatible Clerk Type"), 30, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1, objBaseform)
                        Else
                            ' The security level is resolved for this terminal, and its record is
                            ' read from the cache.
                            objRetVal.m_objClerkSecurity = objClerkSecurity.FindCache(objClerk.SecurityLevel(gblOptions.cThisECR))
                            If objRetVal.m_objClerkSecurity IsNot Nothing Then

                                ' Security level
                                objRetVal.m_lClerkUsed = objClerk.ClerkID
                            Else
                                Call ShowMsgBox("Error", EposDatabase.cUsrTxt.Txt("No Clerk Security"), 30, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1, objBaseform)
                            End If
                        End If

                    Else
                        Call ShowMsgBox("Error", EposDatabase.cUsrTxt.Txt("Clerk Disabled"), 30, EposDatabase.cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1, objBaseform)
                    End If
                End If
            Else
                ' Cancelled entry: no security record, and m_bCancelPressed is set.
                objRetVal.m_bCancelPressed = True
            End If
            objForm.Dispose()
            objForm = Nothing
        End If

        Return objRetVal
    End Function

    ''' <summary>
    ''' Decides whether to ask about a break at clock-off and, if so, how long it was and whether it
    ''' needs authorising. The question is asked only when the shift is at least ShowBreakAfterMins
    ''' long and the break system is eShowAll. A break shorter than DefaultBreakTime must be
    ''' authorised by a clerk whose security allows breaks; failing that, or cancelling any prompt,
    ''' sets m_bCancel so the caller abandons the clock-off. Nothing is sent here; RecordBreakTime
    ''' does that later from the returned interval.
    ''' </summary>
    Private Shared Function HandleBreakSystem(ByRef objRet As cClockOnResult, ByVal dtTimeOn As DateTime, ByVal dtTimeOff As DateTime, ByVal objClerk As EposDatabase.cClerkRec, ByVal objBaseform As Windows.Forms.Form) As cHandleBreakSystemResult
        Dim objRetVal As New cHandleBreakSystemResult
        ' Interface settings are read afresh here rather than taken from the caller.
        Dim objTaInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eTimeAttendance, gblOptions.szAppPath)
        ' Starts authorised; only a failed override below clears it.
        objRetVal.m_bSecurityOK = True

        Dim bShowBreaks As Boolean = False
        ' Example: on at 9:00 and off at 14:30 gives 330 minutes; with ShowBreakAfterMins at 360
        ' the break question is skipped, and the result carries no break and no cancel.
        Dim objShiftLength As TimeSpan = dtTimeOff - dtTimeOn

        ' A ShowBreakAfterMins of zero or less means the question is asked for every shift.
        If objTaInterface.ShowBreakAfterMins > 0 Then
            If objShiftLength.TotalMinutes >= objTaInterface.ShowBreakAfterMins Then
                bShowBreaks = True
            End If
        Else
            bShowBreaks = True
        End If

        If bShowBreaks Then

            ' Any other break-system setting leaves the result empty, so the clock-off goes on
            ' without a break.
            If objTaInterface.BreakSystem = EposDatabase.cInterfaces.cTimeAttendanceInterface.enumBreakSystem.eShowAll Then
                ' This moment becomes the end of any break recorded.
                Dim dtNowDate As DateTime = DateTime.Now

                If objTaInterface.BreakInterval > 0 Then

                    ' With a break interval set, the dedicated break dialog chooses the length;
                    ' anything but OK cancels the clock-off.
                    Dim objBreakTimeForm As New frmBreakDialog(objTaInterface, dtTimeOn)
                    objBreakTimeForm.ShowDialog(objBaseform)
                    If objBreakTimeForm.DialogResult = Windows.Forms.DialogResult.OK Then
                        objRetVal.m_objBreakTime = objBreakTimeForm.BreakTimeSpan
                    Else
                        objRetVal.m_bCancel = True
                    End If
                    objBreakTimeForm.Dispose()
                    objBreakTimeForm = Nothing
                Else
                    ' Without an interval, the default length becomes a TimeSpan by adding
                    ' DefaultBreakTime minutes to a fixed base and subtracting the base. Example:
                    ' 45 gives 00:45 and 90 gives 01:30; hours wrap at a day, so 1500 minutes
                    ' shows as 01:00.
                    Dim objIn As New DateTime(1900, 1, 1, 0, 0, 0)
                    Dim objOut As New DateTime(1900, 1, 1, 0, 0, 0)

                    objIn = objIn.AddMinutes(objTaInterface.DefaultBreakTime)

                    Dim objSpan As TimeSpan = objIn - objOut

                    ' The interface's Arguments text is the question, with {{breaktime}} replaced
                    ' by the default length; an empty setting falls back to a fixed question.
                    Dim szText As String = objTaInterface.Arguments
                    Dim szTime As String = objSpan.Hours.ToString.PadLeft(2, "0") & ":" & objSpan.Minutes.ToString.PadLeft(2, "0")
                    szText = szText.Replace("{{breaktime}}", szTime)
                    If szText.Length = 0 Then szText = "Did You Take A Break During Your Shift ?"
                    Dim objForm As New frmMsgBox("Break", szText)
                    objForm.initYesNoCancel()
                    objForm.ShowDialog(objBaseform)

                    ' Yes takes the default break, Cancel abandons the clock-off, and No or any
                    ' other answer leaves the break at zero.
                    Select Case objForm.ButtonSelected
                        Case frmPopupBase.eButtonSelected.eButton1
                            objRetVal.m_objBreakTime = objSpan
                        Case frmPopupBase.eButtonSelected.eButton3
                            objRetVal.m_bCancel = True
                    End Select

                    objForm.Dispose()
                    objForm = Nothing

                End If

                ' Authorisation and the interval are skipped once the user has cancelled.
                If objRetVal.m_bCancel = False Then


                    ' Any break shorter than the default needs another clerk's override. Example:
                    ' a default of 30 with No chosen gives 0 minutes and needs an override; Yes
                    ' gives exactly 30, which does not.
                    If objRetVal.m_objBreakTime.TotalMinutes < objTaInterface.DefaultBreakTime Then
                        Dim objSecurity As New EposDatabase.cClerkSecurity
                        Dim objClerkSecurityOverride As cClerkSecurityOverrideResult = Nothing
                        ' Nothing as current clerk skips the training-type check in
                        ' ClerkSecurityOverride.
                        objClerkSecurityOverride = ClerkSecurityOverride(Nothing, EposDatabase.cUsrTxt.Txt("Authorise Break"), objBaseform)

                        If objClerkSecurityOverride.m_objClerkSecurity IsNot Nothing Then
                            ' Authority comes from the m_bAuthoriseBreaks flag on the entered
                            ' clerk's security level.
                            objRetVal.m_bSecurityOK = objClerkSecurityOverride.m_objClerkSecurity.m_bAuthoriseBreaks
                            If objRetVal.m_bSecurityOK Then
                                objRetVal.m_lSecurityClerkOverride = objClerkSecurityOverride.m_lClerkUsed
                            End If
                        Else
                            ' No acceptable clerk entered, whether cancelled, disabled, mismatched
                            ' or without security, counts as not authorised.
                            objRetVal.m_bSecurityOK = False
                        End If
                        ' An unauthorised short break cancels the whole clock-off rather than
                        ' recording a different break.
                        If objRetVal.m_bSecurityOK = False Then objRetVal.m_bCancel = True
                    End If

                    If objRetVal.m_bCancel = False Then
                        If objRetVal.m_bSecurityOK Then
                            objRetVal.m_lClerkID = objClerk.ClerkID
                            ' The break is placed to end at the moment captured earlier. Example:
                            ' captured at 14:00 with a 30-minute break gives 13:30 to 14:00; a
                            ' zero break gives an empty interval, which RecordBreakTime skips.
                            objRetVal.m_dtOn = dtNowDate.AddMinutes((objRetVal.m_objBreakTime.TotalMinutes * -1))
                            objRetVal.m_dtOff = dtNowDate
                        Else
                            objRetVal.m_bCancel = True
                        End If
                    End If
                End If
            End If
        End If
        Return objRetVal
    End Function

    ''' <summary>
    ''' Clock-on and clock-off kept by a master terminal, using the status Tracking_TAStatus has
    ''' already read. An explicit mode is refused when the status matches; otherwise a clocked-off
    ''' clerk is clocked on after the clock-on-disabled check and job selection, and a clocked-on
    ''' clerk is clocked off after the open-tab check, the break system and an optional prompt. Each
    ''' punch is confirmed, sent through Tracking_TALogonLogoff at the current minute, journaled and
    ''' optionally printed; a communication failure names the master terminal in the error text.
    ''' </summary>
    Private Shared Function PosLinkTALogonLogoff(ByVal objClerkRec As EposDatabase.cClerkRec, ByVal eMode As EposComms.cTCPClient2.eTALogonType, _
                                     ByVal dHoursTolerance As Double, ByVal objCurrentTAStatus As EposDatabase.cTimeAttendanceRec, _
                                     ByVal bPrintConfirmation As Boolean, ByVal objMasterEcr As EposDatabase.cECRRec, _
                                     ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                     ByVal objBaseform As Windows.Forms.Form, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objPosError As EposDatabase.cPosError, _
                                     ByVal bBioMetricOnlyClockOnClockOff As Boolean, _
                                     ByVal bDontAllowClockOffIfOpenTrack As Boolean, _
                                     ByVal iSessionNo As Integer, ByVal objTAInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface) As cClockOnResult
        Dim szText As String = String.Empty
        ' Truncated to the minute, so the times shown and sent carry no seconds.
        Dim dtNowDate As New DateTime(DateTime.Now.Year, DateTime.Now.Month, DateTime.Now.Day, DateTime.Now.Hour, DateTime.Now.Minute, 0)
        Dim lJobCode As Long = 0

        Dim objReasonCodes As New EposDatabase.cReasonCodes, objRecT As EposDatabase.cReasonCodesRec
        Dim objRetvalue As New cClockOnResult
        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK

        ' Nothing is replaced by an empty terminal record so later calls can read its properties.
        If objMasterEcr Is Nothing Then objMasterEcr = New EposDatabase.cECRRec

        If eMode = EposComms.cTCPClient2.eTALogonType.eNone Then eMode = EposComms.cTCPClient2.eTALogonType.eAuto

        ' eLogon with eAuto or eClockOff falls through to the clock-off branch, and eLogOff with
        ' eAuto or eClockOn to the clock-on branch; a status of any other type reaches neither
        ' branch and the result returns as created, with ResultOK.
        If objCurrentTAStatus.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eLogon And _
            eMode = EposComms.cTCPClient2.eTALogonType.eClockOn Then
            objRetvalue.ResetFunctionBarPage = False
            objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Already Clocked On")
            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
            objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn
            Return objRetvalue
        ElseIf objCurrentTAStatus.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eLogOff Then
            If eMode = EposComms.cTCPClient2.eTALogonType.eClockOff Then
                objRetvalue.ResetFunctionBarPage = False
                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Already Clocked Off")
                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff
                Return objRetvalue
                ' Request job, if needed
            Else
                Dim dhtJobCodes As New System.Collections.SortedList
                Dim iJobCodeCount As Integer = 0

                If objClerkRec IsNot Nothing Then
                    ' A clerk barred from clocking on is refused with their number and name in the
                    ' message.
                    If objClerkRec.m_bClockOnDisabled Then
                        objRetvalue.ResetFunctionBarPage = False
                        objRetvalue.Text = objClerkRec.ClerkNumberAndName & vbNewLine & EposDatabase.cUsrTxt.Txt("Not Allowed To Clock On/Off")
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                        Return objRetvalue
                    End If
                    Dim i As Integer

                    ' Each positive code found in the reason-code cache with a positive code
                    ' number is kept once, and iJobCodeCount counts the distinct jobs.
                    For i = 0 To objClerkRec.m_arrJobCodes.Length - 1
                        If objClerkRec.m_arrJobCodes(i) > 0 Then
                            If dhtJobCodes.Contains(objClerkRec.m_arrJobCodes(i)) = False Then
                                objRecT = objReasonCodes.FindCache(EposDatabase.cReasonCodes.eReasonCodes.eJobCode, objClerkRec.m_arrJobCodes(i))
                                If objRecT IsNot Nothing Then
                                    If objRecT.m_lCodeNo > 0 Then
                                        If dhtJobCodes.ContainsKey(objClerkRec.m_arrJobCodes(i)) = False Then
                                            dhtJobCodes.Add(objClerkRec.m_arrJobCodes(i), objRecT)
                                            iJobCodeCount += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

                ' One job is taken without asking; none leaves job code 0; two or more open a
                ' picker below.
                If iJobCodeCount = 1 Then

                    For Each objEntry As DictionaryEntry In dhtJobCodes
                        Dim objRecT1 As EposDatabase.cReasonCodesRec = objEntry.Value
                        lJobCode = objRecT1.m_lCodeNo
                    Next

                End If


                ' Anything but OK in the picker returns a user cancel at once, before any
                ' confirmation.
                If iJobCodeCount > 1 Then
                    Dim frmSelect As New frmSelectReasonCode
                    frmSelect.InitList(dhtJobCodes, EposDatabase.cUsrTxt.Txt("Select Job Code"))
                    frmSelect.ShowDialog(objBaseform)
                    If frmSelect.DialogResult = Windows.Forms.DialogResult.OK Then
                        lJobCode = frmSelect.SelectedReason
                    Else
                        objRetvalue.m_bCancel = True
                        objRetvalue.ResetFunctionBarPage = False
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    End If
                    frmSelect.Dispose()
                    frmSelect = Nothing
                    If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError Then
                        Return objRetvalue
                    End If
                End If
            End If
        End If

        Select Case objCurrentTAStatus.m_eCurrentType

            Case EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eLogOff

                If objCurrentTAStatus.m_bWasNotClockedOFF Then
                    szText &= "*** " & EposDatabase.cUsrTxt.Txt("You Did Not Sign Off Before") & " ***" & vbNewLine
                End If
                szText &= EposDatabase.cUsrTxt.Txt("Clock On As") & " " & objClerkRec.Description & vbNewLine
                If lJobCode > 0 Then
                    objRecT = objReasonCodes.FindCache(EposDatabase.cReasonCodes.eReasonCodes.eJobCode, lJobCode)
                    If objRecT IsNot Nothing Then
                        szText &= EposDatabase.cUsrTxt.Txt("Job") & " " & objRecT.Description & vbNewLine
                    End If
                End If
                ' Clock-on shows the next shift number, one above the session in the status; the
                ' clock-off summary shows the session unchanged.
                szText &= EposDatabase.cUsrTxt.Txt("Shift No") & " " & (objCurrentTAStatus.m_lSession + 1) & vbNewLine
                szText &= EposDatabase.cUsrTxt.Txt("Date/Time") & " " & HoursMinsString(dtNowDate)
                Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock On"), szText)
                frmMsg.initOKCancel()
                frmMsg.BringToFront()
                ' Auto-close uses the configured dialog time-out.
                frmMsg.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

                frmMsg.ShowDialog(objBaseform)
                If frmMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                    ' Sent with the same minute shown to the user; the master's reply replaces
                    ' objCurrentTAStatus and feeds the journal and the slip.
                    objCurrentTAStatus = Tracking_TALogonLogoff(objClerkRec.ClerkID, eMode, dHoursTolerance, lJobCode, objMasterEcr, dtNowDate, iSessionNo)
                    ' Only failing to reach the master counts as failure here; other contents of
                    ' the reply are not checked.
                    If objCurrentTAStatus.m_bCommsError = False Then
                        objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn
                        ' The journal uses the master's clock-on time, employee code and job
                        ' rather than the local values.
                        AddJournalEntry(objClerkRec, EposDatabase.cTransaction.eManualJournalTypes.eClockOn, objPosError, objThisEcr, objCurrentTAStatus.m_dtTimeOn, objCurrentTAStatus.m_szEmployeeCode, objCurrentTAStatus.m_lJobCode, objCurrentTransaction, iSessionNo)
                        If bPrintConfirmation Then Call cPrinting.PrintTAData(objCurrentTAStatus, objThisEcr, objClerkRec)
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK
                    Else
                        objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
                        ' The error text names the master terminal and its address, so staff can
                        ' tell which machine failed.
                        objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Comms Error Connecting To") & vbNewLine & objMasterEcr.FormattedDescriptionWithIP
                        objRetvalue.ResetFunctionBarPage = False
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    End If
                Else
                    ' A declined or timed-out confirmation is a user cancel and nothing is sent.
                    objRetvalue.m_bCancel = True
                    objRetvalue.ResetFunctionBarPage = False
                    objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                End If

                frmMsg.Dispose()

            Case EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eLogon


                ' Do they have an open sale ??
                If bDontAllowClockOffIfOpenTrack Then

                    ' Only open tabs block clock-off in this routine; tables are not counted.
                    Dim objTracks As Microsoft.VisualBasic.Collection = GetTracksList(objThisEcr, EposDatabase.cTransaction.eTrackType.eTab, objClerkRec.ClerkID, -1, objCurrentTransaction, objMasterEcr)

                    If objTracks.Count > 0 Then
                        ' This message is not passed through cUsrTxt.Txt, unlike the same text in
                        ' the other routines, and it has no auto-close.
                        Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off Error"), "Cannot ClockOff When Sale Is Active")
                        frmMsg.initOK()
                        frmMsg.BringToFront()
                        frmMsg.ShowDialog(objBaseform)
                        frmMsg.Dispose()

                        objRetvalue.ResetFunctionBarPage = False
                        objRetvalue.Text = String.Empty
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    End If
                End If

                Dim objBreakTimeResult As cHandleBreakSystemResult = Nothing


                ' break checking start
                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                    ' The break question uses the stored clock-on time and the current minute as
                    ' the shift.
                    objBreakTimeResult = HandleBreakSystem(objRetvalue, objCurrentTAStatus.m_dtTimeOn, dtNowDate, objClerkRec, objBaseform)
                    If objBreakTimeResult.m_bCancel Then
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                        objRetvalue.m_bCancel = True
                    End If
                End If
                ' break checking end

                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then

                    If objTAInterface.ClockOffPrompt.Length > 0 Then
                        Dim objClockoffPromptForm As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off"), objTAInterface.ClockOffPrompt)
                        objClockoffPromptForm.initOK()
                        objClockoffPromptForm.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton1)
                        objClockoffPromptForm.ShowDialog(objBaseform)
                        objClockoffPromptForm.Dispose()
                    End If

                    ' Setting time off on the status record lets its formatted total worked cover
                    ' the shift up to now.
                    objCurrentTAStatus.m_dtTimeOff = dtNowDate
                    Dim objTimeWorked As TimeSpan = objCurrentTAStatus.m_dtTimeOff - objCurrentTAStatus.m_dtTimeOn
                    szText &= EposDatabase.cUsrTxt.Txt("Clock Off As") & " " & objClerkRec.Description & vbNewLine

                    If objCurrentTAStatus.m_lJobCode > 0 Then
                        objRecT = objReasonCodes.FindCache(EposDatabase.cReasonCodes.eReasonCodes.eJobCode, objCurrentTAStatus.m_lJobCode)
                        If objRecT IsNot Nothing Then
                            szText &= EposDatabase.cUsrTxt.Txt("Job") & " " & objRecT.Description & vbNewLine
                        End If
                    End If
                    szText &= EposDatabase.cUsrTxt.Txt("Shift No") & " " & (objCurrentTAStatus.m_lSession) & vbNewLine
                    szText &= EposDatabase.cUsrTxt.Txt("Clock On Time") & " " & objCurrentTAStatus.FormattedClockOn & vbNewLine
                    szText &= EposDatabase.cUsrTxt.Txt("Clock Off Time") & " " & HoursMinsString(dtNowDate) & vbNewLine

                    ' Total worked is formatted by the status record from its time on and the time
                    ' off just set.
                    szText &= EposDatabase.cUsrTxt.Txt("Total Worked") & " " & objCurrentTAStatus.FormattedHoursMinsWorked

                    Dim frmMsg As New frmMsgBox(EposDatabase.cUsrTxt.Txt("Clock Off"), szText)
                    frmMsg.initOKCancel()
                    ' After 30 seconds an unattended summary resolves to the second button, which
                    ' is handled as a cancel.
                    frmMsg.SetAutoCloseTimeOut(30, frmPopupBase.eButtonSelected.eButton2)
                    frmMsg.ShowDialog(objBaseform)

                    If frmMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                        Call RecordBreakTime(objBaseform, objBreakTimeResult)
                        ' Job code 0 is sent on clock-off; the job code in the master's reply is
                        ' what gets journaled.
                        objCurrentTAStatus = Tracking_TALogonLogoff(objClerkRec.ClerkID, eMode, dHoursTolerance, 0, objMasterEcr, dtNowDate, iSessionNo)
                        If objCurrentTAStatus.m_bCommsError = False Then
                            objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff
                            AddJournalEntry(objClerkRec, EposDatabase.cTransaction.eManualJournalTypes.eClockOff, objPosError, objThisEcr, objCurrentTAStatus.m_dtTimeOff, objCurrentTAStatus.m_szEmployeeCode, objCurrentTAStatus.m_lJobCode, objCurrentTransaction, iSessionNo)
                            If bPrintConfirmation Then Call cPrinting.PrintTAData(objCurrentTAStatus, objThisEcr, objClerkRec)
                            ' Only a clock-off the master received signs the clerk out.
                            objRetvalue.LogOffClerk = True
                            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK
                        Else
                            objRetvalue.m_eNewStatus = EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eUnknown
                            objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Comms Error Connecting To") & vbNewLine & objMasterEcr.FormattedDescriptionWithIP
                            objRetvalue.ResetFunctionBarPage = False
                            objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                        End If
                    Else
                        objRetvalue.m_bCancel = True
                        objRetvalue.ResetFunctionBarPage = False
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    End If
                    frmMsg.Dispose()

                End If

        End Select

        Return objRetvalue

    End Function
    ''' <summary>
    ''' Sends a clock-on or clock-off to the master terminal over cTCPClient2 and returns the
    ''' master's record, or an eError record with m_bCommsError set when Connect fails. When the
    ''' master answers and the record has a positive TotalMins, an eTa command with the whole record
    ''' is also queued locally through CreateStockNetCommand.
    ''' </summary>
    Private Shared Function Tracking_TALogonLogoff(ByVal iClerkID As Long, _
                                           ByVal eMode As EposComms.cTCPClient2.eTALogonType, _
                                           ByVal dHoursTolerance As Double, ByVal lCurrentJob As Long, _
                                           ByVal objMasterEcr As EposDatabase.cECRRec, ByVal dtNowDate As DateTime, ByVal iSessionNo As Integer) As EposDatabase.cTimeAttendanceRec

        If gblOptions.objClerkSecurity IsNot Nothing Then
            If gblOptions.objClerkSecurity.m_lSecurityLevel > 0 Then
                If gblOptions.objClerkSecurity.m_bAllowedToSelectLocalMode Then

                End If

            End If
        End If


        ' Nothing becomes an empty terminal record, so Connect always receives an object.
        If objMasterEcr Is Nothing Then objMasterEcr = New EposDatabase.cECRRec

        Dim objMaster As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
        Dim objRetval As EposDatabase.cTimeAttendanceRec

        ' 16000 is passed to Connect as given; the client is disconnected at the end on both
        ' paths.
        If objMaster.Connect(objMasterEcr, 16000) Then
            objRetval = objMaster.TaLogonLogoff(iClerkID, eMode, dHoursTolerance, lCurrentJob, dtNowDate)
            ' Cleared so callers can tell a reply from the master apart from a failed connection.
            objRetval.m_bCommsError = False
        Else
            objRetval = New EposDatabase.cTimeAttendanceRec()
            objRetval.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eError
            objRetval.m_bCommsError = True
        End If

        ' Store a time and attendance record
        If objRetval.m_bCommsError = False Then
            ' Zero or negative total minutes queue nothing.
            If objRetval.TotalMins > 0 Then
                ' Fields, each ended by ChrW(31): clerk ID, job code, session, the
                ' was-not-clocked-off flag as True or False text, time on as year, month, day,
                ' hour, minute and second, the same six parts for time off, then total minutes.
                ' Example: a 90-minute shift ends with 90 and the separator.
                Dim szCommand As String = String.Empty
                szCommand &= objRetval.m_lClerkID & ChrW(31)
                szCommand &= objRetval.m_lJobCode & ChrW(31)
                szCommand &= objRetval.m_lSession & ChrW(31)
                szCommand &= objRetval.m_bWasNotClockedOFF & ChrW(31)
                szCommand &= objRetval.m_dtTimeOn.Year & ChrW(31)
                szCommand &= objRetval.m_dtTimeOn.Month & ChrW(31)
                szCommand &= objRetval.m_dtTimeOn.Day & ChrW(31)
                szCommand &= objRetval.m_dtTimeOn.Hour & ChrW(31)
                szCommand &= objRetval.m_dtTimeOn.Minute & ChrW(31)
                szCommand &= objRetval.m_dtTimeOn.Second & ChrW(31)

                szCommand &= objRetval.m_dtTimeOff.Year & ChrW(31)
                szCommand &= objRetval.m_dtTimeOff.Month & ChrW(31)
                szCommand &= objRetval.m_dtTimeOff.Day & ChrW(31)
                szCommand &= objRetval.m_dtTimeOff.Hour & ChrW(31)
                szCommand &= objRetval.m_dtTimeOff.Minute & ChrW(31)
                szCommand &= objRetval.m_dtTimeOff.Second & ChrW(31)

                szCommand &= objRetval.TotalMins & ChrW(31)

                EposDatabase.cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, EposDatabase.cReportTotals.eNumStockNetCommands.eTa, szCommand, iSessionNo)
            End If
        End If
        objMaster.Disconnect()

        Return objRetval
    End Function
    ''' <summary>
    ''' Asks the master terminal for a clerk's current attendance record, applying dHoursTolerance,
    ''' and marks whether the master was reached. A failed Connect yields an eError record with
    ''' m_bCommsError set, which TaLogonLogoff turns into an error naming the master terminal.
    ''' </summary>
    Private Shared Function Tracking_TAStatus(ByVal iClerkID As Long, _
                                           ByVal dHoursTolerance As Double, _
                                           ByVal objMasterEcr As EposDatabase.cECRRec, ByVal objTAInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface) As EposDatabase.cTimeAttendanceRec

        If gblOptions.objClerkSecurity IsNot Nothing Then
            If gblOptions.objClerkSecurity.m_lSecurityLevel > 0 Then
                If gblOptions.objClerkSecurity.m_bAllowedToSelectLocalMode Then

                End If

            End If
        End If


        If objMasterEcr Is Nothing Then objMasterEcr = New EposDatabase.cECRRec

        Dim objMaster As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
        Dim objRetval As EposDatabase.cTimeAttendanceRec

        ' Same connect pattern as Tracking_TALogonLogoff; the client is disconnected on both
        ' paths.
        If objMaster.Connect(objMasterEcr, 16000) Then
            objRetval = objMaster.TaStatus(iClerkID, dHoursTolerance)
            objRetval.m_bCommsError = False
        Else
            objRetval = New EposDatabase.cTimeAttendanceRec()
            objRetval.m_bCommsError = True
            objRetval.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eError
        End If
        objMaster.Disconnect()
        Return objRetval

    End Function
    ''' <summary>
    ''' Lists the business day's attendance records, filtered by eMode: eClockedOff keeps records
    ''' whose time off falls in a year after 2000, eClockedOn those whose time-off year is 1900 or
    ''' earlier, and any other status keeps all. The webserver system asks the data-import service
    ''' for this terminal and business date; the PosLink system polls every online terminal and tags
    ''' each record with the terminal it came from. Returns Nothing when no non-Nothing record
    ''' arrives, and an empty collection when records arrived but all were filtered out; the API
    ''' system and any system not listed return Nothing.
    ''' </summary>
    Public Shared Function GetTARecords(ByVal eMode As EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus) As Microsoft.VisualBasic.Collection
        ' Return time and attendance record
        Dim objRetval As Microsoft.VisualBasic.Collection = Nothing
        Dim objTaInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eTimeAttendance, gblOptions.szAppPath).TimeAttendanceSystem

        Select Case objTaInterface
            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eWebserver
                Dim objImport As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                            EposDatabase.cGlobalOptions.GetOption.TALocationCode, gblOptions.cThisECR, gblOptions.szAppPath, _
                                                            EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                            EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                ' Requested for this terminal number and the terminal's business date, not the
                ' calendar date of the clock.
                Dim objTaList As SoapApis.EposDataImport.cGetTARecordsResult = objImport.GetTAList(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.TALocationCode, gblOptions.cThisECR.EcrNo, gblOptions.cThisECR.BusinessDate.Day, gblOptions.cThisECR.BusinessDate.Month, gblOptions.cThisECR.BusinessDate.Year, False)
                ' Disposed once the reply is in hand; only the reply is read afterwards.
                objImport.Dispose()

                Dim objTaTemp As SoapApis.EposDataImport.cTimeAttendanceRec
                Dim objTaRetval As EposDatabase.cTimeAttendanceRec
                ' An error status or an empty list leaves the result Nothing.
                If objTaList.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.eOK AndAlso objTaList.m_arrRecs IsNot Nothing Then

                    For Each objTaTemp In objTaList.m_arrRecs
                        If objTaTemp IsNot Nothing Then
                            ' The collection is created for the first non-Nothing record, even if
                            ' the filter then drops it.
                            If objRetval Is Nothing Then objRetval = New Microsoft.VisualBasic.Collection
                            objTaRetval = New EposDatabase.cTimeAttendanceRec
                            ' The database ID is kept so TALogoffByID can address the record
                            ' later.
                            objTaRetval.m_lDataBaseID = objTaTemp.m_ID
                            objTaRetval.m_lJobCode = objTaTemp.m_lJobCode
                            objTaRetval.m_lClerkID = objTaTemp.m_lClerkID
                            objTaRetval.m_dtTimeOn = objTaTemp.m_dtTimeOn
                            objTaRetval.m_dtTimeOff = objTaTemp.m_dtTimeOff
                            ' Breaks are copied part by part into the local record through
                            ' AddBreak.
                            If objTaTemp.m_arrBreaks IsNot Nothing Then

                                Dim objBreaktemp As SoapApis.EposDataImport.cBreakInBreakOutRec
                                For Each objBreaktemp In objTaTemp.m_arrBreaks
                                    If objBreaktemp IsNot Nothing Then
                                        objTaRetval.AddBreak(objBreaktemp.m_iBreakInDay, objBreaktemp.m_iBreakInMonth, _
                                                             objBreaktemp.m_iBreakInYear, objBreaktemp.m_iBreakInHour, objBreaktemp.m_iBreakInMin, _
                                                             objBreaktemp.m_iBreakInSec, objBreaktemp.m_iBreakOutDay, objBreaktemp.m_iBreakOutMonth, _
                                                             objBreaktemp.m_iBreakOutYear, objBreaktemp.m_iBreakOutHour, objBreaktemp.m_iBreakOutMin, objBreaktemp.m_iBreakOutSec)


                                    End If
                                Next
                            End If
                            Select Case eMode
                                Case EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff
                                    ' A time off left at the DateTime default, year 1, counts as
                                    ' clocked on; a time off in a year from 1901 to 2000 matches
                                    ' neither filter and is listed only when eMode is some other
                                    ' status.
                                    If objTaRetval.m_dtTimeOff.Year > 2000 Then
                                        objRetval.Add(objTaRetval)
                                    End If
                                Case EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn
                                    If objTaRetval.m_dtTimeOff.Year <= 1900 Then
                                        objRetval.Add(objTaRetval)
                                    End If
                                Case Else
                                    objRetval.Add(objTaRetval)
                            End Select
                        End If
                    Next

                End If

            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.ePosLink
                Dim objIrc As New EposDatabase.cIRCFile, objEcr As New EposDatabase.cECRRec, objClient As EposComms.cTCPClient2, obcTAForThisEcr As Microsoft.VisualBasic.Collection, objTa As EposDatabase.cTimeAttendanceRec

                ' Each online terminal is visited in turn with one client; a terminal that cannot
                ' be reached is skipped and the loop goes on.
                If objIrc.FindOnlineEcrs(-1, True) Then
                    objClient = New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                    While objIrc.EOF = False
                        objIrc.InitEcrRec(objEcr)
                        If objClient.Connect(objEcr, 16000) Then
                            obcTAForThisEcr = objClient.GetTAList
                            If Not obcTAForThisEcr Is Nothing Then
                                For Each objTa In obcTAForThisEcr
                                    If Not objTa Is Nothing Then
                                        If objRetval Is Nothing Then objRetval = New Microsoft.VisualBasic.Collection
                                        ' The source terminal number is stored on each record so
                                        ' TALogoffByID can go back to that terminal.
                                        objTa.m_iOnEcr = objEcr.EcrNo

                                        Select Case eMode
                                            Case EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOff
                                                If objTa.m_dtTimeOff.Year > 2000 Then
                                                    objRetval.Add(objTa)
                                                End If
                                            Case EposComms.cTAClerkStatus.cTAClerkStatusRec.eStatus.eClockedOn
                                                If objTa.m_dtTimeOff.Year <= 1900 Then
                                                    objRetval.Add(objTa)
                                                End If
                                            Case Else
                                                objRetval.Add(objTa)
                                        End Select

                                    End If
                                Next
                            End If

                        End If
                        ' Disconnect is called for every terminal, whether or not Connect
                        ' succeeded.
                        objClient.Disconnect()
                        objIrc.MoveNext()
                    End While
                End If

                ' The terminal list is closed even when no online terminal was found.
                objIrc.Close()
                objIrc = Nothing

            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eAPI

        End Select
        Return objRetval
    End Function

    ''' <summary>
    ''' Closes an open attendance record at the given day, month, year, hour and minute on whichever
    ''' system holds it, and copies the confirmed time off back into objRec. The webserver system
    ''' addresses the record by its database ID through the data-import service; PosLink connects to
    ''' the terminal in m_iOnEcr, which GetTARecords filled; any other system reports Not Supported.
    ''' </summary>
    Public Shared Function TALogoffByID(ByRef objRec As EposDatabase.cTimeAttendanceRec, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer) As cClockOnResult
        Dim objReturn As New cClockOnResult
        Dim objTaInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eTimeAttendance, gblOptions.szAppPath).TimeAttendanceSystem


        Select Case objTaInterface
            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eWebserver
                Dim objImport As New cEPOSDataImportRequests(EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                           EposDatabase.cGlobalOptions.GetOption.TALocationCode, gblOptions.cThisECR, gblOptions.szAppPath, _
                                           EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                           EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, _
                                           gblOptions.szVersionString, gblOptions.objProxyDetails)

                ' The server finds the record by its database ID and this terminal number.
                Dim objResult As SoapApis.EposDataImport.cClockOffByIDResult = objImport.TaLogoffByID(EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.TALocationCode, gblOptions.cThisECR.EcrNo, objRec.m_lDataBaseID, iDay, iMonth, iYear, iHour, iMin)

                If objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.eOK Then
                    objReturn.ReturnCode = cClockOnResult.eNumRetCode.ResultOK
                    ' objRec refers to the caller's record, so the new time off shows there at
                    ' once.
                    objRec.m_dtTimeOff = objResult.m_objRec.m_dtTimeOff
                Else
                    objReturn.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    objReturn.Text = objResult.m_szMessage
                End If
                objImport.Dispose()


            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.ePosLink
                ' A record without a source terminal cannot be routed and fails with a message.
                If objRec.m_iOnEcr > 0 Then
                    ' The terminal is looked up by number in the cached terminal list.
                    Dim objEcr As EposDatabase.cECRRec = New EposDatabase.cIRCFile().FindCache(objRec.m_iOnEcr)

                    If Not objEcr Is Nothing Then
                        Dim objClient As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                        Dim objTa As EposDatabase.cTimeAttendanceRec
                        If objClient.Connect(objEcr, 16000) Then
                            objTa = objClient.TaLogoffByID(objRec.m_lDataBaseID, iDay, iMonth, iYear, iHour, iMin, objReturn.Text)
                        Else
                            objTa = New EposDatabase.cTimeAttendanceRec()
                            objTa.m_bCommsError = True
                            objTa.m_eCurrentType = EposDatabase.cTimeAttendanceRec.eLogonLogOffType.eError
                        End If
                        If Not objTa.m_bCommsError Then
                            ' A reply that reached the terminal but reports no update is an error
                            ' carrying whatever text the call left.
                            If objTa.m_bUpdated Then
                                objRec.m_dtTimeOff = objTa.m_dtTimeOff
                                objReturn.ReturnCode = cClockOnResult.eNumRetCode.ResultOK
                            Else
                                objReturn.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                            End If
                        Else
                            ' A failed connection is an error with no text of its own.
                            objReturn.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                        End If
                        objClient.Disconnect()
                    Else
                        objReturn.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                        objReturn.Text = "Failed To Find ECR " & objRec.m_iOnEcr
                    End If
                Else
                    objReturn.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    objReturn.Text = "No Ecr For TA Record"
                End If

            ' Every other system gets Not Supported.
            Case Else
                objReturn.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                objReturn.Text = "Not Supported"


        End Select

        Return objReturn
    End Function
    ''' <summary>
    ''' Public entry for break-in and break-out. Only the webserver system is handled: it obtains a
    ''' clerk, prompting when none is given and recording how they identified, enforces the
    ''' biometrics-only setting, and runs WebTABreakinBreakOut with printing and offline prompting
    ''' on, copying back its sign-out flag, page flag, code and text. PosLink, the cQuinyxService
    ''' system and no interface return fixed not-supported messages.
    ''' </summary>
    Public Shared Function TaBreakInBreakOut(ByVal objClerkRec As EposDatabase.cClerkRec, _
                                   ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                   ByVal objBaseform As Windows.Forms.Form, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objPosError As EposDatabase.cPosError, _
                                   ByVal iSessionNo As Integer) As cBreakInBreakOutResult


        Dim objRetvalue As New cBreakInBreakOutResult
        ' Defaults to keyboard; only a clerk entered here gets a swipe type from the entry dialog.
        Dim eSwideType As EposDatabase.cClerkRec.eLogonType = EposDatabase.cClerkRec.eLogonType.eKeyboard

        Dim objTaInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eTimeAttendance, gblOptions.szAppPath)
        Select Case objTaInterface.TimeAttendanceSystem

            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eWebserver
                ' Unlike TaLogonLogoff, this clerk prompt has no auto-close time-out.
                If objClerkRec Is Nothing Then
                    ' No clerk record, see whos in charge
                    Dim frm As New frmClerkEntry
                    frm.ShowDialog(objBaseform)
                    If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        objClerkRec = frm.ClerkEntered
                        If objClerkRec IsNot Nothing Then
                            ' A disabled clerk is reported and marked as cancel, so no break call
                            ' is made.
                            If objClerkRec.ClerkDisabled Then
                                objRetvalue.ResetFunctionBarPage = False
                                objRetvalue.MsgBoxTitleText = objClerkRec.ClerkNumberAndName
                                objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                                objRetvalue.Text = "Clerk Disabled"
                                objRetvalue.CancelPressed = True
                            Else
                                ' Barcode and magnetic readers both count as card logons and
                                ' biometric as biometric; any other reader leaves keyboard.
                                ' SignedOnUsing is overwritten so the biometrics-only checks see
                                ' how this clerk just identified.
                                Select Case frm.SwipeTypeUsed
                                    ' Bar code 
                                    Case EposDatabase.cKeyboardWedge.ReaderTypes.Barcode
                                        eSwideType = EposDatabase.cClerkRec.eLogonType.eMagneticCard
                                    Case EposDatabase.cKeyboardWedge.ReaderTypes.Magnetic
                                        eSwideType = EposDatabase.cClerkRec.eLogonType.eMagneticCard
                                    Case EposDatabase.cKeyboardWedge.ReaderTypes.Biometric
                                        eSwideType = EposDatabase.cClerkRec.eLogonType.eBiometric
                                End Select
                                objClerkRec.SignedOnUsing = eSwideType
                            End If
                        End If
                    Else
                        ' Cancelling the clerk entry leaves the return code at its ResultError
                        ' default with no text.
                        objRetvalue.CancelPressed = True
                        objRetvalue.ResetFunctionBarPage = False
                    End If
                    frm.Dispose()
                    frm = Nothing
                Else
                    eSwideType = objClerkRec.SignedOnUsing
                End If

                ' Check for biometrics only
                If objRetvalue.CancelPressed = False Then
                    If objClerkRec IsNot Nothing Then
                        ' Checked here and again inside WebTABreakinBreakOut with the same flag.
                        If objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eBioMetricsOnlyOnTouchScreen) Then
                            If objClerkRec.SignedOnUsing <> EposDatabase.cClerkRec.eLogonType.eBiometric Then objRetvalue.BioMetricOnlyError = True
                        End If

                        If objRetvalue.BioMetricOnlyError = False Then
                            Dim lJobCode As Long = 0, szJobDescription As String = String.Empty
                            If objClerkRec IsNot Nothing Then
                                ' Only the four members below reach the caller; the inner result's
                                ' CancelPressed, title and biometric flag are not copied.
                                Dim objRet As cBreakInBreakOutResult = WebTABreakinBreakOut(objClerkRec, True, True, objCurrentTransaction, objBaseform, objThisEcr, objPosError, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eBioMetricsOnlyOnTouchScreen), iSessionNo)

                                If objRet.LogOffClerk Then
                                    objRetvalue.LogOffClerk = True
                                End If
                                objRetvalue.ResetFunctionBarPage = objRet.ResetFunctionBarPage
                                objRetvalue.ReturnCode = objRet.ReturnCode
                                objRetvalue.Text = objRet.Text
                            Else
                                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Clerk") & " " & EposDatabase.cUsrTxt.Txt("Not Found")
                                objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                                objRetvalue.ResetFunctionBarPage = False
                            End If

                        Else
                            objRetvalue.ResetFunctionBarPage = False
                            objRetvalue.Text = "You Can Only BreakIn/Out Using BioMetrics"
                            objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError

                        End If
                    Else
                        objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Clerk") & " " & EposDatabase.cUsrTxt.Txt("Not Found")
                        objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                        objRetvalue.ResetFunctionBarPage = False
                    End If

                End If

            ' PosLink, cQuinyxService and no-interface systems each return a fixed message without
            ' prompting for a clerk.
            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.ePosLink
                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Not Supported With PosLink Local Time Attendance")
                objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                objRetvalue.ResetFunctionBarPage = False

            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eQuinyxTa
                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Not Supported With Quinyx Time Attendance")
                objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                objRetvalue.ResetFunctionBarPage = False

            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eNone
                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("No Interface Configured")
                objRetvalue.ReturnCode = cBreakInBreakOutResult.eNumRetCode.ResultError
                objRetvalue.ResetFunctionBarPage = False

        End Select

        Return objRetvalue

    End Function
    ''' <summary>
    ''' Public entry for clock-on and clock-off. It reads the attendance interface and dispatches:
    ''' the API and external-application systems run their own windows and may identify the clerk
    ''' themselves, while the others first obtain a clerk, prompting when none is given, then call
    ''' the webserver, cQuinyxService or PosLink routine with the interface's print, biometrics-only
    ''' and open-sale flags and offline prompting allowed. Unless the user cancelled, the clerk's
    ''' new status is then stored through cTAClerkStatus.SetClerkStatus, with True on success and
    ''' False on failure, and not at all after a biometrics-only refusal.
    ''' </summary>
    Public Shared Function TaLogonLogoff(ByVal objClerkRec As EposDatabase.cClerkRec, ByVal eMode As EposComms.cTCPClient2.eTALogonType, _
                                         ByVal objMasterEcr As EposDatabase.cECRRec, ByVal bShortTimeOut As Boolean, _
                                         ByRef objCurrentTransaction As EposDatabase.cTransaction, _
                                         ByVal objBaseform As Windows.Forms.Form, ByVal objThisEcr As EposDatabase.cECRRec, ByRef objPosError As EposDatabase.cPosError, _
                                         ByVal iSessionNo As Integer) As cClockOnResult

        Dim objInterfaces As New EposDatabase.cInterfaces
        Dim objTaInterface As EposDatabase.cInterfaces.cTimeAttendanceInterface
        ' Defaults to keyboard; only a clerk entered here gets a swipe type from the entry dialog.
        Dim eSwideType As EposDatabase.cClerkRec.eLogonType = EposDatabase.cClerkRec.eLogonType.eKeyboard
        Dim objRetvalue As New cClockOnResult
        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK

        ' Nothing becomes an empty terminal record; an EcrNo below 1 later selects the no-master
        ' message in the PosLink error text.
        If objMasterEcr Is Nothing Then objMasterEcr = New EposDatabase.cECRRec

        ' Interface settings are read once and passed to the chosen routine.
        objTaInterface = objInterfaces.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eTimeAttendance, gblOptions.szAppPath)
        Dim szText As String = String.Empty

        Select Case objTaInterface.TimeAttendanceSystem
            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eAPI
                ' URL, API user and API key go to the web window; the reachability GET uses the
                ' same URL.
                objRetvalue = ExterNalWebLogonLogOff(objClerkRec, eMode, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.ePromptForBillPrint), _
                                                     bShortTimeOut, True, objMasterEcr, objCurrentTransaction, _
                                                     objBaseform, objThisEcr, objPosError, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eBioMetricsOnlyOnTouchScreen), _
                                                     objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eDontAllowClockOffIfOpenTrack), _
                                                     objTaInterface.URL, objTaInterface.APIUser, objTaInterface.APIKey)
                ' The web window may report a clerk even when none was passed in; that clerk is
                ' reloaded from the cache so the status can be stored for them.
                If objRetvalue.ClerkID > 0 Then
                    objClerkRec = New EposDatabase.cClerk().FindCache(objRetvalue.ClerkID)
                End If

            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eExternalApplication
                ' For this system the interface's URL is the program to run and Arguments its
                ' command line.
                objRetvalue = ExterNalApplicationLogonLogOff(objClerkRec, eMode, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.ePromptForBillPrint), _
                                                             bShortTimeOut, True, objMasterEcr, objCurrentTransaction, _
                                                             objBaseform, objThisEcr, objPosError, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eBioMetricsOnlyOnTouchScreen), _
                                                             objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eDontAllowClockOffIfOpenTrack), _
                                                             objTaInterface.URL, objTaInterface.Arguments)
                If objRetvalue.ClerkID > 0 Then
                    objClerkRec = New EposDatabase.cClerk().FindCache(objRetvalue.ClerkID)
                End If

            Case Else
                ' The prompted entry closes itself after the configured dialog time-out; a close
                ' without OK is a user cancel, so no status is stored.
                If objClerkRec Is Nothing Then
                    ' No clerk record, see whos in charge
                    Dim frm As New frmClerkEntry
                    frm.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                    frm.ShowDialog(objBaseform)
                    If frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                        objClerkRec = frm.ClerkEntered
                        If objClerkRec IsNot Nothing Then
                            ' A disabled clerk gets an error titled with their number and name,
                            ' and no interface routine is called.
                            If objClerkRec.ClerkDisabled Then
                                objRetvalue.ResetFunctionBarPage = False
                                objRetvalue.MsgBoxTitleText = objClerkRec.ClerkNumberAndName
                                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                objRetvalue.Text = "Clerk Disabled"
                            Else
                                ' Same reader-to-logon mapping as TaBreakInBreakOut.
                                Select Case frm.SwipeTypeUsed
                                    ' Bar code 
                                    Case EposDatabase.cKeyboardWedge.ReaderTypes.Barcode
                                        eSwideType = EposDatabase.cClerkRec.eLogonType.eMagneticCard
                                    Case EposDatabase.cKeyboardWedge.ReaderTypes.Magnetic
                                        eSwideType = EposDatabase.cClerkRec.eLogonType.eMagneticCard
                                    Case EposDatabase.cKeyboardWedge.ReaderTypes.Biometric
                                        eSwideType = EposDatabase.cClerkRec.eLogonType.eBiometric
                                End Select
                                objClerkRec.SignedOnUsing = eSwideType
                            End If
                        End If
                    Else
                        objRetvalue.m_bCancel = True
                        objRetvalue.ResetFunctionBarPage = False
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                    End If
                    frm.Dispose()
                    frm = Nothing
                Else
                    eSwideType = objClerkRec.SignedOnUsing
                End If

                ' A cancelled entry or a disabled clerk skips the interface routines.
                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                    If objClerkRec IsNot Nothing Then

                        Select Case objTaInterface.TimeAttendanceSystem
                            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eWebserver
                                ' Offline prompting is always allowed from here, through the True
                                ' argument.
                                Dim objRet As cClockOnResult = WebTALogonLogOff(objClerkRec, eMode, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.ePromptForBillPrint), _
                                                                                bShortTimeOut, True, objMasterEcr, objCurrentTransaction, _
                                                                                objBaseform, objThisEcr, objPosError, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eBioMetricsOnlyOnTouchScreen), _
                                                                                objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eDontAllowClockOffIfOpenTrack), iSessionNo, objTaInterface)
                                If objRet.LogOffClerk Then
                                    objRetvalue.LogOffClerk = True
                                End If
                                objRetvalue.BioMetricOnlyError = objRet.BioMetricOnlyError
                                objRetvalue.EmployeeName = objRet.EmployeeName
                                objRetvalue.EmployeeCode = objRet.EmployeeCode
                                objRetvalue.m_bCancel = objRet.m_bCancel
                                objRetvalue.m_eNewStatus = objRet.m_eNewStatus
                                objRetvalue.ResetFunctionBarPage = objRet.ResetFunctionBarPage
                                objRetvalue.ReturnCode = objRet.ReturnCode
                                objRetvalue.Text = objRet.Text
                                objRetvalue.MsgBoxTitleText = objRet.MsgBoxTitleText
                                ' Only the webserver branch sets this flag and copies the message
                                ' title.
                                objRetvalue.ContineOnError = True


                            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eQuinyxTa
                                Dim objRet As cClockOnResult = QuinyxTALogonLogOff(objClerkRec, eMode, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.ePromptForBillPrint), _
                                                                               bShortTimeOut, True, objMasterEcr, objCurrentTransaction, _
                                                                               objBaseform, objThisEcr, objPosError, objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eBioMetricsOnlyOnTouchScreen), _
                                                                               objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eDontAllowClockOffIfOpenTrack), iSessionNo, objTaInterface)
                                If objRet.LogOffClerk Then
                                    objRetvalue.LogOffClerk = True
                                End If
                                objRetvalue.BioMetricOnlyError = objRet.BioMetricOnlyError
                                objRetvalue.EmployeeName = objRet.EmployeeName
                                objRetvalue.EmployeeCode = objRet.EmployeeCode
                                objRetvalue.m_bCancel = objRet.m_bCancel
                                objRetvalue.m_eNewStatus = objRet.m_eNewStatus
                                objRetvalue.ResetFunctionBarPage = objRet.ResetFunctionBarPage
                                objRetvalue.ReturnCode = objRet.ReturnCode
                                objRetvalue.Text = objRet.Text

                            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.ePosLink

                                ' Status is read from the master first; if it cannot be reached,
                                ' nothing is shown to the clerk and the error explains why.
                                Dim objTA As EposDatabase.cTimeAttendanceRec = Tracking_TAStatus(objClerkRec.ClerkID, objTaInterface.HoursTolerance, objMasterEcr, objTaInterface)
                                If objTA.m_bCommsError = False Then
                                    Dim objRet As cClockOnResult = PosLinkTALogonLogoff(objClerkRec, eMode, objTaInterface.HoursTolerance, objTA, _
                                                                              objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.ePromptForBillPrint), _
                                                                               objMasterEcr, objCurrentTransaction, objBaseform, objThisEcr, objPosError, _
                                                                               objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eBioMetricsOnlyOnTouchScreen), _
                                                                               objTaInterface.Flag1(EposDatabase.cInterfaces.cTimeAttendanceInterface.eTAFlags.eDontAllowClockOffIfOpenTrack), iSessionNo, objTaInterface)
                                    If objRet.LogOffClerk Then
                                        objRetvalue.LogOffClerk = True
                                    End If
                                    objRetvalue.BioMetricOnlyError = objRet.BioMetricOnlyError
                                    objRetvalue.EmployeeName = objRet.EmployeeName
                                    objRetvalue.EmployeeCode = objRet.EmployeeCode
                                    objRetvalue.m_bCancel = objRet.m_bCancel
                                    objRetvalue.m_eNewStatus = objRet.m_eNewStatus
                                    objRetvalue.ResetFunctionBarPage = objRet.ResetFunctionBarPage
                                    objRetvalue.ReturnCode = objRet.ReturnCode
                                    objRetvalue.Text = objRet.Text
                                Else
                                    Dim szText1 As String = String.Empty
                                    ' An EcrNo below 1 gets a message saying there is no master
                                    ' terminal; otherwise the unreachable terminal is named.
                                    If objMasterEcr.EcrNo < 1 Then
                                        szText1 = EposDatabase.cUsrTxt.Txt("No Master Terminal On The Network")
                                    Else
                                        szText1 = EposDatabase.cUsrTxt.Txt("Comms Error Connecting To") & vbNewLine & objMasterEcr.FormattedDescriptionWithIP
                                    End If
                                    objRetvalue.Text = szText1
                                    objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                    objRetvalue.ResetFunctionBarPage = False

                                End If

                            Case EposDatabase.cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eNone
                                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("No Interface Configured")
                                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                objRetvalue.ResetFunctionBarPage = False

                            ' Any system with no routine in this inner Select gets Not Supported.
                            Case Else
                                objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Not Supported")
                                objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                                objRetvalue.ResetFunctionBarPage = False
                        End Select

                    Else
                        ' The entry closed with OK but no clerk was matched.
                        objRetvalue.Text = EposDatabase.cUsrTxt.Txt("Clerk Not Found")
                        objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultError
                        objRetvalue.ResetFunctionBarPage = False
                    End If
                End If
        End Select

        ' A cancelled flow leaves the stored status untouched, as does a flow with no clerk, such
        ' as the API or external-application system when no clerk was identified.
        If objRetvalue.m_bCancel = False Then
            If Not objClerkRec Is Nothing Then
                If objRetvalue.ReturnCode = cClockOnResult.eNumRetCode.ResultOK Then
                    ' On success the routine's new status is stored, which may be eUnknown when
                    ' the outcome could not be read, as with the external application.
                    EposComms.cTAClerkStatus.SetClerkStatus(gblOptions.szAppPath, objClerkRec.ClerkID, objRetvalue.m_eNewStatus, True, objThisEcr)
                Else
                    If objRetvalue.BioMetricOnlyError = False Then
                        ' Leave state alone here
                        EposComms.cTAClerkStatus.SetClerkStatus(gblOptions.szAppPath, objClerkRec.ClerkID, objRetvalue.m_eNewStatus, False, objThisEcr)
                    End If
                End If

            End If
        End If

        Return objRetvalue

    End Function
End Class

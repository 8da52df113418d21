' Wraps an external biometric reader library behind one shared front end and routes the library's
' events to whichever registered cBioMetricInstance is current. Version 1 uses a separate verify
' object and enrollment object, while version 2 uses one object for both modes. Open chooses the
' mode and version, creates the library object it needs and starts capture through StartReadScan
' or StartReadEnrolment; ClosePorts stops capture and releases every library object. Instances
' form a chain: OpenInstance closes the others and makes the new one current, and CloseInstance
' reopens the one it replaced. Library events arrive on the shared WithEvents fields, pass through
' the Instance_On* routers, and each instance moves them onto its form's thread before raising
' them.
Imports EposDatabase
Imports BioMetricsV2
Imports System.ServiceProcess

Public Class cBioMetric
    ''' <summary>
    ''' GUID of the current instance. Every library event is routed only to the instance stored
    ''' under this key in m_arrInstances, and it stays empty until the first OpenInstance.
    ''' </summary>
    Private Shared m_szThisGUIDInstance As String = String.Empty
    ''' <summary>
    ''' Registry of all instances, keyed by InstanceGUID. OpenInstance adds to it, CloseInstance
    ''' removes one entry and Close empties it.
    ''' </summary>
    Private Shared m_arrInstances As New Collections.Hashtable
    ''' <summary>
    ''' Current reader mode. Open returns at once when asked for the mode already held, and
    ''' ClosePorts resets it to eClosed.
    ''' </summary>
    Private Shared m_eNumOpenMode As eOpenMode
    Private Shared m_objCheckThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Only stop signal for the monitor thread. MonitorProc and WaitSec both loop while it is True.
    ''' </summary>
    Private Shared m_bCheckThreadRunning As Boolean
    ''' <summary>
    ''' Version chosen by the last Open. It decides which library object StartReadScan,
    ''' StartReadEnrolment and MonitorProc work with.
    ''' </summary>
    Private Shared m_eVersion As eBioVersion
    ''' <summary>
    ''' Copied into the library objects only when a reader is opened or initialised. A change made
    ''' while a reader is open takes effect at the next Open.
    ''' </summary>
    Private Shared m_bBeepEnabled As Boolean = False
    ''' <summary>
    ''' Base folder that is joined directly to names such as "BioMetricsV2.dll" and "BioTemplates",
    ''' so it must end with a path separator. ReadBioTemplates refuses it when empty.
    ''' </summary>
    Private Shared m_szAppPath As String = String.Empty
    ''' <summary>
    ''' Assigning these WithEvents fields hooks the Handles subs at the end of the class, and
    ''' setting them to Nothing unhooks them. Version 1 fills the verify or enrollment field;
    ''' version 2 fills only m_objNewBioV2.
    ''' </summary>
    Private Shared WithEvents m_objDLLVerifyEventV1 As cBioMetricVerifyV1 = Nothing
    Private Shared WithEvents m_objDLLEnrollmentEventV1 As cBioMetricEnrollmentV1 = Nothing
    Private Shared WithEvents m_objNewBioV2 As cNewBioMetricV2 = Nothing
    Private Shared m_eLastResultCode As Integer = -1

    Public Shared ReadOnly Property Version() As eBioVersion
        Get
            Return m_eVersion
        End Get
    End Property

    Public Shared ReadOnly Property OpenMode() As eOpenMode
        Get
            Return m_eNumOpenMode
        End Get
    End Property

    Public Shared Function ModeString() As String
        Dim szRet As String

        Select Case m_eNumOpenMode
            Case eOpenMode.eClosed
                szRet = "Closed"

            Case eOpenMode.eOpenEnrollment
                szRet = "Enrolment"

            Case eOpenMode.eOpenReader
                szRet = "Reader Open"

            Case Else
                szRet = "Unknown"

        End Select
        Return szRet
    End Function

    Public Shared Property BeepEnabled() As Boolean
        Get
            Return m_bBeepEnabled
        End Get
        Set(ByVal bEnabled As Boolean)
            m_bBeepEnabled = bEnabled
        End Set
    End Property

    ''' <summary>
    ''' Registers a new instance and makes it current. Every other open instance is flagged closed,
    ''' the form and model are attached, and the GUID of the previous current instance is kept so it
    ''' can be restored later. An instance whose GUID is already registered is ignored completely,
    ''' so a second call neither reopens it nor makes it current again.
    ''' </summary>
    Public Shared Sub OpenInstance(ByVal objThisEcr As cECRRec, ByVal objCallingForm As Windows.Forms.Form, ByVal objInstance As cBioMetricInstance)
        Dim OtherInstance As cBioMetricInstance = Nothing
        Dim iCount As Integer = 0

        If m_arrInstances.ContainsKey(objInstance.InstanceGUID) = False Then
            If m_arrInstances.Count > 0 Then

                For Each objRecord As Collections.DictionaryEntry In m_arrInstances
                    OtherInstance = CType(objRecord.Value, cBioMetricInstance)

                    ' Only the closed flag changes here. Events still go only to the instance
                    ' under m_szThisGUIDInstance.
                    If OtherInstance.InstanceClosed = False Then
                        OtherInstance.CloseInstance()
                        iCount += 1
                    End If
                Next
            End If

            ' With no ECR record, EcrModel keeps the instance's default value.
            If objThisEcr Is Nothing = False Then
                objInstance.EcrModel = objThisEcr.EcrModel
            End If

            If m_arrInstances.ContainsKey(objInstance.InstanceGUID) = False Then

                objInstance.BaseForm = objCallingForm
                ' Builds the chain used by CloseInstance. For example, if A is current and B is
                ' opened, B.PreviousInstanceGUID holds A's GUID and B becomes current; closing B
                ' later reopens A.
                objInstance.PreviousInstanceGUID = m_szThisGUIDInstance
                objInstance.InstanceOpened = True
                m_arrInstances.Add(objInstance.InstanceGUID, objInstance)
                m_szThisGUIDInstance = objInstance.InstanceGUID
                objInstance.OpenInstance()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flags the instance closed, removes it from the registry and reopens its predecessor, making
    ''' that predecessor current. The predecessor is reopened only if it is still registered and
    ''' flagged closed. Otherwise m_szThisGUIDInstance keeps the removed GUID, which the routers no
    ''' longer find, so events are dropped until the next OpenInstance.
    ''' </summary>
    Public Shared Sub CloseInstance(ByVal objInstance As cBioMetricInstance)
        Dim OtherInstance As cBioMetricInstance = Nothing
        Dim szPrevious As String = String.Empty

        If Not (objInstance Is Nothing) Then
            objInstance.CloseInstance()
            ' An instance that was never registered and never opened leaves the current instance
            ' untouched. One that was opened but already removed still goes on to restore its
            ' predecessor.
            If m_arrInstances.ContainsKey(objInstance.InstanceGUID) Then
                m_arrInstances.Remove(objInstance.InstanceGUID)
            Else
                If objInstance.InstanceOpened = False Then
                    Exit Sub
                End If
            End If
            szPrevious = objInstance.PreviousInstanceGUID
        End If

        If szPrevious.Length = 0 Then
            If m_arrInstances.Count <= 0 Then
            End If
        End If

        For Each objRecord As Collections.DictionaryEntry In m_arrInstances
            OtherInstance = CType(objRecord.Value, cBioMetricInstance)
            If OtherInstance.InstanceClosed Then
                If OtherInstance.InstanceGUID = szPrevious Then
                    OtherInstance.OpenInstance()
                    m_szThisGUIDInstance = OtherInstance.InstanceGUID
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes template files that belong to clerks no longer in the Clerks table, then returns how
    ''' many were removed. The clerk id is the part of the file name before the first '-': for
    ''' "42-1.dat" it is "42", and the file is deleted when 42 is not a current clerk. When no
    ''' clerks load at all, no file is touched, so an empty or unreadable table cannot clear every
    ''' template.
    ''' </summary>
    Public Shared Function RemoveOldBioTemplates(ByVal szAppPath As String) As Integer
        Dim objRecordset As New cClerk
        Dim objClerk As cClerkRec
        Dim hshClerks As New Collections.Hashtable
        Dim iRet As Integer = 0
        Dim objBioConsent As New cBioConsent

        If objRecordset.Open("Select * From Clerks Order By ClerkID", True) Then
            Do While objRecordset.EOF = False
                objClerk = New cClerkRec
                objClerk.InitFromDatabase(objRecordset)
                ' When a clerk id appears twice, the first record is kept.
                If hshClerks.ContainsKey(objClerk.ClerkID) = False Then
                    hshClerks.Add(objClerk.ClerkID, objClerk)
                End If
                objRecordset.MoveNext()
            Loop
        End If
        ' Close runs even when Open failed.
        objRecordset.Close()
        If hshClerks.Count >= 1 Then
            ' Files come back oldest write first, and szAppPath must end with a separator for the
            ' folder name to join correctly.
            Dim arrResults As ArrayList = EposDatabase.cUtilities.GetFiles(szAppPath & "BioTemplates", "*.*", clsCompareFileInfo.eSortOrder.eLastWriteAsc)

            If arrResults Is Nothing = False Then
                For Each szThis As String In arrResults
                    ' Split always returns at least one element, so a name with no '-' yields the
                    ' whole name as the id text.
                    Dim arrNumbers As String() = System.IO.Path.GetFileNameWithoutExtension(szThis).Split("-"c)
                    Dim lClerkID As Long
                    If arrNumbers Is Nothing = False Then
                        If arrNumbers.Length >= 1 Then
                            Try
                                ' Non-numeric text such as "abc" makes the conversion throw. The
                                ' id then becomes 0 and the file is kept.
                                lClerkID = CType(arrNumbers(0), Long)

                            Catch ex As Exception
                                lClerkID = 0
                            End Try
                            If lClerkID > 0 Then
                                If hshClerks.ContainsKey(lClerkID) = False Then
                                    cLog.Log(szAppPath, cLog.eLogType.eCleanErrors, "Remove File: " & szThis & " As Clerk No Longer Exists")
                                    EposDatabase.cUtilities.DeleteFile(szThis)
                                    ' Writes a consent entry for the removed clerk id through
                                    ' cBioConsent after the file is deleted.
                                    objBioConsent.LogConsent(lClerkID, #01/01/1900#)
                                    iRet += 1
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            If iRet > 0 Then
                ' Reloads templates into whichever reader objects are open so that deleted clerks
                ' can no longer match. It reads from m_szAppPath rather than szAppPath, and its
                ' result is not checked.
                ReadBioTemplates()
            End If
        End If
        Return iRet
    End Function

    ''' <summary>
    ''' The V1 enrollment object is checked first and the V2 object second. The result is False when
    ''' neither exists, for example after ClosePorts.
    ''' </summary>
    Public Shared ReadOnly Property TemplateComplete() As Boolean
        Get
            If m_objDLLEnrollmentEventV1 Is Nothing = False Then
                Return m_objDLLEnrollmentEventV1.TemplateComplete
            ElseIf m_objNewBioV2 Is Nothing = False Then
                Return m_objNewBioV2.TemplateComplete
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Saves the template through the V1 enrollment object when it exists, otherwise through the V2
    ''' object. The result is False when no reader object is loaded.
    ''' </summary>
    Public Shared Function SaveTemplate(ByVal szFile As String) As Boolean
        If m_objDLLEnrollmentEventV1 Is Nothing = False Then
            Return m_objDLLEnrollmentEventV1.SaveTemplate(szFile)
        ElseIf m_objNewBioV2 Is Nothing = False Then
            Return m_objNewBioV2.SaveTemplate(szFile)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True only when the V2 object is loaded, because that single object serves both verification
    ''' and enrollment.
    ''' </summary>
    Public Shared ReadOnly Property SingleReaderObject() As Boolean
        Get
            If m_objNewBioV2 Is Nothing = False Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Sets the mode to eClosed first, so a following Open with any other mode does not return
    ''' early. Capture is stopped on every object before each one is closed, and clearing the
    ''' WithEvents fields detaches their handlers.
    ''' </summary>
    Public Shared Sub ClosePorts()
        cLog.Log(m_szAppPath, cLog.eLogType.eCleanErrors, "In ClosePorts")

        m_eNumOpenMode = eOpenMode.eClosed
        StopCapture()
        If Not (m_objDLLVerifyEventV1 Is Nothing) Then
            m_objDLLVerifyEventV1.Close()
            m_objDLLVerifyEventV1 = Nothing
        End If

        If Not (m_objDLLEnrollmentEventV1 Is Nothing) Then
            m_objDLLEnrollmentEventV1.Close()
            m_objDLLEnrollmentEventV1 = Nothing
        End If

        If Not (m_objNewBioV2 Is Nothing) Then
            m_objNewBioV2.Close()
            m_objNewBioV2 = Nothing
        End If
        cLog.Log(m_szAppPath, cLog.eLogType.eCleanErrors, "Out ClosePorts")
    End Sub

    ''' <summary>
    ''' Flags every instance closed and empties the registry. The library objects and the mode are
    ''' left as they are; ClosePorts releases those. After this, no GUID is found, so the routers
    ''' drop all events.
    ''' </summary>
    Public Shared Sub Close()
        cLog.Log(m_szAppPath, cLog.eLogType.eCleanErrors, "In cBioMetric.Close")

        For Each objRecord As Collections.DictionaryEntry In m_arrInstances
            Dim objInstance As cBioMetricInstance = CType(objRecord.Value, cBioMetricInstance)
            objInstance.CloseInstance()
        Next
        m_arrInstances.Clear()
        cLog.Log(m_szAppPath, cLog.eLogType.eCleanErrors, "Out cBioMetric.Close")
    End Sub
    ''' <summary>
    ''' Returns the score table from the V1 verify object or the V2 object, or Nothing when neither
    ''' is loaded, so callers must check for Nothing.
    ''' </summary>
    Public Shared Function GetResults() As Collections.Hashtable
        If Not (m_objDLLVerifyEventV1 Is Nothing) Then
            Return m_objDLLVerifyEventV1.ScoreResult
        ElseIf Not (m_objNewBioV2 Is Nothing) Then
            Return m_objNewBioV2.ScoreResult
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Only the V2 object is reset.
    ''' </summary>
    Public Shared Sub ResetTemplate()
        If m_objDLLVerifyEventV1 Is Nothing = False Then
        End If
        If m_objNewBioV2 Is Nothing = False Then
            m_objNewBioV2.ResetTemplate()
        End If
    End Sub

    ''' <summary>
    ''' Applies the minimum score to each loaded object. This class keeps no copy of the score, so a
    ''' value set before Open, or before a ClosePorts that discards the objects, does not reach the
    ''' new objects.
    ''' </summary>
    Public Shared Sub SetScore(ByVal iScore As Integer)
        If Not (m_objDLLVerifyEventV1 Is Nothing) Then
            m_objDLLVerifyEventV1.MinScore = iScore
        End If
        If Not (m_objNewBioV2 Is Nothing) Then
            m_objNewBioV2.MinScore = iScore
        End If
    End Sub

    ''' <summary>
    ''' The getter prefers the V1 verify object and returns False when nothing is loaded. The setter
    ''' writes to each loaded object.
    ''' </summary>
    Public Shared Property ScanAll() As Boolean
        Get
            If Not (m_objDLLVerifyEventV1 Is Nothing) Then
                ScanAll = m_objDLLVerifyEventV1.ScanAll
            ElseIf Not (m_objNewBioV2 Is Nothing) Then
                ScanAll = m_objNewBioV2.ScanAll
            Else
                ScanAll = False
            End If
        End Get

        Set(ByVal Value As Boolean)
            If Not (m_objDLLVerifyEventV1 Is Nothing) Then
                m_objDLLVerifyEventV1.ScanAll = Value
            End If

            If Not (m_objNewBioV2 Is Nothing) Then
                m_objNewBioV2.ScanAll = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clears the flag so MonitorProc and WaitSec leave their loops, then aborts the thread.
    ''' m_objCheckThread keeps its reference, so a later StartMonitor finds it set and starts
    ''' nothing.
    ''' </summary>
    Public Shared Sub StopMonitor()
        If m_objCheckThread Is Nothing = False Then
            m_bCheckThreadRunning = False
            EposDatabase.cUtilities.AbortThread(m_objCheckThread)
        End If
    End Sub

    ''' <summary>
    ''' Starts at most one monitor thread. A new Thread is a foreground thread by default, so it
    ''' keeps the process alive until MonitorProc returns.
    ''' </summary>
    Public Shared Sub StartMonitor()
        If m_objCheckThread Is Nothing Then
            m_bCheckThreadRunning = True
            m_objCheckThread = New Threading.Thread(AddressOf MonitorProc)
            m_objCheckThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Polls the V2 reader status about every 30 seconds, and any exception from the poll is
    ''' ignored. Under V1 the loop ends after one pass, because clearing the flag also makes WaitSec
    ''' return at once. Under eUnknown the loop keeps waiting without doing anything.
    ''' </summary>
    Private Shared Sub MonitorProc()
        While m_bCheckThreadRunning
            Select Case m_eVersion
                Case eBioVersion.eV1
                    m_bCheckThreadRunning = False
                Case eBioVersion.eV2
                    ' Takes a local copy so that ClosePorts clearing the field on another thread
                    ' between the Nothing check and the call cannot turn the call into a call on
                    ' Nothing.
                    Dim objV2 As cNewBioMetricV2 = m_objNewBioV2
                    If objV2 Is Nothing = False Then
                        Try
                            objV2.GetStatus(True)
                        Catch ex As Exception
                        End Try
                    End If
            End Select
            cBioMetric.WaitSec(30)

        End While
    End Sub

    ''' <summary>
    ''' Sleeps in 500 ms steps and rechecks the flag each time, so StopMonitor ends the wait within
    ''' about half a second. A 30-second wait takes about 60 steps.
    ''' </summary>
    Private Shared Sub WaitSec(ByVal iSeconds As Integer)
        Dim dWait As Date = Date.Now.AddSeconds(iSeconds)
        While m_bCheckThreadRunning
            Threading.Thread.Sleep(500)
            If (Date.Now >= dWait) Then
                Exit While
            End If
        End While
    End Sub

    Public Enum eOpenMode As Byte
        eClosed = 0
        eOpenReader = 1
        eOpenEnrollment = 2
    End Enum

    Public Enum eBioVersion As Byte
        eUnknown = 0
        eV1 = 1
        eV2 = 2
    End Enum

    ''' <summary>
    ''' Outcome of ReadBioTemplates. m_iVersion is 1 or 2 for the object that was read and 0 when
    ''' nothing could be read.
    ''' </summary>
    Public Class cReadBioTemplatesResult
        Public m_iVersion As Integer
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
        Public m_iTemplatesRead As Integer
    End Class

    Public Class RestartServiceResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class

    ''' <summary>
    ''' Outcome of Open and the start methods. m_iAttempt records which of StartReadScan's three
    ''' attempts succeeded.
    ''' </summary>
    Public Class cBioMetricResult
        Public m_bOK As Boolean
        Public m_szError As String = String.Empty
        Public m_iAttempt As Integer
        Public m_eCommsMode As cExternalDevicesRec.eCommsMode
    End Class

    ''' <summary>
    ''' Opens the reader in the requested mode and version and starts capture. If the mode already
    ''' matches, it returns OK without touching the reader, even when the version or path differ. On
    ''' any failure Close flags all instances closed, but m_eNumOpenMode keeps the requested value,
    ''' so repeating the same Open returns OK at once unless ClosePorts runs first. Asking for
    ''' eClosed matches no branch, so the result is not OK with empty error text, and Close runs.
    ''' </summary>
    Public Shared Function Open(ByVal eNumOpenMode As eOpenMode, ByVal szPath As String, ByVal eVersion As eBioVersion) As cBioMetricResult
        Dim objResult As New cBioMetricResult
        objResult.m_bOK = False
        objResult.m_szError = String.Empty

        If m_eNumOpenMode = eNumOpenMode Then
            objResult.m_bOK = True

        Else


            ' An existing V2 object is kept and initialised again in the new mode, while V1
            ' objects are always released and rebuilt.
            If m_objNewBioV2 Is Nothing = True Then
                ClosePorts()
            End If

            m_eNumOpenMode = eNumOpenMode
            m_eVersion = eVersion
            m_szAppPath = szPath

            ' Without the library file in the app path, no reader object is created and the error
            ' names the missing file.
            If System.IO.File.Exists(m_szAppPath & "BioMetricsV2.dll") Then
                cLog.Log(m_szAppPath, cLog.eLogType.eCleanErrors, "In cBioMetric.Open Mode: " & eNumOpenMode & " Ver: " & m_eVersion)


                Select Case eNumOpenMode

                    Case eOpenMode.eOpenReader
                        Select Case m_eVersion
                            Case eBioVersion.eV1
                                If m_objDLLVerifyEventV1 Is Nothing Then
                                    Try
                                        If m_objDLLVerifyEventV1 Is Nothing Then m_objDLLVerifyEventV1 = New BioMetricsV2.cBioMetricVerifyV1
                                    Catch ex As Exception
                                        ' When construction throws, the field stays Nothing, the
                                        ' start step is skipped and this error text is returned.
                                        objResult.m_szError = "VerityEvent Failed " & ex.Message
                                    End Try
                                End If

                                If m_objDLLVerifyEventV1 Is Nothing = False Then
                                    m_objDLLVerifyEventV1.BeepEnabled = m_bBeepEnabled
                                    ' The start method's result replaces objResult, so any earlier
                                    ' error text is dropped.
                                    objResult = StartReadScan(m_szAppPath)
                                End If

                            Case eBioVersion.eV2
                                If m_objNewBioV2 Is Nothing Then
                                    Try
                                        If m_objNewBioV2 Is Nothing Then m_objNewBioV2 = New BioMetricsV2.cNewBioMetricV2
                                    Catch ex As Exception
                                        objResult.m_bOK = False
                                        objResult.m_szError = "VerityEvent Failed " & ex.Message
                                    End Try
                                End If
                                If m_objNewBioV2 Is Nothing = False Then
                                    objResult = StartReadScan(m_szAppPath)
                                End If

                            ' eUnknown or any other version fails here without creating an object.
                            Case Else
                                objResult.m_bOK = False
                                objResult.m_szError = "Invalid Version"
                        End Select

                    Case eOpenMode.eOpenEnrollment
                        Select Case m_eVersion
                            Case eBioVersion.eV1
                                If m_objDLLEnrollmentEventV1 Is Nothing Then
                                    Try
                                        If m_objDLLEnrollmentEventV1 Is Nothing Then m_objDLLEnrollmentEventV1 = New BioMetricsV2.cBioMetricEnrollmentV1
                                    Catch ex As Exception
                                        objResult.m_szError = "EnrollmentEvent Failed " & ex.Message
                                    End Try
                                End If
                                If Not (m_objDLLEnrollmentEventV1 Is Nothing) Then
                                    m_objDLLEnrollmentEventV1.BeepEnabled = m_bBeepEnabled
                                    objResult = StartReadEnrolment(m_szAppPath)
                                End If

                            Case eBioVersion.eV2
                                If m_objNewBioV2 Is Nothing Then
                                    Try
                                        If m_objNewBioV2 Is Nothing Then m_objNewBioV2 = New BioMetricsV2.cNewBioMetricV2
                                    Catch ex As Exception
                                        objResult.m_bOK = False
                                        objResult.m_szError = "EnrollmentEvent Failed " & ex.Message
                                    End Try


                                End If
                                If m_objNewBioV2 Is Nothing = False Then
                                    objResult = StartReadEnrolment(m_szAppPath)
                                End If

                            Case Else
                                objResult.m_bOK = False
                                objResult.m_szError = "Invalid Version"
                        End Select
                End Select

                If objResult.m_bOK Then
                    cLog.Log(m_szAppPath, cLog.eLogType.eCleanErrors, "Out cBioMetric.Open OK")
                Else
                    cLog.Log(m_szAppPath, cLog.eLogType.eCleanErrors, "Out cBioMetric.Open Error: " & objResult.m_szError)
                End If
            Else
                objResult.m_bOK = False
                objResult.m_szError = "BioMetricsV2.dll Not Found"
            End If
            ' A failed open leaves no instance current, so the routers drop events.
            If objResult.m_bOK = False Then
                Close()
            End If
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Stops any capture, initialises the reader for enrollment and starts capture, with a single
    ''' attempt. An InitReader exception is swallowed and leaves objInitResult as Nothing, which V1
    ''' reports as "No EnrollmentEventV1" and V2 reports as a library version error. Exceptions from
    ''' StartCapture are not caught here and reach the caller. With eUnknown the result is not OK
    ''' and the error text is empty.
    ''' </summary>
    Public Shared Function StartReadEnrolment(ByVal szAppPath As String) As cBioMetricResult
        Dim objResult As New cBioMetricResult
        objResult.m_bOK = False
        objResult.m_szError = String.Empty

        m_szAppPath = szAppPath
        Dim objInitResult As BioMetricsV2.cBioMetricFuncionResult = Nothing
        Select Case m_eVersion
            Case eBioVersion.eV1
                If Not (m_objDLLEnrollmentEventV1 Is Nothing) Then
                    StopCapture()

                    Try
                        objInitResult = m_objDLLEnrollmentEventV1.InitReader()
                    Catch ex As Exception
                    End Try

                    If Not (objInitResult Is Nothing) Then
                        If objInitResult.m_bOK Then
                            objInitResult = m_objDLLEnrollmentEventV1.StartCapture()
                            If objInitResult.m_bOK Then
                                objResult.m_bOK = True
                                objResult.m_szError = String.Empty
                            Else
                                objResult.m_bOK = False
                                objResult.m_szError = objInitResult.m_szError
                            End If
                        Else
                            objResult.m_szError = objInitResult.m_szError
                        End If
                    Else
                        objResult.m_szError = "No EnrollmentEventV1"
                        objResult.m_bOK = False
                    End If
                Else
                    objResult.m_szError = "No Reader"
                    objResult.m_bOK = False
                End If

            Case eBioVersion.eV2
                If Not (m_objNewBioV2 Is Nothing) Then
                    StopCapture()
                    Try
                        ' Passes 1 where StartReadScan passes its attempt number, and selects the
                        ' library's enrollment mode with the current beep setting.
                        objInitResult = m_objNewBioV2.InitReader(szAppPath, 1, cNewBioMetricV2.eOpenMode.eEnrollment, m_bBeepEnabled)
                    Catch ex As Exception
                    End Try
                    If Not (objInitResult Is Nothing) Then
                        If objInitResult.m_bOK Then
                            objInitResult = m_objNewBioV2.StartCapture()
                            If objInitResult.m_bOK Then
                                objResult.m_bOK = True
                                objResult.m_szError = String.Empty
                            Else
                                objResult.m_bOK = False
                                objResult.m_szError = objInitResult.m_szError
                            End If
                        Else
                            objResult.m_szError = objInitResult.m_szError
                        End If
                    Else
                        objResult.m_szError = "Incorrect BioMetricsV2.DLL Version"
                    End If
                Else
                    objResult.m_szError = "No Reader"
                    objResult.m_bOK = False
                End If
        End Select
        Return objResult
    End Function

    ''' <summary>
    ''' Restarts capture on an enrollment reader that StartReadEnrolment has already initialised,
    ''' without calling InitReader again. Exceptions from StartCapture reach the caller.
    ''' </summary>
    Public Shared Function ReStartReadEnrolment(ByVal szAppPath As String) As cBioMetricResult
        Dim objResult As New cBioMetricResult
        objResult.m_bOK = False
        objResult.m_szError = String.Empty

        m_szAppPath = szAppPath
        Select Case m_eVersion
            Case eBioVersion.eV1
                If Not (m_objDLLEnrollmentEventV1 Is Nothing) Then
                    StopCapture()

                    Dim objInitResult As BioMetricsV2.cBioMetricFuncionResult = Nothing
                    objInitResult = m_objDLLEnrollmentEventV1.StartCapture()
                    If objInitResult.m_bOK Then
                        objResult.m_bOK = True
                        objResult.m_szError = String.Empty
                    Else
                        objResult.m_bOK = False
                        objResult.m_szError = objInitResult.m_szError
                    End If
                Else
                    objResult.m_szError = "No EnrollmentEventV1"
                    objResult.m_bOK = False
                End If

            Case eBioVersion.eV2
                If Not (m_objNewBioV2 Is Nothing) Then
                    StopCapture()

                    Dim objInitResult As BioMetricsV2.cBioMetricFuncionResult = Nothing
                    objInitResult = m_objNewBioV2.StartCapture()
                    If objInitResult.m_bOK Then
                        objResult.m_bOK = True
                        objResult.m_szError = String.Empty
                    Else
                        objResult.m_bOK = False
                        objResult.m_szError = objInitResult.m_szError
                    End If
                Else
                    objResult.m_szError = "No Reader"
                    objResult.m_bOK = False
                End If
        End Select
        Return objResult
    End Function


    ''' <summary>
    ''' Restarts a Windows service through ServiceController: it stops the service if it is not
    ''' stopped, waits, then starts it if it is not running, and waits again. Each wait sleeps one
    ''' second per pass and fails after more than iTimeoutSeconds passes. With 40, the error is set
    ''' after the 41st sleep, about 41 seconds. On success it pauses one more second before
    ''' returning. Errors are returned in the result, not thrown.
    ''' </summary>
    Public Shared Function RestartService(ByVal szAppPath As String, ByVal iTimeoutSeconds As Integer) As RestartServiceResult
        Dim objServiceController As ServiceController = Nothing
        Dim objRestartServiceResult As New RestartServiceResult
        Dim szServiceName As String
        Dim iCnt As Integer

        cLog.Log(szAppPath, cLog.eLogType.eCleanErrors, "In RestartService TimeOut = " & iTimeoutSeconds)
        Try
            objServiceController = New ServiceController("DpHost")
        Catch ex As Exception
            objRestartServiceResult.m_bError = True
            objRestartServiceResult.m_szError = ex.Message
            objServiceController = Nothing
        End Try

        If objServiceController Is Nothing = False Then
            szServiceName = String.Empty
            Try
                ' The constructor does not check that the service exists. Reading ServiceName
                ' makes ServiceController look it up and throw when the service is missing.
                szServiceName = objServiceController.ServiceName
            Catch ex As Exception
                objRestartServiceResult.m_bError = True
                objRestartServiceResult.m_szError = ex.Message
            End Try

            If objRestartServiceResult.m_bError = False Then
                If objServiceController.Status <> ServiceControllerStatus.Stopped Then
                    Try
                        objServiceController.Stop()
                    Catch ex As Exception
                        ' Stop errors count only when the message contains "cannot open". Any
                        ' other exception is ignored, and the status wait decides the outcome.
                        If ex.Message.ToLower.IndexOf("cannot open") > -1 Then
                            objRestartServiceResult.m_bError = True
                            objRestartServiceResult.m_szError = ex.Message
                        End If
                    End Try

                    If objRestartServiceResult.m_bError = False Then
                        iCnt = 0
                        ' ServiceController caches Status until Refresh is called, so each pass
                        ' refreshes after sleeping.
                        While objServiceController.Status <> ServiceControllerStatus.Stopped
                            Threading.Thread.Sleep(1000)
                            iCnt += 1
                            If iCnt > iTimeoutSeconds Then
                                objRestartServiceResult.m_bError = True
                                objRestartServiceResult.m_szError = "TimeOut On Stop"
                                Exit While
                            Else
                                objServiceController.Refresh()
                            End If
                        End While
                    End If
                End If

                ' The start step also runs when the service was already stopped at the beginning,
                ' and it is skipped only when the service is already running.
                If Not (objRestartServiceResult.m_bError) AndAlso objServiceController.Status <> ServiceControllerStatus.Running Then
                    Try
                        objServiceController.Start()
                    Catch ex As Exception
                        If ex.Message.ToLower.IndexOf("cannot open") > -1 Then
                            objRestartServiceResult.m_bError = True
                            objRestartServiceResult.m_szError = ex.Message
                        End If
                    End Try
                    If objRestartServiceResult.m_bError = False Then
                        iCnt = 0
                        While objServiceController.Status <> ServiceControllerStatus.Running
                            Threading.Thread.Sleep(1000)
                            iCnt += 1
                            If iCnt > iTimeoutSeconds Then
                                objRestartServiceResult.m_bError = True
                                objRestartServiceResult.m_szError = "TimeOut On Start"
                                Exit While
                            Else
                                objServiceController.Refresh()
                            End If
                        End While
                    End If
                End If
            End If
            objServiceController.Dispose()
            objServiceController = Nothing
        End If

        If objRestartServiceResult.m_bError Then
            cLog.Log(szAppPath, cLog.eLogType.eCleanErrors, "Out RestartService Error: " & objRestartServiceResult.m_szError)
        Else
            cLog.Log(szAppPath, cLog.eLogType.eCleanErrors, "Out RestartService")
            Threading.Thread.Sleep(1000)
        End If
        Return objRestartServiceResult
    End Function

    ''' <summary>
    ''' Initialises the reader for verification, loads templates and starts capture, making up to
    ''' three attempts and passing the attempt number to InitReader. A Nothing result from
    ''' InitReader, whether from an exception or from the library, ends the attempts with a library
    ''' version error. For V2, a failure flagged m_bDP_INVALID_DEVICE on the first attempt restarts
    ''' the service with a 40-second timeout and closes the object before retrying. Any other V2
    ''' init failure stops at once. For example, if attempt 1 reports an invalid device and attempt
    ''' 2 succeeds, the result is OK with m_iAttempt = 2. On total failure the error holds the last
    ''' failure text.
    ''' </summary>
    Private Shared Function StartReadScan(ByVal szAppPath As String) As cBioMetricResult
        Dim objResult As New cBioMetricResult
        objResult.m_bOK = False
        objResult.m_szError = String.Empty
        m_szAppPath = szAppPath

        Select Case m_eVersion
            Case eBioVersion.eV1


                If m_objDLLVerifyEventV1 Is Nothing = False Then
                    Dim objInitResult As BioMetricsV2.cBioMetricFuncionResult = Nothing
                    StopCapture()
                    For iCnt As Integer = 1 To 3
                        Try
                            ' Closes the V1 reader before each attempt so every InitReader starts
                            ' from a closed reader. The exception is ignored because the reader
                            ' may not be open yet.
                            m_objDLLVerifyEventV1.Close()
                        Catch ex As Exception
                        End Try

                        Try
                            objInitResult = m_objDLLVerifyEventV1.InitReader(iCnt)
                        Catch ex As Exception
                        End Try
                        If objInitResult Is Nothing Then
                            objResult.m_szError = "Incorrect BioMetricsV2.DLL Version"
                            Exit For

                        Else
                            If objInitResult.m_bOK Then
                                ' Templates are loaded after a successful init and before capture
                                ' starts, so the first scan can already match a clerk.
                                ReadBioTemplates()
                                objInitResult = m_objDLLVerifyEventV1.StartCapture()
                                If objInitResult.m_bOK = False Then
                                    objResult.m_szError = objInitResult.m_szError
                                Else
                                    objResult.m_szError = String.Empty
                                    objResult.m_bOK = True
                                    objResult.m_iAttempt = iCnt
                                    Exit For
                                End If
                            Else
                                ' A failed V1 init goes on to the next attempt, unlike V2, which
                                ' retries only after an invalid-device failure.
                                objResult.m_szError = objInitResult.m_szError
                            End If
                        End If
                    Next iCnt
                Else
                    objResult.m_szError = "Reader Not Open"
                End If

            Case eBioVersion.eV2
                If m_objNewBioV2 Is Nothing = False Then
                    Dim objInitResult As BioMetricsV2.cBioMetricFuncionResult = Nothing
                    StopCapture()
                    For iCnt As Integer = 1 To 3
                        Try
                            objInitResult = m_objNewBioV2.InitReader(szAppPath, iCnt, cNewBioMetricV2.eOpenMode.eVerification, m_bBeepEnabled)
                        Catch ex As Exception
                        End Try
                        If objInitResult Is Nothing Then
                            objResult.m_szError = "Incorrect BioMetricsV2.DLL Version"
                            Exit For

                        Else
                            If objInitResult.m_bOK Then
                                ReadBioTemplates()
                                objInitResult = m_objNewBioV2.StartCapture()
                                If objInitResult.m_bOK = False Then
                                    objResult.m_szError = objInitResult.m_szError
                                Else
                                    objResult.m_szError = String.Empty
                                    objResult.m_bOK = True
                                    objResult.m_iAttempt = iCnt
                                    Exit For
                                End If
                            Else
                                objResult.m_szError = objInitResult.m_szError
                                If objInitResult.m_bDP_INVALID_DEVICE Then
                                    If iCnt = 1 Then
                                        RestartService(m_szAppPath, 40)
                                        m_objNewBioV2.Close()
                                    End If
                                Else
                                    Exit For
                                End If
                            End If
                        End If
                    Next iCnt
                Else
                    objResult.m_szError = "Reader Not Open"
                End If
        End Select
        Return objResult
    End Function

    ''' <summary>
    ''' Stops capture on every loaded object and ignores exceptions, so a reader that is not
    ''' capturing does not abort the caller.
    ''' </summary>
    Private Shared Sub StopCapture()
        If m_objNewBioV2 Is Nothing = False Then
            Try
                m_objNewBioV2.StopCapture()
            Catch ex As Exception
            End Try
        End If
        If m_objDLLEnrollmentEventV1 Is Nothing = False Then
            Try
                m_objDLLEnrollmentEventV1.StopCapture()
            Catch ex As Exception
            End Try
        End If
        If m_objDLLVerifyEventV1 Is Nothing = False Then
            Try
                m_objDLLVerifyEventV1.StopCapture()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads templates from m_szAppPath into the V1 verify object and the V2 object when they are
    ''' loaded. When both are loaded, the V2 result overwrites the V1 result. The V1 enrollment
    ''' object is not used, so in V1 enrollment mode the result is "No Verify Events". Failures are
    ''' returned in the result, never thrown.
    ''' </summary>
    Public Shared Function ReadBioTemplates() As cReadBioTemplatesResult
        Dim objResult As New cReadBioTemplatesResult

        If m_szAppPath Is Nothing = False Then
            If m_szAppPath.Length > 0 Then
                Dim objLoadTemplatesResult As cLoadTemplatesResult
                Dim bFound As Boolean = False

                If m_objDLLVerifyEventV1 Is Nothing = False Then
                    bFound = True
                    Try
                        objLoadTemplatesResult = m_objDLLVerifyEventV1.LoadTemplates(m_szAppPath)
                        objResult.m_bError = objLoadTemplatesResult.m_bError
                        objResult.m_iTemplatesRead = objLoadTemplatesResult.m_iTemplatesRead
                        objResult.m_iVersion = 1
                        objResult.m_szError = objLoadTemplatesResult.m_szError
                    Catch ex As Exception
                        objResult.m_bError = True
                        objResult.m_iVersion = 1
                        objResult.m_szError = ex.Message
                    End Try
                End If

                If m_objNewBioV2 Is Nothing = False Then
                    bFound = True
                    Try
                        objLoadTemplatesResult = m_objNewBioV2.LoadTemplates(m_szAppPath)
                        objResult.m_bError = objLoadTemplatesResult.m_bError
                        objResult.m_iTemplatesRead = objLoadTemplatesResult.m_iTemplatesRead
                        objResult.m_iVersion = 2
                        objResult.m_szError = objLoadTemplatesResult.m_szError
                    Catch ex As Exception
                        objResult.m_bError = True
                        objResult.m_iVersion = 2
                        objResult.m_szError = ex.Message
                    End Try

                End If
                If bFound = False Then
                    objResult.m_bError = True
                    objResult.m_iVersion = 0
                    objResult.m_szError = "No Verify Events"
                End If
            Else
                objResult.m_bError = True
                objResult.m_iVersion = 0
                objResult.m_szError = "No App Path"
            End If
        Else
            objResult.m_bError = True
            objResult.m_iVersion = 0
            objResult.m_szError = "App Path NULL"
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Removes one clerk's templates through each loaded reader object and ignores exceptions. With
    ''' no reader loaded it does nothing.
    ''' </summary>
    Public Shared Sub DeleteBioTemplates(ByVal lClerkID As Long)
        If m_objDLLVerifyEventV1 Is Nothing = False Then
            Try
                m_objDLLVerifyEventV1.DeleteBioTemplates(lClerkID)
            Catch ex As Exception
            End Try
        End If
        If m_objNewBioV2 Is Nothing = False Then
            Try
                m_objNewBioV2.DeleteBioTemplates(lClerkID)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Routers used by the Handles subs. Each one looks up the current instance and forwards the
    ''' event, dropping it when no instance is registered under m_szThisGUIDInstance, for example
    ''' before the first OpenInstance or after Close. Moving the call onto the UI thread is done by
    ''' the instance, not here.
    ''' </summary>
    Private Shared Sub Instance_OnStatusChange(ByVal iStatus As Integer, ByVal iVersionNo As Integer, ByVal iReaderCount As Integer)
        If m_arrInstances.ContainsKey(m_szThisGUIDInstance) Then
            Dim objInstance As cBioMetricInstance = CType(m_arrInstances(m_szThisGUIDInstance), cBioMetricInstance)
            If objInstance Is Nothing = False Then
                objInstance.DoOnStatusChange(iStatus, iVersionNo, iReaderCount)
            End If
        End If
    End Sub

    Private Shared Sub Instance_OnUpdateStatus(ByVal szMessage As String, ByVal iVersionNo As Integer)
        If m_arrInstances.ContainsKey(m_szThisGUIDInstance) Then
            Dim objInstance As cBioMetricInstance = CType(m_arrInstances(m_szThisGUIDInstance), cBioMetricInstance)
            If objInstance Is Nothing = False Then
                objInstance.DoOnUpdateStatus(szMessage, iVersionNo)
            End If
        End If
    End Sub

    Private Shared Sub Instance_OnDLLError(ByVal iClerkID As Long, ByVal bHasError As Boolean, ByVal szErrorText As String, ByVal iVersionNo As Integer)
        If m_arrInstances.ContainsKey(m_szThisGUIDInstance) Then
            Dim objInstance As cBioMetricInstance = CType(m_arrInstances(m_szThisGUIDInstance), cBioMetricInstance)
            If objInstance Is Nothing = False Then
                objInstance.DoOnDLLError(iClerkID, bHasError, szErrorText, iVersionNo)
            End If
        End If
    End Sub

    Private Shared Sub Instance_OnScan(ByVal iClerkID As Long, ByVal bHasError As Boolean, ByVal szErrorText As String, ByVal iScore As Integer, ByVal iCaptureQuality As Integer, ByVal iVersionNo As Integer)
        If m_arrInstances.ContainsKey(m_szThisGUIDInstance) Then
            Dim objInstance As cBioMetricInstance = CType(m_arrInstances(m_szThisGUIDInstance), cBioMetricInstance)
            If objInstance Is Nothing = False Then
                objInstance.DoOnFingerPrintRead(iClerkID, bHasError, szErrorText, iScore, iCaptureQuality, iVersionNo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handle held by one caller, usually a form, that receives the reader events while it is the
    ''' current instance. The shared OpenInstance and CloseInstance decide which instance is
    ''' current. This class only flips its own flags and raises its events, moving them onto
    ''' BaseForm's thread when one is set.
    ''' </summary>
    Public Class cBioMetricInstance

        Private m_szInstanceGUID As String = String.Empty
        Private m_szPreviousInstanceGUID As String = String.Empty
        Private m_bInstanceclosed As Boolean = False
        Private m_objBaseForm As Windows.Forms.Form
        Private m_eTillModel As cECRRec.eTillModels
        ''' <summary>
        ''' While False, every Do* method drops its event without raising it. This lets a caller
        ''' pause event handling without leaving the instance chain.
        ''' </summary>
        Private m_bEventsEnabled As Boolean = True
        Private m_bInstanceOpened As Boolean = False

        Public Event OnFingerPrintRead(ByVal sender As Object, ByVal e As BioMetricEventArgs)
        Public Event OnUpdateStatus(ByVal sender As Object, ByVal e As BioMetricEventArgs)
        Public Event OnDLLError(ByVal sender As Object, ByVal e As BioMetricEventArgs)
        Public Event OnStatusChanged(ByVal sender As Object, ByVal e As BioMetricStatusEventArgs)

        Public Property BioScanningEnabled() As Boolean
            Get
                BioScanningEnabled = m_bEventsEnabled
            End Get
            Set(ByVal value As Boolean)
                m_bEventsEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' When BaseForm exists and the caller is not on its thread, the method calls itself again
        ''' through Control.Invoke. The second call finds InvokeRequired False and raises the event
        ''' on the UI thread. Invoke blocks the library's thread until the handlers finish. Its
        ''' exceptions, for example from a disposed form or a failing handler, are swallowed.
        ''' Without a form, the event is raised on the caller's thread.
        ''' </summary>
        Public Sub DoOnStatusChange(ByVal iStatus As Integer, ByVal iVersionNo As Integer, ByVal iReaderCount As Integer)
            If BioScanningEnabled Then
                If m_objBaseForm Is Nothing = False Then
                    If m_objBaseForm.InvokeRequired Then
                        Dim d As New DelegateSafeDoOnStatusChange(AddressOf DoOnStatusChange)
                        Try
                            m_objBaseForm.Invoke(d, New Object() {iStatus, iVersionNo, iReaderCount})
                        Catch ex As Exception

                        End Try
                    Else
                        RaiseEvent OnStatusChanged(Me, New BioMetricStatusEventArgs(iVersionNo, iStatus, iReaderCount))
                    End If
                Else
                    RaiseEvent OnStatusChanged(Me, New BioMetricStatusEventArgs(iVersionNo, iStatus, iReaderCount))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same marshalling as DoOnStatusChange. The status text goes out as a BioMetricEventArgs
        ''' whose clerk id, score and quality are 0 and whose HasError is False.
        ''' </summary>
        Public Sub DoOnUpdateStatus(ByVal szMessage As String, ByVal iVersionNo As Integer)
            If BioScanningEnabled Then
                If m_objBaseForm Is Nothing = False Then
                    If m_objBaseForm.InvokeRequired Then
                        Dim d As New DelegateSafeDoOnUpdateStatus(AddressOf DoOnUpdateStatus)
                        Try
                            m_objBaseForm.Invoke(d, New Object() {szMessage, iVersionNo})
                        Catch ex As Exception
                        End Try
                    Else
                        RaiseEvent OnUpdateStatus(Me, New BioMetricEventArgs(0, False, szMessage, 0, 0, iVersionNo))
                    End If
                Else
                    RaiseEvent OnUpdateStatus(Me, New BioMetricEventArgs(0, False, szMessage, 0, 0, iVersionNo))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same marshalling as DoOnStatusChange. The library error is forwarded with score and
        ''' quality set to 0.
        ''' </summary>
        Public Sub DoOnDLLError(ByVal iClerkID As Long, ByVal bHasError As Boolean, ByVal szErrorText As String, ByVal iVersionNo As Integer)
            If BioScanningEnabled Then
                If m_objBaseForm Is Nothing = False Then
                    If m_objBaseForm.InvokeRequired Then
                        Dim d As New DelegateSafeDoOnDLLError(AddressOf DoOnDLLError)
                        Try
                            m_objBaseForm.Invoke(d, New Object() {iClerkID, bHasError, szErrorText, iVersionNo})
                        Catch ex As Exception
                        End Try
                    Else
                        RaiseEvent OnDLLError(Me, New BioMetricEventArgs(iClerkID, bHasError, szErrorText, 0, 0, iVersionNo))
                    End If
                Else
                    RaiseEvent OnDLLError(Me, New BioMetricEventArgs(iClerkID, bHasError, szErrorText, 0, 0, iVersionNo))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same marshalling as DoOnStatusChange. It carries the clerk id the library matched
        ''' together with its score, capture quality and any error text.
        ''' </summary>
        Public Sub DoOnFingerPrintRead(
 ByVal iClerkID As Long, ByVal bHasError As Boolean, ByVal szErrorText As String, ByVal iScore As Integer, ByVal iCaptureQuality As Integer, ByVal iVersionNo As Integer)
            If BioScanningEnabled Then
                If m_objBaseForm Is Nothing = False Then
                    If m_objBaseForm.InvokeRequired Then
                        Dim d As New DelegateSafeDoOnFingerPrintRead(AddressOf DoOnFingerPrintRead)
                        Try
                            m_objBaseForm.Invoke(d, New Object() {iClerkID, bHasError, szErrorText, iScore, iCaptureQuality, iVersionNo})
                        Catch ex As Exception
                        End Try
                    Else
                        RaiseEvent OnFingerPrintRead(Me, New BioMetricEventArgs(iClerkID, bHasError, szErrorText, iScore, iCaptureQuality, iVersionNo))
                    End If
                Else
                    RaiseEvent OnFingerPrintRead(Me, New BioMetricEventArgs(iClerkID, bHasError, szErrorText, iScore, iCaptureQuality, iVersionNo))
                End If
            End If
        End Sub

        Public Property BaseForm() As Windows.Forms.Form
            Get
                BaseForm = m_objBaseForm
            End Get
            Set(ByVal value As Windows.Forms.Form)
                m_objBaseForm = value
            End Set
        End Property

        Public Property EcrModel() As cECRRec.eTillModels
            Get
                EcrModel = m_eTillModel
            End Get
            Set(ByVal value As cECRRec.eTillModels)
                m_eTillModel = value
            End Set
        End Property

        Public Property InstanceGUID() As String
            Get
                InstanceGUID = m_szInstanceGUID
            End Get
            Set(ByVal value As String)
                m_szInstanceGUID = value
            End Set
        End Property


        ''' <summary>
        ''' The getter never returns Nothing, so the Length check in the shared CloseInstance cannot
        ''' meet Nothing.
        ''' </summary>
        Public Property PreviousInstanceGUID() As String
            Get
                If m_szPreviousInstanceGUID Is Nothing Then
                    PreviousInstanceGUID = String.Empty
                Else
                    PreviousInstanceGUID = m_szPreviousInstanceGUID
                End If
            End Get
            Set(ByVal value As String)
                m_szPreviousInstanceGUID = value
            End Set
        End Property
        ''' <summary>
        ''' Set True when the instance is registered and never reset in this class. The shared
        ''' CloseInstance uses it to tell an instance that was never registered from one that was
        ''' already removed.
        ''' </summary>
        Public Property InstanceOpened() As Boolean
            Get
                InstanceOpened = m_bInstanceOpened
            End Get
            Set(ByVal value As Boolean)
                m_bInstanceOpened = value
            End Set
        End Property

        Public ReadOnly Property InstanceClosed() As Boolean
            Get
                InstanceClosed = m_bInstanceclosed
            End Get
        End Property
        ''' <summary>
        ''' Only flips the flag. The reader and the event routing are changed by the shared methods.
        ''' </summary>
        Public Sub CloseInstance()
            m_bInstanceclosed = True
        End Sub

        Public Sub OpenInstance()
            m_bInstanceclosed = False

        End Sub

        ''' <summary>
        ''' Each instance gets a fresh GUID string, which is its key in m_arrInstances.
        ''' </summary>
        Public Sub New()
            m_szInstanceGUID = System.Guid.NewGuid.ToString
        End Sub

        ''' <summary>
        ''' Read-only data for scan, status-text and error events. Message never returns Nothing.
        ''' </summary>
        Public Class BioMetricEventArgs
            Inherits EventArgs

            Private m_iClerkID As Long = 0
            Private m_bHasError As Boolean = False
            Private m_szMessage As String = String.Empty
            Private m_iScore As Integer
            Private m_iCaptureQuality As Integer
            Private m_iVersion As Integer

            Public ReadOnly Property VersionNo() As Integer
                Get
                    VersionNo = m_iVersion
                End Get
            End Property

            Public ReadOnly Property CaptureQuality() As Integer
                Get
                    CaptureQuality = m_iCaptureQuality
                End Get
            End Property

            Public ReadOnly Property ClerkID() As Long
                Get
                    ClerkID = m_iClerkID
                End Get
            End Property

            Public ReadOnly Property Score() As Integer
                Get
                    Score = m_iScore
                End Get
            End Property

            Public ReadOnly Property HasError() As Boolean
                Get
                    HasError = m_bHasError
                End Get
            End Property

            Public ReadOnly Property Message() As String
                Get
                    If m_szMessage Is Nothing Then
                        Message = String.Empty
                    Else
                        Message = m_szMessage
                    End If


                End Get

            End Property

            Public Sub New(ByVal iClerkID As Long, ByVal bHasError As Boolean, ByVal szMessage As String, ByVal iScore As Integer, _
            ByVal iCaptureQuality As Integer, ByVal iVerisonNo As Integer)

                MyBase.New()
                m_iClerkID = iClerkID
                m_bHasError = bHasError
                m_szMessage = szMessage
                m_iScore = iScore
                m_iCaptureQuality = iCaptureQuality
                m_iVersion = iVerisonNo
            End Sub
        End Class

        Public Class BioMetricStatusEventArgs
            Inherits EventArgs

            Private m_iReaderCount As Integer
            Private m_iVersion As Integer
            Private m_iStatus As Integer

            Public ReadOnly Property VersionNo() As Integer
                Get
                    VersionNo = m_iVersion
                End Get
            End Property

            Public ReadOnly Property ReaderCount() As Integer
                Get
                    ReaderCount = m_iReaderCount
                End Get
            End Property

            Public ReadOnly Property Status() As Integer
                Get
                    Status = m_iStatus
                End Get
            End Property

            ''' <summary>
            ''' Takes the version first, while DoOnStatusChange receives the status first. The
            ''' raising code therefore passes its arguments in this constructor's order.
            ''' </summary>
            Public Sub New(ByVal iVersion As Integer, ByVal iStatus As Integer, ByVal iReaderCount As Integer)
                MyBase.New()
                m_iVersion = iVersion
                m_iStatus = iStatus
                m_iReaderCount = iReaderCount
            End Sub
        End Class

        ''' <summary>
        ''' Signatures match the Do* methods exactly, as Control.Invoke requires when the methods
        ''' call themselves on the form's thread.
        ''' </summary>
        Private Delegate Sub DelegateSafeDoOnDLLError(ByVal iClerkID As Long, ByVal bHasError As Boolean, ByVal szErrorText As String, ByVal iVersionNo As Integer)
        Private Delegate Sub DelegateSafeDoOnFingerPrintRead(ByVal iClerkID As Long, ByVal bHasError As Boolean, ByVal szErrorText As String, ByVal iScore As Integer, ByVal iCaptureQuality As Integer, ByVal iVersionNo As Integer)
        Private Delegate Sub DelegateSafeDoOnStatusChange(ByVal iStatus As Integer, ByVal iVersionNo As Integer, ByVal iReaderCount As Integer)
        Private Delegate Sub DelegateSafeDoOnUpdateStatus(ByVal szMessage As String, ByVal iVersionNo As Integer)
    End Class

    ''' <summary>
    ''' Each Handles sub forwards one library event to its router. The V1 enrollment object forwards
    ''' only status text, and the V1 verify object forwards errors and scans. Only the V2 object
    ''' also reports status changes.
    ''' </summary>
    Private Shared Sub m_objDLLEnrollmentEventV1_UpdateStatus(ByVal sender As Object, ByVal e As BioMetricsV2.BioMetricEnrollmentEventArgs) Handles m_objDLLEnrollmentEventV1.UpdateStatus
        Instance_OnUpdateStatus(e.Message, e.VerisonNo)
    End Sub

    Private Shared Sub m_objDLLVerifyEventV1_OnDLLError(ByVal sender As Object, ByVal e As BioMetricsV2.BioMetricVerifyEventArgs) Handles m_objDLLVerifyEventV1.OnDLLError
        Instance_OnDLLError(e.ClerkID, e.HasError, e.ErrorText, e.VersionNo)
    End Sub

    Private Shared Sub m_objDLLVerifyEventV1_OnScan(ByVal sender As Object, ByVal e As BioMetricsV2.BioMetricVerifyEventArgs) Handles m_objDLLVerifyEventV1.OnScan
        Instance_OnScan(e.ClerkID, e.HasError, e.ErrorText, e.Score, e.CaptureQuality, e.VersionNo)
    End Sub

    Private Shared Sub m_objNewBioV2_OnDLLError(ByVal sender As Object, ByVal e As BioMetricsV2.BioMetricVerifyEventArgs) Handles m_objNewBioV2.OnDLLError
        Instance_OnDLLError(e.ClerkID, e.HasError, e.ErrorText, e.VersionNo)
    End Sub

    Private Shared Sub m_objNewBioV2_OnScan(ByVal sender As Object, ByVal e As BioMetricsV2.BioMetricVerifyEventArgs) Handles m_objNewBioV2.OnScan
        Instance_OnScan(e.ClerkID, e.HasError, e.ErrorText, e.Score, e.CaptureQuality, e.VersionNo)
    End Sub

    Private Shared Sub m_objNewBioV2_UpdateStatus(ByVal sender As Object, ByVal e As BioMetricsV2.BioMetricEnrollmentEventArgs) Handles m_objNewBioV2.UpdateStatus
        Instance_OnUpdateStatus(e.Message, e.VerisonNo)
    End Sub

    Private Shared Sub m_objNewBioV2_OnStatusChange(ByVal sender As Object, ByVal e As BioMetricsV2.BioMetricStatusEventArgs) Handles m_objNewBioV2.OnStatusChange
        Instance_OnStatusChange(e.Status, e.VersionNo, e.ReaderCount)
    End Sub
End Class

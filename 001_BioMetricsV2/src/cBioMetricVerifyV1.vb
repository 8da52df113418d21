' Matches fingerprints from a DPFP reader against enrolled templates and reports through events
' which clerk each finger belongs to. LoadTemplates reads the *.bin files in the BioTemplates
' folder into a hashtable keyed "clerk:finger". InitReader creates the capturer and registers this
' instance as its event handler, and StartCapture starts reading. Each completed sample goes from
' OnComplete to Process, then ExtractFeatures and GetClerkID, and ends in one OnScan event.
' OnFingerTouch and OnFingerGone share a flag and a counter that track touches that never produced
' a sample, and they report these through OnDLLError.
Option Explicit On
Imports DPFP
Imports DPFP.Capture
Public Class cBioMetricVerifyV1
    Implements DPFP.Capture.EventHandler
    ''' <summary>
    ''' Created by InitReader and released by Close; Nothing means no reader is open, and
    ''' StartCapture and StopCapture check for that.
    ''' </summary>
    Private m_objCapturer As BioMetricsV2.cDPFPCapture
    ''' <summary>
    ''' Keys are strings "clerkID:fingerID" and values are DPFP.Template objects. LoadTemplates
    ''' fills it, DeleteBioTemplates prunes it and GetClerkID searches it. Hashtable order is not
    ''' defined, so if several templates verify, which one wins does not depend on load order.
    ''' </summary>
    Private m_CollTemplates As New Hashtable
    Private m_bBeepEnabled As Boolean = False
    Private m_szAppPath As String = String.Empty
    ''' <summary>
    ''' Set False on each finger touch and True when a sample completes, so OnFingerGone can tell
    ''' whether that touch produced a sample.
    ''' </summary>
    Private m_bOnCompleteTriggered As Boolean = False
    ''' <summary>
    ''' Counts finger-gone events that had no completed sample. It resets on every completed sample
    ''' and after it passes 10.
    ''' </summary>
    Private m_iBadReadCount As Integer = 0
    Private m_iMinScore As Integer = 0
    ''' <summary>
    ''' Int32.MaxValue, the top of the probability scale that the MinScore default is taken from.
    ''' </summary>
    Private Const PROBABILITY_ONE As Integer = 2147483647
    Private Const VERSION_NO As Integer = 1

#Region "Events"
    Public Event OnScan(ByVal sender As Object, ByVal e As BioMetricVerifyEventArgs)
    Public Event OnReaderDisconnected(ByVal sender As Object, ByVal e As BioMetricVerifyEventArgs)
    Public Event OnDLLError(ByVal sender As Object, ByVal e As BioMetricVerifyEventArgs)
#End Region
    Private m_bScanAll As Boolean

    Public Property ScanAll() As Boolean
        Get
            Return m_bScanAll
        End Get
        Set(ByVal value As Boolean)
            m_bScanAll = value
        End Set
    End Property

    Public Property BeepEnabled() As Boolean
        Get
            Return m_bBeepEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bBeepEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Stops capture before detaching the handler so the capturer does not keep reading with no
    ''' handler. With no reader open, only StopCapture runs, and it does nothing then.
    ''' </summary>
    Public Sub Close()
        ' Unhook the capture control event handlers and set it equal to nothing
        StopCapture()
        If Not (m_objCapturer Is Nothing) Then
            m_objCapturer.EventHandler = Nothing
            m_objCapturer = Nothing
        End If
    End Sub

    Public ReadOnly Property ScoreResult() As Hashtable
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The setter stores any value unchanged; only the getter swaps a zero or negative value for
    ''' the default, 2147483647 / 100000 = 21474.8, rounded to 21475.
    ''' </summary>
    Public Property MinScore() As Integer
        Get
            If m_iMinScore <= 0 Then
                '.00001
                Return 21475 ' PROBABILITY_ONE / 100000
            End If
            Return m_iMinScore
        End Get
        Set(ByVal Value As Integer)
            m_iMinScore = Value
        End Set
    End Property

    ''' <summary>
    ''' iLevel 1 gives High priority, 2 gives Normal and any other value gives Low. An existing
    ''' capturer is closed first so it is not left hooked to this instance. If the constructor
    ''' throws, m_bOK stays False and m_szError holds the message. If assigning the event handler
    ''' throws, the exception is dropped and the result still reports OK.
    ''' </summary>
    Public Function InitReader(ByVal iLevel As Integer) As cBioMetricFuncionResult
        Dim objInitReaderResult As New cBioMetricFuncionResult()
        objInitReaderResult.m_bOK = False
        objInitReaderResult.m_szError = String.Empty

        Dim lPriority As DPFP.Capture.Priority
        Select Case iLevel
            Case 1
                lPriority = DPFP.Capture.Priority.High
            Case 2
                lPriority = DPFP.Capture.Priority.Normal
            Case Else
                lPriority = DPFP.Capture.Priority.Low
        End Select
        If Not (m_objCapturer Is Nothing) Then
            Close()
        End If
        Try
            m_objCapturer = New BioMetricsV2.cDPFPCapture(lPriority)
        Catch ex As Exception
            objInitReaderResult.m_szError = ex.Message
            m_objCapturer = Nothing
        End Try
        If Not (m_objCapturer Is Nothing) Then
            Try
                m_objCapturer.EventHandler = Me
            Catch ex As Exception

            End Try

            objInitReaderResult.m_bOK = True
        End If


        ' Capture has not started yet; StartCapture must be called next.
        InitReader = objInitReaderResult

    End Function

    ''' <summary>
    ''' Returns "Reader Not Open" when InitReader has not run, has failed, or Close has been called
    ''' since. Exceptions from the capturer come back as text with a prefix and are not rethrown.
    ''' </summary>
    Public Function StartCapture() As cBioMetricFuncionResult
        Dim objStartCapturer As New cBioMetricFuncionResult()
        objStartCapturer.m_bOK = False
        objStartCapturer.m_szError = String.Empty
        If Not (m_objCapturer Is Nothing) Then
            Try
                m_objCapturer.StartCapture()
                objStartCapturer.m_bOK = True

            Catch ex As Exception
                objStartCapturer.m_szError = "StartCapture Exception: " & ex.Message


            End Try

        Else
            objStartCapturer.m_szError = "Reader Not Open"


        End If

        StartCapture = objStartCapturer


    End Function

    ''' <summary>
    ''' Capturer exceptions are swallowed so that Close always goes on to detach and release the
    ''' capturer.
    ''' </summary>
    Public Sub StopCapture()
        ' Call StopCapture() on the capture.
        If Not (m_objCapturer Is Nothing) Then
            Try
                m_objCapturer.StopCapture()
            Catch ex As Exception

            End Try
        Else
        End If

    End Sub

    ''' <summary>
    ''' Uses one Result object for every template, stops at the first template that verifies, and
    ''' splits its key into clerk and finger numbers. If the Result or Verification object cannot be
    ''' created, HasError and ErrorText are set and no templates are compared.
    ''' </summary>
    Private Function GetClerkID(ByVal objfeatures As DPFP.FeatureSet) As cGetClerkIDResult
        Dim objGetClerkID As New cGetClerkIDResult()
        Dim objVerificator As DPFP.Verification.Verification
        Dim objVerifyResult As DPFP.Verification.Verification.Result
        Dim szKey As String

        ' Next compare the sample to a template
        ' If a match is found then get the name associated with the template.

        Try
            objVerifyResult = New DPFP.Verification.Verification.Result()
        Catch ex As Exception
            objGetClerkID.HasError = True
            objGetClerkID.ErrorText = ex.Message
            objVerifyResult = Nothing
        End Try

        If Not (objVerifyResult Is Nothing) Then

            Try
                objVerificator = New DPFP.Verification.Verification()
            Catch ex As Exception
                objGetClerkID.HasError = True
                objGetClerkID.ErrorText = ex.Message
                objVerificator = Nothing
            End Try

            If Not (objVerificator Is Nothing) Then

                If Not (m_CollTemplates Is Nothing) Then
                    If m_CollTemplates.Count > 0 Then
                        Dim objTemplate As DPFP.Template
                        Dim objColEnum As IDictionaryEnumerator
                        Dim objDE As DictionaryEntry
                        objColEnum = m_CollTemplates.GetEnumerator
                        While objColEnum.MoveNext
                            objDE = objColEnum.Current
                            objTemplate = CType(objDE.Value, DPFP.Template)
                            szKey = CType(objDE.Key, String)
                            ' Null or empty keys are skipped without calling Verify.
                            If szKey Is Nothing Then
                                Continue While
                            Else
                                If szKey.Length <= 0 Then
                                    Continue While
                                End If
                            End If

                            ' Cleared before each comparison so that a Verify call that throws (it
                            ' is logged and ignored) counts as no match.
                            objVerifyResult.Verified = False
                            Try
                                objVerificator.Verify(objfeatures, objTemplate, objVerifyResult)

                            Catch ex As Exception
                                cBioLog.Log(m_szAppPath, "In GetClerkID Ex: " & ex.Message)

                            End Try

                            If objVerifyResult.Verified = True Then
                                Dim szTComponents() As String
                                Dim szClerkID As String = String.Empty
                                Dim szFingerID As String = String.Empty
                                ' "42:3" gives clerk 42 and finger 3, and "42" gives finger 0. A
                                ' key with more than two parts leaves both strings empty, so both
                                ' conversions fail and become 0. Process then treats the result as
                                ' not found.
                                szTComponents = szKey.Split(":")
                                Select Case szTComponents.Length
                                    Case 1
                                        szClerkID = szTComponents(0)
                                        szFingerID = "0"
                                    Case 2
                                        szClerkID = szTComponents(0)
                                        szFingerID = szTComponents(1)
                                End Select
                                Try
                                    objGetClerkID.ClerkID = CType(szClerkID, Long)
                                Catch ex As Exception
                                    objGetClerkID.ClerkID = 0
                                End Try

                                Try
                                    objGetClerkID.FingerID = CType(szFingerID, Long)
                                Catch ex As Exception
                                    objGetClerkID.FingerID = 0
                                End Try

                                ' The first verified template ends the search.
                                Exit While
                            End If

                        End While
                    Else
                        cBioLog.Log(m_szAppPath, "In GetClerkID Templates Count 0")
                    End If
                Else
                    cBioLog.Log(m_szAppPath, "In GetClerkID NULL Templates")
                End If
            Else
                cBioLog.Log(m_szAppPath, "In GetClerkID NULL objVerificator")
            End If
        End If

        GetClerkID = objGetClerkID
    End Function

    ''' <summary>
    ''' Removes entries from memory only; the template files stay on disk and are loaded again by
    ''' the next LoadTemplates. Keys are gathered first because a Hashtable cannot be changed while
    ''' it is being enumerated. A key whose clerk part does not parse maps to 0, so calling this
    ''' with 0 removes those keys.
    ''' </summary>
    Public Sub DeleteBioTemplates(ByVal lClerkID As Long)

        Dim aRemove As New ArrayList
        Dim objColEnum As IDictionaryEnumerator = m_CollTemplates.GetEnumerator
        Dim objDE As DictionaryEntry
        While objColEnum.MoveNext
            objDE = objColEnum.Current
            Dim szKey As String = CType(objDE.Key, String)

            Dim szClerkID As String = String.Empty
            Dim szTComponents() As String
            szTComponents = szKey.Split(":")
            Select Case szTComponents.Length
                Case 1
                    szClerkID = szTComponents(0)
                Case 2
                    szClerkID = szTComponents(0)

            End Select
            Dim lKeyClerkID As Long
            Try
                lKeyClerkID = CType(szClerkID, Long)
            Catch ex As Exception
                lKeyClerkID = 0
            End Try


            If lKeyClerkID = lClerkID Then
                aRemove.Add(objDE.Key)
            End If

        End While
        For Each szRemove As String In aRemove
            If m_CollTemplates.ContainsKey(szRemove) Then
                m_CollTemplates.Remove(szRemove)
            End If
        Next


    End Sub

    ''' <summary>
    ''' szAppPath is joined directly to "BioTemplates", so it must end with a path separator:
    ''' "C:\App\" gives "C:\App\BioTemplates". The collection is cleared before loading, so a call
    ''' replaces earlier templates and does not merge with them. If the folder cannot be listed, the
    ''' result has no error and the collection stays empty.
    ''' </summary>
    Public Function LoadTemplates(ByVal szAppPath As String) As cLoadTemplatesResult
        Dim objLoadTemplatesResult As New cLoadTemplatesResult()
        Dim aFiles() As String
        Dim szFile As String
        Dim szClerkID As String
        Dim lClerkID As Long
        Dim lFingerID As Long
        Dim szTComponents() As String
        Dim szFingerID As String
        Dim fsTemplateFile As System.IO.FileStream
        Dim objTemplate As DPFP.Template
        Dim aRemove As ArrayList

        ' Stored first because GetClerkID and the reader callbacks pass it to cBioLog for logging.
        m_szAppPath = szAppPath
        Try
            If Not System.IO.Directory.Exists(szAppPath & "BioTemplates") Then
                System.IO.Directory.CreateDirectory(szAppPath & "BioTemplates")
            End If

        Catch ex As Exception
            objLoadTemplatesResult.m_bError = True
            objLoadTemplatesResult.m_szError = ex.Message

        End Try

        ' If the folder cannot be created, the method returns early and the existing templates
        ' stay loaded, because the Clear call below has not run yet.
        If objLoadTemplatesResult.m_bError Then
            Return objLoadTemplatesResult
        End If
        Dim szFN As String = szAppPath & "BioTemplates\*.bin"
        szClerkID = String.Empty
        fsTemplateFile = Nothing
        aRemove = New ArrayList()
        m_CollTemplates.Clear()
        Try
            aFiles = System.IO.Directory.GetFiles(szAppPath & "BioTemplates", "*.bin")
        Catch ex As Exception
            aFiles = Nothing
        End Try

        If Not (aFiles Is Nothing) Then
            For Each szFile In aFiles
                Dim szNameOnly As String
                szNameOnly = System.IO.Path.GetFileName(szFile)
                szFingerID = String.Empty
                ' File names are split on "-". "42-3-x.bin" has three parts, giving clerk 42 and
                ' finger 3. "42-x.bin" has two parts, giving finger 0. "42.bin" has one part, so
                ' the finger string stays empty and the file is queued for deletion. The last
                ' part, which holds the extension, is never read.
                szTComponents = szNameOnly.Split("-")
                Select Case szTComponents.Length
                    Case 2
                        szClerkID = szTComponents(0)
                        szFingerID = "0"
                    Case 3
                        szClerkID = szTComponents(0)
                        szFingerID = szTComponents(1)
                End Select

                ' szClerkID keeps its value from the previous file, but this check already rejects
                ' any file whose split did not set the finger string.
                If (Not (szFingerID Is Nothing)) AndAlso szFingerID.Length > 0 Then
                    If Not (szClerkID Is Nothing) Then
                        If (szClerkID.Length > 0) Then


                            Try
                                lClerkID = CType(szClerkID, Long)
                            Catch ex As Exception
                                ' Bad template name
                                lClerkID = 0
                            End Try


                            Try
                                lFingerID = CType(szFingerID, Long)
                            Catch ex As Exception
                                lFingerID = 0
                            End Try

                            ' A clerk part that is non-numeric, zero or negative sends the file to
                            ' deletion. A non-numeric finger part only becomes 0, so that template
                            ' loads under finger 0.
                            If lClerkID > 0 Then
                                ' Valid file name for template: Load it
                                If m_CollTemplates.ContainsKey(CType(lClerkID, String) & ":" & CType(lFingerID, String)) Then
                                    m_CollTemplates.Remove(CType(lClerkID, String) & ":" & CType(lFingerID, String))
                                End If

                                ' A file that cannot be opened is skipped but is not deleted.
                                Try
                                    fsTemplateFile = System.IO.File.OpenRead(szFile)
                                Catch ex As Exception
                                    fsTemplateFile = Nothing
                                End Try

                                If Not (fsTemplateFile Is Nothing) Then
                                    objTemplate = New DPFP.Template()
                                    Try
                                        objTemplate.DeSerialize(fsTemplateFile)
                                        ' Counts only templates that deserialized successfully.
                                        objLoadTemplatesResult.m_iTemplatesRead += 1
                                    Catch ex As Exception
                                        objTemplate = Nothing
                                    End Try
                                    ' The stream is closed on both the success and the failure
                                    ' path before the template is stored.
                                    cUtilities.CloseFileStream(fsTemplateFile)
                                    If Not (objTemplate Is Nothing) Then
                                        m_CollTemplates.Add(CType(lClerkID, String) & ":" & CType(lFingerID, String), objTemplate)
                                    Else
                                        aRemove.Add(szFile)
                                    End If
                                End If
                            Else
                                aRemove.Add(szFile)
                            End If
                        Else
                            aRemove.Add(szFile)
                        End If
                    Else
                        aRemove.Add(szFile)
                    End If
                Else
                    aRemove.Add(szFile)
                End If

            Next


            ' Every queued file is permanently deleted from disk, including files that are only
            ' misnamed; delete failures are ignored.
            For Each szFile In aRemove
                Try

                    System.IO.File.Delete(szFile)
                Catch ex As Exception

                End Try

            Next

        End If

        Return objLoadTemplatesResult

    End Function

    ''' <summary>
    ''' Returns features only when extraction reports Good feedback. Any other feedback, or an
    ''' exception, returns Nothing. The exception message is stored in szException; for poor-quality
    ''' feedback without an exception, szException keeps the value passed in.
    ''' </summary>
    Protected Function ExtractFeatures(ByVal Sample As DPFP.Sample, ByVal Purpose As DPFP.Processing.DataPurpose, ByRef szException As String) As DPFP.FeatureSet
        Dim Extractor As New cDPFPFeatureExtraction()
        Dim feedback As DPFP.Capture.CaptureFeedback = DPFP.Capture.CaptureFeedback.None
        Dim features As New DPFP.FeatureSet()

        Try
            Extractor.CreateFeatureSet(Sample, Purpose, feedback, features)
        Catch ex As Exception
            szException = ex.Message
        End Try
        If (feedback = DPFP.Capture.CaptureFeedback.Good) Then
            Return features
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Raises exactly one OnScan per sample. A match sends the ClerkID with no error flag. A lookup
    ''' error sends its text with the error flag set. No match sends "FingerPrint Not Found" with
    ''' the flag False. An unusable sample sets the flag and sends the extraction error text, which
    ''' is empty when the sample was only of poor quality.
    ''' </summary>
    Private Sub Process(ByVal Sample As DPFP.Sample)
        Dim features As DPFP.FeatureSet = Nothing

        Dim szException As String = String.Empty
        ' Extract fingerprint features from sample
        Try
            features = ExtractFeatures(Sample, DPFP.Processing.DataPurpose.Verification, szException)
        Catch ex As Exception
            szException = ex.Message
            features = Nothing
        End Try
        ' Check quality of the sample and start verification if it's good

        If Not (features Is Nothing) Then
            ' See if we found a matching print
            Dim objGetClerkIDResult As cGetClerkIDResult
            ' Compare template to active user templates
            objGetClerkIDResult = GetClerkID(features)
            ' The match test is ClerkID > 0, so a verified template whose key parses to clerk 0 is
            ' reported as not found.
            If objGetClerkIDResult.ClerkID > 0 Then
                RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(objGetClerkIDResult.ClerkID, False, String.Empty, 0, 0, 1))
            ElseIf objGetClerkIDResult.HasError Then
                RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(objGetClerkIDResult.ClerkID, objGetClerkIDResult.HasError, objGetClerkIDResult.ErrorText, 0, 0, 1))
            Else
                RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(0, False, "FingerPrint Not Found", 0, 0, 1))
            End If
        Else
            RaiseEvent OnScan(Me, New BioMetricVerifyEventArgs(0, True, szException, 0, 0, 1))
        End If

    End Sub

#Region "EventHandler Members"


    ''' <summary>
    ''' Setting the flag before processing lets the later finger-gone event see that this touch
    ''' completed.
    ''' </summary>
    Private Sub OnComplete(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal Sample As DPFP.Sample) Implements DPFP.Capture.EventHandler.OnComplete
        ' Call Process() to create a set of features from the sample and verify it.
        m_bOnCompleteTriggered = True
        m_iBadReadCount = 0
        Process(Sample)

    End Sub

    ''' <summary>
    ''' Raises OnDLLError on every finger-gone. The error flag is set only when the counter exceeds
    ''' 10, which is the 11th touch in a row without a completed sample, and the counter then starts
    ''' again at 0. The counter also rises when a gone event follows another gone event with no
    ''' touch in between, because the flag stays False.
    ''' </summary>
    Private Sub OnFingerGone(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnFingerGone
        If m_bOnCompleteTriggered = False Then
            m_iBadReadCount += 1
            If BeepEnabled Then
                ' the OnComplete event was not triggered on this finger touch. Do a quick beep so we can find out
                Dim objBeep As New cBeep(1000, 300)
                objBeep.DoBeep()
            End If

        End If
        If m_iBadReadCount > 10 Then
            RaiseEvent OnDLLError(Me, New BioMetricVerifyEventArgs(0, True, String.Empty, 0, 0, 1))
            m_iBadReadCount = 0
        Else
            ' This may just be a false fingergone event generated by the unit.
            RaiseEvent OnDLLError(Me, New BioMetricVerifyEventArgs(0, False, String.Empty, 0, 0, 1))

        End If
    End Sub

    ''' <summary>
    ''' Starts a new touch cycle; OnComplete or OnFingerGone reads the flag cleared here.
    ''' </summary>
    Private Sub OnFingerTouch(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnFingerTouch
        m_bOnCompleteTriggered = False
        If BeepEnabled Then
            Dim objBeep As New cBeep(7000, 260)
            objBeep.DoBeep()
        End If

    End Sub

    Private Sub OnReaderConnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnReaderConnect
        cBioLog.Log(m_szAppPath, "In v1 OnReaderConnect")


    End Sub

    ''' <summary>
    ''' The event is raised before the log entry is written.
    ''' </summary>
    Private Sub OnReaderDisconnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnReaderDisconnect
        RaiseEvent OnReaderDisconnected(Me, New BioMetricVerifyEventArgs(0, False, String.Empty, 0, 0, 1))
        cBioLog.Log(m_szAppPath, "In v1 OnReaderDisconnect")

    End Sub

    ''' <summary>
    ''' Quality feedback from the reader is ignored here; a poor sample shows up instead through
    ''' ExtractFeatures returning Nothing.
    ''' </summary>
    Private Sub OnSampleQuality(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal CaptureFeedback As DPFP.Capture.CaptureFeedback) Implements DPFP.Capture.EventHandler.OnSampleQuality
    End Sub

#End Region

End Class

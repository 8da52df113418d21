' Runs fingerprint enrollment through the DPFP library and reports progress through the
' UpdateStatus event. InitReader creates the capturer and the enroller and registers this object
' as the capturer's event handler, and StartCapture then begins reading. Each finished sample goes
' from OnComplete to Process, which extracts enrollment features and feeds them to the enroller.
' When the enroller's status becomes Ready, the template is kept and capture stops; when it
' becomes Failed, the enroller is cleared and capture restarts. SaveTemplate writes the kept
' template to a file, and Close stops capture and releases the capturer.
Imports System.IO
Imports DPFP
Imports DPFP.Capture
Imports DPFP.Processing

Public Class cBioMetricEnrollmentV1
    Implements DPFP.Capture.EventHandler

    Private m_objCapturer As cDPFPCapture
    Private m_objEnroller As cDPFPEnrolment
    Private m_objTemplate As Template
    Private m_bBeepEnabled As Boolean
    Private Const VERSION_NO As Integer = 1

    ''' <summary>
    ''' Raised from the capture callbacks with a message, a quality value and version 1. The quality
    ''' is the sample feedback in OnSampleQuality and 0 everywhere else.
    ''' </summary>
    Public Event UpdateStatus(ByVal sender As Object, ByVal e As BioMetricEnrollmentEventArgs)
    Sub New()
        m_bBeepEnabled = False
    End Sub

    Public Property BeepEnabled() As Boolean
        Get
            Return m_bBeepEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_bBeepEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Stops capture and clears the enroller, then detaches this object as handler and drops the
    ''' capturer. The kept template is not cleared, so SaveTemplate can still run afterwards.
    ''' </summary>
    Public Sub Close()
        Call StopCapture()
        'close the reader
        If (Not m_objCapturer Is Nothing) Then
            m_objCapturer.EventHandler = Nothing
            m_objCapturer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Deletes any existing file first and ignores a failed delete, then creates the file and
    ''' serializes the kept template. It returns False only when the file cannot be opened. A
    ''' template must already exist, so check TemplateComplete first.
    ''' </summary>
    Public Function SaveTemplate(ByVal szFile As String) As Boolean
        If File.Exists(szFile) Then
            Try
                File.Delete(szFile)
            Catch ex As Exception
            End Try
        End If

        Dim fs As FileStream = Nothing
        Try
            fs = File.Open(szFile, FileMode.Create, FileAccess.Write)
        Catch ex As Exception
            fs = Nothing
        End Try


        If Not fs Is Nothing Then
            Try
                m_objTemplate.Serialize(fs)
            Finally
                ' The stream is closed even when Serialize throws, and the exception then still
                ' leaves the method.
                cUtilities.CloseFileStream(fs)
            End Try
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The value is read live from the enroller, so StopCapture or Close, which clear it, change
    ''' the answer even though the kept template remains.
    ''' </summary>
    Public ReadOnly Property TemplateComplete() As Boolean
        Get
            If Not (m_objTemplate Is Nothing) AndAlso Not (m_objEnroller Is Nothing) AndAlso (m_objEnroller.FeaturesNeeded = 0) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Calling this again first closes any existing reader. The result is OK only when both the
    ''' capturer and the enroller were created.
    ''' </summary>
    Public Function InitReader() As cBioMetricFuncionResult
        Dim objReturn As New cBioMetricFuncionResult

        objReturn.m_bOK = False
        objReturn.m_szError = String.Empty

        'close the reader if not closed already
        If Not m_objCapturer Is Nothing Then
            Close()
        End If

        Try
            m_objCapturer = New cDPFPCapture
        Catch ex As Exception
            objReturn.m_szError = ex.Message
            m_objCapturer = Nothing
        End Try

        If Not (m_objCapturer Is Nothing) Then
            Try
                'Create a new enrolment object
                m_objEnroller = New cDPFPEnrolment
            Catch ex As Exception
                objReturn.m_szError = ex.Message
                m_objEnroller = Nothing
            End Try

            If Not (m_objEnroller Is Nothing) Then
                Try
                    ' Starts the new enroller from an empty state; an error from Clear is ignored.
                    Call m_objEnroller.Clear()
                Catch ex As Exception
                End Try

                ' Errors here are ignored, and the result is still OK once both objects exist.
                Try
                    'set the event handler,
                    m_objCapturer.EventHandler = Me
                Catch ex As Exception
                End Try
                'ok to proceed
                objReturn.m_bOK = True
            End If
        Else
            ' This fixed text replaces any construction error message captured above.
            objReturn.m_szError = "Reader Not Open"
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Feedback starts as None and only CreateFeatureSet sets it. If that call throws or reports
    ''' anything but Good, the sample yields Nothing and Process ignores it.
    ''' </summary>
    Private Function ExtractFeatures(ByVal Sample As DPFP.Sample, ByVal Purpose As DPFP.Processing.DataPurpose) As DPFP.FeatureSet
        Dim objFExtract As New cDPFPFeatureExtraction
        Dim feedback As DPFP.Capture.CaptureFeedback = DPFP.Capture.CaptureFeedback.None
        Dim features As New DPFP.FeatureSet()
        Try
            'create templates
            objFExtract.CreateFeatureSet(Sample, Purpose, feedback, features)
        Catch ex As Exception
        End Try

        If feedback = DPFP.Capture.CaptureFeedback.Good Then
            Return features
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Runs for each completed sample. The Finally block checks the enroller status even when
    ''' AddFeatures threw, so a Failed status still triggers the restart.
    ''' </summary>
    Private Sub Process(ByVal Sample As DPFP.Sample)
        Dim features As FeatureSet

        features = ExtractFeatures(Sample, DPFP.Processing.DataPurpose.Enrollment)
        If Not (features Is Nothing) Then
            Try
                'add feaures to the enrolment object
                m_objEnroller.AddFeatures(features)
                ' Reports how many samples are still needed after this one, for example
                ' "Fingerprint Samples Needed: 2".
                RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Fingerprint Samples Needed: " & CStr(m_objEnroller.FeaturesNeeded), 0, 1))
            Catch ex As Exception
                RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Error: " & ex.Message, 0, 1))
            Finally
                Select Case m_objEnroller.TemplateStatus
                    ' Clears the enroller, stops capture (which clears it again), drops any kept
                    ' template and starts capture afresh. No separate failure message is raised.
                    Case Enrollment.Status.Failed 'report failure and restart capturing
                        Try
                            Call m_objEnroller.Clear()
                        Catch ex As Exception
                        End Try
                        Call StopCapture()

                        m_objTemplate = Nothing
                        Call StartCapture()
                    Case Enrollment.Status.Ready 'report success and stop capturing
                        ' Stops the capturer directly rather than through StopCapture, because
                        ' StopCapture would also clear the enroller that TemplateComplete reads.
                        m_objTemplate = m_objEnroller.Template
                        RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("Fingerprint Verification Complete", 0, 1))
                        If Not (m_objCapturer Is Nothing) Then
                            Try
                                m_objCapturer.StopCapture()
                            Catch ex As Exception
                            End Try
                        End If
                End Select
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Without a prior InitReader the capturer is Nothing and the result carries "Reader Not Open".
    ''' </summary>
    Public Function StartCapture() As cBioMetricFuncionResult
        Dim objReturn As New cBioMetricFuncionResult

        objReturn.m_bOK = False
        objReturn.m_szError = String.Empty

        If Not (m_objCapturer Is Nothing) Then
            Try
                m_objCapturer.StartCapture()
                objReturn.m_bOK = True
            Catch ex As Exception
                objReturn.m_szError = ex.Message
            End Try
        Else
            objReturn.m_szError = "Reader Not Open"
        End If
        Return objReturn
    End Function

    ''' <summary>
    ''' Also clears the enroller, which discards the samples gathered so far; both steps ignore
    ''' errors.
    ''' </summary>
    Public Sub StopCapture()
        ' Stop capturing 
        If Not (m_objCapturer Is Nothing) Then
            Try
                m_objCapturer.StopCapture()
            Catch ex As Exception
            End Try
        End If

        ' Clear enrollment template
        If Not (m_objEnroller Is Nothing) Then
            Try
                Call m_objEnroller.Clear()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Library callback for each finished capture. It raises a status first, then processes the
    ''' sample within the same call.
    ''' </summary>
    Private Sub OnComplete(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal Sample As DPFP.Sample) Implements DPFP.Capture.EventHandler.OnComplete
        RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("The fingerprint sample was captured.", 0, 1))
        Process(Sample)
    End Sub

    Private Sub OnFingerGone(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnFingerGone
    End Sub

    Private Sub OnFingerTouch(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnFingerTouch
        ' The tone (frequency 7000, duration 260) plays on its own thread, so this callback is not
        ' delayed.
        If BeepEnabled Then
            Dim objBeep As New cBeep(7000, 260)
            Call objBeep.DoBeep()
        End If
        RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("The Fingerprint Reader Was Touched.", 0, 1))
    End Sub

    Private Sub OnReaderConnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnReaderConnect
    End Sub

    Private Sub OnReaderDisconnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String) Implements DPFP.Capture.EventHandler.OnReaderDisconnect
    End Sub

    ''' <summary>
    ''' The feedback is passed on as CaptureQuality. Only Good is reported as good; every other
    ''' value is reported as poor.
    ''' </summary>
    Private Sub OnSampleQuality(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal CaptureFeedback As DPFP.Capture.CaptureFeedback) Implements DPFP.Capture.EventHandler.OnSampleQuality
        If CaptureFeedback = DPFP.Capture.CaptureFeedback.Good Then
            RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("The Quality Of The FingerPrint Sample Is Good.", CInt(CaptureFeedback), 1))
        Else
            RaiseEvent UpdateStatus(Me, New BioMetricEnrollmentEventArgs("The Quality Of The FingerPrint Sample Is Poor.", CInt(CaptureFeedback), 1))
        End If
    End Sub
End Class

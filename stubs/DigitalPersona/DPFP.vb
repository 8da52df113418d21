' STAND-IN for the fingerprint reader's older SDK (namespace DPFP): capture, feature extraction,
' enrolment, templates and verification. Only the members that BioMetricsV2 calls, written from
' those calls; the device is the simulated reader in StandIn.vb.
Imports System.IO
Imports StandIn

Namespace DPFP

    ''' <summary>One finger image taken by a capture.</summary>
    Public Class Sample
        Friend ReadOnly m_arrImage As Boolean()

        Friend Sub New(ByVal arrImage As Boolean())
            m_arrImage = arrImage
        End Sub
    End Class

    ''' <summary>Features extracted from a sample.</summary>
    Public Class FeatureSet
        Friend m_arrMap As Boolean()
    End Class

    ''' <summary>An enrolled finger. Stored with Serialize and read back with DeSerialize.</summary>
    Public Class Template
        Friend m_arrMap As Boolean()

        Public Sub New()
        End Sub

        Friend Sub New(ByVal arrMap As Boolean())
            m_arrMap = arrMap
        End Sub

        Public Sub Serialize(ByVal objStream As Stream)
            If m_arrMap Is Nothing Then Throw New InvalidOperationException("Empty template")
            Dim arrBytes As Byte() = Prints.ToBytes(m_arrMap)
            objStream.Write(arrBytes, 0, arrBytes.Length)
        End Sub

        ''' <summary>Reads the rest of the stream; throws FormatException when it is no template.</summary>
        Public Sub DeSerialize(ByVal objStream As Stream)
            Dim ms As New MemoryStream()
            objStream.CopyTo(ms)
            m_arrMap = Prints.FromBytes(ms.ToArray())
        End Sub
    End Class

End Namespace

Namespace DPFP.Capture

    Public Enum Priority
        Low = 0
        Normal = 1
        High = 2
    End Enum

    Public Enum CaptureFeedback
        None = 0
        Good = 1
    End Enum

    ''' <summary>Receives what happens on the reader while a capture runs.</summary>
    Public Interface EventHandler
        Sub OnComplete(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal Sample As DPFP.Sample)
        Sub OnFingerGone(ByVal Capture As Object, ByVal ReaderSerialNumber As String)
        Sub OnFingerTouch(ByVal Capture As Object, ByVal ReaderSerialNumber As String)
        Sub OnReaderConnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String)
        Sub OnReaderDisconnect(ByVal Capture As Object, ByVal ReaderSerialNumber As String)
        Sub OnSampleQuality(ByVal Capture As Object, ByVal ReaderSerialNumber As String, ByVal CaptureFeedback As DPFP.Capture.CaptureFeedback)
    End Interface

    ''' <summary>
    ''' Between StartCapture and StopCapture, each finger laid on the reader reaches EventHandler:
    ''' touch, sample quality, complete (only for a readable finger) and finger gone.
    ''' </summary>
    Public Class Capture
        Private ReadOnly m_ePriority As Priority
        Private m_objHandler As DPFP.Capture.EventHandler

        Public Sub New()
            Me.New(Priority.Normal)
        End Sub

        Public Sub New(ByVal CapturePriority As Priority)
            m_ePriority = CapturePriority
        End Sub

        Public Property EventHandler() As DPFP.Capture.EventHandler
            Get
                Return m_objHandler
            End Get
            Set(ByVal value As DPFP.Capture.EventHandler)
                m_objHandler = value
            End Set
        End Property

        Public Sub StartCapture()
            SimulatedReader.AddCapture(Me)
        End Sub

        Public Sub StopCapture()
            SimulatedReader.RemoveCapture(Me)
        End Sub

        Friend Sub Deliver(ByVal arrImage As Boolean())
            Dim szSerial As String = SimulatedReader.SERIAL_NUMBER
            If m_objHandler IsNot Nothing Then m_objHandler.OnFingerTouch(Me, szSerial)
            If arrImage Is Nothing Then
                If m_objHandler IsNot Nothing Then m_objHandler.OnSampleQuality(Me, szSerial, CaptureFeedback.None)
            Else
                If m_objHandler IsNot Nothing Then m_objHandler.OnSampleQuality(Me, szSerial, CaptureFeedback.Good)
                If m_objHandler IsNot Nothing Then m_objHandler.OnComplete(Me, szSerial, New DPFP.Sample(arrImage))
            End If
            If m_objHandler IsNot Nothing Then m_objHandler.OnFingerGone(Me, szSerial)
        End Sub

        Friend Sub DeliverConnection(ByVal bConnected As Boolean)
            If m_objHandler Is Nothing Then Exit Sub
            If bConnected Then
                m_objHandler.OnReaderConnect(Me, SimulatedReader.SERIAL_NUMBER)
            Else
                m_objHandler.OnReaderDisconnect(Me, SimulatedReader.SERIAL_NUMBER)
            End If
        End Sub
    End Class

End Namespace

Namespace DPFP.Processing

    Public Enum DataPurpose
        Enrollment = 1
        Verification = 2
    End Enum

    Public Class FeatureExtraction
        ''' <summary>Fills features from the sample; feedback is Good when it did.</summary>
        Public Sub CreateFeatureSet(ByVal Sample As DPFP.Sample, ByVal Purpose As DataPurpose, ByRef Feedback As DPFP.Capture.CaptureFeedback, ByRef Features As DPFP.FeatureSet)
            Feedback = DPFP.Capture.CaptureFeedback.None
            If Sample Is Nothing Then Throw New ArgumentNullException("Sample")
            If Features Is Nothing Then Features = New DPFP.FeatureSet()
            Features.m_arrMap = CType(Sample.m_arrImage.Clone(), Boolean())
            Feedback = DPFP.Capture.CaptureFeedback.Good
        End Sub
    End Class

    ''' <summary>
    ''' Collects feature sets of one finger. After the last one needed the status is Ready, with the
    ''' template, when they all match, else Failed; Clear starts again.
    ''' </summary>
    Public Class Enrollment
        Public Enum Status
            Incomplete = 0
            Failed = 1
            Ready = 2
        End Enum

        Private ReadOnly m_lstMaps As New List(Of Boolean())
        Private m_eStatus As Status = Status.Incomplete
        Private m_objTemplate As DPFP.Template

        Public ReadOnly Property FeaturesNeeded() As Integer
            Get
                Return Prints.ENROL_SAMPLES - m_lstMaps.Count
            End Get
        End Property

        Public ReadOnly Property TemplateStatus() As Status
            Get
                Return m_eStatus
            End Get
        End Property

        Public ReadOnly Property Template() As DPFP.Template
            Get
                Return m_objTemplate
            End Get
        End Property

        Public Sub Clear()
            m_lstMaps.Clear()
            m_eStatus = Status.Incomplete
            m_objTemplate = Nothing
        End Sub

        Public Sub AddFeatures(ByVal Features As DPFP.FeatureSet)
            If Features Is Nothing OrElse Features.m_arrMap Is Nothing Then Throw New ArgumentNullException("Features")
            If m_eStatus <> Status.Incomplete Then Throw New InvalidOperationException("Enrollment is " & m_eStatus.ToString)
            m_lstMaps.Add(Features.m_arrMap)
            If FeaturesNeeded > 0 Then Exit Sub
            Dim arrMap As Boolean() = Prints.Enrol(m_lstMaps)
            If arrMap Is Nothing Then
                m_eStatus = Status.Failed
            Else
                m_objTemplate = New DPFP.Template(arrMap)
                m_eStatus = Status.Ready
            End If
        End Sub
    End Class

End Namespace

Namespace DPFP.Verification

    Public Class Verification
        Public Class Result
            Private m_bVerified As Boolean

            Public Property Verified() As Boolean
                Get
                    Return m_bVerified
                End Get
                Set(ByVal value As Boolean)
                    m_bVerified = value
                End Set
            End Property
        End Class

        ''' <summary>Verified is True when the features match the template.</summary>
        Public Sub Verify(ByVal Features As DPFP.FeatureSet, ByVal Template As DPFP.Template, ByVal VerificationResult As Result)
            If Features Is Nothing OrElse Features.m_arrMap Is Nothing Then Throw New ArgumentNullException("Features")
            If Template Is Nothing OrElse Template.m_arrMap Is Nothing Then Throw New ArgumentNullException("Template")
            VerificationResult.Verified = Prints.Score(Features.m_arrMap, Template.m_arrMap) < Prints.MATCH_THRESHOLD
        End Sub
    End Class

End Namespace

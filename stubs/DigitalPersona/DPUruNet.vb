' STAND-IN for the fingerprint reader's newer SDK (namespace DPUruNet): reader discovery and
' status, asynchronous capture, FMD extraction, enrolment, comparison, import and XML form. Only
' the members that BioMetricsV2 calls, written from those calls; the device is the simulated
' reader in StandIn.vb.
Imports System.Xml.Linq
Imports StandIn

Namespace DPUruNet

    Public Class Constants
        Public Enum ResultCode
            DP_SUCCESS = 0
            DP_DEVICE_FAILURE = 1
            DP_INVALID_DEVICE = 2
            DP_ENROLLMENT_NOT_READY = 3
        End Enum

        Public Enum ReaderStatuses
            DP_STATUS_READY = 0
            DP_STATUS_BUSY = 1
            DP_STATUS_NEED_CALIBRATION = 2
            DP_STATUS_FAILURE = 3
        End Enum

        Public Enum CapturePriority
            DP_PRIORITY_EXCLUSIVE = 1
        End Enum

        Public Enum CaptureProcessing
            DP_IMG_PROC_DEFAULT = 0
        End Enum

        Public Enum CaptureQuality
            DP_QUALITY_GOOD = 0
            DP_QUALITY_TIMED_OUT
            DP_QUALITY_CANCELED
            DP_QUALITY_NO_FINGER
            DP_QUALITY_FAKE_FINGER
            DP_QUALITY_FINGER_TOO_LEFT
            DP_QUALITY_FINGER_TOO_RIGHT
            DP_QUALITY_FINGER_TOO_HIGH
            DP_QUALITY_FINGER_TOO_LOW
            DP_QUALITY_FINGER_OFF_CENTER
            DP_QUALITY_SCAN_SKEWED
            DP_QUALITY_SCAN_TOO_SHORT
            DP_QUALITY_SCAN_TOO_LONG
            DP_QUALITY_SCAN_TOO_SLOW
            DP_QUALITY_SCAN_TOO_FAST
            DP_QUALITY_SCAN_WRONG_DIRECTION
            DP_QUALITY_READER_DIRTY
            DP_QUALITY_READER_FAILED
        End Enum

        Public Class Formats
            Public Enum Fid
                ANSI = 1
            End Enum

            Public Enum Fmd
                ANSI = 1
                DP_REGISTRATION = 2
            End Enum
        End Class
    End Class

    ''' <summary>A finger image from a capture.</summary>
    Public Class Fid
        Friend ReadOnly m_arrImage As Boolean()

        Friend Sub New(ByVal arrImage As Boolean())
            m_arrImage = arrImage
        End Sub
    End Class

    ''' <summary>A finger's features or an enrolled template (fingerprint minutiae data).</summary>
    Public Class Fmd
        Friend ReadOnly m_arrMap As Boolean()

        Friend Sub New(ByVal arrMap As Boolean())
            m_arrMap = arrMap
        End Sub

        Public Shared Function SerializeXml(ByVal objFmd As Fmd) As String
            Return New XElement("Fmd", Convert.ToBase64String(Prints.ToBytes(objFmd.m_arrMap))).ToString()
        End Function

        ''' <summary>Throws when the text is not an FMD written by SerializeXml.</summary>
        Public Shared Function DeserializeXml(ByVal szXml As String) As Fmd
            Dim objElement As XElement = XElement.Parse(szXml)
            If objElement.Name.LocalName <> "Fmd" Then Throw New FormatException("Not an Fmd")
            Return New Fmd(Prints.FromBytes(Convert.FromBase64String(objElement.Value)))
        End Function
    End Class

    Public Class DataResult(Of T)
        Private ReadOnly m_eResultCode As Constants.ResultCode
        Private ReadOnly m_objData As T

        Friend Sub New(ByVal eResultCode As Constants.ResultCode, ByVal objData As T)
            m_eResultCode = eResultCode
            m_objData = objData
        End Sub

        Public ReadOnly Property ResultCode() As Constants.ResultCode
            Get
                Return m_eResultCode
            End Get
        End Property

        Public ReadOnly Property Data() As T
            Get
                Return m_objData
            End Get
        End Property
    End Class

    Public Class CaptureResult
        Private ReadOnly m_eQuality As Constants.CaptureQuality
        Private ReadOnly m_eResultCode As Constants.ResultCode
        Private ReadOnly m_objData As Fid

        Friend Sub New(ByVal eQuality As Constants.CaptureQuality, ByVal eResultCode As Constants.ResultCode, ByVal objData As Fid)
            m_eQuality = eQuality
            m_eResultCode = eResultCode
            m_objData = objData
        End Sub

        Public ReadOnly Property Quality() As Constants.CaptureQuality
            Get
                Return m_eQuality
            End Get
        End Property

        Public ReadOnly Property ResultCode() As Constants.ResultCode
            Get
                Return m_eResultCode
            End Get
        End Property

        Public ReadOnly Property Data() As Fid
            Get
                Return m_objData
            End Get
        End Property
    End Class

    Public Class CompareResult
        Private ReadOnly m_iScore As Integer
        Private ReadOnly m_eResultCode As Constants.ResultCode

        Friend Sub New(ByVal eResultCode As Constants.ResultCode, ByVal iScore As Integer)
            m_eResultCode = eResultCode
            m_iScore = iScore
        End Sub

        ''' <summary>Dissimilarity: 0 is the same finger, &amp;H7FFFFFFF no likeness at all.</summary>
        Public ReadOnly Property Score() As Integer
            Get
                Return m_iScore
            End Get
        End Property

        Public ReadOnly Property ResultCode() As Constants.ResultCode
            Get
                Return m_eResultCode
            End Get
        End Property
    End Class

    Public Class ReaderStatus
        Private ReadOnly m_eStatus As Constants.ReaderStatuses

        Friend Sub New(ByVal eStatus As Constants.ReaderStatuses)
            m_eStatus = eStatus
        End Sub

        Public ReadOnly Property Status() As Constants.ReaderStatuses
            Get
                Return m_eStatus
            End Get
        End Property
    End Class

    Public Class Capabilities
        Public ReadOnly Property Resolutions() As Integer()
            Get
                ' Resolutions is always {500} in this stub, whatever the simulated reader is. The
                ' SDK reports the resolutions the attached reader itself supports.
                Return New Integer() {500}
            End Get
        End Property
    End Class

    Public Class ReaderCollection
        Inherits ObjectModel.ReadOnlyCollection(Of Reader)

        Private Sub New(ByVal lstReaders As IList(Of Reader))
            MyBase.New(lstReaders)
        End Sub

        ''' <summary>The simulated reader while it is plugged in, else none.</summary>
        Public Shared Function GetReaders() As ReaderCollection
            Dim lstReaders As New List(Of Reader)
            If SimulatedReader.Attached Then lstReaders.Add(New Reader())
            Return New ReaderCollection(lstReaders)
        End Function
    End Class

    ''' <summary>
    ''' After Open and CaptureAsync, each finger laid on the reader raises On_Captured, until
    ''' CancelCapture or Dispose.
    ''' </summary>
    Public Class Reader
        Implements IDisposable

        Private m_bOpen As Boolean
        Private m_bDisposed As Boolean
        Private ReadOnly m_objCapabilities As New Capabilities()

        Public Event On_Captured(ByVal result As CaptureResult)

        Friend Sub New()
        End Sub

        Private ReadOnly Property Working() As Boolean
            Get
                Return SimulatedReader.Attached AndAlso m_bDisposed = False
            End Get
        End Property

        Public ReadOnly Property Status() As ReaderStatus
            Get
                ' This stub only ever reports READY or FAILURE, decided by whether the reader is
                ' attached and not disposed. It never reports BUSY or NEED_CALIBRATION, which the
                ' SDK can report.
                Return New ReaderStatus(If(Working, Constants.ReaderStatuses.DP_STATUS_READY, Constants.ReaderStatuses.DP_STATUS_FAILURE))
            End Get
        End Property

        Public ReadOnly Property Capabilities() As Capabilities
            Get
                Return m_objCapabilities
            End Get
        End Property

        ''' <summary>
        ''' The priority argument is ignored here. In the SDK it decides how the reader is opened,
        ''' for example exclusively with DP_PRIORITY_EXCLUSIVE.
        ''' </summary>
        Public Function Open(ByVal ePriority As Constants.CapturePriority) As Constants.ResultCode
            If Working = False Then Return Constants.ResultCode.DP_DEVICE_FAILURE
            m_bOpen = True
            Return Constants.ResultCode.DP_SUCCESS
        End Function

        Public Function GetStatus() As Constants.ResultCode
            Return If(Working, Constants.ResultCode.DP_SUCCESS, Constants.ResultCode.DP_DEVICE_FAILURE)
        End Function

        ''' <summary>
        ''' Calibrate and Reset leave the device alone in this stub and only report whether the
        ''' simulated reader is working. In the SDK they act on the reader.
        ''' </summary>
        Public Function Calibrate() As Constants.ResultCode
            Return GetStatus()
        End Function

        Public Function Reset() As Constants.ResultCode
            Return GetStatus()
        End Function

        ''' <summary>
        ''' Format, processing and resolution are all ignored. The call only registers this reader
        ''' with SimulatedReader, so later fingers reach On_Captured.
        ''' </summary>
        Public Function CaptureAsync(ByVal eFormat As Constants.Formats.Fid, ByVal eProcessing As Constants.CaptureProcessing, ByVal iResolution As Integer) As Constants.ResultCode
            If Working = False OrElse m_bOpen = False Then Return Constants.ResultCode.DP_DEVICE_FAILURE
            SimulatedReader.AddReader(Me)
            Return Constants.ResultCode.DP_SUCCESS
        End Function

        Public Function CancelCapture() As Constants.ResultCode
            SimulatedReader.RemoveReader(Me)
            Return Constants.ResultCode.DP_SUCCESS
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            SimulatedReader.RemoveReader(Me)
            m_bOpen = False
            m_bDisposed = True
        End Sub

        Friend Sub Deliver(ByVal arrImage As Boolean())
            If arrImage Is Nothing Then
                RaiseEvent On_Captured(New CaptureResult(Constants.CaptureQuality.DP_QUALITY_NO_FINGER, Constants.ResultCode.DP_SUCCESS, Nothing))
            Else
                RaiseEvent On_Captured(New CaptureResult(Constants.CaptureQuality.DP_QUALITY_GOOD, Constants.ResultCode.DP_SUCCESS, New Fid(arrImage)))
            End If
        End Sub

        ''' <summary>The pending capture ends with the reader unplugged.</summary>
        Friend Sub DeliverRemoved()
            RaiseEvent On_Captured(New CaptureResult(Constants.CaptureQuality.DP_QUALITY_CANCELED, Constants.ResultCode.DP_DEVICE_FAILURE, Nothing))
        End Sub
    End Class

    Public Class FeatureExtraction
        Public Shared Function CreateFmdFromFid(ByVal objFid As Fid, ByVal eFormat As Constants.Formats.Fmd) As DataResult(Of Fmd)
            If objFid Is Nothing Then Throw New ArgumentNullException("objFid")
            ' The requested FMD format is ignored, and the result is a plain copy of the image
            ' rather than extracted features. It always comes back as DP_SUCCESS.
            Return New DataResult(Of Fmd)(Constants.ResultCode.DP_SUCCESS, New Fmd(CType(objFid.m_arrImage.Clone(), Boolean())))
        End Function
    End Class

    Public Class Comparison
        ''' <summary>
        ''' Both view indices are ignored, and each FMD is scored as a whole. In the SDK they choose
        ''' which view of a multi-view FMD is compared.
        ''' </summary>
        Public Shared Function Compare(ByVal objFmd1 As Fmd, ByVal iView1 As Integer, ByVal objFmd2 As Fmd, ByVal iView2 As Integer) As CompareResult
            If objFmd1 Is Nothing OrElse objFmd2 Is Nothing Then Throw New ArgumentNullException("Fmd")
            Return New CompareResult(Constants.ResultCode.DP_SUCCESS, Prints.Score(objFmd1.m_arrMap, objFmd2.m_arrMap))
        End Function
    End Class

    Public Class Enrollment
        ''' <summary>
        ''' DP_ENROLLMENT_NOT_READY until enough of the FMDs match one another; then the enrolled FMD.
        ''' </summary>
        Public Shared Function CreateEnrollmentFmd(ByVal eFormat As Constants.Formats.Fmd, ByVal lstFmds As IEnumerable(Of Fmd)) As DataResult(Of Fmd)
            Dim lstMaps As New List(Of Boolean())
            For Each objFmd As Fmd In lstFmds
                lstMaps.Add(objFmd.m_arrMap)
            Next
            Dim arrMap As Boolean() = Prints.Enrol(lstMaps)
            If arrMap Is Nothing Then Return New DataResult(Of Fmd)(Constants.ResultCode.DP_ENROLLMENT_NOT_READY, Nothing)
            Return New DataResult(Of Fmd)(Constants.ResultCode.DP_SUCCESS, New Fmd(arrMap))
        End Function
    End Class

    Public Class Importer
        ''' <summary>Reads a stored template (DPFP.Template.Serialize); throws when it is none.</summary>
        Public Shared Function ImportFmd(ByVal arrBytes As Byte(), ByVal eFrom As Constants.Formats.Fmd, ByVal eTo As Constants.Formats.Fmd) As DataResult(Of Fmd)
            ' eFrom and eTo are ignored, so no format conversion takes place. The bytes are only
            ' read back in the stub's own stored form.
            Return New DataResult(Of Fmd)(Constants.ResultCode.DP_SUCCESS, New Fmd(Prints.FromBytes(arrBytes)))
        End Function
    End Class

End Namespace

' STAND-IN: not the fingerprint reader's SDK. This file holds the simulated reader that stands in
' for the device behind both SDK stand-ins (DPFP.vb and DPUruNet.vb), and the plain fingerprint
' model they share. It is written from the calls that BioMetricsV2 makes, not from the vendor's SDK.
'
' A finger is a small text file of 16 lines of 16 characters: '#' is a ridge, any other character
' is a valley. SimulatedReader.PresentFinger(file) lays that finger on the reader; every capture
' that is running receives it. Two presentations of the same finger may differ in a few cells and
' still match; different fingers don't.
Imports System.IO

Namespace StandIn

    ''' <summary>
    ''' The simulated reader: the only hook a caller (test or example) uses.
    ''' </summary>
    Public NotInheritable Class SimulatedReader
        Friend Const SERIAL_NUMBER As String = "SIM-0001"

        Private Shared ReadOnly m_objLock As New Object
        Private Shared m_bAttached As Boolean = True
        Private Shared ReadOnly m_lstCaptures As New List(Of DPFP.Capture.Capture)
        Private Shared ReadOnly m_lstReaders As New List(Of DPUruNet.Reader)

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Whether the reader is plugged in (True at start). Unplugging tells every running capture
        ''' that the reader is gone; plugging it in again tells the DPFP captures.
        ''' </summary>
        Public Shared Property Attached() As Boolean
            Get
                Return m_bAttached
            End Get
            Set(ByVal value As Boolean)
                If value = m_bAttached Then Exit Property
                m_bAttached = value
                For Each objCapture As DPFP.Capture.Capture In Snapshot(m_lstCaptures)
                    objCapture.DeliverConnection(value)
                Next
                If value = False Then
                    For Each objReader As DPUruNet.Reader In Snapshot(m_lstReaders)
                        RemoveReader(objReader)
                        objReader.DeliverRemoved()
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Lays the finger read from szSampleFile on the reader. A file that is missing or is not a
        ''' finger reads as no finger. Nothing happens while the reader is unplugged.
        ''' </summary>
        Public Shared Sub PresentFinger(ByVal szSampleFile As String)
            If m_bAttached = False Then Exit Sub
            Dim arrImage As Boolean() = Prints.ReadImage(szSampleFile)
            For Each objCapture As DPFP.Capture.Capture In Snapshot(m_lstCaptures)
                objCapture.Deliver(arrImage)
            Next
            For Each objReader As DPUruNet.Reader In Snapshot(m_lstReaders)
                objReader.Deliver(arrImage)
            Next
        End Sub

        Friend Shared Sub AddCapture(ByVal objCapture As DPFP.Capture.Capture)
            SyncLock m_objLock
                If m_lstCaptures.Contains(objCapture) = False Then m_lstCaptures.Add(objCapture)
            End SyncLock
        End Sub

        Friend Shared Sub RemoveCapture(ByVal objCapture As DPFP.Capture.Capture)
            SyncLock m_objLock
                m_lstCaptures.Remove(objCapture)
            End SyncLock
        End Sub

        Friend Shared Sub AddReader(ByVal objReader As DPUruNet.Reader)
            SyncLock m_objLock
                If m_lstReaders.Contains(objReader) = False Then m_lstReaders.Add(objReader)
            End SyncLock
        End Sub

        Friend Shared Sub RemoveReader(ByVal objReader As DPUruNet.Reader)
            SyncLock m_objLock
                m_lstReaders.Remove(objReader)
            End SyncLock
        End Sub

        ' Handlers may start or stop captures while a finger is delivered, so delivery walks a copy.
        Private Shared Function Snapshot(Of T)(ByVal lst As List(Of T)) As T()
            SyncLock m_objLock
                Return lst.ToArray()
            End SyncLock
        End Function
    End Class

    ''' <summary>
    ''' The fingerprint model shared by both SDK stand-ins: a finger image is 256 cells (16 x 16),
    ''' True for a ridge. Features, templates and FMDs are all that same 256-cell map.
    ''' </summary>
    Friend Module Prints
        Public Const SIDE As Integer = 16
        Public Const CELLS As Integer = SIDE * SIDE
        Public Const PROBABILITY_ONE As Integer = &H7FFFFFFF
        ''' <summary>A score below this (a chance of 1 in 100000 of a false match) is a match.</summary>
        Public Const MATCH_THRESHOLD As Integer = 21475
        ''' <summary>Presentations of one finger that an enrolment needs.</summary>
        Public Const ENROL_SAMPLES As Integer = 4

        Private ReadOnly MAGIC As Byte() = {AscW("F"c), AscW("P"c), AscW("S"c), 1}

        ''' <summary>
        ''' Returns Nothing for a file that can't be read, isn't 16 lines of 16 characters, or has
        ''' no ridge.
        ''' </summary>
        Public Function ReadImage(ByVal szFile As String) As Boolean()
            Dim arrLines As String()
            Try
                arrLines = File.ReadAllLines(szFile)
            Catch ex As Exception
                Return Nothing
            End Try
            Dim lstRows As New List(Of String)
            For Each szLine As String In arrLines
                If szLine.Trim().Length > 0 Then lstRows.Add(szLine.TrimEnd())
            Next
            If lstRows.Count <> SIDE Then Return Nothing
            Dim arrImage(CELLS - 1) As Boolean
            Dim bRidge As Boolean = False
            For iRow As Integer = 0 To SIDE - 1
                If lstRows(iRow).Length <> SIDE Then Return Nothing
                For iCol As Integer = 0 To SIDE - 1
                    arrImage(iRow * SIDE + iCol) = (lstRows(iRow)(iCol) = "#"c)
                    bRidge = bRidge Or arrImage(iRow * SIDE + iCol)
                Next
            Next
            If bRidge = False Then Return Nothing
            Return arrImage
        End Function

        ''' <summary>
        ''' Dissimilarity from 0 (the same map) to PROBABILITY_ONE: the share of differing cells to
        ''' the fourth power, so a few differing cells still score under MATCH_THRESHOLD.
        ''' </summary>
        Public Function Score(ByVal arrA As Boolean(), ByVal arrB As Boolean()) As Integer
            Dim iDiff As Integer = 0
            For i As Integer = 0 To CELLS - 1
                If arrA(i) <> arrB(i) Then iDiff += 1
            Next
            Return CInt(Math.Round(PROBABILITY_ONE * Math.Pow(iDiff / CELLS, 4)))
        End Function

        ''' <summary>
        ''' Builds an enrolment map from the largest group of maps that match one of them; Nothing
        ''' when that group has fewer than ENROL_SAMPLES maps. Each cell takes the group's majority.
        ''' </summary>
        Public Function Enrol(ByVal lstMaps As IList(Of Boolean())) As Boolean()
            Dim lstBest As New List(Of Boolean())
            For Each arrCentre As Boolean() In lstMaps
                Dim lstGroup As New List(Of Boolean())
                For Each arrOther As Boolean() In lstMaps
                    If Score(arrCentre, arrOther) < MATCH_THRESHOLD Then lstGroup.Add(arrOther)
                Next
                If lstGroup.Count > lstBest.Count Then lstBest = lstGroup
            Next
            If lstBest.Count < ENROL_SAMPLES Then Return Nothing
            Dim arrResult(CELLS - 1) As Boolean
            For i As Integer = 0 To CELLS - 1
                Dim iRidges As Integer = 0
                For Each arrMap As Boolean() In lstBest
                    If arrMap(i) Then iRidges += 1
                Next
                arrResult(i) = iRidges * 2 > lstBest.Count
            Next
            Return arrResult
        End Function

        ''' <summary>The stored form of a template: "FPS", a version byte, then 32 bytes of cells.</summary>
        Public Function ToBytes(ByVal arrMap As Boolean()) As Byte()
            Dim arrBytes(MAGIC.Length + CELLS \ 8 - 1) As Byte
            Array.Copy(MAGIC, arrBytes, MAGIC.Length)
            For i As Integer = 0 To CELLS - 1
                If arrMap(i) Then arrBytes(MAGIC.Length + i \ 8) = arrBytes(MAGIC.Length + i \ 8) Or CByte(1 << (i Mod 8))
            Next
            Return arrBytes
        End Function

        ''' <summary>Throws FormatException for bytes that are not a stored template.</summary>
        Public Function FromBytes(ByVal arrBytes As Byte()) As Boolean()
            If arrBytes Is Nothing OrElse arrBytes.Length <> MAGIC.Length + CELLS \ 8 Then
                Throw New FormatException("Not a fingerprint template")
            End If
            For i As Integer = 0 To MAGIC.Length - 1
                If arrBytes(i) <> MAGIC(i) Then Throw New FormatException("Not a fingerprint template")
            Next
            Dim arrMap(CELLS - 1) As Boolean
            For i As Integer = 0 To CELLS - 1
                arrMap(i) = (arrBytes(MAGIC.Length + i \ 8) And CByte(1 << (i Mod 8))) <> 0
            Next
            Return arrMap
        End Function
    End Module

End Namespace

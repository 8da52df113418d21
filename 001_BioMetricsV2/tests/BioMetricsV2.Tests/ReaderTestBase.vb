Imports System.IO
Imports StandIn
Imports Xunit

' The simulated reader is one shared device, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh application folder (with BioTemplates) per test, the fingers to present, and reader
''' objects that are closed when the test ends.
''' </summary>
Public MustInherit Class ReaderTestBase
    Implements IDisposable

    Protected ReadOnly m_szAppPath As String
    Private ReadOnly m_lstClose As New List(Of Action)

    Protected Sub New()
        SimulatedReader.Attached = True
        m_szAppPath = Path.Combine(Path.GetTempPath(), "BioTests-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(TemplatesFolder)
    End Sub

    Protected ReadOnly Property TemplatesFolder() As String
        Get
            Return Path.Combine(m_szAppPath, "BioTemplates")
        End Get
    End Property

    Protected Function TemplateFile(ByVal szName As String) As String
        Return Path.Combine(TemplatesFolder, szName)
    End Function

    Protected Function TemplateNames() As String()
        Return Directory.GetFiles(TemplatesFolder).Select(Function(sz) Path.GetFileName(sz)).OrderBy(Function(sz) sz).ToArray()
    End Function

    Protected Shared Sub Present(ByVal ParamArray arrFingers() As String)
        For Each szFinger As String In arrFingers
            SimulatedReader.PresentFinger(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "fingers", szFinger & ".txt"))
        Next
    End Sub

    Protected Sub CloseAtEnd(ByVal objClose As Action)
        m_lstClose.Add(objClose)
    End Sub

    ''' <summary>Enrols szFinger for the clerk with cNewBioMetricV2 and saves it as clerk-finger-Template.dat.</summary>
    Protected Function EnrolV2(ByVal lClerk As Long, ByVal lFinger As Long, ByVal szFinger As String) As String
        Dim objBio As New cNewBioMetricV2
        Try
            Assert.True(objBio.InitReader(m_szAppPath, 1, cNewBioMetricV2.eOpenMode.eOpenEnrollment, False).m_bOK)
            Assert.True(objBio.StartCapture().m_bOK)
            Present(szFinger, szFinger, szFinger, szFinger)
            Dim szFile As String = TemplateFile(lClerk & "-" & lFinger & "-Template.dat")
            Assert.True(objBio.SaveTemplate(szFile))
            Return szFile
        Finally
            objBio.Close()
        End Try
    End Function

    ''' <summary>Enrols szFinger for the clerk with cBioMetricEnrollmentV1 and saves it as clerk-finger-Template.bin.</summary>
    Protected Function EnrolV1(ByVal lClerk As Long, ByVal lFinger As Long, ByVal szFinger As String) As String
        Dim objEnrol As New cBioMetricEnrollmentV1
        Try
            Assert.True(objEnrol.InitReader().m_bOK)
            Assert.True(objEnrol.StartCapture().m_bOK)
            Present(szFinger, szFinger, szFinger, szFinger)
            Dim szFile As String = TemplateFile(lClerk & "-" & lFinger & "-Template.bin")
            Assert.True(objEnrol.SaveTemplate(szFile))
            Return szFile
        Finally
            objEnrol.Close()
        End Try
    End Function

    ''' <summary>A cNewBioMetricV2 identifying clerks from the saved templates; its scans go to lstScans.</summary>
    Protected Function OpenV2Reader(ByVal lstScans As List(Of BioMetricVerifyEventArgs)) As cNewBioMetricV2
        Dim objBio As New cNewBioMetricV2
        CloseAtEnd(AddressOf objBio.Close)
        AddHandler objBio.OnScan, Sub(sender, e) lstScans.Add(e)
        Assert.True(objBio.InitReader(m_szAppPath, 1, cNewBioMetricV2.eOpenMode.eOpenReader, False).m_bOK)
        Assert.False(objBio.LoadTemplates(m_szAppPath).m_bError)
        Assert.True(objBio.StartCapture().m_bOK)
        Return objBio
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each objClose As Action In m_lstClose
            objClose()
        Next
        SimulatedReader.Attached = True
        Try
            Directory.Delete(m_szAppPath, True)
        Catch ex As Exception
        End Try
    End Sub
End Class

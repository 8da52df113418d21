' Exercises the V1 enrolment and verify classes on the simulated reader. The helpers create each
' object, hand its Close to CloseAtEnd so the base class releases the reader when the test ends,
' and wire its events into a list. Events are raised during each PresentFinger call, so the
' asserts read the list straight after Present. Enrolment needs four agreeing samples.
' Verification needs LoadTemplates before a scan can match, and clerk and finger come from the
' template file name.
Imports System.IO
Imports StandIn
Imports Xunit

Public Class BioMetricV1Tests
    Inherits ReaderTestBase

    Private Function OpenEnrolment(ByVal lstMessages As List(Of String)) As cBioMetricEnrollmentV1
        Dim objEnrol As New cBioMetricEnrollmentV1
        CloseAtEnd(AddressOf objEnrol.Close)
        AddHandler objEnrol.UpdateStatus, Sub(sender, e) lstMessages.Add(e.Message)
        Assert.True(objEnrol.InitReader().m_bOK)
        Assert.True(objEnrol.StartCapture().m_bOK)
        Return objEnrol
    End Function

    Private Function OpenVerify(ByVal lstScans As List(Of BioMetricVerifyEventArgs)) As cBioMetricVerifyV1
        Dim objVerify As New cBioMetricVerifyV1
        CloseAtEnd(AddressOf objVerify.Close)
        AddHandler objVerify.OnScan, Sub(sender, e) lstScans.Add(e)
        Assert.True(objVerify.InitReader(1).m_bOK)
        Return objVerify
    End Function

    <Fact>
    Public Sub Enrol_CountsDownTheSamplesAndSavesTheTemplate()
        Dim lstMessages As New List(Of String)
        Dim objEnrol As cBioMetricEnrollmentV1 = OpenEnrolment(lstMessages)

        Present("thumb-1", "thumb-2", "thumb-1", "thumb-2")

        ' Only messages starting with "Fingerprint " are compared, because UpdateStatus carries
        ' other text too. Each of the four samples lowers the count from 3 down to 0, and
        ' completion follows.
        Assert.Equal({"Fingerprint Samples Needed: 3", "Fingerprint Samples Needed: 2", "Fingerprint Samples Needed: 1",
                      "Fingerprint Samples Needed: 0", "Fingerprint Verification Complete"},
                     lstMessages.Where(Function(sz) sz.StartsWith("Fingerprint ")).ToArray())
        Assert.True(objEnrol.TemplateComplete)
        Assert.True(objEnrol.SaveTemplate(TemplateFile("16-2-Template.bin")))
        Assert.True(New FileInfo(TemplateFile("16-2-Template.bin")).Length > 0)
    End Sub

    <Fact>
    Public Sub Enrol_SamplesThatDoNotMatch_StartAgain()
        Dim lstMessages As New List(Of String)
        OpenEnrolment(lstMessages)

        Present("thumb-1", "thumb-2", "thumb-1", "index")
        Assert.DoesNotContain("Fingerprint Verification Complete", lstMessages)

        ' The set ending with index was dropped: three new samples leave one still needed, so
        ' counting restarted from four.
        Present("thumb-1", "thumb-2", "thumb-1")
        Assert.Equal("Fingerprint Samples Needed: 1", lstMessages.Last())
        Present("thumb-2")
        Assert.Equal("Fingerprint Verification Complete", lstMessages.Last())
    End Sub

    <Fact>
    Public Sub LoadTemplates_Verify_SameFingerIdentifiesTheClerk_OtherFingerDoesNot()
        ' Enrolled from thumb-1. thumb-2 is another scan of the same finger, and index is a
        ' different finger.
        EnrolV1(16, 2, "thumb-1")
        Dim lstScans As New List(Of BioMetricVerifyEventArgs)
        Dim objVerify As cBioMetricVerifyV1 = OpenVerify(lstScans)

        Dim objRes As cLoadTemplatesResult = objVerify.LoadTemplates(m_szAppPath)
        Assert.Equal(1, objRes.m_iTemplatesRead)
        Assert.True(objVerify.StartCapture().m_bOK)
        Present("thumb-2", "index")

        Assert.Equal(16L, lstScans(0).ClerkID)
        Assert.Equal(0L, lstScans(1).ClerkID)
        Assert.Equal("FingerPrint Not Found", lstScans(1).ErrorText)
    End Sub

    <Fact>
    Public Sub DeleteBioTemplates_ForgetsTheClerkUntilTheNextLoad()
        EnrolV1(16, 2, "thumb-1")
        Dim lstScans As New List(Of BioMetricVerifyEventArgs)
        Dim objVerify As cBioMetricVerifyV1 = OpenVerify(lstScans)
        objVerify.LoadTemplates(m_szAppPath)
        objVerify.StartCapture()

        objVerify.DeleteBioTemplates(16)
        Present("thumb-1")
        objVerify.LoadTemplates(m_szAppPath)
        ' The reload reads the file again, so the second scan of the same finger matches clerk 16.
        Present("thumb-1")

        Assert.Equal({0L, 16L}, lstScans.Select(Function(e) e.ClerkID).ToArray())
    End Sub

    <Fact>
    Public Sub LoadTemplates_DeletesEmptyMisnamedAndUnreadableFiles()
        ' The bad files are an empty file, text that is no template, a non-numeric clerk, and a
        ' name with an extra dash-separated number. LoadTemplates removes all of them and counts
        ' only the enrolled file.
        Dim szGood As String = EnrolV1(16, 2, "thumb-1")
        File.WriteAllBytes(TemplateFile("20-1-Template.bin"), New Byte() {})
        File.WriteAllText(TemplateFile("21-1-Template.bin"), "not a template")
        File.Copy(szGood, TemplateFile("abc-1-Template.bin"))
        File.Copy(szGood, TemplateFile("1-2-3-Template.bin"))

        ' LoadTemplates works on an object that never opened the reader.
        Dim objRes As cLoadTemplatesResult = New cBioMetricVerifyV1().LoadTemplates(m_szAppPath)

        Assert.Equal(1, objRes.m_iTemplatesRead)
        Assert.Equal({"16-2-Template.bin"}, TemplateNames())
    End Sub

    <Fact>
    Public Sub StartCapture_BeforeInitReader_ReportsReaderNotOpen()
        Assert.Equal("Reader Not Open", New cBioMetricVerifyV1().StartCapture().m_szError)
        Assert.Equal("Reader Not Open", New cBioMetricEnrollmentV1().StartCapture().m_szError)
    End Sub

    <Fact>
    Public Sub FingerLiftedWithoutASample_ReportsAnErrorOnTheEleventhInARow()
        Dim lstErrors As New List(Of BioMetricVerifyEventArgs)
        Dim objVerify As cBioMetricVerifyV1 = OpenVerify(New List(Of BioMetricVerifyEventArgs))
        AddHandler objVerify.OnDLLError, Sub(sender, e) lstErrors.Add(e)
        objVerify.StartCapture()

        ' A file that does not exist gives no sample. The first ten such scans raise OnDLLError
        ' without HasError, and the eleventh raises it with HasError.
        For i As Integer = 1 To 11
            SimulatedReader.PresentFinger(Path.Combine(m_szAppPath, "no-such-finger.txt"))
        Next

        Assert.Equal(Enumerable.Repeat(False, 10).Concat({True}).ToArray(), lstErrors.Select(Function(e) e.HasError).ToArray())
    End Sub
End Class

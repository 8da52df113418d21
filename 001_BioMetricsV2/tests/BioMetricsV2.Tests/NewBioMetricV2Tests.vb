' Exercises cNewBioMetricV2 in both open modes on the simulated reader. OpenEnrolment and the base
' class's OpenV2Reader open the object, register its Close for the end of the test and route its
' events into lists. OpenV2Reader loads templates before StartCapture so that scans can match.
' Events are raised during each Present, so the lists are checked right after it. Clerk and finger
' come from template file names, and a match needs a score below MinScore.
Imports System.IO
Imports DPUruNet
Imports StandIn
Imports Xunit

Public Class NewBioMetricV2Tests
    Inherits ReaderTestBase

    Private Function OpenEnrolment(ByVal lstMessages As List(Of String)) As cNewBioMetricV2
        Dim objBio As New cNewBioMetricV2
        CloseAtEnd(AddressOf objBio.Close)
        AddHandler objBio.UpdateStatus, Sub(sender, e) lstMessages.Add(e.Message)
        ' Beeps on, as the till opens the reader unless its terminal turns them off.
        Assert.True(objBio.InitReader(m_szAppPath, 1, cNewBioMetricV2.eOpenMode.eOpenEnrollment, True).m_bOK)
        Assert.True(objBio.StartCapture().m_bOK)
        Return objBio
    End Function

    <Fact>
    Public Sub Enrol_ReportsEachScanAndSavesTheTemplate()
        Dim lstMessages As New List(Of String)
        Dim objBio As cNewBioMetricV2 = OpenEnrolment(lstMessages)

        Present("thumb-1", "thumb-2", "thumb-1", "thumb-2")

        ' Unlike V1, every UpdateStatus message is compared. Each scan reports how many scans
        ' remain and its quality.
        Assert.Equal({"A Finger Was Captured - Remaining 3 Quality: Good",
                      "A Finger Was Captured - Remaining 2 Quality: Good",
                      "A Finger Was Captured - Remaining 1 Quality: Good",
                      "A Finger Was Captured - Remaining 0 Quality: Good",
                      "Fingerprint Verification Complete"}, lstMessages.ToArray())
        Assert.True(objBio.TemplateComplete)
        Assert.True(objBio.SaveTemplate(TemplateFile("15-1-Template.dat")))
        Assert.True(New FileInfo(TemplateFile("15-1-Template.dat")).Length > 0)
    End Sub

    <Fact>
    Public Sub Enrol_ScansOfAnotherFinger_AskForOneMoreScan()
        Dim lstMessages As New List(Of String)
        Dim objBio As cNewBioMetricV2 = OpenEnrolment(lstMessages)

        ' The third scan is a different finger. Instead of restarting, MaxReads grows from four to
        ' five, so one more matching scan completes the template.
        Present("thumb-1", "thumb-2", "index", "thumb-1")
        Assert.Equal("Finger Set Not Matched - Retry 1", lstMessages.Last())
        Assert.False(objBio.TemplateComplete)
        Assert.Equal(5, objBio.MaxReads)

        Present("thumb-2")
        Assert.Equal("Fingerprint Verification Complete", lstMessages.Last())
        Assert.True(objBio.TemplateComplete)
    End Sub

    <Fact>
    Public Sub SaveTemplate_WithoutEnrolment_WritesNothing()
        Dim objBio As New cNewBioMetricV2
        ' With nothing enrolled, SaveTemplate returns False and creates no file.
        Assert.False(objBio.SaveTemplate(TemplateFile("15-1-Template.dat")))
        Assert.Empty(TemplateNames())
    End Sub

    <Fact>
    Public Sub LoadTemplates_ReadsSavedTemplatesAndTurnsV1FilesIntoDat()
        EnrolV2(15, 1, "thumb-1")
        ' Loading converts the V1 .bin file into a .dat, so only .dat files remain. Both clerks
        ' are then identified: index gives 16 and thumb-2 gives 15.
        EnrolV1(16, 2, "index")
        Dim lstScans As New List(Of BioMetricVerifyEventArgs)

        OpenV2Reader(lstScans)

        Assert.Equal({"15-1-Template.dat", "16-2-Template.dat"}, TemplateNames())
        Present("index", "thumb-2")
        Assert.Equal({16L, 15L}, lstScans.Select(Function(e) e.ClerkID).ToArray())
    End Sub

    <Fact>
    Public Sub LoadTemplates_DeletesEmptyMisnamedAndUnreadableFiles()
        Dim szGood As String = EnrolV2(15, 1, "thumb-1")
        File.WriteAllText(TemplateFile("20-1-Template.dat"), String.Empty)
        File.WriteAllText(TemplateFile("21-1-Template.dat"), "not a template")
        File.Copy(szGood, TemplateFile("abc-1-Template.dat"))
        ' Clerk 0 and a name with no numbers also count as misnamed. Deleting the bad files does
        ' not set m_bError.
        File.Copy(szGood, TemplateFile("0-1-Template.dat"))
        File.Copy(szGood, TemplateFile("Template.dat"))

        Dim objRes As cLoadTemplatesResult = New cNewBioMetricV2().LoadTemplates(m_szAppPath)

        Assert.False(objRes.m_bError)
        Assert.Equal(1, objRes.m_iTemplatesRead)
        Assert.Equal({"15-1-Template.dat"}, TemplateNames())
    End Sub

    <Fact>
    Public Sub Scan_SameFingerIdentifiesTheClerkWithAScore_OtherFingerDoesNot()
        EnrolV2(15, 1, "thumb-1")
        Dim lstScans As New List(Of BioMetricVerifyEventArgs)
        Dim objBio As cNewBioMetricV2 = OpenV2Reader(lstScans)

        Present("thumb-2")
        Assert.Equal(15L, lstScans(0).ClerkID)
        Assert.False(lstScans(0).HasError)
        ' The score lies between 1 and MinScore - 1. ScoreResult, keyed clerk:finger, holds the
        ' same value in a cScoreResults.
        Assert.InRange(lstScans(0).Score, 1, objBio.MinScore - 1)
        Assert.Equal(CLng(lstScans(0).Score), CType(objBio.ScoreResult("15:1"), cScoreResults).m_lScore)

        Present("index")
        Assert.Equal(0L, lstScans(1).ClerkID)
        Assert.Equal("FingerPrint Not Found", lstScans(1).ErrorText)

        ' A match needs a score below MinScore.
        objBio.MinScore = lstScans(0).Score
        Present("thumb-2")
        ' A score equal to MinScore is not below it, so the same finger now gives clerk 0.
        Assert.Equal(0L, lstScans(2).ClerkID)
    End Sub

    <Fact>
    Public Sub Scan_NotAFinger_ReportsTheQuality()
        EnrolV2(15, 1, "thumb-1")
        Dim lstScans As New List(Of BioMetricVerifyEventArgs)
        OpenV2Reader(lstScans)

        ' A template file is not a finger image, so the scan reports the quality No Finger.
        SimulatedReader.PresentFinger(TemplateFile("15-1-Template.dat"))

        Assert.Equal(0L, lstScans.Single().ClerkID)
        Assert.Equal("Read Error Quality: No Finger", lstScans.Single().ErrorText)
    End Sub

    <Fact>
    Public Sub DeleteBioTemplates_ForgetsOnlyThatClerk()
        EnrolV2(15, 1, "thumb-1")
        EnrolV2(16, 1, "index")
        Dim lstScans As New List(Of BioMetricVerifyEventArgs)
        Dim objBio As cNewBioMetricV2 = OpenV2Reader(lstScans)

        ' Only clerk 15 is dropped, so thumb-1 finds nobody while index still finds clerk 16.
        objBio.DeleteBioTemplates(15)
        Present("thumb-1", "index")

        Assert.Equal({0L, 16L}, lstScans.Select(Function(e) e.ClerkID).ToArray())
    End Sub

    <Fact>
    Public Sub GetStatus_ReadsTheReader_AndReportsItsRemoval()
        Dim lstScans As New List(Of BioMetricVerifyEventArgs)
        Dim objBio As cNewBioMetricV2 = OpenV2Reader(lstScans)
        Dim lstChanges As New List(Of BioMetricStatusEventArgs)
        Dim lstRemoved As New List(Of BioMetricVerifyEventArgs)
        AddHandler objBio.OnStatusChange, Sub(sender, e) lstChanges.Add(e)
        AddHandler objBio.OnReaderDisconnected, Sub(sender, e) lstRemoved.Add(e)

        Dim objStatus As cNewBioMetricV2.cGetStatusResult = objBio.GetStatus(True)
        Assert.False(objStatus.m_bError)
        Assert.Equal(Constants.ResultCode.DP_SUCCESS, objStatus.m_eResultCode)
        Assert.Equal(Constants.ReaderStatuses.DP_STATUS_READY, objStatus.m_eReaderStatus)
        Assert.Equal(1, objStatus.m_iReaderCount)
        Assert.True(objBio.ReaderOpen)
        ' No OnStatusChange is raised while the reader stays as it was.
        Assert.Empty(lstChanges)

        ' Detaching raises OnReaderDisconnected inside the setter. The next GetStatus reports
        ' failure and raises one OnStatusChange with no readers.
        SimulatedReader.Attached = False
        Assert.True(lstRemoved.Single().HasError)
        objStatus = objBio.GetStatus(True)
        Assert.True(objStatus.m_bError)
        Assert.Equal(Constants.ReaderStatuses.DP_STATUS_FAILURE, objStatus.m_eReaderStatus)
        Assert.Equal(0, lstChanges.Single().ReaderCount)
    End Sub

    <Fact>
    Public Sub InitReader_NoReader_FailsAndCaptureCannotStart()
        ' With no reader attached, InitReader fails with No Readers, and StartCapture then refuses
        ' with Reader Not Open.
        SimulatedReader.Attached = False
        Dim objBio As New cNewBioMetricV2

        Dim objRes As cBioMetricFuncionResult = objBio.InitReader(m_szAppPath, 1, cNewBioMetricV2.eOpenMode.eOpenReader, False)

        Assert.False(objRes.m_bOK)
        Assert.Equal("No Readers", objRes.m_szError)
        Assert.Equal("Reader Not Open", objBio.StartCapture().m_szError)
    End Sub
End Class

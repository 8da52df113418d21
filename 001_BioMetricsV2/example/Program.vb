' Main builds a fresh application folder and records the fingers folder. It then runs the V2 class
' and the V1 classes through the same sequence. Each run attaches printers to the object's events,
' opens for enrolment, presents four finger files and saves the template. It then opens for
' identification, loads templates before StartCapture, scans, deletes the clerk and scans again.
' Events are raised while a finger is presented, so their lines appear between the Present lines.
' Results are printed, not checked.
Imports System.IO
Imports BioMetricsV2
Imports StandIn

''' <summary>
''' Runs the jobs of BioMetricsV2 on the simulated fingerprint reader (stubs/DigitalPersona): enrol
''' a clerk's finger and save the template, load the templates, identify the clerk by the same
''' finger and not by another, delete the clerk's templates and read the reader's status; then the
''' same with the V1 classes. A finger is a file in fingers/, laid on the reader with
''' SimulatedReader.PresentFinger.
''' </summary>
Module Program
    ''' <summary>
    ''' Folder of finger files beside the executable. Main must set it before any Present call,
    ''' because Present builds each file path from it.
    ''' </summary>
    Private m_szFingers As String

    Sub Main()
        m_szFingers = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "fingers")
        Dim szAppPath As String = Path.Combine(Path.GetTempPath(), "BioMetricsExample") & Path.DirectorySeparatorChar
        ' A folder left by an earlier run is removed with its contents, so LoadTemplates finds
        ' only the templates saved in this run.
        If Directory.Exists(szAppPath) Then Directory.Delete(szAppPath, True)
        ' CreateDirectory also creates the missing application folder, so one call makes both
        ' folders. SaveTemplate writes into BioTemplates.
        Directory.CreateDirectory(Path.Combine(szAppPath, "BioTemplates"))
        Console.WriteLine("Application path: " & szAppPath)
        RunV2(szAppPath)
        RunV1(szAppPath)
    End Sub

    Private Sub RunV2(ByVal szAppPath As String)
        Console.WriteLine("== cNewBioMetricV2: enrol clerk 15, finger 1")
        Dim objBio As New cNewBioMetricV2
        AddHandler objBio.UpdateStatus, AddressOf PrintUpdate
        AddHandler objBio.OnScan, AddressOf PrintScan

        ' False leaves beeps off; the tests pass True to turn them on.
        PrintResult("InitReader (enrolment)", objBio.InitReader(szAppPath, 1, cNewBioMetricV2.eOpenMode.eOpenEnrollment, False))
        PrintResult("StartCapture", objBio.StartCapture())
        ' Four scans of one finger complete an enrolment, as the tests show with remaining counts
        ' 3, 2, 1 and 0. thumb-1 and thumb-2 are two scans of the same finger.
        Present("thumb-1", "thumb-2", "thumb-1", "thumb-2")
        Console.WriteLine("TemplateComplete: " & objBio.TemplateComplete)
        Console.WriteLine("SaveTemplate: " & objBio.SaveTemplate(Path.Combine(szAppPath, "BioTemplates", "15-1-Template.dat")))
        ' Capture is stopped before the same object is reopened in reader mode.
        objBio.StopCapture()

        Console.WriteLine("== cNewBioMetricV2: identify")
        PrintResult("InitReader (reader)", objBio.InitReader(szAppPath, 1, cNewBioMetricV2.eOpenMode.eOpenReader, False))
        Dim objLoad As cLoadTemplatesResult = objBio.LoadTemplates(szAppPath)
        Console.WriteLine("LoadTemplates: read " & objLoad.m_iTemplatesRead & " error " & objLoad.m_bError & " " & objLoad.m_szError)
        PrintResult("StartCapture", objBio.StartCapture())
        ' thumb-2 should match clerk 15, and index should report no match.
        Present("thumb-2", "index")
        Console.WriteLine("DeleteBioTemplates(15)")
        objBio.DeleteBioTemplates(15)
        ' DeleteBioTemplates drops the clerk only from the loaded set, so this scan finds no match
        ' until templates are loaded again.
        Present("thumb-1")

        Dim objStatus As cNewBioMetricV2.cGetStatusResult = objBio.GetStatus(True)
        Console.WriteLine("GetStatus: result " & objStatus.m_eResultCode.ToString & ", reader " & objStatus.m_eReaderStatus.ToString & ", readers " & objStatus.m_iReaderCount & ", error " & objStatus.m_bError)
        objBio.Close()
    End Sub

    Private Sub RunV1(ByVal szAppPath As String)
        Console.WriteLine("== cBioMetricEnrollmentV1: enrol clerk 16, finger 2")
        Dim objEnrol As New cBioMetricEnrollmentV1
        AddHandler objEnrol.UpdateStatus, AddressOf PrintUpdate
        PrintResult("InitReader", objEnrol.InitReader())
        PrintResult("StartCapture", objEnrol.StartCapture())
        Present("thumb-1", "thumb-2", "thumb-1", "thumb-2")
        Console.WriteLine("SaveTemplate: " & objEnrol.SaveTemplate(Path.Combine(szAppPath, "BioTemplates", "16-2-Template.bin")))
        objEnrol.Close()

        Console.WriteLine("== cBioMetricVerifyV1: identify")
        Dim objVerify As New cBioMetricVerifyV1
        AddHandler objVerify.OnScan, AddressOf PrintScan
        PrintResult("InitReader", objVerify.InitReader(1))
        Dim objLoad As cLoadTemplatesResult = objVerify.LoadTemplates(szAppPath)
        Console.WriteLine("LoadTemplates: read " & objLoad.m_iTemplatesRead & " error " & objLoad.m_bError & " " & objLoad.m_szError)
        PrintResult("StartCapture", objVerify.StartCapture())
        Present("thumb-2", "index")
        Console.WriteLine("DeleteBioTemplates(16)")
        objVerify.DeleteBioTemplates(16)
        Present("thumb-1")
        objVerify.Close()
    End Sub

    Private Sub Present(ByVal ParamArray arrFingers() As String)
        For Each szFinger As String In arrFingers
            Console.WriteLine("Present finger " & szFinger)
            SimulatedReader.PresentFinger(Path.Combine(m_szFingers, szFinger & ".txt"))
        Next
    End Sub

    Private Sub PrintResult(ByVal szJob As String, ByVal objRes As cBioMetricFuncionResult)
        Console.WriteLine(szJob & ": " & If(objRes.m_bOK, "OK", "Error " & objRes.m_szError))
    End Sub

    Private Sub PrintUpdate(ByVal sender As Object, ByVal e As BioMetricEnrollmentEventArgs)
        Console.WriteLine("  UpdateStatus: " & e.Message)
    End Sub

    Private Sub PrintScan(ByVal sender As Object, ByVal e As BioMetricVerifyEventArgs)
        ' A ClerkID of 0 marks a scan with no match, and ErrorText then holds the reason.
        If e.ClerkID > 0 Then
            Console.WriteLine("  OnScan: clerk " & e.ClerkID & ", score " & e.Score)
        Else
            Console.WriteLine("  OnScan: no match (" & e.ErrorText & ")")
        End If
    End Sub
End Module

' Deletes or distributes a clerk's biometric template files across the ECRs listed in the IRC
' cache. The constructor stores the clerk, the finger and the delete flag, and when deleting it
' removes local files straight away. Start then runs DoProcess on a low-priority background
' thread. DoProcess either deletes a built list of template names locally and asks every other
' online ECR to delete the same names, or sends the clerk's local template files to every other
' online ECR. A finger ID of -1 stands for all of the clerk's fingers.
Imports System.Threading
Imports System.ServiceProcess
Imports EposDatabase
Imports EposDatabase.cLog
Imports EposComms.cTCPClient

Public Class cSendBioMetricTemplate
    Private m_lClerkID As Long
    Private m_lFingerID As Long
    Private m_bDelete As Boolean = False

    Public Sub Start()
        ' Returns at once; the work and its logging happen on the new thread, so callers get no
        ' result or error back.
        Dim SendThread As New Thread(AddressOf DoProcess) With {.Name = "SendBioMetricTemplates", .Priority = ThreadPriority.Lowest}
        SendThread.Start()
    End Sub

    Private Sub DoProcess()
        Log(gblOptions.szAppPath, eLogType.eError, "In DoProcess Clerk: " & m_lClerkID & " Finger " & m_lFingerID)

        ' Builds the file list once so that the same names drive both the local and the remote
        ' deletes. Example: finger -1 gives the 3 clerk-level names plus 3 for each finger from 0
        ' to 9, 33 in all; a single finger gives 6.
        If m_bDelete Then
            Log(gblOptions.szAppPath, eLogType.eError, "In Delete BioFiles For Clerk: " & m_lClerkID & " Finger " & m_lFingerID)
            Dim arrFilesToDelete As New ArrayList

            arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-Template.bin")
            arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-Template.XML")
            arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-Template.dat")
            If m_lFingerID = -1 Then
                For l = 0 To 9
                    arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-" & l & "-Template.XML")
                    arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-" & l & "-Template.bin")
                    arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-" & l & "-Template.dat")
                Next
            Else
                arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-" & m_lFingerID & "-Template.XML")
                arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-" & m_lFingerID & "-Template.bin")
                arrFilesToDelete.Add(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-" & m_lFingerID & "-Template.dat")
            End If

            ' Deletes locally again; this list also covers the per-finger .bin files, which the
            ' constructor does not touch.
            For Each szFile In arrFilesToDelete
                cUtilities.DeleteFile(szFile)
            Next

            ' One client is reused for every ECR and is connected and disconnected in turn.
            Dim objCs As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
            Dim objIrc As New cIRCFile
            Dim ht As Hashtable = objIrc.GetCache(True)

            If Not ht Is Nothing Then
                For Each de As DictionaryEntry In ht
                    Dim objECR As cECRRec = de.Value

                    If Not objECR Is Nothing Then
                        If objECR.OnLine Then
                            ' The local ECR is skipped; offline ECRs are only logged.
                            If Not objECR.EcrNo = gblOptions.cThisECR.EcrNo Then
                                If objCs.Connect(objECR, 16000) Then
                                    For Each CSVFile As String In arrFilesToDelete
                                        ' Only the bare file name and the BioTemplates folder name
                                        ' are sent, not the local full path.
                                        If Not objCs.DeleteFile(IO.Path.GetFileName(CSVFile), Nothing, "BioTemplates") Then
                                            Log(gblOptions.szAppPath, cLog.eLogType.eError, "Failed To DeleteFile " & CSVFile & " To ECR: " & objECR.EcrNo & " IP = " & objECR.IPAddress)
                                        End If
                                    Next
                                Else
                                    Log(gblOptions.szAppPath, eLogType.eError, "Failed To Connect To ECR: " & objECR.EcrNo & " IP = " & objECR.IPAddress)
                                End If

                                ' Disconnect is called whether or not Connect succeeded, before
                                ' the client is reused for the next ECR.
                                objCs.Disconnect()
                            End If
                        Else
                            Log(gblOptions.szAppPath, eLogType.eError, "Skipping OffLine ECR " & objECR.EcrNo)
                        End If
                    End If
                Next
            Else
                Log(gblOptions.szAppPath, eLogType.eError, "No IRC Cache")
            End If

            objIrc.Close()
            objIrc = Nothing
        Else
            ' Picks every local file whose name starts with the clerk ID and a hyphen; m_lFingerID
            ' does not narrow this set.
            Dim arrFilesToSend = cUtilities.GetFiles(gblOptions.szAppPath & "BioTemplates", m_lClerkID & "-*.*", clsCompareFileInfo.eSortOrder.eNone)
            If arrFilesToSend.Count > 0 Then
                Log(gblOptions.szAppPath, eLogType.eError, "Sending BioFiles = " & arrFilesToSend.Count)
                Dim objCs As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                Dim objIrc As New cIRCFile
                Dim ht As Hashtable = objIrc.GetCache(True)

                If Not ht Is Nothing Then
                    For Each de As DictionaryEntry In ht
                        Dim objECR As cECRRec = de.Value

                        If Not objECR Is Nothing Then
                            If objECR.OnLine Then
                                If Not objECR.EcrNo = gblOptions.cThisECR.EcrNo Then
                                    If objCs.Connect(objECR, 16000) Then
                                        For Each CSVFile As String In arrFilesToSend
                                            ' Each file is sent as a clerk biometric template
                                            ' image. A failure is logged, and the remaining files
                                            ' and ECRs are still tried.
                                            If Not objCs.SendImage(cImages.eImageType.eClerkBioMetricTemplate, CSVFile, objECR) Then
                                                Log(gblOptions.szAppPath, cLog.eLogType.eError, "Failed To SendImage " & CSVFile & " To ECR: " & objECR.EcrNo & " IP = " & objECR.IPAddress)
                                            End If
                                        Next
                                    Else
                                        Log(gblOptions.szAppPath, eLogType.eError, "Failed To Connect To ECR: " & objECR.EcrNo & " IP = " & objECR.IPAddress)
                                    End If

                                    objCs.Disconnect()
                                End If
                            Else
                                Log(gblOptions.szAppPath, eLogType.eError, "Skipping OffLine ECR " & objECR.EcrNo)
                            End If
                        End If
                    Next
                Else
                    Log(gblOptions.szAppPath, eLogType.eError, "No IRC Cache")
                End If

                objIrc.Close()
                objIrc = Nothing
            Else
                Log(gblOptions.szAppPath, eLogType.eError, "No Files To Send")
            End If
        End If

        Log(gblOptions.szAppPath, eLogType.eError, "Out DoProcess Clerk: " & m_lClerkID & " Finger " & m_lFingerID)
    End Sub

    ''' <summary>
    ''' With bDelete set, the local files are removed before Start is called, so they are already
    ''' gone when the constructor returns. For finger -1, every XML and dat file starting with the
    ''' clerk ID and a hyphen is removed by pattern.
    ''' </summary>
    Public Sub New(ByVal lClerkID As Long, ByVal lFingerID As Long, ByVal bDelete As Boolean)
        m_bDelete = bDelete
        m_lClerkID = lClerkID
        m_lFingerID = lFingerID

        If m_bDelete Then
            cUtilities.DeleteFile(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-Template.bin")
            cUtilities.DeleteFile(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-Template.XML")
            cUtilities.DeleteFile(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-Template.dat")
            If m_lFingerID = -1 Then
                cUtilities.DeleteFilesFromFolder(gblOptions.szAppPath & "BioTemplates", m_lClerkID & "-*.XML", 0)
                cUtilities.DeleteFilesFromFolder(gblOptions.szAppPath & "BioTemplates", m_lClerkID & "-*.dat", 0)
            Else
                cUtilities.DeleteFile(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-" & m_lFingerID & "-Template.XML")
                cUtilities.DeleteFile(gblOptions.szAppPath & "BioTemplates\" & m_lClerkID & "-" & m_lFingerID & "-Template.dat")
            End If
        End If
    End Sub

End Class

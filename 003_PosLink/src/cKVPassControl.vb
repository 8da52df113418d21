Imports System.Threading
Imports EposDatabase
Imports System.IO
Imports EposComms
''' <summary>
''' Builds one packet of the quantity changes since the last send and sends it to each model 10X
''' device. A failed send is saved as FailedKV\&lt;KV no&gt;\&lt;date&gt;-&lt;guid&gt;.Pct, and a
''' background thread resends these files.
''' </summary>
Public Class cKVPassControl

    Private m_objThread As Thread = Nothing
    Private m_szPacketData As String = String.Empty
    Private m_rstKVNetwork As cKitchenVideo = New cKitchenVideo
    Private m_arrKVS As New ArrayList 'cKitchenVideoRec
    Private m_szAppPath As String
    Private m_objThisEcr As cECRRec
    Private m_iBusDate_Day As Integer
    Private m_iBusDate_Month As Integer
    Private m_iBusDate_Year As Integer
    Private m_szVersion As String
    ''' <summary>
    ''' Cleared by StopFailedThread. The retry loop checks it before each folder, each file and each
    ''' one-second wait, so it stops without being aborted.
    ''' </summary>
    Private m_bRunning As Boolean = False

    Private m_objFailedThread As Thread = Nothing
    Public Sub StartFailedThread()
        ' Only one retry thread is created per instance.
        If m_objFailedThread Is Nothing Then
            m_objFailedThread = New Thread(AddressOf SendFailedKVFiles)
            m_objFailedThread.Name = "SendFailedKVFiles"
            m_objFailedThread.Priority = ThreadPriority.Lowest
            m_bRunning = True
            m_objFailedThread.Start()
        End If
    End Sub

    Public Sub StopFailedThread()
        m_bRunning = False
    End Sub
    Public Shared Sub DeleteAllFailedKVDocs()
        Dim arrFolders As ArrayList = cUtilities.GetFolders(gblOptions.szAppPath & "FailedKV")
        Dim iTransNo As Long
        Dim szFolderName As String

        If arrFolders Is Nothing = False AndAlso arrFolders.Count > 0 Then
            For Each szFolder As String In arrFolders
                szFolderName = IO.Path.GetFileNameWithoutExtension(szFolder)
                Try
                    ' A folder name such as "12" gives 12. A name that does not convert throws and
                    ' is treated as 0, so that folder is left alone.
                    iTransNo = CType(szFolderName, Long)
                Catch ex As Exception
                    iTransNo = 0
                End Try
                If iTransNo > 0 Then
                    'folder reads sensibly to a int64
                    Call cUtilities.DeleteFilesFromFolder(szFolder, "*.*", 0)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Track down the failed trans files
    ''' </summary>
    ''' <remarks>
    ''' Method finds each folder (named as the kitchen video no) in FailedKV folder.
    ''' In the folder should be all the pct files required for the kitchen video device.
    ''' For each folder we find the kitchen video device and then send the passcontol packets 1 by 1 to the kv device.
    ''' Each passcontrol file is deleted once it has been successfully transferred.
    ''' </remarks>
    Private Sub SendFailedKVFiles()
        Dim arrFolders As ArrayList
        Dim szFile As String
        Dim bSuccess As Boolean
        Dim arrSendFiles As ArrayList
        Dim rsKv As cKitchenVideoRec
        Dim oKV As cKitchenVideo
        Dim szFolder As String
        Dim lTransNo As Long
        Dim oSocket As cTCPClient2
        Dim szFirstFile As String = String.Empty
        Dim szData As String
        Dim oRead As StreamReader
        Dim szDateCheck As String
        Dim lIndex As Integer

        While (m_bRunning)
            arrFolders = cUtilities.GetFolders(gblOptions.szAppPath & "FailedKV")
            oKV = New cKitchenVideo
            ' This must match the file name prefix built in DoWork (year, two-digit month,
            ' two-digit day, then "-"). Otherwise every file counts as old and is deleted unsent.
            szDateCheck = cUtilities.MakeDateString(gblOptions.cThisECR.BusinessDate) & "-"

            If arrFolders Is Nothing = False AndAlso arrFolders.Count > 0 Then
                For Each szFolder In arrFolders
                    If m_bRunning Then
                        szFile = IO.Path.GetFileNameWithoutExtension(szFolder)
                        Try
                            lTransNo = CType(szFile, Long)
                        Catch ex As Exception
                            lTransNo = 0
                        End Try
                        If lTransNo > 0 Then
                            ' Folder names are KV numbers written by DoWork. A folder whose device
                            ' is not in the cache is left untouched.
                            rsKv = oKV.FindCache(lTransNo)
                            If rsKv Is Nothing = False Then
                                'Need to be able to run a passcontrol on kitchen video. Remove old files
                                Call cUtilities.DeleteFilesFromFolderBeforeDate(szFolder, "*.Pct", gblOptions.cThisECR.BusinessDate)
                                ' No sort is requested, so files go in the order GetFiles returns
                                ' them.
                                arrSendFiles = cUtilities.GetFiles(szFolder, "*.Pct", clsCompareFileInfo.eSortOrder.eNone)
                                If arrSendFiles Is Nothing = False AndAlso arrSendFiles.Count > 0 AndAlso m_bRunning Then
                                    oSocket = New cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)
                                    ' Port 27000 must match DoWork. A failed connect ends this
                                    ' pass over all remaining folders, and they are retried after
                                    ' the wait.
                                    If oSocket.Connect(rsKv.IPAddress, 27000) Then
                                        For lIndex = 0 To arrSendFiles.Count - 1
                                            If m_bRunning Then
                                                szFile = arrSendFiles(lIndex)
                                                bSuccess = False
                                                szFirstFile = IO.Path.GetFileNameWithoutExtension(szFile)
                                                'always check the first file has today's date this will indicate if the folder is old. In which case ignore it.
                                                If szFirstFile.StartsWith(szDateCheck) Then
                                                    oRead = cUtilities.OpenFileStreamReader(szFile)
                                                    If oRead Is Nothing = False Then
                                                        szData = oRead.ReadToEnd

                                                        If szData Is Nothing = False Then
                                                            If szData.Length > 0 Then
                                                                If (oSocket.SendTransItemsToKV(szData)) Then
                                                                    bSuccess = True
                                                                End If
                                                            Else
                                                                'Empty file
                                                                bSuccess = True
                                                            End If
                                                        Else
                                                            'Empty file
                                                            bSuccess = True
                                                        End If
                                                    End If
                                                    cUtilities.CloseStreamReader(oRead)
                                                Else
                                                    ' If the first file is not in tody's date then assume all files are old. scrub them from memory and also delete them to 
                                                    'save processing and disk space
                                                    bSuccess = True
                                                End If
                                                ' A failed send or an unopenable file stops this
                                                ' folder, so no later packet reaches the device
                                                ' ahead of it. The failed file stays for the next
                                                ' pass.
                                                If bSuccess = False Then
                                                    Exit For
                                                Else
                                                    'Need to delete in case of reboot
                                                    Call cUtilities.DeleteFile(szFile)
                                                End If
                                            End If
                                        Next
                                        oSocket.Disconnect()
                                    Else
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            ' The 5 second wait is split into one-second sleeps so that a stop is noticed within
            ' about a second.
            For lIndex = 1 To 5
                If m_bRunning Then
                    System.Threading.Thread.Sleep(1000) '5 seconds wait before checking for more failed files
                End If
            Next
        End While


    End Sub
    Private m_iItems As Integer
    ''' <summary>
    ''' Retrieve the number of items generated by this pass control
    ''' </summary>
    Public ReadOnly Property Items() As Integer
        Get
            Return m_iItems
        End Get
    End Property
    ''' <summary>
    ''' This leaves the packet empty and no devices listed, so Start does nothing. Use it only for
    ''' the failed-file thread.
    ''' </summary>
    Public Sub New()
        m_iItems = 0
    End Sub
    ''' <summary>
    ''' Create a PassControl string (to be broadcast to available kitchen video devices) from the current transaction items
    ''' </summary>
    ''' <param name="szAppPath">String representing the PosLink application directory</param>
    ''' <param name="objThisEcr">The ECR object we are running on</param>
    ''' <param name="objTransaction">Current transaction. This should be a sale that will not be cashed off but is being added to</param>
    Public Sub New(ByVal szAppPath As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objTransaction As cTransaction, ByVal szVerisonNo As String)
        Dim rsKvNetwork As Hashtable
        Dim rsKv As cKitchenVideoRec
        Dim oEntry As IDictionaryEnumerator
        Dim oMyObj As DictionaryEntry
        Dim bBusInfo As Boolean

        Dim iQtyToCancelOrder As Integer
        Dim oTransItems As cTransactionItems
        Dim oTransItem As cTransItem
        Dim lIndex As Integer
        Dim iQuantity As Integer

        m_szAppPath = szAppPath
        m_objThisEcr = objThisEcr
        m_iBusDate_Day = objThisEcr.BusinessDate.Day
        m_iBusDate_Month = objThisEcr.BusinessDate.Month
        m_iBusDate_Year = objThisEcr.BusinessDate.Year
        m_szVersion = szVerisonNo
        m_iItems = 0
        'Can't do a passcontrol if the transaction is an engineer or training track
        If objTransaction Is Nothing = False AndAlso objTransaction.EngineerTrack = False AndAlso objTransaction.TrainingTrack = False Then
            'Get me my video cache and find all online kitchen video devices on the network.
            rsKvNetwork = m_rstKVNetwork.GetCache
            If rsKvNetwork Is Nothing = False AndAlso rsKvNetwork.Count > 0 Then
                oEntry = rsKvNetwork.GetEnumerator
                While oEntry.MoveNext
                    oMyObj = oEntry.Current
                    rsKv = CType(oMyObj.Value, cKitchenVideoRec)
                    ' Only model 10X devices with an IP address receive packets.
                    If rsKv.m_eModelNo = cKitchenVideo.eNumKVModels.eModel10X AndAlso rsKv.IPAddress.Length > 0 Then
                        m_arrKVS.Add(rsKv)
                    End If
                End While
            End If
            'If we have a kitchen video then build a pc string.
            If m_arrKVS.Count > 0 Then
                bBusInfo = True
                iQtyToCancelOrder = 0
                iQuantity = 0
                For Each oTransItems In objTransaction.Transactions.Items()

                    ' Cashed-off item groups are skipped.
                    If oTransItems.CashedOff = False Then
                        For lIndex = 0 To oTransItems.Items.Count() - 1
                            oTransItem = oTransItems.Items.Item(lIndex)
                            If oTransItem Is Nothing = False Then
                                If oTransItem.LineType = cTransItem.eLineTypes.ePluLine Then
                                    iQuantity = oTransItem.Quantity
                                    If oTransItem.ErrorCorrected = True Then
                                        iQuantity = (iQuantity * (-1))
                                    End If
                                    ' Only the change since the last send goes out. For example,
                                    ' quantity 3 after a last send of 5 sends -2. An
                                    ' error-corrected line of 2 after a last send of 2 sends -4.
                                    iQtyToCancelOrder = (iQuantity - oTransItem.LastPassControlSendQty)
                                    If iQtyToCancelOrder <> 0 Then
                                        m_iItems += 1
                                        'OK so we have found a line we need to cancel due to quantity reduction
                                        'Build up the PassCtl string. If we need to. 
                                        'We can have more than one PassCtl data packet added together seperated by #H2 with each transaction starting with H for bus info then I for item info

                                        If bBusInfo = True Then
                                            'Busness info required so add this as we haven't put any info into the string as pet of another line
                                            If m_szPacketData.Length > 0 Then
                                                ' Records are separated by ChrW(2) and fields by
                                                ' ChrW(3). For example, one changed line gives
                                                ' H␃day␃month␃year␃version␃wastage␃ecr ␂
                                                ' I␃offset␃change␃stockqty␃linekey.
                                                m_szPacketData &= ChrW(2)
                                            End If
                                            ' The header record is written once, before the first
                                            ' item record.
                                            m_szPacketData &= "H" & ChrW(3) & m_iBusDate_Day & ChrW(3) & m_iBusDate_Month & ChrW(3) & m_iBusDate_Year & ChrW(3) & m_szVersion & ChrW(3) & cUtilities.BoolToNumber(objTransaction.WastageFlags.IsWastage) & ChrW(3) & CStr(objThisEcr.EcrNo)
                                            bBusInfo = False
                                        End If
                                        'Make sure we seperate the PCStrings correctly
                                        If m_szPacketData.Length > 0 Then
                                            m_szPacketData &= ChrW(2)
                                        End If
                                        m_szPacketData = m_szPacketData & "I" & ChrW(3) & oTransItem.Offset & ChrW(3) & iQtyToCancelOrder & ChrW(3) & oTransItem.StockQuantity & ChrW(3) & CStr(oTransItem.LineKey)

                                        'Increment the last qty to the new qty. So that it subtracts off correctly next time.
                                        oTransItem.LastPassControlSendQty = iQuantity
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Start the broadcast thread
    ''' </summary>
    Public Sub Start()
        ' Nothing starts if no line changed or if this instance has already started, so each
        ' instance sends at most once.
        If m_objThread Is Nothing AndAlso m_szPacketData.Length > 0 Then
            m_objThread = New Thread(AddressOf DoWork)
            m_objThread.Priority = ThreadPriority.BelowNormal
            m_objThread.Name = "KVPassControl_DoWork"
            m_objThread.Start()
        End If
    End Sub
    ''' <summary>
    ''' Broadcast PassControl String to any Kitchen Video Devices on the network
    ''' </summary>
    Private Sub DoWork()
        Dim bFailed As Boolean = False
        Dim szFailedFolderName As String
        Dim szFileName As String
        Dim rsKv As cKitchenVideoRec
        Dim oSocket As cTCPClient2
        Dim htAvoid As Hashtable
        Dim oWrite As StreamWriter

        If m_szPacketData.Length > 0 AndAlso m_arrKVS.Count > 0 Then
            ' The year is not padded, but the month and day are. The GUID keeps names unique, and
            ' the same name is used in every device's failed folder for this packet.
            szFileName = m_iBusDate_Year & m_iBusDate_Month.ToString.PadLeft(2, "0"c) & m_iBusDate_Day.ToString.PadLeft(2, "0"c) & "-" & Guid.NewGuid.ToString & ".Pct"
            htAvoid = New Hashtable
            For Each rsKv In m_arrKVS
                ' Devices that share an IP address get one send. A failure is saved only under the
                ' first such device's KV number.
                If htAvoid.ContainsKey(rsKv.IPAddress) = False Then
                    htAvoid.Add(rsKv.IPAddress, Nothing)
                    szFailedFolderName = gblOptions.szAppPath & "FailedKV\" & rsKv.m_lKVNo
                    ' This is set again for each device so that an earlier success does not carry
                    ' over.
                    bFailed = True
                    oSocket = New cTCPClient2(m_szAppPath, m_objThisEcr)
                    If oSocket.Connect(rsKv.IPAddress, 27000) Then
                        If oSocket.SendTransItemsToKV(m_szPacketData) Then
                            bFailed = False
                        End If
                    End If
                    ' Disconnect is called whether or not the connect worked.
                    oSocket.Disconnect()
                    If bFailed Then
                        'Create a failed folder and store the passcontrol string there.
                        Call cUtilities.CreateFolder(szFailedFolderName)
                        ' If the folder cannot be created, the packet is not kept for that device.
                        If cUtilities.DirectoryExists(szFailedFolderName) Then
                            oWrite = cUtilities.OpenStreamWriter(szFailedFolderName & "\" & szFileName, False, False)
                            If oWrite Is Nothing = False Then
                                Call cUtilities.WriteLine(oWrite, m_szPacketData)
                            End If
                            Call cUtilities.CloseStreamWriter(oWrite)
                        End If

                    End If
                End If
            Next
        End If

    End Sub


End Class

' Builds the ordered line list for QSR kitchen-video output and sends the current document to a
' kitchen video screen over TCP. CreateQSRSendLines takes the lines in m_arrKV2Lines, clears links
' between lines in different kitchen categories, and groups the lines per course entry of
' m_arrKV2Courses. It then flattens each group into main lines, each followed by its condiments,
' numbered from 1, and sets QSRCourseName when only one category received main lines. PrintTCP
' chooses a transport from the model of m_objKVRec, tries one or more screens, and mirrors the
' outcome into LastError and the kitchen-video log. The smaller helpers filter item lines from the
' new and old line arrays, turn a string into bytes, and work out print-style flags from PLU
' settings combined with global site options.
Option Explicit On

Imports EposDatabase

Partial Public Class cKVDocument

  ' ********************************************************
  '            Create Send Lines For QSR KP Printing
  ' Create lines and sort by KP course/cat, then add mains & 
  ' condiments to arrays and if any order is different in any
  ' category then force no links else add to new arraylist
  ' so they print in correct order
  ' ********************************************************

  Private Function CreateQSRSendLines() As ArrayList
    Dim objLine As cKVLine2, objConLine As cKVLine2

    ' Assigning to the function name builds the return value directly. QSRCourseName is cleared
    ' first so a name from an earlier document cannot survive when this one spans several
    ' categories.
    CreateQSRSendLines = New ArrayList()
    QSRCourseName = String.Empty

    ' Check for any linked lines over different cats and remove
    ' so we can get a mix match of orders
    ' *****************************************************************

    ' Build An Array
    ' **************
    Dim arrParents As New Hashtable

    ' Get Price Look Up Items And Course Events
    ' *****************************************
    For Each objLine In m_arrKV2Lines
      ' First pass: index every line that is not linked to another line, keyed by its line number.
      ' If a line number repeats, the first line with that number is kept.
      If objLine.m_lLinkedLineNo = 0 AndAlso arrParents.ContainsKey(objLine.m_lLineNo) = False Then
        arrParents.Add(objLine.m_lLineNo, objLine)
      End If
    Next

    ' Get All Linked Items
    ' ********************
    For Each objLine In m_arrKV2Lines
      ' Second pass: a linked line is checked only when its parent is in the index. A line whose
      ' parent is itself linked, or is absent, keeps its link unchanged.
      If objLine.m_lLinkedLineNo > 0 AndAlso arrParents.ContainsKey(objLine.m_lLinkedLineNo) Then
        ' Get Parent Line
        ' ***************
        objConLine = CType(arrParents(objLine.m_lLinkedLineNo), cKVLine2)
        If objConLine IsNot Nothing Then
          ' If Cats Differ Remove Link
          ' ***************************
          If objLine.m_lKPCatLinkedLineNo <> objConLine.m_lKPCatLinkedLineNo Then
            objLine.m_lLinkedLineNo = 0
          End If
        End If
      End If
    Next


    ' Create An Array Of All The Lines
    ' ********************************
    Dim arrSendCats As New ArrayList
    Dim objKPCat As cKVSendCat
    Dim objKPCatKey As DictionaryEntry

    ' arrCats is keyed by category and only gets entries for categories where the first loop added
    ' at least one main line. A line promoted to main at the fallback below does not register its
    ' category here.
    Dim arrCats As New Hashtable
    ' Each course entry yields one cKVSendCat, even when no line matches it. The key is the
    ' category number and the value is the course line whose category all lines are matched
    ' against.
    For Each objKPCatKey In m_arrKV2Courses

      ' Create New Sendcat
      ' ******************
      objKPCat = New cKVSendCat
      objKPCat.m_lKPCat = CLng(objKPCatKey.Key)
      objKPCat.m_objCourseLine = CType(objKPCatKey.Value, cKVLine2)

      ' Add main sale items
      ' *******************
      For Each objLine In m_arrKV2Lines

        ' Lines are matched by category, course items themselves are excluded, and only lines
        ' without a link are taken here. So every main line is placed before any condiment line is
        ' offered to the same send category.
        If objLine.m_lKPCatLinkedLineNo = objKPCat.m_objCourseLine.m_lKPCatLinkedLineNo AndAlso ' Same Cat
           objLine.m_eLineType <> cKVDocument.cKVLine2.eNumKV2LineType.eCourseItem AndAlso _
           objLine.m_lLinkedLineNo = 0 Then

          ' Add Line
          ' ********
          objKPCat.AddMainLine(objLine)
          If arrCats.ContainsKey(objKPCat.m_lKPCat) = False Then   ' Store For One Lookup
            arrCats.Add(objKPCat.m_lKPCat, objKPCat)
          End If
        End If
      Next

      ' Add condiment items
      ' *******************
      For Each objLine In m_arrKV2Lines
        ' Linked lines of the same category are offered to the send category as condiments. When
        ' AddCondimentLine returns False, the line is kept as a main line rather than dropped.
        If objLine.m_lKPCatLinkedLineNo = objKPCat.m_objCourseLine.m_lKPCatLinkedLineNo AndAlso ' Same Cat
           objLine.m_eLineType <> cKVDocument.cKVLine2.eNumKV2LineType.eCourseItem AndAlso _
           objLine.m_lLinkedLineNo <> 0 Then

          ' Add Condiment Line - If Not Added Then Is A Main Line CHANGE2021
          ' ****************************************************************
          If objKPCat.AddCondimentLine(objLine) = False Then
            objKPCat.AddMainLine(objLine)
          End If
        End If
      Next


      ' Store In Sender Array
      ' *********************
      arrSendCats.Add(objKPCat)
    Next

    ' The course name is set only when exactly one category got main lines and its key is above
    ' zero. For example, lines only in category 3 set the name from the description of that course
    ' line, while lines in categories 3 and 5 leave it empty.
    If arrCats.Count = 1 Then
      For Each objKPCatKey In arrCats
        objKPCat = CType(objKPCatKey.Value, cKVSendCat)
        If objKPCat.m_lKPCat > 0 Then
          QSRCourseName = objKPCat.m_objCourseLine.Description
        End If
      Next
    End If

    ' Add Sorted Lines To Send Array
    ' ******************************
    For Each objKPCat In arrSendCats

      ' A send category without main lines adds nothing to the output, because condiments are only
      ' written out beneath their main line.
      If objKPCat.m_arrMainLines IsNot Nothing AndAlso objKPCat.m_arrMainLines.Length > 0 Then

        ' Add Main Lines
        ' **************
        For Each objMainLine As cKVDocument.cKVMainLine In objKPCat.m_arrMainLines
          objLine = New cKVLine2(m_lDocID, m_dtDocDate)
          objLine = CType(objMainLine.m_objLine.Clone(), cKVLine2)
          ' m_iLineSeq is the list count plus one, so numbering runs on across categories without
          ' gaps. For example, a main line with two condiments followed by another main line gives
          ' 1, 2, 3 and 4.
          objLine.m_iLineSeq = CreateQSRSendLines.Count + 1
          CreateQSRSendLines.Add(objLine)

          ' Add Condiment Lines
          ' *******************
          If objMainLine.m_arrCondLines IsNot Nothing AndAlso objMainLine.m_arrCondLines.Count > 0 Then
            For Each objConLine In objMainLine.m_arrCondLines
              objLine = New cKVLine2(m_lDocID, m_dtDocDate)
              objLine = CType(objConLine.Clone(), cKVLine2)
              objLine.m_iLineSeq = CreateQSRSendLines.Count + 1
              CreateQSRSendLines.Add(objLine)
            Next
          End If
        Next
      End If

    Next

  End Function

  ''' <summary>
  ''' Sends the document to the kitchen video device configured in m_objKVRec. It returns a
  ''' cSendToKVResult and copies its error text into LastError.
  ''' </summary>
  Private Function PrintTCP() As cSendToKVResult
    Dim lThreadID As Long, szUseIPAddress As String
    Dim objResult As New cSendToKVResult

    objResult.m_szError = String.Empty
    LastError = String.Empty

    ' Prepare KV IP Address List,
    lThreadID = Threading.Thread.CurrentThread.ManagedThreadId
    szUseIPAddress = String.Empty

    ' The model number decides the protocol. A model not listed here skips every branch and leaves
    ' objResult exactly as it was created.
    Select Case m_objKVRec.m_eModelNo

      Case cKitchenVideo.eNumKVModels.eKV_TST_PRP
        objResult.m_bOK = False
        objResult.m_szError = "Not Supported"

      ' QSR screens are only supported when routing to one screen. Only the first entry that
      ' GetKVS returns is used, and m_lKVNo is set to it before the send is made.
      Case cKitchenVideo.eNumKVModels.eKV_QSR_PRP
        If m_bRouteTo1 Then
          ' Get Master QSR Video Screens
          ' ****************************
          Dim arrQSRScreens As New ArrayList
          GetKVS(m_objKVRec.m_eModelNo, arrQSRScreens)
          If arrQSRScreens.Count > 0 Then
            Dim objQSRScreen As cKitchenVideoRec = CType(arrQSRScreens(0), cKitchenVideoRec)
            If objQSRScreen IsNot Nothing Then
              m_lKVNo = objQSRScreen.m_lKVNo
              objResult = ConnectAndSendQSR(objQSRScreen)
              If objResult.m_bOK = True Then
                cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP Sent To: " & objQSRScreen.IPAddress & " NO = " & objQSRScreen.m_lKVNo)
              Else
                cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP Sent FAILED To: " & objQSRScreen.IPAddress & " NO = " & objQSRScreen.m_lKVNo)
              End If
            Else
              objResult.m_szError = "NO KV"
              objResult.m_bOK = False
            End If
          Else
            objResult.m_szError = "NO QSR KVs"
            objResult.m_bOK = False
          End If
        Else
          objResult.m_szError = "Can Only Route To 1"
          objResult.m_bOK = False
        End If

      Case cKitchenVideo.eNumKVModels.eKV_REMOTE    ' TCP/IP

        ' Prepare Send Lines
        ' ******************
        m_arrKV2SendLines = CreateSendLines()

        ' Route-to-one mode tries the master screens in order and stops at the first success.
        ' m_lKVNo is set after each attempt, so after a failure it holds the last screen tried.
        If m_bRouteTo1 Then

          cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "In PrintTCP Route To 1")

          ' Get Master KV Stores And Send To First Entry Only (Master Or Non Master Screens) CHANGE2021
          ' **************************************
          Dim arrKVMasters As New ArrayList(), arrKVOthers As New ArrayList(), iCount As Integer = 0
          GetMasterKVS(m_objKVRec.m_eModelNo, arrKVMasters, arrKVOthers)

          If arrKVMasters.Count > 0 Then
            For Each objKV2 As cKitchenVideoRec In arrKVMasters
              iCount += 1
              objResult = ConnectAndSendKV2(objKV2)
              m_lKVNo = objKV2.m_lKVNo
              If objResult.m_bOK = True Then
                cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP Sent To: " & objKV2.IPAddress & " NO = " & objKV2.m_lKVNo)
                Exit For
              Else
                cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP Sent FAILED To: " & objKV2.IPAddress & " NO = " & objKV2.m_lKVNo)
              End If
            Next
          Else
            cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP No Master KVS")
          End If

          ' The other screens are tried the same way, one at a time, when no master accepted the
          ' data or there were no masters.
          If objResult.m_bOK = False Then

            ' Send To Others
            ' **************
            If arrKVOthers.Count > 0 Then
              For Each objKV2 As cKitchenVideoRec In arrKVOthers
                iCount += 1
                objResult = ConnectAndSendKV2(objKV2)
                m_lKVNo = objKV2.m_lKVNo
                If objResult.m_bOK = True Then
                  cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP Sent To: " & objKV2.IPAddress & " NO = " & objKV2.m_lKVNo)
                  Exit For
                Else
                  cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP Sent FAILED To: " & objKV2.IPAddress & " NO = " & objKV2.m_lKVNo)
                End If
              Next
            Else
              cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP No Other KVS")
            End If
          End If

          ' iCount counts the send attempts, so it is zero only when both the master list and the
          ' other list were empty.
          If iCount = 0 Then
            objResult.m_szError = "No KVS To Send Data To (Check IP Addresses)"
            LastError = "No KVS To Send Data To"
          End If

        Else

          ' Without route-to-one, only this record's own screen is used, and nothing is sent when
          ' there are no send lines.
          If m_arrKV2SendLines.Count > 0 Then

            cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "In PrintTCP NO Route To 1")

            objResult = ConnectAndSendKV2(m_objKVRec)
            If objResult.m_bOK = True Then
              cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP Sent To: " & m_objKVRec.IPAddress & " NO = " & m_objKVRec.m_lKVNo)
            Else
              cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "PrintTCP Sent FAILED To: " & m_objKVRec.IPAddress & " NO = " & m_objKVRec.m_lKVNo)
            End If
          End If
        End If

        Exit Select

      ' Intellistream devices take the old-style lines from m_arrLines, not the send lines. They
      ' are reached on port 17000 after a KVS device job is started with the value 30.
      Case cKitchenVideo.eNumKVModels.eKV_INTELLISTREAM
        Dim objTCP As New EposComms.cTCPClient2(m_szAppPath, m_objThisEcr)
        Dim objReply As EposComms.cTCPDataBuffer2
        ' m_bOK starts as True, so a successful job start with an empty m_arrLines counts as
        ' success.
        objResult.m_bOK = True
        LastError = String.Empty
        If m_objKVRec.IPAddress.Length > 0 Then
          If objTCP.Connect(m_objKVRec.IPAddress, 17000) Then
            objReply = objTCP.InitJob(EposComms.cTCPServer2.IRCJobTypes.eKVSDevice, String.Empty, 30)
            If objReply.Status = EposComms.cTCPDataBuffer2.StatusTypes.eStatusOK Then
              ' Print GUEST PLUS ITEMS
              ' **********************
              For Each objLine As cKVDocument.cKVLine In m_arrLines
                objReply = objTCP.SendAndReply(objLine.PosLinkKVLine, 0)
                If objReply.Status = EposComms.cTCPDataBuffer2.StatusTypes.eStatusOK Then
                  ' Each line must get an OK reply whose first data element is "1". The first
                  ' failure sets the error and ends the loop, so the lines after it are not sent.
                  If objReply.DataArray()(0) <> "1" Then
                    objResult.m_szError = "Failed To Send Data"
                    objResult.m_bOK = False
                  End If
                Else
                  objResult.m_szError = "Failed To Send Data"
                  objResult.m_bOK = False
                End If
                If objResult.m_bOK = False Then
                  objResult.m_szError = "Failed To Send Data"
                  Exit For
                End If
              Next
            Else
              objResult.m_szError = "Failed To Send Data"
              objResult.m_bOK = False
            End If
          Else
            objResult.m_szError = "Failed To Connect To: " & m_objKVRec.IPAddress
            objResult.m_bOK = False
          End If
          ' Disconnect is called whenever an IP address is configured, whether or not the connect
          ' or the job start succeeded.
          objTCP.Disconnect()
        Else
          objResult.m_szError = "No IP Configured For KV: " & m_objKVRec.m_lKVNo
          objResult.m_bOK = False
        End If

    End Select

    ' LastError is cleared on success and set to the result's error text on failure, so callers
    ' can read the outcome without the result object.
    If objResult.m_bOK = True Then
      LastError = String.Empty
      cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "Out PrintTCP OK")
    Else
      LastError = objResult.m_szError
      cLog.Log(m_szAppPath, cLog.eLogType.KitchenVideoLog, "Out PrintTCP Error = " & LastError)
    End If

    Return objResult

  End Function

  ''' <summary>
  ''' Produces one byte per character using Asc, so the array has the same length as the string and
  ''' an empty string gives an empty array. A character whose Asc value falls outside 0 to 255 makes
  ''' CByte throw an OverflowException.
  ''' </summary>
  Private Function ConvertStringToByteArray(ByVal stringToConvert As String) As Byte()
    Dim iIndex As Long, t As Char
    Dim arrBytes As Byte() = New Byte(stringToConvert.Length - 1) {}
    iIndex = 0
    For Each t In stringToConvert
      arrBytes(iIndex) = CByte(Asc(t))
      iIndex += 1
    Next
    Return arrBytes
  End Function

  ''' <summary>
  ''' Collects only the PLU item lines from m_arrKV2Lines, in their existing order. An empty array
  ''' gives an empty list.
  ''' </summary>
  Private Function GetNewKPPluArray() As ArrayList
    GetNewKPPluArray = New ArrayList
    If m_arrKV2Lines.Count > 0 Then
      For Each objLine As cKVDocument.cKVLine2 In m_arrKV2Lines
        If objLine.m_eLineType = cKVDocument.cKVLine2.eNumKV2LineType.ePluItem Then
          GetNewKPPluArray.Add(objLine)
        End If
      Next
    End If
  End Function

  ''' <summary>
  ''' Does the same for the old-style lines in m_arrLines, keeping only item lines.
  ''' </summary>
  Private Function GetOldKPPluArray() As ArrayList
    GetOldKPPluArray = New ArrayList
    If m_arrLines.Count > 0 Then
      For Each objLine As cKVDocument.cKVLine In m_arrLines
        If objLine.m_eLineType = cKVDocument.cKVLine.eKVLineType.eItemLine Then
          GetOldKPPluArray.Add(objLine)
        End If
      Next
    End If
  End Function

  ''' <summary>
  ''' All output flags are cleared first, so a missing PLU record leaves every flag False. Condiment
  ''' sales read the PLU's when-condiment flags and the matching global options, while other sales
  ''' read the normal flags and the alternate site options. In both branches a global option can
  ''' only switch a flag on, never off, and bAddToStats always comes from the PLU record.
  ''' </summary>
  Private Shared Sub GetPrinterFlags(ByVal objPluRec As EposDatabase.cPluRec, ByVal bSoldAsCondiment As Boolean, ByRef bDblHeight As Boolean, _
                           ByRef bDblWidth As Boolean, ByRef bRed As Boolean, ByRef bBold As Boolean, ByRef bAddToStats As Boolean, _
                           ByVal bIsRefund As Boolean)
    bDblHeight = False
    bDblWidth = False
    bRed = False
    bBold = False
    bAddToStats = False

    If objPluRec IsNot Nothing Then

      bAddToStats = objPluRec.m_bAddToKVStats

      If bSoldAsCondiment = True Then

        bDblHeight = objPluRec.PrinterControlFlags.PrintDblHeightWhenCondiment
        bDblWidth = objPluRec.PrinterControlFlags.PrintDblWidthWhenCondiment
        bRed = objPluRec.PrinterControlFlags.PrintInRedOnKPWhenCondiment
        bBold = objPluRec.PrinterControlFlags.PrintInBoldOnKPWhenCondiment

        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintDblH_When_Condiment) = True Then
          bDblHeight = True
        End If
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintDblW_When_Condiment) = True Then
          bDblWidth = True
        End If
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintInRed_When_Condiment) = True Then
          bRed = True
        End If
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintBold_When_Condiment) = True Then
          bBold = True
        End If

      Else

        bDblHeight = objPluRec.PrinterControlFlags.PrintDblHeight
        bDblWidth = objPluRec.PrinterControlFlags.PrintDblWidth
        bRed = objPluRec.PrinterControlFlags.PrintInRedOnKP
        bBold = objPluRec.PrinterControlFlags.PrintInBoldOnKP

        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintDblH_Alt_SiteFlag) = True Then
          bDblHeight = True
        End If
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintDblW_Alt_SiteFlag) = True Then
          bDblWidth = True
        End If
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintRed_Alt_SiteFlag) = True Then
          bRed = True
        End If
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintBold_Alt_SiteFlag) = True Then
          bBold = True
        End If

      End If

      ' Refund lines are shown in red only through the global refund option, and only when red was
      ' not already set. For example, if PrintInRedOnKP is False, bIsRefund is True and
      ' PrintRed_OnRefund is on, bRed ends up True.
      If bRed = False Then
        If bIsRefund = True Then
          If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ePrnControl_PrintRed_OnRefund) = True Then
            bRed = True
          End If
        End If
      End If

    End If
  End Sub

End Class

''' <summary>
''' Wraps the Windows Native Wifi API to list wireless adapters, scan, list access points, manage
''' profiles and connect, and writes progress rows into WinForms ListView controls. The outer class
''' owns the single client handle, so OpenInterFace must succeed before GetInterfaces enumerates
''' adapters. GetInterfaces builds one nested WlanInterface per adapter GUID and caches them in
''' m_arrInterfaces and ifaces. Each WlanInterface reaches the native API through its client's
''' handle. Notifications arrive through OnWlanNotification, which routes them by GUID to the
''' wrapper's events and, while ConnectSynchronously waits, to its event queue. ListView updates
''' from any thread are marshalled to the UI thread through Control.Invoke with private delegates.
''' </summary>
Public Class WlanClient

   ''' <summary>
   ''' Cached adapter wrappers from the last successful enumeration. Nothing or an empty array makes
   ''' InitInterFaces enumerate again; once filled, the array is reused until CloseInterFace clears
   ''' it.
   ''' </summary>
   Private m_arrInterfaces As WlanInterface() = Nothing

   ''' <summary>
   ''' Returns the cached array itself, so it is Nothing until GetInterfaces has run and found
   ''' adapters.
   ''' </summary>
   Public ReadOnly Property InterfaceArray As WlanInterface()
      Get
         Return m_arrInterfaces
      End Get
   End Property

   ''' <summary>
   ''' Access point records from ListAvailableAPS, keyed by upper-cased SSID. As a SortedList it is
   ''' walked in key order when rows are shown. Entries are never removed, only reset and refilled
   ''' on each call.
   ''' </summary>
   Private m_arrAPS As SortedList = New SortedList
   ''' <summary>
   ''' SSIDs registered through AddConfiguredAP, stored upper-cased as both key and value.
   ''' ListAvailableAPS uses them as the filter when asked to show configured networks only.
   ''' </summary>
   Private m_arrConfiguredAPS As Hashtable = New Hashtable

   ''' <summary>
   ''' Returns True when a client handle exists afterwards. A handle that is already open is kept
   ''' and reported as success, without a second open.
   ''' </summary>
   Public Function OpenInterFace() As Boolean
      Dim bError As Boolean = False

      If clientHandle = IntPtr.Zero Then
         '// Open a handle to the service server.
         Try
            ' The API's return code is not examined; success is judged afterwards only by whether
            ' clientHandle became non-zero.
            Dim result As Integer = NativeMethods.Wlan.WlanOpenHandle(1, IntPtr.Zero, negotiatedVersion, clientHandle)
         Catch ex As Exception
            bError = True
         End Try


         ' An exception from the native call closes any partly opened handle, so a later call
         ' starts again from a zero handle.
         If bError Then CloseHandle()
         If clientHandle = IntPtr.Zero Then bError = True

      End If

      Return Not bError
   End Function

   ''' <summary>
   ''' Exceptions from the close are swallowed. The field is reset to zero only after a close that
   ''' did not throw, so until then OpenInterFace still treats the handle as open.
   ''' </summary>
   Private Sub CloseHandle()
      Try
         '// Close the handle that was opened.
         If clientHandle <> IntPtr.Zero Then
            NativeMethods.Wlan.WlanCloseHandle(clientHandle, IntPtr.Zero)
            clientHandle = IntPtr.Zero
         End If
      Catch ex As Exception
      End Try
   End Sub


   ''' <summary>
   ''' Releases the client handle and forgets the cached adapter array, so the next call that needs
   ''' adapters enumerates them again. The ifaces map is kept, so adapters with the same GUIDs get
   ''' their earlier wrapper objects back.
   ''' </summary>
   Public Sub CloseInterFace()

      CloseHandle()
      Try
         If m_arrInterfaces IsNot Nothing Then m_arrInterfaces = Nothing
      Catch e As Exception
      End Try
   End Sub


   Public Sub New()
   End Sub

   ''' <summary>
   ''' Native client handle, shared by every WlanInterface through its client reference; IntPtr.Zero
   ''' means not open.
   ''' </summary>
   Private clientHandle As IntPtr = IntPtr.Zero
   ''' <summary>
   ''' Wrapper per adapter GUID. GetInterfaces reuses entries from here so that handlers attached to
   ''' a wrapper survive re-enumeration, and OnWlanNotification routes notifications through this
   ''' map.
   ''' </summary>
   Private ifaces As New Dictionary(Of Guid, WlanInterface)
   ''' <summary>
   ''' Filled by WlanOpenHandle with the API version the service agreed to.
   ''' </summary>
   Private negotiatedVersion As UInteger
   Private wlanNotificationCallback As NativeMethods.Wlan.WlanNotificationCallbackDelegate

   ''' <summary>
   ''' Parses event data from a notification into a WlanConnectionNotificationData object.
   ''' </summary>
   ''' <param name="notifyData">The notification data.</param>
   ''' <returns>The parsed data.</returns>
   Private Function ParseWlanConnectionNotification(ByRef notifyData As NativeMethods.Wlan.WlanNotificationData) As NativeMethods.Wlan.WlanConnectionNotificationData
      Dim connNotifyData As New NativeMethods.Wlan.WlanConnectionNotificationData
      Dim expectedSize As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(NativeMethods.Wlan.WlanConnectionNotificationData))

      ' A payload shorter than the managed layout of the structure cannot hold it, so a default
      ' structure is returned instead of reading past the native buffer.
      If notifyData.dataSize < expectedSize Then
         Return connNotifyData
      End If
      connNotifyData = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(notifyData.dataPtr, GetType(NativeMethods.Wlan.WlanConnectionNotificationData)), NativeMethods.Wlan.WlanConnectionNotificationData)

      If connNotifyData.wlanReasonCode = NativeMethods.Wlan.WlanReasonCode.Success Then
         ' On success the profile XML is stored inline inside the native structure, so its text
         ' starts at the field's own offset. For example, a structure at address 1000 with the
         ' field at offset 500 is read from address 1500.
         Dim profileXmlPtr As New IntPtr(notifyData.dataPtr.ToInt64() + System.Runtime.InteropServices.Marshal.OffsetOf(GetType(NativeMethods.Wlan.WlanConnectionNotificationData), "profileXml").ToInt64())
         connNotifyData.profileXml = System.Runtime.InteropServices.Marshal.PtrToStringUni(profileXmlPtr)
      End If

      Return connNotifyData
   End Function


#Region "Event Handling"

   ''' <summary>
   ''' Disconnects every known adapter, enumerating first if needed. Each adapter's result is
   ''' ignored, and nothing happens when no adapter is found.
   ''' </summary>
   Public Sub Disconnect()
      InitInterFaces()
      If m_arrInterfaces Is Nothing Then Exit Sub
      If m_arrInterfaces.Length > 0 Then
         For Each objInterface As WlanInterface In m_arrInterfaces
            objInterface.Disconnect()
         Next
      End If

   End Sub

   ''' <summary>
   ''' Resets the list to a Time/Status log, then deletes every stored profile on every adapter,
   ''' logging each one before its delete. A failed delete is not reported, and profiles whose name
   ''' is Nothing are skipped.
   ''' </summary>
   Public Sub DeleteAllProfiles(ByVal objList As ListView)
      Dim objItem As ListViewItem
      InitInterFaces()
      objList.View = View.Details
      objList.Items.Clear()
      objList.Columns.Clear()
      objList.Columns.Add("Time", 200, HorizontalAlignment.Left)
      objList.Columns.Add("Status", 500, HorizontalAlignment.Left)

      If m_arrInterfaces Is Nothing Then Exit Sub
      If m_arrInterfaces.Length > 0 Then
         For Each objInterface As WlanInterface In m_arrInterfaces
            ' GetProfiles returns Nothing when the listing failed, which simply skips this
            ' adapter.
            Dim arrList As NativeMethods.Wlan.WlanProfileInfo() = objInterface.GetProfiles()
            If arrList IsNot Nothing Then
               For Each objReco As NativeMethods.Wlan.WlanProfileInfo In arrList
                  If objReco.profileName IsNot Nothing Then
                     objItem = New ListViewItem
                     objItem.Text = DateTime.Now.ToString
                     objItem.SubItems.Add("Deleting Profile " & objReco.profileName)
                     AddListItem(objList, objItem)
                     objInterface.DeleteProfile(objReco.profileName)
                  End If
               Next
            End If
         Next
      End If

   End Sub

   ''' <summary>
   ''' Tries to join the network named szSSID on each adapter in turn, logging each step into
   ''' objList, and stops at the first adapter whose ConnectAP reports a connection.
   ''' </summary>
   Public Sub TestConnection(ByVal objList As ListView, ByVal szSSID As String, ByVal szPassword As String)
      Dim bHaveConnected As Boolean = False
      InitInterFaces()

      objList.View = View.Details
      objList.Items.Clear()
      objList.Columns.Clear()

      objList.Columns.Add("Time", 200, HorizontalAlignment.Left)
      objList.Columns.Add("Status", 500, HorizontalAlignment.Left)

      Dim objItem As ListViewItem
      If m_arrInterfaces Is Nothing = False Then
         If m_arrInterfaces.Length > 0 Then

            Dim objInterface As WlanInterface

            Dim objFoundNetWork As NativeMethods.Wlan.WlanAvailableNetwork

            For xx As Integer = 0 To m_arrInterfaces.Length - 1
               Dim arrApsForSSID As NativeMethods.Wlan.WlanAvailableNetwork() = Nothing

               objInterface = m_arrInterfaces(xx)
               ' Scan only starts an asynchronous refresh, so the loop below re-reads the
               ' available list until the SSID appears.
               objInterface.Scan()

               objItem = New ListViewItem
               objItem.Text = DateTime.Now.ToString
               objItem.SubItems.Add("Finding SSID After Scan")
               AddListItem(objList, objItem)

               ' Gives each adapter at most 10 seconds to list the SSID. The list is queried again
               ' right after each miss, with no pause between attempts.
               Dim endDT As DateTime = DateTime.Now.AddSeconds(10)
               Dim ssid As String
               Dim bFoundSSID As Boolean = False
               Do While DateTime.Now < endDT
                  arrApsForSSID = objInterface.GetAvailableNetworkList(NativeMethods.Wlan.WlanGetAvailableNetworkFlags.IncludeAllAdhocProfiles)
                  If arrApsForSSID IsNot Nothing AndAlso arrApsForSSID.Length > 0 Then

                     For Each objNetWork As NativeMethods.Wlan.WlanAvailableNetwork In arrApsForSSID
                        ssid = GetStringForSSID(objNetWork.dot11Ssid)
                        ' SSIDs are matched case-insensitively, and the first matching entry in
                        ' the list wins.
                        If ssid.ToLower = szSSID.ToLower Then
                           bFoundSSID = True
                           objFoundNetWork = objNetWork
                           Exit For
                        End If
                     Next

                  End If

                  If bFoundSSID Then Exit Do

               Loop

               If bFoundSSID = False Then
                  objItem = New ListViewItem
                  objItem.Text = DateTime.Now.ToString
                  objItem.SubItems.Add("Failed To Find SSID - Attempt Connect Anyway")
                  AddListItem(objList, objItem)

                  ' Without a scan entry there is no stored profile name or known security, so
                  ' ConnectAP builds a temporary WPA2-PSK profile from the SSID and password, with
                  ' BSS type Any and a 30 second wait.
                  bHaveConnected = objInterface.ConnectAP(objList, "", NativeMethods.Wlan.Dot11AuthAlgorithm.RSNA_PSK, NativeMethods.Wlan.Dot11BssType.Any, szSSID, szPassword, 30)


               Else

                  ssid = GetStringForSSID(objFoundNetWork.dot11Ssid)

                  Dim szProfile As String = String.Empty
                  ' A network that already has a stored profile connects through that profile, and
                  ' the password goes unused. Otherwise ConnectAP builds temporary XML from the
                  ' entry's default auth algorithm, and GetXML produces XML only for the open and
                  ' RSNA-PSK algorithms.
                  If objFoundNetWork.profileName IsNot Nothing AndAlso objFoundNetWork.profileName.Length > 0 Then
                     szProfile = objFoundNetWork.profileName


                  End If

                  bHaveConnected = objInterface.ConnectAP(objList, szProfile, objFoundNetWork.dot11DefaultAuthAlgorithm, objFoundNetWork.dot11BssType, ssid, szPassword, 30)

               End If

               ' Adapters after the first success are not tried.
               If bHaveConnected Then Exit For

            Next

         Else
            ' The same "No Interfaces" row is logged both for an empty array and, in the branch
            ' below, for a missing one.
            objItem = New ListViewItem
            objItem.Text = DateTime.Now.ToString
            objItem.SubItems.Add("No Interfaces")
            AddListItem(objList, objItem)
         End If

      Else
         objItem = New ListViewItem
         objItem.Text = DateTime.Now.ToString
         objItem.SubItems.Add("No Interfaces")
         AddListItem(objList, objItem)
      End If

   End Sub

   ''' <summary>
   ''' Adds a row to objList from any thread. Off the UI thread it calls itself again through
   ''' Invoke, and any exception from that call is swallowed, so a row sent to a disposed list is
   ''' silently lost.
   ''' </summary>
   Private Sub AddListItem(ByVal objList As ListView, ByVal objItem As ListViewItem)
      If objList.InvokeRequired Then
         Dim objDel As New DelegateAddListItem(AddressOf AddListItem)
         Try
            objList.Invoke(objDel, objList, objItem)
         Catch ex As Exception
         End Try

      Else

         ' Rows whose Tag equals the new item's Tag, compared as strings, are overwritten in place
         ' instead of appended. A new item with no Tag is always appended.
         Dim bAdd As Boolean = False
         For Each objRow As ListViewItem In objList.Items
            Dim szValue As String = objRow.Tag
            Dim szValue2 As String = objItem.Tag
            If objItem.Tag IsNot Nothing AndAlso szValue = szValue2 Then

               objRow.Text = objItem.Text
               objRow.Tag = objItem.Tag
               ' Sub-items are copied by index over the old row's count, so the new item needs at
               ' least as many sub-items as the row it replaces. ListAvailableAPS always builds
               ' its rows with the same five columns.
               For xx As Integer = 0 To objRow.SubItems.Count - 1
                  objRow.SubItems(xx) = objItem.SubItems(xx)

               Next
               bAdd = True

            End If
         Next
         If bAdd = False Then objList.Items.Add(objItem)
         ' Invalidate followed by Update repaints at once instead of waiting for the next paint
         ' message, so rows appear while a long operation still holds the thread.
         objList.Invalidate()
         objList.Update()
      End If

   End Sub

   ''' <summary>
   ''' Removes a row, marshalling to the UI thread the same way AddListItem does.
   ''' </summary>
   Private Sub RemoveListItem(ByVal objList As ListView, ByVal objItem As ListViewItem)
      If objList.InvokeRequired Then
         Dim objDel As New DelegateRemoveListItem(AddressOf RemoveListItem)
         Try
            objList.Invoke(objDel, objList, objItem)
         Catch ex As Exception
         End Try
      Else
         objList.Items.Remove(objItem)
         objList.Invalidate()
         objList.Update()
      End If
   End Sub

   ''' <summary>
   ''' Snapshot of the current rows keyed by Tag, taken on the UI thread; if two rows share a Tag,
   ''' only the first is kept. ListAvailableAPS uses it to find rows whose SSID was not refreshed.
   ''' </summary>
   Private Function GetListItems(ByVal objList As ListView) As Hashtable
      Dim objTable As New Hashtable

      If objList.InvokeRequired Then
         Dim objDel As New DelegateGetListItems(AddressOf GetListItems)
         Try
            ' The Hashtable built on the UI thread is carried back as Invoke's return value; if
            ' Invoke throws, the empty table created above is returned.
            objTable = DirectCast(objList.Invoke(objDel, objList), Hashtable)
         Catch ex As Exception
         End Try
      Else
         For Each objRow As ListViewItem In objList.Items
            If objTable.ContainsKey(objRow.Tag) = False Then
               objTable.Add(objRow.Tag, objRow)
            End If
         Next
      End If

      Return objTable

   End Function

   ''' <summary>
   ''' Leaves existing rows untouched and only adds the five access-point columns when the list has
   ''' no columns. A list that already shows the Time/Status columns keeps them.
   ''' </summary>
   Private Sub ClearItems(ByVal objlist As ListView)
      If objlist.InvokeRequired Then
         Dim objDel As New DelegateClearItems(AddressOf ClearItems)
         Try
            objlist.Invoke(objDel, objlist)
         Catch ex As Exception
         End Try
      Else
         If objlist.Columns.Count = 0 Then
            objlist.Columns.Clear()
            objlist.Columns.Add("SSID", 200, HorizontalAlignment.Left)
            objlist.Columns.Add("ProfileName", 200, HorizontalAlignment.Left)
            objlist.Columns.Add("Encryption", 200, HorizontalAlignment.Left)
            objlist.Columns.Add("Signal", 200, HorizontalAlignment.Left)
            objlist.Columns.Add("State", 200, HorizontalAlignment.Left)
         End If
      End If

   End Sub

   ''' <summary>
   ''' Registers an SSID for the configured-only filter. Nothing, empty and already registered names
   ''' are ignored, and upper-casing makes "Cafe" and "CAFE" a single entry.
   ''' </summary>
   Public Sub AddConfiguredAP(ByVal szSSID As String)
      If szSSID IsNot Nothing Then
         If szSSID.Length > 0 Then
            If m_arrConfiguredAPS.ContainsKey(szSSID.ToUpper) = False Then
               m_arrConfiguredAPS.Add(szSSID.ToUpper, szSSID.ToUpper)
            End If
         End If
      End If
   End Sub

   ''' <summary>
   ''' Refreshes the access point cache from every adapter and, when objList is given, mirrors it
   ''' into the list keyed by SSID. Existing rows are updated in place, new SSIDs are appended, and
   ''' rows not shown this time are removed.
   ''' </summary>
   Public Sub ListAvailableAPS(ByVal bShowConfiguredOnly As Boolean, ByVal objList As ListView)
      Dim szSSID As String = String.Empty
      Dim objReco As WlanInterface.cGetSSIDDetailsResult.cAPRec
      ' Every cached record is blanked first, so strength, flags and profile reflect only this
      ' pass. An SSID that has disappeared stays cached and is still listed, with strength 0.
      For Each objAP As DictionaryEntry In m_arrAPS

         objReco = DirectCast(objAP.Value, WlanInterface.cGetSSIDDetailsResult.cAPRec)
         objReco.m_iStrength = 0
         objReco.m_eFlags = NativeMethods.Wlan.WlanAvailableNetworkFlags.None
         objReco.m_szProfile = String.Empty
      Next

      InitInterFaces()
      If m_arrInterfaces Is Nothing = False Then

         For Each objLanInterface As WlanInterface In m_arrInterfaces
            Dim arrTemp As NativeMethods.Wlan.WlanAvailableNetwork() = objLanInterface.GetAvailableNetworkList(NativeMethods.Wlan.WlanGetAvailableNetworkFlags.IncludeAllAdhocProfiles)
            If arrTemp Is Nothing = False Then

               If arrTemp.Length > 0 Then

                  For Each objAP As NativeMethods.Wlan.WlanAvailableNetwork In arrTemp

                     szSSID = GetStringForSSID(objAP.dot11Ssid)
                     Dim szProfile As String
                     ' Networks with a zero-length SSID are skipped.
                     If szSSID.Length > 0 Then
                        ' Records are keyed by upper-cased SSID, so spellings differing only in
                        ' case share one record. That record keeps the SSID text, BSS type,
                        ' algorithm and network entry of whichever entry created it.
                        If m_arrAPS.ContainsKey(szSSID.ToUpper) Then
                           objReco = DirectCast(m_arrAPS(szSSID.ToUpper), WlanInterface.cGetSSIDDetailsResult.cAPRec)
                        Else
                           objReco = New WlanInterface.cGetSSIDDetailsResult.cAPRec
                           objReco.m_szSSID = szSSID
                           objReco.m_objAccessPoint = objAP
                           objReco.m_eBSSType = objAP.dot11BssType
                           objReco.m_eAuthType = objAP.dot11DefaultAuthAlgorithm

                           m_arrAPS.Add(szSSID.ToUpper, objReco)

                        End If

                        ' Because the values were reset to zero above, the first entry this pass
                        ' with a non-zero quality or flags sets them, and later entries for the
                        ' same SSID, for example from a second adapter, cannot overwrite them. The
                        ' profile name instead takes the last non-empty one.
                        If objReco.m_iStrength = 0 Then objReco.m_iStrength = objAP.wlanSignalQuality
                        If objReco.m_eFlags = 0 Then objReco.m_eFlags = objAP.flags

                        szProfile = String.Empty
                        If objAP.profileName IsNot Nothing AndAlso objAP.profileName.Length > 0 Then
                           objReco.m_szProfile = objAP.profileName
                        End If

                     End If

                  Next
               End If

            End If

            ' The scan is requested after reading, so its results feed the next call. The one
            ' second sleep happens only when the scan request was accepted.
            If objLanInterface.Scan() Then Threading.Thread.Sleep(1000)
         Next
      End If

      If objList IsNot Nothing Then
         Dim objItem As ListViewItem
         Dim bShow As Boolean

         objList.View = View.Details

         ' Ensures the AP columns exist before rows are added; GetListItems then records which
         ' rows existed before this refresh.
         ClearItems(objList)
         Dim objTable As Hashtable = GetListItems(objList)

         For Each objAP As DictionaryEntry In m_arrAPS

            objReco = DirectCast(objAP.Value, WlanInterface.cGetSSIDDetailsResult.cAPRec)

            bShow = False
            If bShowConfiguredOnly Then
               ' The filter compares upper-cased names, matching how AddConfiguredAP stored them.
               If m_arrConfiguredAPS.ContainsKey(objReco.m_szSSID.ToUpper) Then
                  bShow = True
               End If

            Else
               bShow = True
            End If

            If bShow Then
               objItem = New ListViewItem
               objItem.Text = objReco.m_szSSID
               ' Using the SSID as Tag makes AddListItem overwrite this SSID's existing row
               ' instead of appending a duplicate.
               objItem.Tag = objReco.m_szSSID
               objItem.SubItems.Add(objReco.m_szProfile)
               objItem.SubItems.Add(objReco.m_eAuthType.ToString)
               objItem.SubItems.Add(objReco.m_iStrength)
               objItem.SubItems.Add(objReco.m_eFlags.ToString)

               AddListItem(objList, objItem)

               ' A row still left in objTable after this loop has either no cached record or was
               ' filtered out, and is removed below.
               If objTable.ContainsKey(objItem.Tag) Then objTable.Remove(objItem.Tag)

            End If

         Next

         If objTable.Count > 0 Then
            For Each objItem In objTable.Values
               RemoveListItem(objList, objItem)
            Next
            objTable.Clear()
         End If

      End If

   End Sub

   ''' <summary>
   ''' Outcome of GetInterfaces. m_bGet tells whether enumeration was attempted. m_bError tells
   ''' whether a step threw or no adapters resulted. m_szError holds the message of the last step
   ''' that threw.
   ''' </summary>
   Public Class cGetInterfacesResult
      Public m_bError As Boolean
      Public m_szError As String = String.Empty
      Public m_bGet As Boolean
   End Class

   ''' <summary>
   ''' Enumerates adapters only when the cache is Nothing or empty; otherwise the cached array is
   ''' kept and only the final check below runs. It relies on the client handle opened by
   ''' OpenInterFace.
   ''' </summary>
   Public Function GetInterfaces() As cGetInterfacesResult
      Dim pInterfaceList As IntPtr = IntPtr.Zero
      Dim objResult As New cGetInterfacesResult

      If m_arrInterfaces Is Nothing Then objResult.m_bGet = True Else If m_arrInterfaces.Length = 0 Then objResult.m_bGet = True
      If objResult.m_bGet Then


         Try
            ' The return code is not read; whether the list pointer came back non-zero decides
            ' what follows.
            Dim result As Integer = NativeMethods.Wlan.WlanEnumInterfaces(Me.clientHandle, IntPtr.Zero, pInterfaceList)
         Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = "WlanEnumInterfaces Ex: " & ex.Message
         End Try

         Try
            Dim list As New NativeMethods.Wlan.WlanInterfaceInfoListHeader
            ' A zero pointer means the call failed or threw, and the cache is then left as it was.
            If pInterfaceList <> IntPtr.Zero Then

               '// Marshal the interface list.
               list = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(pInterfaceList, GetType(NativeMethods.Wlan.WlanInterfaceInfoListHeader)), NativeMethods.Wlan.WlanInterfaceInfoListHeader)

               Dim listPtr As New Int64
               ' The native list is a header followed directly by numberOfItems WlanInterfaceInfo
               ' records, so the first record starts right after the header and each step advances
               ' by one record size. With a 8-byte header and 532-byte records, for example, index
               ' 1 would start 540 bytes in.
               listPtr = pInterfaceList.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(list)
               Dim intface(list.numberOfItems - 1) As WlanClient.WlanInterface
               Dim interfaceList As New List(Of Guid)

               Dim x As Integer
               For x = 0 To CInt(list.numberOfItems - 1)

                  Dim thisInterface As NativeMethods.Wlan.WlanInterfaceInfo = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(New IntPtr(listPtr), GetType(NativeMethods.Wlan.WlanInterfaceInfo)), NativeMethods.Wlan.WlanInterfaceInfo)
                  listPtr += System.Runtime.InteropServices.Marshal.SizeOf(thisInterface)

                  interfaceList.Add(thisInterface.interfaceGuid)

                  ' Reusing a known GUID's wrapper keeps event handlers attached to it across
                  ' re-enumeration, and the assignment below also registers new wrappers for
                  ' notification routing.
                  Dim iface As WlanClient.WlanInterface
                  '// Did we already know about this one?
                  If Me.ifaces.ContainsKey(thisInterface.interfaceGuid) Then
                     iface = ifaces(thisInterface.interfaceGuid)
                  Else
                     iface = New WlanClient.WlanInterface(Me, thisInterface)
                  End If

                  intface(x) = iface
                  ifaces(thisInterface.interfaceGuid) = iface

               Next

               '// determine what interfaces have been removed.
               Dim invalidGuids As New Queue(Of Guid)
               ' GUIDs no longer reported are collected first and removed after the loop, because
               ' removing from a Dictionary while enumerating its Keys throws.
               For Each id As Guid In ifaces.Keys
                  If Not interfaceList.Contains(id) Then invalidGuids.Enqueue(id)
               Next

               Do While invalidGuids.Count <> 0
                  Dim id As Guid = invalidGuids.Dequeue()
                  ifaces.Remove(id)

               Loop


               ' The cache is replaced only after the whole list was read, so an exception while
               ' reading leaves the old cache in place. The native buffer is freed afterwards
               ' whether or not marshalling threw.
               m_arrInterfaces = intface
            End If
         Catch ex As Exception
            objResult.m_bError = True
            objResult.m_szError = "GetInterfaces Ex: " & ex.Message
         End Try

         '// Free the memory.
         WlanFreeMemory(pInterfaceList)

      End If

      ' An enumeration that succeeded but found no adapters is still reported as an error.
      If m_arrInterfaces Is Nothing OrElse m_arrInterfaces.Length <= 0 Then objResult.m_bError = True

      Return objResult
   End Function

   ''' <summary>
   ''' Frees a buffer returned by the native API and zeroes the caller's variable through ByRef, so
   ''' that variable cannot be freed twice. A zero pointer is left alone.
   ''' </summary>
   Private Sub WlanFreeMemory(ByRef iprt As IntPtr)
      If iprt <> IntPtr.Zero Then
         Try
            NativeMethods.Wlan.WlanFreeMemory(iprt)
         Catch ex As Exception
         End Try

         iprt = IntPtr.Zero
      End If
   End Sub

   ''' <summary>
   ''' Delegates that let the list helpers call themselves again on the UI thread through
   ''' Control.Invoke.
   ''' </summary>
   Private Delegate Sub DelegateAddListItem(ByVal objList As ListView, ByVal objItem As ListViewItem)
   Private Delegate Sub DelegateRemoveListItem(ByVal objList As ListView, ByVal objItem As ListViewItem)
   Private Delegate Function DelegateGetListItems(ByVal objList As ListView) As Hashtable
   Private Delegate Sub DelegateClearItems(ByVal objlist As ListView)

   ''' <summary>
   ''' Looks up the text for a reason code in a 1024-character buffer. An empty string means the
   ''' lookup failed or threw.
   ''' </summary>
   Public Function GetStringForReasonCode(reasonCode As NativeMethods.Wlan.WlanReasonCode) As String
      Dim sb As New System.Text.StringBuilder(1024)
      Dim result As Integer = 0
      Try
         result = NativeMethods.Wlan.WlanReasonCodeToString(reasonCode, sb.Capacity, sb, IntPtr.Zero)
      Catch ex As Exception
         ' Any non-success value works here; it only routes the exception into the empty-string
         ' branch.
         result = 1
      End Try

      If result = NativeMethods.Wlan.ERROR_SUCCESS Then
         Return sb.ToString()
      Else
         Return String.Empty
      End If
   End Function

   ''' <summary>
   ''' Dispatches a native notification to the wrapper with the same GUID; notifications for GUIDs
   ''' not in ifaces reach no wrapper. ACM scan failures become reason events, and ACM and MSM
   ''' connection-phase codes become connection events with parsed details. Every notification for a
   ''' known adapter is then also raised as a plain notification.
   ''' </summary>
   Private Sub OnWlanNotification(ByRef notifyData As NativeMethods.Wlan.WlanNotificationData, context As IntPtr)
      Dim connectedData As NativeMethods.Wlan.WlanConnectionNotificationData

      Dim wlanIface As WlanInterface = If(ifaces.ContainsKey(notifyData.interfaceGuid), ifaces(notifyData.interfaceGuid), Nothing)

      Select Case notifyData.notificationSource
         Case NativeMethods.Wlan.WlanNotificationSource.ACM

            Select Case CType(notifyData.notificationCode, NativeMethods.Wlan.WlanNotificationCodeAcm)
               Case NativeMethods.Wlan.WlanNotificationCodeAcm.ScanFail

                  ' A scan failure's payload is a single reason code, read as a 32-bit integer
                  ' only when the payload is at least that large.
                  Dim expectedSize As Integer = System.Runtime.InteropServices.Marshal.SizeOf(GetType(NativeMethods.Wlan.WlanReasonCode))
                  '// Get the reason.
                  If notifyData.dataSize >= expectedSize Then
                     Dim reasonCode As NativeMethods.Wlan.WlanReasonCode = CType(System.Runtime.InteropServices.Marshal.ReadInt32(notifyData.dataPtr), NativeMethods.Wlan.WlanReasonCode)
                     If wlanIface IsNot Nothing Then
                        wlanIface.OnWlanReason(notifyData, reasonCode)
                     End If
                  End If

               Case NativeMethods.Wlan.WlanNotificationCodeAcm.ConnectionStart, NativeMethods.Wlan.WlanNotificationCodeAcm.ConnectionComplete, NativeMethods.Wlan.WlanNotificationCodeAcm.ConnectionAttemptFail, NativeMethods.Wlan.WlanNotificationCodeAcm.Disconnecting, NativeMethods.Wlan.WlanNotificationCodeAcm.Disconnected

                  connectedData = ParseWlanConnectionNotification(notifyData)
                  If wlanIface IsNot Nothing Then
                     wlanIface.OnWlanConnection(notifyData, connectedData)
                  End If
            End Select

         Case NativeMethods.Wlan.WlanNotificationSource.MSM

            ' MSM codes are compared as raw numbers against the MSM enum, and their payload is
            ' parsed with the same connection structure as the ACM events.
            Select Case notifyData.notificationCode
               Case NativeMethods.Wlan.WlanNotificationCodeMsm.Associating, NativeMethods.Wlan.WlanNotificationCodeMsm.Associated, NativeMethods.Wlan.WlanNotificationCodeMsm.Authenticating, NativeMethods.Wlan.WlanNotificationCodeMsm.Connected, NativeMethods.Wlan.WlanNotificationCodeMsm.RoamingStart, NativeMethods.Wlan.WlanNotificationCodeMsm.RoamingEnd, NativeMethods.Wlan.WlanNotificationCodeMsm.Disassociating, NativeMethods.Wlan.WlanNotificationCodeMsm.Disconnected, NativeMethods.Wlan.WlanNotificationCodeMsm.PeerJoin, NativeMethods.Wlan.WlanNotificationCodeMsm.PeerLeave, NativeMethods.Wlan.WlanNotificationCodeMsm.AdapterRemoval
                  connectedData = ParseWlanConnectionNotification(notifyData)
                  If wlanIface IsNot Nothing Then
                     wlanIface.OnWlanConnection(notifyData, connectedData)
                  End If
            End Select

      End Select

      ' Raised after the specific event, so a handler listening to both sees the specific one
      ' first.
      If wlanIface IsNot Nothing Then wlanIface.OnWlanNotification(notifyData)
   End Sub

   ''' <summary>
   ''' Converts a 802.11 SSID to a string.
   ''' </summary>
   ''' <param name="ssid"></param>
   ''' <returns></returns>
   Public Function GetStringForSSID(ssid As NativeMethods.Wlan.Dot11Ssid) As String
      ' Decodes only the first SSIDLength bytes of the fixed SSID buffer as ASCII. For example,
      ' length 4 over the bytes of "Home" followed by padding gives "Home"; bytes above 127 come
      ' out as "?".
      Return System.Text.Encoding.ASCII.GetString(ssid.SSID, 0, CInt(ssid.SSIDLength))
   End Function

   ''' <summary>
   ''' Enumerates only when no adapters are cached. Enumeration failures are not raised, so callers
   ''' check m_arrInterfaces afterwards.
   ''' </summary>
   Private Sub InitInterFaces()
      If m_arrInterfaces Is Nothing Then GetInterfaces() Else If m_arrInterfaces.Length = 0 Then GetInterfaces()
   End Sub

#End Region

   ''' <summary>
   ''' One wireless adapter, identified by the interface info captured at enumeration. Every native
   ''' call goes through the owning client's current handle.
   ''' </summary>
   Public Class WlanInterface

      Private client As WlanClient
      ''' <summary>
      ''' Events captured while ConnectSynchronously runs. queueEvents gates additions, and
      ''' eventQueueFilled wakes the waiting thread after each one.
      ''' </summary>
      Private eventQueue As New Queue(Of Object)
      Private eventQueueFilled As New Threading.AutoResetEvent(False)
      Private info As NativeMethods.Wlan.WlanInterfaceInfo
      Private queueEvents As Boolean

      Public Event WlanConnectionNotification(ByVal sender As Object, ByVal e As WLanEventArgs)
      Public Event WlanNotification(ByVal sender As Object, ByVal e As WLanEventArgs)
      Public Event WlanReasonNotification(ByVal sender As Object, ByVal e As WLanEventArgs)

      ''' <summary>
      ''' Friend, so wrappers are built only by the client's enumeration.
      ''' </summary>
      Friend Sub New(ByVal client As WlanClient, ByVal info As NativeMethods.Wlan.WlanInterfaceInfo)
         Me.client = client
         Me.info = info
      End Sub

      ''' <summary>
      ''' Builds temporary profile XML for an SSID. The SSID appears both as escaped text and as hex
      ''' of its bytes in the system default encoding; for example, "AB" gives hex "4142". Only the
      ''' open and RSNA-PSK algorithms produce XML; any other value returns an empty string.
      ''' </summary>
      Public Function GetXML(ByVal eType As NativeMethods.Wlan.Dot11AuthAlgorithm, ByVal szSSID As String, ByVal szPassword As String) As String
         Dim szHex As String = BitConverter.ToString(System.Text.Encoding.Default.GetBytes(szSSID))
         szHex = szHex.Replace("-", "")
         ' SecurityElement.Escape turns characters such as & and < into XML entities, so a name or
         ' passphrase containing them cannot break the document.
         Dim szName As String = System.Security.SecurityElement.Escape(szSSID)
         Dim szKey As String = System.Security.SecurityElement.Escape(szPassword)
         Dim szXML As String = String.Empty

         Select Case eType
            Case NativeMethods.Wlan.Dot11AuthAlgorithm.IEEE80211_Open
               szXML &= "<?xml version=""1.0""?>"
               szXML &= " <WLANProfile xmlns=""http://www.microsoft.com/networking/WLAN/profile/v1"">"
               szXML = szXML & vbTab & "<name>" & szName & "</name>"
               szXML &= vbTab & "<SSIDConfig>"
               szXML &= vbTab & vbTab & "<SSID>"
               szXML = szXML & vbTab & vbTab & vbTab & "<hex>" & szHex & "</hex>"
               szXML = szXML & vbTab & vbTab & vbTab & "<name>" & szName & "</name>"
               szXML &= vbTab & vbTab & "</SSID>"
               szXML &= " </SSIDConfig>"
               szXML &= " <connectionType>ESS</connectionType>"
               ' The open profile uses manual connection mode, while the PSK profile below uses
               ' auto.
               szXML &= " <connectionMode>manual</connectionMode>"
               szXML &= " <MSM>"
               szXML &= "  <security>"
               szXML &= "   <authEncryption>"
               szXML &= "    <authentication>open</authentication>"
               szXML &= "    <encryption>none</encryption>"
               szXML &= "    <useOneX>false</useOneX>"
               szXML &= "   </authEncryption>"
               szXML &= "  </security>"
               szXML &= " </MSM>"
               szXML &= vbTab & "<MacRandomization xmlns=""http://www.microsoft.com/networking/WLAN/profile/v3"">"
               szXML &= vbTab & vbTab & "<enableRandomization>false</enableRandomization>"
               szXML &= vbTab & "</MacRandomization>"
               szXML &= "</WLANProfile>"

            Case NativeMethods.Wlan.Dot11AuthAlgorithm.RSNA_PSK
               szXML &= "<?xml version=""1.0""?>"
               szXML &= "<WLANProfile xmlns=""http://www.microsoft.com/networking/WLAN/profile/v1"">"
               szXML = szXML & vbTab & "<name>" & szName & "</name>"
               szXML &= vbTab & "<SSIDConfig>"
               szXML &= vbTab & vbTab & "<SSID>"
               szXML = szXML & vbTab & vbTab & vbTab & "<hex>" & szHex & "</hex>"
               szXML = szXML & vbTab & vbTab & vbTab & "<name>" & szName & "</name>"
               szXML &= vbTab & vbTab & "</SSID>"
               szXML &= vbTab & "</SSIDConfig>"
               szXML &= vbTab & "<connectionType>ESS</connectionType>"
               szXML &= vbTab & "<connectionMode>auto</connectionMode>"
               szXML &= vbTab & "<MSM>"
               szXML &= vbTab & vbTab & "<security>"
               szXML &= vbTab & vbTab & vbTab & "<authEncryption>"
               ' RSNA-PSK is written as WPA2PSK with AES. The passphrase goes into keyMaterial as
               ' plain text, which is why protected is false.
               szXML &= vbTab & vbTab & vbTab & vbTab & "<authentication>WPA2PSK</authentication>"
               szXML &= vbTab & vbTab & vbTab & vbTab & "<encryption>AES</encryption>"
               szXML &= vbTab & vbTab & vbTab & vbTab & "<useOneX>false</useOneX>"
               szXML &= vbTab & vbTab & vbTab & "</authEncryption>"
               szXML &= vbTab & vbTab & vbTab & "<sharedKey>"
               szXML &= vbTab & vbTab & vbTab & vbTab & "<keyType>passPhrase</keyType>"
               szXML &= vbTab & vbTab & vbTab & vbTab & "<protected>false</protected>"
               szXML = szXML & vbTab & vbTab & vbTab & vbTab & "<keyMaterial>" & szKey & "</keyMaterial>"
               szXML &= vbTab & vbTab & vbTab & "</sharedKey>"
               szXML &= vbTab & vbTab & "</security>"
               szXML &= vbTab & "</MSM>"
               szXML &= vbTab & "<MacRandomization xmlns=""http://www.microsoft.com/networking/WLAN/profile/v3"">"
               szXML &= vbTab & vbTab & "<enableRandomization>false</enableRandomization>"
               szXML &= vbTab & "</MacRandomization>"
               szXML &= "</WLANProfile>"
         End Select

         Return szXML
      End Function

      ''' <summary>
      ''' Unlike the client's helper of the same name, this one always appends, because ConnectAP
      ''' only writes log rows.
      ''' </summary>
      Private Sub AddListItem(ByVal objList As ListView, ByVal objItem As ListViewItem)
         If objList.InvokeRequired Then
            Dim objDel As New DelegateAddListItem(AddressOf AddListItem)
            Try
               objList.Invoke(objDel, objList, objItem)
            Catch ex As Exception
            End Try
         Else
            objList.Items.Add(objItem)
            objList.Invalidate()
            objList.Update()
         End If
      End Sub

      ''' <summary>
      ''' Connects to one network and reports whether the adapter afterwards lists ssID as
      ''' connected. A non-empty szProfile connects through that stored profile; an empty one builds
      ''' temporary XML from eAuthType, ssID and szPassword. szProfile must not be Nothing, because
      ''' its Length is read directly.
      ''' </summary>
      Public Function ConnectAP(ByVal objlist As ListView, ByVal szProfile As String, ByVal eAuthType As NativeMethods.Wlan.Dot11AuthAlgorithm, ByVal eBSSType As NativeMethods.Wlan.Dot11BssType, ByVal ssID As String, ByVal szPassword As String, ByVal iTimeOutSec As Integer) As Boolean
         Dim bConnect As Boolean
         Dim bConnected As Boolean = False
         Dim objItem As ListViewItem

         If objlist IsNot Nothing Then
            objItem = New ListViewItem
            objItem.Text = DateTime.Now.ToString
            objItem.SubItems.Add("Found SSID: " & ssID)
            AddListItem(objlist, objItem)
         End If

         Dim dtStart As DateTime
         ' Only when a list is given does it disconnect an already connected adapter and record
         ' the start time. Without a list, the connect is issued on top of the current state.
         If objlist IsNot Nothing Then
            If InterfaceState = NativeMethods.Wlan.WlanInterfaceState.Connected Then
               objItem = New ListViewItem
               objItem.Text = DateTime.Now.ToString
               objItem.SubItems.Add("Disconnecting")
               AddListItem(objlist, objItem)

               Disconnect()

               objItem = New ListViewItem
               objItem.Text = DateTime.Now.ToString
               objItem.SubItems.Add("Disconnected")
               AddListItem(objlist, objItem)
            End If

            dtStart = DateTime.Now
            objItem = New ListViewItem
            objItem.Text = DateTime.Now.ToString
            objItem.SubItems.Add("Start Time = " & dtStart.ToString)
            AddListItem(objlist, objItem)

            If szProfile.Length > 0 Then
               objItem = New ListViewItem
               objItem.Text = DateTime.Now.ToString
               objItem.SubItems.Add("Connect Using Profile: " & szProfile)
               AddListItem(objlist, objItem)
            Else
               objItem = New ListViewItem
               objItem.Text = DateTime.Now.ToString
               objItem.SubItems.Add("Connect Using XML SSID = " & ssID)
               AddListItem(objlist, objItem)
            End If
         End If

         ' Connect only reports whether the request was accepted; the state polling below waits
         ' for the actual outcome.
         If szProfile.Length > 0 Then
            bConnect = Connect(NativeMethods.Wlan.WlanConnectionMode.Profile, eBSSType, szProfile)
         Else
            Dim szXML As String = GetXML(eAuthType, ssID, szPassword)
            bConnect = Connect(NativeMethods.Wlan.WlanConnectionMode.TemporaryProfile, eBSSType, szXML)
         End If

         If bConnect Then
            If objlist IsNot Nothing Then
               objItem = New ListViewItem
               objItem.Text = DateTime.Now.ToString
               objItem.SubItems.Add("Connect OK")
               AddListItem(objlist, objItem)
            End If

            Threading.Thread.Sleep(210)

            Dim dtEnd As DateTime = DateTime.Now.AddSeconds(iTimeOutSec)
            Dim eLastState As NativeMethods.Wlan.WlanInterfaceState = NativeMethods.Wlan.WlanInterfaceState.NotReady
            Dim bDone As Boolean = False
            Dim bStarted As Boolean = False

            ' Polls the adapter state until the timeout. Connected ends the wait at once.
            ' Disconnected ends it only after Associating or Authenticating was seen, so the
            ' disconnected state before the attempt starts is not taken as its result.
            ' Transitional states sleep 100 ms per round; other states are re-read without a
            ' pause.
            Do While DateTime.Now < dtEnd
               Dim bWait As Boolean = False

               ' A status row is written only when the state differs from the previous round.
               If eLastState <> InterfaceState AndAlso objlist IsNot Nothing Then
                  objItem = New ListViewItem
                  objItem.Text = DateTime.Now.ToString
                  objItem.SubItems.Add("Status = " & InterfaceState.ToString & " Wait = " & CStr(bWait))
                  AddListItem(objlist, objItem)
               End If

               Select Case InterfaceState
                  Case NativeMethods.Wlan.WlanInterfaceState.Authenticating
                     bStarted = True
                     bWait = True
                  Case NativeMethods.Wlan.WlanInterfaceState.Disconnected
                     bWait = True
                     If bStarted Then bDone = True
                  Case NativeMethods.Wlan.WlanInterfaceState.Connected
                     bDone = True
                  Case NativeMethods.Wlan.WlanInterfaceState.Associating
                     bStarted = True
                     bWait = True
                  Case NativeMethods.Wlan.WlanInterfaceState.Disconnecting
                     bWait = True
               End Select

               If eLastState <> InterfaceState Then eLastState = InterfaceState

               If bDone Then Exit Do

               If bWait Then Threading.Thread.Sleep(100)
            Loop
         End If

         ' Success is decided by the available-network list, not by the polling above or the
         ' connect result: ssID must appear with its connected flag set. An empty ssID skips this
         ' check, and the method returns False.
         If Not String.IsNullOrEmpty(ssID) Then
            Dim bFound As Boolean = False
            Dim arrNetworks As NativeMethods.Wlan.WlanAvailableNetwork() = GetAvailableNetworkList(NativeMethods.Wlan.WlanGetAvailableNetworkFlags.IncludeAllAdhocProfiles)
            If arrNetworks IsNot Nothing AndAlso arrNetworks.Length > 0 Then
               For Each objNetWork As NativeMethods.Wlan.WlanAvailableNetwork In arrNetworks
                  Dim szNetSSID As String = GetStringForSSID(objNetWork.dot11Ssid)
                  ' Pads the flags' binary form to eight digits and reads the last digit, which
                  ' for values below 256 is the lowest bit, the bit the Native Wifi API uses to
                  ' mark the connected network. For example, flags 3 gives "00000011" and matches,
                  ' while flags 2 gives "00000010" and does not.
                  If Convert.ToString(CInt(objNetWork.flags), 2).PadLeft(8, "0"c)(7) = "1" AndAlso ssID.ToUpper = szNetSSID.ToUpper Then
                     bFound = True
                     Exit For
                  End If
               Next
            End If

            If bFound Then
               If objlist IsNot Nothing Then
                  objItem = New ListViewItem
                  objItem.Text = DateTime.Now.ToString
                  objItem.SubItems.Add("Connected")
                  AddListItem(objlist, objItem)
               End If
               bConnected = True
            Else
               bConnected = False
               If objlist IsNot Nothing Then
                  objItem = New ListViewItem
                  objItem.Text = DateTime.Now.ToString
                  objItem.SubItems.Add("Failed To Connect - " & InterfaceState.ToString)
                  AddListItem(objlist, objItem)
               End If
            End If

            If objlist IsNot Nothing Then
               Dim dtNow As DateTime = DateTime.Now
               ' Elapsed time since dtStart, rounded to two decimals; 3.456 seconds is shown as
               ' 3.46.
               Dim tsElapsed As TimeSpan = dtNow - dtStart
               Dim dSeconds As Double = tsElapsed.TotalSeconds
               objItem = New ListViewItem
               objItem.Text = DateTime.Now.ToString
               objItem.SubItems.Add("End Time = " & dtNow.ToString & " Seconds = " & CStr(Math.Round(dSeconds, 2)))
               AddListItem(objlist, objItem)
            End If
         End If

         Return bConnected
      End Function

      ''' <summary>
      ''' Core connect used by both public overloads. True means the service accepted the request,
      ''' not that the adapter is connected, and an exception counts as failure.
      ''' </summary>
      Protected Function Connect(ByVal connectionParams As NativeMethods.Wlan.WlanConnectionParameters) As Boolean
         Dim iResult As Integer
         Try
            iResult = NativeMethods.Wlan.WlanConnect(client.clientHandle, info.interfaceGuid, connectionParams, IntPtr.Zero)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
            Return True
         Else
            Return False
         End If
      End Function

      ''' <summary>
      ''' Asks the service to disconnect this adapter; True only when the call returned success.
      ''' </summary>
      Public Function Disconnect() As Boolean
         Dim iResult As Integer
         Try
            iResult = NativeMethods.Wlan.WlanDisconnect(client.clientHandle, info.interfaceGuid, IntPtr.Zero)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
            Return True
         Else
            Return False
         End If
      End Function

      ''' <summary>
      ''' Connects by stored profile name or, in temporary-profile mode, by profile XML carried in
      ''' the same string field; flags are zero.
      ''' </summary>
      Public Function Connect(ByVal connectionMode As NativeMethods.Wlan.WlanConnectionMode, ByVal bssType As NativeMethods.Wlan.Dot11BssType, ByVal profile As String) As Boolean
         Dim connectionParams As New NativeMethods.Wlan.WlanConnectionParameters
         connectionParams.wlanConnectionMode = connectionMode
         connectionParams.profile = profile
         connectionParams.dot11BssType = bssType
         connectionParams.flags = 0
         Return Connect(connectionParams)
      End Function

      ''' <summary>
      ''' Connects by SSID. The structure is copied into unmanaged memory only for the duration of
      ''' the call and released afterwards, so the pointer must not outlive this method.
      ''' </summary>
      Public Function Connect(ByVal connectionMode As NativeMethods.Wlan.WlanConnectionMode, ByVal bssType As NativeMethods.Wlan.Dot11BssType, ByVal ssid As NativeMethods.Wlan.Dot11Ssid, ByVal flags As NativeMethods.Wlan.WlanConnectionFlags) As Boolean
         Dim connectionParams As New NativeMethods.Wlan.WlanConnectionParameters
         connectionParams.wlanConnectionMode = connectionMode
         connectionParams.dot11SsidPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(ssid))
         System.Runtime.InteropServices.Marshal.StructureToPtr(ssid, connectionParams.dot11SsidPtr, False)
         connectionParams.dot11BssType = bssType
         connectionParams.flags = flags
         Dim bResult As Boolean = Connect(connectionParams)
         ' DestroyStructure releases anything StructureToPtr allocated for the fields before
         ' FreeHGlobal releases the block itself.
         System.Runtime.InteropServices.Marshal.DestroyStructure(connectionParams.dot11SsidPtr, ssid.GetType())
         System.Runtime.InteropServices.Marshal.FreeHGlobal(connectionParams.dot11SsidPtr)
         Return bResult
      End Function

      ''' <summary>
      ''' Connects and blocks until an ACM ConnectionComplete for the same profile name arrives,
      ''' then returns True. It returns False once no event arrives within connectTimeout
      ''' milliseconds. The timeout restarts after each wake-up, so unrelated events can stretch the
      ''' total wait beyond connectTimeout.
      ''' </summary>
      Public Function ConnectSynchronously(ByVal connectionMode As NativeMethods.Wlan.WlanConnectionMode, ByVal bssType As NativeMethods.Wlan.Dot11BssType, ByVal profile As String, ByVal connectTimeout As Integer) As Boolean
         queueEvents = True
         Try
            ' The request's result is not checked; a rejected request simply ends in a timeout.
            Connect(connectionMode, bssType, profile)
            Do While queueEvents AndAlso eventQueueFilled.WaitOne(connectTimeout, True)
               SyncLock eventQueue
                  Do While eventQueue.Count <> 0
                     Dim objEvent As Object = eventQueue.Dequeue()
                     ' Reason events are dequeued and skipped. The first connection event that
                     ' does not match ends this batch, and later queued events stay until the next
                     ' signal.
                     If TypeOf objEvent Is WlanConnectionNotificationEventData Then
                        Dim wlanConnectionData As WlanConnectionNotificationEventData = DirectCast(objEvent, WlanConnectionNotificationEventData)
                        If wlanConnectionData.notifyData.notificationSource = NativeMethods.Wlan.WlanNotificationSource.ACM AndAlso wlanConnectionData.notifyData.notificationCode = NativeMethods.Wlan.WlanNotificationCodeAcm.ConnectionComplete AndAlso wlanConnectionData.connNotifyData.profileName = profile Then
                           Return True
                        End If
                        Exit Do
                     End If
                  Loop
               End SyncLock
            Loop
         Catch ex As Exception
         Finally
            ' Always stops queueing and discards leftovers, so events from this attempt cannot
            ' satisfy a later call.
            queueEvents = False
            eventQueue.Clear()
         End Try

         Return False
      End Function

      ''' <summary>
      ''' Reads the header, then numberOfItems consecutive records following it. If an exception
      ''' occurs mid-way, entries not yet read keep default values; if it occurs before the array is
      ''' allocated, the result is Nothing.
      ''' </summary>
      Private Function ConvertAvailableNetworkListPtr(ByVal availNetListPtr As IntPtr) As NativeMethods.Wlan.WlanAvailableNetwork()
         Dim arrNetworks As NativeMethods.Wlan.WlanAvailableNetwork() = Nothing
         Try
            Dim listPtr As Long
            Dim header As NativeMethods.Wlan.WlanAvailableNetworkListHeader = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(availNetListPtr, GetType(NativeMethods.Wlan.WlanAvailableNetworkListHeader)), NativeMethods.Wlan.WlanAvailableNetworkListHeader)
            listPtr = availNetListPtr.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(GetType(NativeMethods.Wlan.WlanAvailableNetworkListHeader))
            arrNetworks = New NativeMethods.Wlan.WlanAvailableNetwork(header.numberOfItems - 1) {}
            For i As Integer = 0 To CInt(header.numberOfItems - 1)
               arrNetworks(i) = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(New IntPtr(listPtr), GetType(NativeMethods.Wlan.WlanAvailableNetwork)), NativeMethods.Wlan.WlanAvailableNetwork)
               listPtr += System.Runtime.InteropServices.Marshal.SizeOf(GetType(NativeMethods.Wlan.WlanAvailableNetwork))
            Next
         Catch ex As Exception
         End Try

         Return arrNetworks
      End Function

      ''' <summary>
      ''' Same layout and failure handling as ConvertAvailableNetworkListPtr, applied to BSS
      ''' entries.
      ''' </summary>
      Private Function ConvertBssListPtr(ByVal bssListPtr As IntPtr) As NativeMethods.Wlan.WlanBssEntry()
         Dim header As NativeMethods.Wlan.WlanBssListHeader
         Dim listPtr As Long
         Dim arrEntries As NativeMethods.Wlan.WlanBssEntry() = Nothing
         Try
            header = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(bssListPtr, GetType(NativeMethods.Wlan.WlanBssListHeader)), NativeMethods.Wlan.WlanBssListHeader)
            listPtr = bssListPtr.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(GetType(NativeMethods.Wlan.WlanBssListHeader))
            arrEntries = New NativeMethods.Wlan.WlanBssEntry(header.numberOfItems - 1) {}
            For i As Integer = 0 To CInt(header.numberOfItems - 1)
               arrEntries(i) = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(New IntPtr(listPtr), GetType(NativeMethods.Wlan.WlanBssEntry)), NativeMethods.Wlan.WlanBssEntry)
               listPtr += System.Runtime.InteropServices.Marshal.SizeOf(GetType(NativeMethods.Wlan.WlanBssEntry))
            Next
         Catch ex As Exception
         End Try

         Return arrEntries
      End Function

      ''' <summary>
      ''' Deletes a stored profile by name; True only on a success return.
      ''' </summary>
      Public Function DeleteProfile(ByVal profileName As String) As Boolean
         Dim iResult As Integer = 0
         Try
            iResult = NativeMethods.Wlan.WlanDeleteProfile(client.clientHandle, info.interfaceGuid, profileName, IntPtr.Zero)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
            Return True
         Else
            Return False
         End If
      End Function

      ''' <summary>
      ''' The event is signalled after the lock is released, so the thread woken in
      ''' ConnectSynchronously can take the lock at once.
      ''' </summary>
      Private Sub EnqueueEvent(ByVal queuedEvent As Object)
         SyncLock eventQueue
            eventQueue.Enqueue(queuedEvent)
         End SyncLock
         eventQueueFilled.Set()
      End Sub

      ''' <summary>
      ''' Returns the adapter's available-network list as converted from the native buffer, or
      ''' Nothing when the call fails or throws.
      ''' </summary>
      Public Function GetAvailableNetworkList(ByVal flags As NativeMethods.Wlan.WlanGetAvailableNetworkFlags) As NativeMethods.Wlan.WlanAvailableNetwork()
         Dim availNetListPtr As IntPtr = IntPtr.Zero
         Dim arrNetworks As NativeMethods.Wlan.WlanAvailableNetwork() = Nothing
         Dim iResult As Integer = 0
         Try
            iResult = NativeMethods.Wlan.WlanGetAvailableNetworkList(client.clientHandle, info.interfaceGuid, flags, IntPtr.Zero, availNetListPtr)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then arrNetworks = ConvertAvailableNetworkListPtr(availNetListPtr)

         ' Freed in every case; a failed call leaves the pointer zero, which the helper ignores.
         WlanFreeMemory(availNetListPtr)
         Return arrNetworks
      End Function

      ''' <summary>
      ''' Queries an integer-valued interface setting and returns the first 4 bytes of the result.
      ''' It returns 0 both on failure and for a genuine 0; GetInterfaceIntResult tells the two
      ''' apart.
      ''' </summary>
      Private Function GetInterfaceInt(ByVal opCode As NativeMethods.Wlan.WlanIntfOpcode) As Integer
         Dim valuePtr As IntPtr = IntPtr.Zero
         Dim valueSize As Integer
         Dim opcodeValueType As NativeMethods.Wlan.WlanOpcodeValueType
         Dim iResult As Integer
         Dim iValue As Integer = 0
         Try
            iResult = NativeMethods.Wlan.WlanQueryInterface(client.clientHandle, info.interfaceGuid, opCode, IntPtr.Zero, valueSize, valuePtr, opcodeValueType)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
            Try
               iValue = System.Runtime.InteropServices.Marshal.ReadInt32(valuePtr)
            Catch ex As Exception
            End Try
            WlanFreeMemory(valuePtr)
         End If

         Return iValue
      End Function

      ''' <summary>
      ''' Like GetInterfaceInt, but reports failures in m_szError: the exception text if a step
      ''' threw, otherwise the numeric return code. An empty m_szError means m_iResult is valid.
      ''' </summary>
      Private Function GetInterfaceIntResult(ByVal opCode As NativeMethods.Wlan.WlanIntfOpcode) As cResult
         Dim valuePtr As IntPtr = IntPtr.Zero
         Dim valueSize As Integer
         Dim opcodeValueType As NativeMethods.Wlan.WlanOpcodeValueType
         Dim iResult As Integer
         Dim objResult As New cResult
         Try
            iResult = NativeMethods.Wlan.WlanQueryInterface(client.clientHandle, info.interfaceGuid, opCode, IntPtr.Zero, valueSize, valuePtr, opcodeValueType)
         Catch ex As Exception
            objResult.m_szError = "WlanQueryInterface ex: " & ex.Message
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
            Try
               objResult.m_iResult = System.Runtime.InteropServices.Marshal.ReadInt32(valuePtr)
            Catch ex As Exception
               objResult.m_szError = "ReadInt32 ex: " & ex.Message
            End Try
            WlanFreeMemory(valuePtr)
         ElseIf objResult.m_szError.Length = 0 Then
            objResult.m_szError = "Return Code: " & CStr(iResult)
         End If

         Return objResult
      End Function

      ''' <summary>
      ''' BSS entries for every SSID and BSS type the adapter reports; Nothing on failure.
      ''' </summary>
      Public Function GetNetworkBssList() As NativeMethods.Wlan.WlanBssEntry()
         Dim bssListPtr As IntPtr = IntPtr.Zero
         Dim arrEntries As NativeMethods.Wlan.WlanBssEntry() = Nothing
         Dim iResult As Integer
         Try
            iResult = NativeMethods.Wlan.WlanGetNetworkBssList(client.clientHandle, info.interfaceGuid, IntPtr.Zero, NativeMethods.Wlan.Dot11BssType.Any, False, IntPtr.Zero, bssListPtr)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then arrEntries = ConvertBssListPtr(bssListPtr)

         WlanFreeMemory(bssListPtr)
         Return arrEntries
      End Function

      ''' <summary>
      ''' BSS entries for one SSID. The SSID is copied to unmanaged memory for the call and freed
      ''' afterwards on every path.
      ''' </summary>
      Public Function GetNetworkBssList(ByVal ssid As NativeMethods.Wlan.Dot11Ssid, ByVal bssType As NativeMethods.Wlan.Dot11BssType, ByVal securityEnabled As Boolean) As NativeMethods.Wlan.WlanBssEntry()
         Dim arrEntries As NativeMethods.Wlan.WlanBssEntry() = Nothing
         Dim ssidPtr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(System.Runtime.InteropServices.Marshal.SizeOf(ssid))
         System.Runtime.InteropServices.Marshal.StructureToPtr(ssid, ssidPtr, False)
         Dim bssListPtr As IntPtr = IntPtr.Zero
         Dim iResult As Integer
         Try
            iResult = NativeMethods.Wlan.WlanGetNetworkBssList(client.clientHandle, info.interfaceGuid, ssidPtr, bssType, securityEnabled, IntPtr.Zero, bssListPtr)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then arrEntries = ConvertBssListPtr(bssListPtr)

         WlanFreeMemory(bssListPtr)
         System.Runtime.InteropServices.Marshal.FreeHGlobal(ssidPtr)
         Return arrEntries
      End Function

      ''' <summary>
      ''' Stored profiles of this adapter, read as a header followed by consecutive records. Returns
      ''' Nothing when the call fails or marshalling throws.
      ''' </summary>
      Public Function GetProfiles() As NativeMethods.Wlan.WlanProfileInfo()
         Dim profileListPtr As IntPtr = IntPtr.Zero
         Dim arrProfiles As NativeMethods.Wlan.WlanProfileInfo() = Nothing
         Dim iResult As Integer
         Try
            iResult = NativeMethods.Wlan.WlanGetProfileList(client.clientHandle, info.interfaceGuid, IntPtr.Zero, profileListPtr)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
            Try
               Dim header As NativeMethods.Wlan.WlanProfileInfoListHeader = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(profileListPtr, GetType(NativeMethods.Wlan.WlanProfileInfoListHeader)), NativeMethods.Wlan.WlanProfileInfoListHeader)
               Dim profileInfos(header.numberOfItems - 1) As NativeMethods.Wlan.WlanProfileInfo
               Dim listPtr As Long = profileListPtr.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(header)
               For i As Integer = 0 To CInt(header.numberOfItems - 1)
                  Dim profileInfo As NativeMethods.Wlan.WlanProfileInfo = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(New IntPtr(listPtr), GetType(NativeMethods.Wlan.WlanProfileInfo)), NativeMethods.Wlan.WlanProfileInfo)
                  profileInfos(i) = profileInfo
                  listPtr += System.Runtime.InteropServices.Marshal.SizeOf(profileInfo)
               Next
               arrProfiles = profileInfos
            Catch ex As Exception
            End Try
            ' Freed only inside the success branch, since a failed call returns no buffer to
            ' release.
            WlanFreeMemory(profileListPtr)
         End If

         Return arrProfiles
      End Function

      ''' <summary>
      ''' Returns the profile XML text, or an empty string when the lookup fails.
      ''' </summary>
      Public Function GetProfileXml(ByVal profileName As String) As String
         Dim profileXmlPtr As IntPtr = IntPtr.Zero
         Dim flags As NativeMethods.Wlan.WlanProfileFlags
         Dim access As NativeMethods.Wlan.WlanAccess
         Dim szXml As String = String.Empty
         Dim iResult As Integer
         Try
            iResult = NativeMethods.Wlan.WlanGetProfile(client.clientHandle, info.interfaceGuid, profileName, IntPtr.Zero, profileXmlPtr, flags, access)
         Catch ex As Exception
            iResult = -1
         End Try

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then szXml = System.Runtime.InteropServices.Marshal.PtrToStringUni(profileXmlPtr)

         WlanFreeMemory(profileXmlPtr)

         If szXml Is Nothing Then
            Return String.Empty
         Else
            Return szXml
         End If
      End Function

      ''' <summary>
      ''' Same as the client's helper, except the pointer is zeroed even when it was already zero.
      ''' </summary>
      Private Sub WlanFreeMemory(ByRef iprt As IntPtr)
         If iprt <> IntPtr.Zero Then
            Try
               NativeMethods.Wlan.WlanFreeMemory(iprt)
            Catch ex As Exception
            End Try
         End If

         iprt = IntPtr.Zero
      End Sub

      ''' <summary>
      ''' Raises the connection event and, while ConnectSynchronously waits, queues a copy. On Error
      ''' Resume Next keeps an exception thrown by a handler from stopping the queueing.
      ''' </summary>
      Friend Sub OnWlanConnection(ByVal notifyData As NativeMethods.Wlan.WlanNotificationData, ByVal connNotifyData As NativeMethods.Wlan.WlanConnectionNotificationData)
         On Error Resume Next
         RaiseEvent WlanConnectionNotification(Me, New WLanEventArgs(notifyData, connNotifyData))
         If queueEvents Then
            Dim queuedEvent As New WlanConnectionNotificationEventData
            queuedEvent.notifyData = notifyData
            queuedEvent.connNotifyData = connNotifyData
            EnqueueEvent(queuedEvent)
         End If
      End Sub

      ''' <summary>
      ''' Plain notification, raised for every message routed to this adapter.
      ''' </summary>
      Friend Sub OnWlanNotification(ByVal notifyData As NativeMethods.Wlan.WlanNotificationData)
         On Error Resume Next
         RaiseEvent WlanNotification(Me, New WLanEventArgs(notifyData))
      End Sub

      ''' <summary>
      ''' Same pattern for scan failure reasons; ConnectSynchronously skips queued reason events.
      ''' </summary>
      Friend Sub OnWlanReason(ByVal notifyData As NativeMethods.Wlan.WlanNotificationData, ByVal reasonCode As NativeMethods.Wlan.WlanReasonCode)
         On Error Resume Next
         RaiseEvent WlanReasonNotification(Me, New WLanEventArgs(notifyData, reasonCode))
         If queueEvents Then
            Dim queuedEvent As New WlanReasonNotificationData
            queuedEvent.notifyData = notifyData
            queuedEvent.reasonCode = reasonCode
            EnqueueEvent(queuedEvent)
         End If
      End Sub

      ''' <summary>
      ''' Starts a scan. True means only that the request was accepted, since results arrive later.
      ''' A missing client or a closed handle returns False without calling the API.
      ''' </summary>
      Public Function Scan() As Boolean
         Dim iResult As Integer
         If client IsNot Nothing Then
            If client.clientHandle <> IntPtr.Zero Then
               Try
                  iResult = NativeMethods.Wlan.WlanScan(client.clientHandle, info.interfaceGuid, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero)
               Catch ex As Exception
                  iResult = -1
               End Try
            Else
               iResult = -1
            End If
         Else
            iResult = -1
         End If

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
            Return True
         Else
            Return False
         End If
      End Function

      ''' <summary>
      ''' Writes a 4-byte integer setting. The buffer is freed on every path, and a missing client
      ''' or handle returns False.
      ''' </summary>
      Private Function SetInterfaceInt(ByVal opCode As NativeMethods.Wlan.WlanIntfOpcode, ByVal value As Integer) As Boolean
         Dim valuePtr As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(4)
         System.Runtime.InteropServices.Marshal.WriteInt32(valuePtr, value)
         Dim iResult As Integer = 0
         If client IsNot Nothing Then
            If client.clientHandle <> IntPtr.Zero Then
               Try
                  iResult = NativeMethods.Wlan.WlanSetInterface(client.clientHandle, info.interfaceGuid, opCode, 4UI, valuePtr, IntPtr.Zero)
               Catch ex As Exception
                  iResult = -1
               End Try
            Else
               iResult = -1
            End If
         Else
            iResult = -1
         End If

         System.Runtime.InteropServices.Marshal.FreeHGlobal(valuePtr)

         If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
            Return True
         Else
            Return False
         End If
      End Function

      ''' <summary>
      ''' Adds or replaces a profile from XML and returns the reason code filled in by the call. The
      ''' call's own return value is not read, and UNKNOWN is returned if it throws.
      ''' </summary>
      Public Function SetProfile(ByVal flags As NativeMethods.Wlan.WlanProfileFlags, ByVal profileXml As String, ByVal overwrite As Boolean) As NativeMethods.Wlan.WlanReasonCode
         Dim reasonCode As NativeMethods.Wlan.WlanReasonCode = NativeMethods.Wlan.WlanReasonCode.UNKNOWN
         Try
            NativeMethods.Wlan.WlanSetProfile(client.clientHandle, info.interfaceGuid, flags, profileXml, Nothing, overwrite, IntPtr.Zero, reasonCode)
         Catch ex As Exception
         End Try
         Return reasonCode
      End Function

      ''' <summary>
      ''' Any non-zero value reads as True, so a failed read reports False; writes store 1 or 0.
      ''' </summary>
      Public Property Autoconf As Boolean
         Get
            Return GetInterfaceInt(NativeMethods.Wlan.WlanIntfOpcode.AutoconfEnabled) <> 0
         End Get
         Set(ByVal value As Boolean)
            SetInterfaceInt(NativeMethods.Wlan.WlanIntfOpcode.AutoconfEnabled, IIf(value, 1, 0))
         End Set
      End Property

      Public Property BssType As NativeMethods.Wlan.Dot11BssType
         Get
            Return CType(GetInterfaceInt(NativeMethods.Wlan.WlanIntfOpcode.BssType), NativeMethods.Wlan.Dot11BssType)
         End Get
         Set(ByVal value As NativeMethods.Wlan.Dot11BssType)
            SetInterfaceInt(NativeMethods.Wlan.WlanIntfOpcode.BssType, CInt(value))
         End Set
      End Property

      ''' <summary>
      ''' Current channel number, 0 when the query fails.
      ''' </summary>
      Public ReadOnly Property Channel As Integer
         Get
            Return GetInterfaceInt(NativeMethods.Wlan.WlanIntfOpcode.ChannelNumber)
         End Get
      End Property

      ''' <summary>
      ''' Current connection attributes, or a default structure when the query fails or marshalling
      ''' throws.
      ''' </summary>
      Public ReadOnly Property CurrentConnection As NativeMethods.Wlan.WlanConnectionAttributes
         Get
            Dim valueSize As Integer
            Dim valuePtr As IntPtr = IntPtr.Zero
            Dim opcodeValueType As NativeMethods.Wlan.WlanOpcodeValueType
            Dim connection As New NativeMethods.Wlan.WlanConnectionAttributes
            Dim iResult As Integer
            Try
               iResult = NativeMethods.Wlan.WlanQueryInterface(client.clientHandle, info.interfaceGuid, NativeMethods.Wlan.WlanIntfOpcode.CurrentConnection, IntPtr.Zero, valueSize, valuePtr, opcodeValueType)
            Catch ex As Exception
               iResult = -1
            End Try

            If iResult = NativeMethods.Wlan.ERROR_SUCCESS Then
               Try
                  connection = DirectCast(System.Runtime.InteropServices.Marshal.PtrToStructure(valuePtr, GetType(NativeMethods.Wlan.WlanConnectionAttributes)), NativeMethods.Wlan.WlanConnectionAttributes)
               Catch ex As Exception
               End Try
            End If

            ' The buffer is freed whether or not the query and marshalling succeeded.
            WlanFreeMemory(valuePtr)
            Return connection
         End Get
      End Property

      Public ReadOnly Property CurrentOperationMode As NativeMethods.Wlan.Dot11OperationMode
         Get
            Return CType(GetInterfaceInt(NativeMethods.Wlan.WlanIntfOpcode.CurrentOperationMode), NativeMethods.Wlan.Dot11OperationMode)
         End Get
      End Property

      Public ReadOnly Property InterfaceDescription As String
         Get
            Return info.interfaceDescription
         End Get
      End Property

      Public ReadOnly Property InterfaceGuid As Guid
         Get
            Return info.interfaceGuid
         End Get
      End Property

      ''' <summary>
      ''' Name of the adapter found by GUID through NetworkInterface; empty when no system interface
      ''' matches.
      ''' </summary>
      Public ReadOnly Property InterfaceName As String
         Get
            Dim objNetworkInterface As System.Net.NetworkInformation.NetworkInterface = NetworkInterface
            If objNetworkInterface IsNot Nothing Then
               Return objNetworkInterface.Name
            Else
               Return String.Empty
            End If
         End Get
      End Property

      ''' <summary>
      ''' Scans through objLanInterface, not Me, and then reads its network list. The network with
      ''' the lowest flag bit set becomes m_szSSID with its quality, the last one winning if several
      ''' match. Each connectable network is merged into m_arrAPS.
      ''' </summary>
      Public Function GetSSIDDetails(ByVal objLanInterface As WlanInterface) As cGetSSIDDetailsResult
         Dim objResult As New cGetSSIDDetailsResult
         objResult.m_szSSID = String.Empty

         ' Scan only requests a refresh, so the list read next can still show earlier results.
         objLanInterface.Scan()
         Dim arrNetworks As NativeMethods.Wlan.WlanAvailableNetwork() = objLanInterface.GetAvailableNetworkList(NativeMethods.Wlan.WlanGetAvailableNetworkFlags.IncludeAllAdhocProfiles)
         If arrNetworks IsNot Nothing AndAlso arrNetworks.Length > 0 Then
            For Each objAP As NativeMethods.Wlan.WlanAvailableNetwork In arrNetworks
               Dim szSSID As String = GetStringForSSID(objAP.dot11Ssid)
               If Convert.ToString(CInt(objAP.flags), 2).PadLeft(8, "0"c)(7) = "1" Then
                  objResult.m_szSSID = szSSID
                  objResult.m_iStrength = CInt(objAP.wlanSignalQuality)
               End If
               objResult.AddAP(szSSID, objAP)
            Next
         End If

         ' Sleep(0) only yields the rest of the current time slice.
         If objResult.m_szSSID.Length = 0 Then Threading.Thread.Sleep(0)

         Return objResult
      End Function

      Public Function GetStringForSSID(ByVal ssid As NativeMethods.Wlan.Dot11Ssid) As String
         Return System.Text.Encoding.ASCII.GetString(ssid.SSID, 0, CInt(ssid.SSIDLength))
      End Function

      ''' <summary>
      ''' Current adapter state. A failed query reads as 0 and is cast like any other value.
      ''' </summary>
      Public ReadOnly Property InterfaceState As NativeMethods.Wlan.WlanInterfaceState
         Get
            Return CType(GetInterfaceInt(NativeMethods.Wlan.WlanIntfOpcode.InterfaceState), NativeMethods.Wlan.WlanInterfaceState)
         End Get
      End Property

      ''' <summary>
      ''' Scans all system interfaces on every read and returns the one whose Id parses to this
      ''' adapter's GUID; Nothing when none matches.
      ''' </summary>
      Public ReadOnly Property NetworkInterface As System.Net.NetworkInformation.NetworkInterface
         Get
            For Each objNetworkInterface As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
               Dim nicGuid As New Guid(objNetworkInterface.Id)
               If nicGuid.Equals(info.interfaceGuid) Then
                  Return objNetworkInterface
               End If
            Next
            Return Nothing
         End Get
      End Property

      ''' <summary>
      ''' Signal strength from the RSSI query, 0 when the query fails.
      ''' </summary>
      Public ReadOnly Property RSSI As Integer
         Get
            Dim iRSSI As Integer = 0
            Dim opCode As NativeMethods.Wlan.WlanIntfOpcode
            Dim bError As Boolean = False
            Try
               opCode = NativeMethods.Wlan.WlanIntfOpcode.RSSI
            Catch ex As Exception
               bError = True
            End Try

            If Not bError Then iRSSI = GetInterfaceInt(opCode)

            Return iRSSI
         End Get
      End Property

      ''' <summary>
      ''' RSSI together with error text, following GetInterfaceIntResult's rules.
      ''' </summary>
      Public ReadOnly Property RSSIResult As cResult
         Get
            Dim objResult As New cResult
            Try
               Dim opCode As NativeMethods.Wlan.WlanIntfOpcode = NativeMethods.Wlan.WlanIntfOpcode.RSSI
               objResult = GetInterfaceIntResult(opCode)
            Catch ex As Exception
               objResult.m_szError = ex.Message
            End Try
            Return objResult
         End Get
      End Property

      ''' <summary>
      ''' Event payload. Each constructor fills the notification plus whichever part applies,
      ''' connection data or reason code, and leaves the other at its default.
      ''' </summary>
      Public Class WLanEventArgs
         Inherits EventArgs

         Private m_notifyData As NativeMethods.Wlan.WlanNotificationData
         Private m_connNotifyData As NativeMethods.Wlan.WlanConnectionNotificationData
         Private m_reasonCode As NativeMethods.Wlan.WlanReasonCode

         Public Sub New(ByVal notifyData As NativeMethods.Wlan.WlanNotificationData, ByVal connNotifyData As NativeMethods.Wlan.WlanConnectionNotificationData)
            m_notifyData = notifyData
            m_connNotifyData = connNotifyData
         End Sub

         Public Sub New(ByVal notifyData As NativeMethods.Wlan.WlanNotificationData, ByVal reasonCode As NativeMethods.Wlan.WlanReasonCode)
            m_notifyData = notifyData
            m_reasonCode = reasonCode
         End Sub

         Public Sub New(ByVal notifyData As NativeMethods.Wlan.WlanNotificationData)
            m_notifyData = notifyData
         End Sub
      End Class

      ''' <summary>
      ''' Result of GetSSIDDetails: the connected SSID with its quality, and the connectable
      ''' networks keyed by upper-cased SSID.
      ''' </summary>
      Public Class cGetSSIDDetailsResult
         Public m_szSSID As String
         Public m_iStrength As Integer
         Public m_arrAPS As New Hashtable

         ''' <summary>
         ''' Ignores networks not marked connectable. A repeated SSID updates the existing record
         ''' with the newest entry's quality, BSS type, algorithm and flags, while its profile name
         ''' keeps the first non-empty one.
         ''' </summary>
         Public Sub AddAP(ByVal szSSID As String, ByVal objAccessPoint As NativeMethods.Wlan.WlanAvailableNetwork)
            If objAccessPoint.networkConnectable Then
               Dim objReco As cAPRec
               If m_arrAPS.ContainsKey(szSSID.ToUpper) Then
                  objReco = DirectCast(m_arrAPS(szSSID.ToUpper), cAPRec)
               Else
                  objReco = New cAPRec
                  objReco.m_szSSID = szSSID
                  m_arrAPS.Add(szSSID.ToUpper, objReco)
               End If

               objReco.m_objAccessPoint = objAccessPoint
               objReco.m_iStrength = CInt(objAccessPoint.wlanSignalQuality)
               objReco.m_eBSSType = objAccessPoint.dot11BssType
               objReco.m_eAuthType = objAccessPoint.dot11DefaultAuthAlgorithm
               objReco.m_eFlags = objAccessPoint.flags
               If objReco.m_szProfile.Length = 0 AndAlso objAccessPoint.profileName IsNot Nothing AndAlso objAccessPoint.profileName.Length > 0 Then
                  objReco.m_szProfile = objAccessPoint.profileName
               End If
            End If
         End Sub

         ''' <summary>
         ''' Access point record shared by ListAvailableAPS and AddAP. m_szSSID keeps the original
         ''' casing of the first entry, while lookups use the upper-cased key.
         ''' </summary>
         Public Class cAPRec
            Public m_szSSID As String = String.Empty
            Public m_iStrength As Integer
            Public m_szProfile As String = String.Empty
            Public m_eBSSType As NativeMethods.Wlan.Dot11BssType
            Public m_eFlags As NativeMethods.Wlan.WlanAvailableNetworkFlags
            Public m_eAuthType As NativeMethods.Wlan.Dot11AuthAlgorithm
            Public m_objAccessPoint As NativeMethods.Wlan.WlanAvailableNetwork
         End Class
      End Class

      ''' <summary>
      ''' Integer query result; an empty m_szError marks m_iResult as valid.
      ''' </summary>
      Public Class cResult
         Public m_iResult As Integer
         Public m_szError As String = String.Empty
      End Class

      ''' <summary>
      ''' Delegates for re-entering the list helpers on the UI thread.
      ''' </summary>
      Private Delegate Sub DelegateAddListItem(ByVal objList As ListView, ByVal objItem As ListViewItem)
      Private Delegate Sub DelegateClearItems(ByVal objlist As ListView)

      ''' <summary>
      ''' Queue payload for connection events; ConnectSynchronously tells the two payload kinds
      ''' apart by type.
      ''' </summary>
      Private Structure WlanConnectionNotificationEventData
         Public notifyData As NativeMethods.Wlan.WlanNotificationData
         Public connNotifyData As NativeMethods.Wlan.WlanConnectionNotificationData
      End Structure

      ''' <summary>
      ''' Queue payload for scan failure reasons, which ConnectSynchronously dequeues and skips.
      ''' </summary>
      Private Structure WlanReasonNotificationData
         Public notifyData As NativeMethods.Wlan.WlanNotificationData
         Public reasonCode As NativeMethods.Wlan.WlanReasonCode
      End Structure

   End Class

End Class

' Builds the key grid of the extended function menu and picks each key from the licensed product,
' the terminal flags, the time-and-attendance system and the current clerk's rights.
' SafeShowNewMenuPadButtons first moves onto the menu control's own thread if it has to. It then
' clears the grid, sets it to five columns by eight rows and adds keys in a fixed order. A shared
' column/row cursor (lngLeft, lngTop) puts each new key in the next free cell and starts a new row
' after the fifth column. The grid is drawn once, after the last key is added.
Imports CustomControl
Imports CustomControl.KeyboardControl
Imports EposDatabase
Imports EposDatabase.cGlobalOptions
Imports EposDatabase.cInterfaces

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "SafeCalls"

    ''' <summary>
    ''' Can be called from any thread. When the menu control reports InvokeRequired, the same work
    ''' is run again through the InvokeSafeShowNewMenuPadButtons delegate, so the rebuild happens on
    ''' the control's thread. When no menu control is set, the method does nothing.
    ''' </summary>
    Public Sub SafeShowNewMenuPadButtons()
        If Me.m_objNewMenu Is Nothing = False Then
            If Me.m_objNewMenu.InvokeRequired Then
                Try
                    ' Any exception raised by the marshalled call is caught here and passed to
                    ' DoAssert, so it does not reach the caller.
                    Me.m_objNewMenu.Invoke(InvokeSafeShowNewMenuPadButtons)
                Catch ex As Exception
                    cEngineBase.DoAssert(ex)
                End Try
            Else


                ' The cursor is one-based. lngLeft is the column and lngTop the row of the cell
                ' where the next key will go, so the first key that is created lands at column 1,
                ' row 1.
                Dim lngLeft As Integer = 1
                Dim lngTop As Integer = 1
                ' The wrap test after each key also reads these two sizes. Changing lngKeysAcross
                ' therefore moves the row breaks with no other edits.
                Dim lngKeysAcross As Integer = 5
                ' Counting every branch below, an Epos terminal gets at most nine keys and a
                ' ResidencePMS terminal at most six. With five columns, either fits in the first
                ' two of the eight rows.
                Dim lngKeysKeydown As Integer = 8

                'Set the number of keys across the screen and downwards
                Me.m_objNewMenu.ClearAllKeys()

                ' ClearAllKeys just above removed the keys from any earlier call, so each call
                ' rebuilds the grid from nothing and does not add to it.
                Me.m_objNewMenu.KeysAccross = lngKeysAcross
                Me.m_objNewMenu.KeysDown = lngKeysKeydown

                'Used to set the images to small or big !
                Dim N_KeyWithBitmapPicture As Theme.ImagePosition = Theme.ImagePosition.KeyWithBitmapPictureBelow

                'add relevent buttons based on roles
                Dim objFunctions As New cFunctions
                ' cInterfaces is asked for the time-and-attendance interface three times: here, in
                ' the Clock On/Off section and in the Break In/Out section.
                Dim objInterfaces As New cInterfaces
                Dim objFunctionRec As cFunctionsRec

                ' This is set only when the clerk-rights branch adds its Turn Off key. The later
                ' fallback Turn Off checks it, so at most one Turn Off key is added per call.
                Dim boolShowShutDownOnMainPage As Boolean = False


                ' GetInterFace takes the application path and returns an interface object, which
                ' is cast to the time-and-attendance type so the configured system can be read.
                Dim objTimeAttendanceInterface As cTimeAttendanceInterface = CType(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.TimeAttendance, gblOptions.szAppPath), cTimeAttendanceInterface)

                ' This flag controls only whether the Break In/Out section below is entered. The
                ' Clock On/Off section makes its own test instead.
                Dim bDoTimeandAttendance As Boolean = False
                Dim objTimeAttendanceSystem As cTimeAttendanceInterface.enumTimeAttendanceSystem
                objTimeAttendanceSystem = objTimeAttendanceInterface.TimeAttendanceSystem
                ' Only the SydeBex system gets the Break In/Out key, while any system other than
                ' None gets Clock On/Off.
                If objTimeAttendanceSystem = cTimeAttendanceInterface.enumTimeAttendanceSystem.SydeBex Then
                    bDoTimeandAttendance = True
                Else
                    bDoTimeandAttendance = False
                End If

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '------Remote Support  ---------------
                objFunctionRec = objFunctions.FindFunctionByType(cFunctions.FunctionKey.OPTION_138)
                ' Remote Support is added whenever function OPTION_138 exists, whatever the
                ' product, licence or clerk. Its caption is the function record's own description,
                ' not a cUsrTxt translation. It is always the first key tried, so when it is
                ' created it takes cell 1,1.
                If objFunctionRec Is Nothing = False Then
                    ' Each Init call gets the current cursor as its column and row, the shared
                    ' button colours and default font, and the bitmap-below-text layout chosen
                    ' above.
                    Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, objFunctionRec.m_szDescription, 9, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                      String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)

                    ' The cursor moves only when Init actually returns a key. If Init returns
                    ' Nothing, the next key reuses the same cell and no gap is left.
                    If objcButton Is Nothing = False Then
                        ' SizeToFit and the image are set on the returned key after Init. Each key
                        ' kind has its own bitmap field, except that Clock On/Off and Break In/Out
                        ' share m_objClockBMP.
                        objcButton.SizeToFit = True
                        objcButton.ButtonImage = Me.m_objRemoteSupportBMP
                        ' This moves the cursor one cell. After the fifth key in a row, lngLeft
                        ' reaches 6, which equals lngKeysAcross + 1, so it goes back to 1 and
                        ' lngTop goes up by one. The sixth key therefore lands at column 1, row 2.
                        ' The same step follows every key below.
                        lngLeft += 1
                        If lngLeft = lngKeysAcross + 1 Then
                            lngLeft = 1
                            lngTop += 1
                        End If
                    End If
                End If
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '------Lock Terminal   ---------------
                If gblOptions.objLicenceInfo Is Nothing = False Then
                    ' Every later key and the final DrawKeyboard sit inside the licence-info
                    ' check. Without licence info, the grid is cleared and sized and only Remote
                    ' Support can be created.
                    If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.Epos Then

                        ' Lock Terminal needs all of the following: the Epos product,
                        ' HideExtendedMenuLockTerminal cleared on this terminal, a defined OPT_141
                        ' function and a non-empty lock code.
                        If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.HideExtendedMenuLockTerminal) = False Then
                            objFunctionRec = objFunctions.FindFunctionByType(cFunctions.FunctionKey.OPT_141)
                            If objFunctionRec Is Nothing = False Then
                                ' The lock code is read by wrapping the OPT_141 function record in
                                ' cLockTerminal. If that code has length zero, no Lock Terminal
                                ' key is created.
                                If (New FunctionFlags.cLockTerminal(objFunctionRec)).LockCode.Length > 0 Then
                                    ' The caption goes through cUsrTxt.Txt, as it does for every
                                    ' key except Remote Support. The number after the caption is
                                    ' different for each kind of key: 1 here, 2 for Clock On/Off,
                                    ' 9 for Remote Support. A key added from more than one branch
                                    ' always passes the same number.
                                    Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Lock Terminal"), 1, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                                    If objcButton Is Nothing = False Then
                                        objcButton.SizeToFit = True
                                        ' Lock Terminal uses m_objcalblank48x48BMP for its image.
                                        objcButton.ButtonImage = Me.m_objcalblank48x48BMP
                                        lngLeft += 1
                                        If lngLeft = lngKeysAcross + 1 Then
                                            lngLeft = 1
                                            lngTop += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    '------Clock On/off     ---------------
                    If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.ResidencePMS Then
                        ' ResidencePMS always gets Clock On/Off. It skips the HideClockKey and
                        ' AlvenixPanelMode flags and does not check which time-and-attendance
                        ' system is set up.
                        Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Clock On/Off"), 2, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                             String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                        If objcButton Is Nothing = False Then
                            objcButton.SizeToFit = True
                            objcButton.ButtonImage = Me.m_objClockBMP
                            lngLeft += 1
                            If lngLeft = lngKeysAcross + 1 Then
                                lngLeft = 1
                                lngTop += 1
                            End If
                        End If
                    Else
                        ' Other products need both HideClockKey and AlvenixPanelMode cleared on
                        ' this terminal. They also need the configured system to pass the None
                        ' check on the next line.
                        If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.HideClockKey) = False AndAlso gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.AlvenixPanelMode) = False Then
                            ' The interface is fetched again here rather than reusing
                            ' objTimeAttendanceSystem, and its system is compared with None.
                            If CType(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.TimeAttendance, gblOptions.szAppPath), cInterfaces.cTimeAttendanceInterface).TimeAttendanceSystem <> cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.None Then
                                Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Clock On/Off"), 2, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                            String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                                If objcButton Is Nothing = False Then
                                    objcButton.SizeToFit = True
                                    objcButton.ButtonImage = Me.m_objClockBMP
                                    lngLeft += 1
                                    If lngLeft = lngKeysAcross + 1 Then
                                        lngLeft = 1
                                        lngTop += 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    '------Clock Break in Break out if special Machine
                    If bDoTimeandAttendance Then
                        ' Inside the SydeBex gate, the logic matches Clock On/Off. ResidencePMS
                        ' adds Break In/Out directly, while other products must first pass the
                        ' same two terminal flags and the None check.
                        If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.ResidencePMS Then
                            Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Break In/Out"), 8, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                                String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                            If objcButton Is Nothing = False Then
                                objcButton.SizeToFit = True
                                objcButton.ButtonImage = Me.m_objClockBMP
                                lngLeft += 1
                                If lngLeft = lngKeysAcross + 1 Then
                                    lngLeft = 1
                                    lngTop += 1
                                End If
                            End If
                        Else
                            If gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.HideClockKey) = False AndAlso gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.AlvenixPanelMode) = False Then
                                If CType(objInterfaces.GetInterFace(cInterfaces.eInterfaceType.TimeAttendance, gblOptions.szAppPath), cInterfaces.cTimeAttendanceInterface).TimeAttendanceSystem <> cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.None Then
                                    ' Break In/Out passes 8 and reuses the clock bitmap. It is
                                    ' placed with the same cursor step as every other key.
                                    Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Break In/Out"), 8, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                               String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                                    If objcButton Is Nothing = False Then
                                        objcButton.SizeToFit = True
                                        objcButton.ButtonImage = Me.m_objClockBMP
                                        lngLeft += 1
                                        If lngLeft = lngKeysAcross + 1 Then
                                            lngLeft = 1
                                            lngTop += 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Clerk security decides the mode keys. When it is missing, the Else branch
                    ' gives ResidencePMS Program Mode and Exit, and gives other products none of
                    ' the mode keys.
                    If (gblOptions.objClerkSecurity Is Nothing = False) Then
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        '------Sales Mode    ---------------
                        If gblOptions.objClerkSecurity.m_bAllowedSalesMode Then
                            ' Sales Mode needs both the clerk's sales right and the Epos product.
                            ' A ResidencePMS terminal never shows it, even when the right is
                            ' granted.
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.Epos Then
                                Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Sales Mode"), 3, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                              String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                                If objcButton Is Nothing = False Then
                                    objcButton.SizeToFit = True
                                    objcButton.ButtonImage = Me.m_objSalesBMP
                                    lngLeft += 1
                                    If lngLeft = lngKeysAcross + 1 Then
                                        lngLeft = 1
                                        lngTop += 1
                                    End If
                                End If
                            End If
                        End If
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        '------Report Mode   ---------------
                        If gblOptions.objClerkSecurity.m_bAllowedReportMode Then
                            ' Reports Mode follows the same pairing as Sales Mode but uses the
                            ' report-mode right: the right must be granted and the product must be
                            ' Epos.
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.Epos Then
                                Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Reports Mode"), 4, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                                                             String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                                If objcButton Is Nothing = False Then
                                    objcButton.SizeToFit = True
                                    objcButton.ButtonImage = Me.m_objReportsBMP
                                    lngLeft += 1
                                    If lngLeft = lngKeysAcross + 1 Then
                                        lngLeft = 1
                                        lngTop += 1
                                    End If

                                End If
                            End If
                        End If
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                        '------Program Mode  ---------------
                        If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.ResidencePMS Then
                            ' ResidencePMS shows Program Mode whether or not the clerk has
                            ' m_bAllowedProgramMode. Every other product needs that right.
                            Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Program Mode"), 5, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                                  String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                            If objcButton Is Nothing = False Then
                                ' This branch sets the image before SizeToFit, the reverse of the
                                ' other keys.
                                objcButton.ButtonImage = Me.m_objPOSBMP
                                objcButton.SizeToFit = True
                                lngLeft += 1
                                If lngLeft = lngKeysAcross + 1 Then
                                    lngLeft = 1
                                    lngTop += 1
                                End If
                            End If
                        Else
                            If gblOptions.objClerkSecurity.m_bAllowedProgramMode Then
                                Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Program Mode"), 5, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                                   String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                                If objcButton Is Nothing = False Then
                                    objcButton.ButtonImage = Me.m_objPOSBMP
                                    objcButton.SizeToFit = True
                                    lngLeft += 1
                                    If lngLeft = lngKeysAcross + 1 Then
                                        lngLeft = 1
                                        lngTop += 1
                                    End If
                                End If
                            End If
                        End If
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                        '------Program Exit  ---------------
                        If gblOptions.objClerkSecurity.m_bAllowedProgramExit Then
                            ' Exit depends only on the clerk's program-exit right, for every
                            ' product.
                            Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Exit"), 6, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                              String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                            If objcButton Is Nothing = False Then
                                objcButton.SizeToFit = True
                                objcButton.ButtonImage = Me.m_objExitAppBMP
                                lngLeft += 1
                                If lngLeft = lngKeysAcross + 1 Then
                                    lngLeft = 1
                                    lngTop += 1
                                End If
                            End If
                        End If
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                        '------Program Shutdown ---------------
                        If gblOptions.objClerkSecurity.m_bShowShutDownOnMainPage Then
                            ' This records that Turn Off is now on the menu, so the fallback near
                            ' the end skips it.
                            boolShowShutDownOnMainPage = True
                            ' This is the same Turn Off key as the fallback, with caption "Turn
                            ' Off", number 7 and m_objShutDownBMP. Only the condition for adding
                            ' it is different.
                            Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Turn Off"), 7, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                             String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                            If objcButton Is Nothing = False Then
                                objcButton.SizeToFit = True
                                objcButton.ButtonImage = Me.m_objShutDownBMP
                                lngLeft += 1
                                If lngLeft = lngKeysAcross + 1 Then
                                    lngLeft = 1
                                    lngTop += 1
                                End If
                            End If
                        End If
                        ''''''''

                    Else
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        '------Program Mode   ---------------
                        If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.ResidencePMS Then
                            ' Without clerk security, ResidencePMS still gets Program Mode
                            ' followed by Exit. Both go into consecutive cells.
                            Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Program Mode"), 5, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                                  String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                            If objcButton Is Nothing = False Then
                                objcButton.SizeToFit = True
                                objcButton.ButtonImage = Me.m_objPOSBMP
                                lngLeft += 1
                                If lngLeft = lngKeysAcross + 1 Then
                                    lngLeft = 1
                                    lngTop += 1
                                End If
                            End If


                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            '------Program Exit   ---------------
                            objcButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Exit"), 6, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                             String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)
                            ' objcButton is reused for the Exit key, so this null check tests the
                            ' new Exit key, not Program Mode.
                            If objcButton Is Nothing = False Then
                                objcButton.SizeToFit = True
                                objcButton.ButtonImage = Me.m_objExitAppBMP
                                lngLeft += 1
                                If lngLeft = lngKeysAcross + 1 Then
                                    lngLeft = 1
                                    lngTop += 1
                                End If
                            End If
                        End If
                    End If

                    ' This is the fallback Turn Off key, used only when the clerk-rights branch
                    ' did not already add one. For example, a terminal with no clerk security
                    ' always reaches this test.
                    If boolShowShutDownOnMainPage = False Then
                        ' The default of -1 stays when there is no current clerk. A clerk whose ID
                        ' is 0 also fails the next test, so both cases count as no clerk logged
                        ' in.
                        Dim lngClerk As Long = -1
                        If gblOptions.objCurrentClerk Is Nothing = False Then
                            lngClerk = gblOptions.objCurrentClerk.ClerkID
                        End If

                        If lngClerk < 1 Then
                            ' The terminal must also have ShowOffKeyOnFunctionMenu set. For
                            ' example, with no clerk logged in, this flag set and no clerk-rights
                            ' Turn Off, Turn Off becomes the last key in the grid.
                            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ShowOffKeyOnFunctionMenu) Then
                                Dim objcButton As cButton = Me.m_objNewMenu.Init(gblOptions.szAppPath, 1, 1, lngLeft, lngTop, GetOption.m_ButtonTextColour.ToArgb, GetOption.m_ButtonColour.ToArgb, cButton.enumKeyTypes.SingleFunction, cUsrTxt.Txt("Turn Off"), 7, 1, 1, False, String.Empty, N_KeyWithBitmapPicture, _
                                                                 String.Empty, GetOption.DefaultFontName, GetDefaultFontSize, FontStyle.Regular, False, 0, String.Empty, cButton.eKeyBoardType.Standard, String.Empty, Theme.TextAlignment.MiddleCenter, 0, 0)

                                If objcButton Is Nothing = False Then
                                    objcButton.SizeToFit = True
                                    objcButton.ButtonImage = Me.m_objShutDownBMP
                                    lngLeft += 1
                                    If lngLeft = lngKeysAcross + 1 Then
                                        lngLeft = 1
                                        lngTop += 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Drawing comes last, so the drawn grid includes every key added above,
                    ' wherever the cursor left off.
                    Me.m_objNewMenu.DrawKeyboard(False, 1, 1)
                End If

            End If
        End If
    End Sub

#End Region
#Region "Variables"

#End Region
End Class

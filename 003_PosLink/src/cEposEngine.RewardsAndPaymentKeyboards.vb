' Builds the employee reward, manager adjustment reward, table reservation and payment keyboards
' on the shared main keyboard control, and pushes notification counts out to every keyboard
' surface that exists. The four Init methods share one sequence: suspend updates, set the key gap,
' reset the control for a keyboard type, clear grouping and background, then take the theme from
' default keyboard head 1 (or from the ECR when its flag forces it). After that each one loads its
' keys, places them, draws, and resumes updates. Keys built in code fill each row left to right,
' move to a new row when a key would pass KeysAccross, and start a new page when the rows pass
' KeysDown. The SetNotificationQty overloads send one count to the main keyboard, the function bar
' and the quick service keyboard.
Option Strict Off
Option Explicit On

Imports System.Web.HttpUtility
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports EposComms
Imports EposWebComms

Imports EposDatabase.FunctionFlags.cLoyaltyRewards
Imports EposDatabase.FunctionFlags
Imports System.Web
Imports EposDatabase
Imports EposDatabase.cTransactions
Imports EposDatabase.cUserPromptsRec

Partial Public Class cEposEngine
    Inherits PosLink.cEngineBase

    ''' <summary>
    ''' Fills the keyboard with the employee reward keys that GetEmployeeAdjustments returns, plus
    ''' an Exit key at the end, and places them in reading order across rows and pages. The Exit key
    ''' is added whatever happens, so colKeys is never empty at the return and the result is True.
    ''' With no transaction, the reset, theme and reward lookup steps are all skipped and only the
    ''' Exit key goes through the placement loop.
    ''' </summary>
    Private Function InitEmployeeRewardsKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction) As Boolean

        Dim objKeyboardButton As CustomControl.KeyboardControl.cButton
        ' These are 1-based cursors for the next free slot. The loop advances them only after a
        ' button is actually created.
        Dim iRow As Integer = 1
        Dim iKeyCol As Integer = 1
        Dim iPageNo As Integer = 1
        Dim objKeyboardDetRec As cKeyboardDetRec
        Dim pRect As Rectangle
        Dim thisFont As Font
        Dim thisGraphics As Graphics
        ' Holds cKeyboardDetRec items, first the reward records from GetEmployeeAdjustments and
        ' then the Exit record, in the order they will be placed.
        Dim colKeys As New ArrayList
        Dim lKeyOffset As Long
        Dim eKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes
        Dim iKeysRight As Integer
        Dim iKeyText As String


        If objTrans Is Nothing = False Then

            'build it

            m_objMainKeyboard.SuspendUpdate = True

            'set this beforeinit - so that the buttons get drawn correctly
            m_objMainKeyboard.KeyGap = KeyGap
            ' Clears the control for this keyboard type. Every Init call in the placement loop
            ' below runs after this reset.
            m_objMainKeyboard.ResetBeforeInit(CustomControl.KeyboardControl.cButton.eKeyBoardType.EmployeeReward)

            'set the keyboard to be not grouped
            m_objMainKeyboard.KeyboardGroupsKeyboard = False

            m_objMainKeyboard.BackgroundImageFile = String.Empty
            m_objMainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eStretch

            ' The title comes from the adjustments reward keyboard record. The adjustment and
            ' reservation keyboards read the same field.
            m_objMainKeyboard.Title = Me.m_objAdjustmentsRewardKeyboard.m_szTitle

            'find the head rec for this - get the theme etc.
            Dim rstHead As cKeyboardHeadRec
            ' The theme comes from the default keyboard head number 1. If that record is not
            ' cached, the control keeps whatever theme it already had.
            rstHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.Default, 1)
            If rstHead Is Nothing = False Then
                'Force read from ECR??
                If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ForceButtonThemeFromECR) = True Then
                    'read the theme from the ECR
                    m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                Else
                    m_objMainKeyboard.KeyboardTheme = rstHead.m_Theme
                End If
            End If

            'get the employee rewards from the database stored proc...
            GetEmployeeAdjustments(objTrans, colKeys)

        End If

        ' The Exit record is appended after the rewards, so it always lands in the last slot of
        ' the layout.
        objKeyboardDetRec = New cKeyboardDetRec
        SetKeyDefaults(objKeyboardDetRec, "Exit", CustomControl.KeyboardControl.cButton.enumKeyTypes.EXIT_BUTTON, CustomControl.KeyboardControl.cButton.enumKeyTypes.EXIT_BUTTON)
        colKeys.Add(objKeyboardDetRec)


        'fill the keyboard
        If colKeys.Count Then

            ' If getting a Graphics from the base form fails, the error goes through DoAssert and
            ' thisGraphics is left as Nothing. That Nothing is still handed to GetSize below.
            Try
                'setup
                thisGraphics = m_ObjBaseForm.CreateGraphics()
            Catch ex As System.Exception
                cEngineBase.DoAssert(ex)
                thisGraphics = Nothing
            End Try

            ' Text is measured against the size of a single key, so the wrap decision is based on
            ' one cell.
            pRect = New Rectangle(0, 0, m_objMainKeyboard.KeyWidth, m_objMainKeyboard.KeyHeight)
            ' This font is used only for measuring text. It and the Graphics are disposed once the
            ' loop has finished.
            thisFont = CustomControl.cFonts.GetFont(EposDatabase.cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize(), EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle)

            For Each objKeyboardDetRec In colKeys

                'reset
                iKeysRight = 1
                Dim objMeasureStringBuffer As CustomControl.modColorFunctions.MeasureStringExtend_Struct

                ' GetSize breaks the key text into lines that fit one key. Text that needs more
                ' than two lines doubles the key's width. For example, a caption that wraps onto
                ' three lines gets iKeysRight = 2.
                objMeasureStringBuffer = CustomControl.modColorFunctions.GetSize(thisGraphics, thisFont, objKeyboardDetRec.KeyText, pRect.Width, pRect.Height, False)
                If objMeasureStringBuffer.arrLines Is Nothing = False Then
                    If objMeasureStringBuffer.arrLines.Length > 2 Then
                        'yes - 2 keys across
                        iKeysRight = 2
                    End If
                End If
                'measure to check if there's space first
                If (iKeyCol + iKeysRight) - 1 > Me.m_objMainKeyboard.KeysAccross Then
                    ' A key that would run past the right edge starts a new row. For example, with
                    ' KeysAccross = 5, iKeyCol = 5 and iKeysRight = 2, the check gives 5 + 2 - 1 =
                    ' 6 > 5, so the key moves to column 1 of the next row.
                    iRow = iRow + 1
                    iKeyCol = 1
                End If

                'add it in
                objKeyboardButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objKeyboardDetRec.m_KeyboardNo, iPageNo, iKeyCol, iRow, objKeyboardDetRec.m_TextColour, objKeyboardDetRec.m_KeyColour, objKeyboardDetRec.m_KeyType, objKeyboardDetRec.KeyText, objKeyboardDetRec.m_KeyOffset, iKeysRight, 1, objKeyboardDetRec.m_SecurityEnabled, objKeyboardDetRec.m_SecurityGroups, objKeyboardDetRec.m_BtnImagePos, objKeyboardDetRec.m_szImageFileName, objKeyboardDetRec.m_FontFamily, objKeyboardDetRec.m_FontSize, objKeyboardDetRec.m_FontStyle, objKeyboardDetRec.m_UseItemDescription, objKeyboardDetRec.CountDownGroup, objKeyboardDetRec.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.AdjustmentsRewards, , objKeyboardDetRec.m_eTextAlignment, objKeyboardDetRec.m_iModifier, objKeyboardDetRec.m_iPromptGroup)
                ' When Init returns Nothing, the cursors stay where they are and the next record
                ' tries the same slot.
                If objKeyboardButton Is Nothing = False Then

                    'set the ids
                    objKeyboardButton.DatabaseID = objKeyboardDetRec.m_ID

                    'translate it
                    objKeyboardButton.KeyText = cUsrTxt.ProgTxt(objKeyboardButton.KeyText)

                    'increment the Current Key column by the number of keys
                    iKeyCol = iKeyCol + objKeyboardButton.KeysRight
                    ' The column advances by the width the created button reports, and wraps to
                    ' the next row when it passes the last column.
                    If iKeyCol > Me.m_objMainKeyboard.KeysAccross Then
                        iRow = iRow + 1
                        iKeyCol = 1
                    End If

                    ' Running past the last row starts a new page at row 1, column 1. For example,
                    ' with KeysAccross = 4 and KeysDown = 2, the ninth single-width key opens page
                    ' 2.
                    If iRow > Me.m_objMainKeyboard.KeysDown Then
                        iKeyCol = 1
                        iRow = 1
                        iPageNo = iPageNo + 1
                    End If

                End If
            Next

            ' Both the font and the Graphics were created inside this block, so they are released
            ' here, before drawing.
            If thisFont Is Nothing = False Then
                thisFont.Dispose()
                thisFont = Nothing
            End If

            If thisGraphics Is Nothing = False Then
                thisGraphics.Dispose()
                thisGraphics = Nothing
            End If

        End If

        'draw it
        m_objMainKeyboard.DrawKeyboard(, 1)

        ' Updates are resumed only after DrawKeyboard, so the control repaints once with the
        ' finished layout.
        m_objMainKeyboard.SuspendUpdate = False

        ' IIf returns Object. Option Strict Off lets it convert back to Boolean.
        Return IIf(colKeys.Count > 0, True, False)

    End Function

    ''' <summary>
    ''' Fills the keyboard with the manager reward adjustments allowed for the transaction and hands
    ''' their placement to GenericAddKeys. When the result asks for it, each key is then badged with
    ''' its modifier count. Unlike the employee keyboard, no Exit key is added. The method returns
    ''' True only when at least one allowed adjustment exists.
    ''' </summary>
    Private Function InitAdjustmentRewardsKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objTrans As EposDatabase.cTransaction) As Boolean

        Dim objKeyboardHead As cKeyboardHeadRec
        Dim objAllowedAdjustments As cGetAllowedAdjustmentsResult
        Dim objKeyboardDetRec As cKeyboardDetRec


        If objTrans Is Nothing = False Then

            'build it

            m_objMainKeyboard.SuspendUpdate = True

            'set this beforeinit - so that the buttons get drawn correctly
            m_objMainKeyboard.KeyGap = KeyGap
            m_objMainKeyboard.ResetBeforeInit(CustomControl.KeyboardControl.cButton.eKeyBoardType.AdjustmentsRewards)

            'set the keyboard to be not grouped
            m_objMainKeyboard.KeyboardGroupsKeyboard = False

            m_objMainKeyboard.BackgroundImageFile = String.Empty
            m_objMainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eStretch

            m_objMainKeyboard.Title = Me.m_objAdjustmentsRewardKeyboard.m_szTitle

            'find the head rec for this - get the theme etc.
            objKeyboardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.Default, 1)
            If objKeyboardHead Is Nothing = False Then
                'Force read from ECR??
                If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ForceButtonThemeFromECR) = True Then
                    'read the theme from the ECR
                    m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                Else
                    m_objMainKeyboard.KeyboardTheme = objKeyboardHead.m_Theme
                End If
            End If

        End If

        ' This call runs whether or not objTrans is set. Its list is read directly on the next
        ' line, so GetAllowedAdjustments must return a result whose m_arrAllowedAdjustments is not
        ' Nothing.
        objAllowedAdjustments = GetAllowedAdjustments(objTrans, True, eLoyaltyType.eManagerRewards)
        If objAllowedAdjustments.m_arrAllowedAdjustments.Count > 0 Then
            ' Where each adjustment key is placed is decided entirely by GenericAddKeys.
            GenericAddKeys(objAllowedAdjustments.m_arrAllowedAdjustments, 1)
        End If


        'draw it
        m_objMainKeyboard.DrawKeyboard(, 1)

        ' Updates resume before the badges are set. The badges go through SetNotificationQty on
        ' the already-drawn keyboards.
        m_objMainKeyboard.SuspendUpdate = False

        If objAllowedAdjustments.m_arrAllowedAdjustments.Count > 0 Then

            ' Badges are applied only when the lookup result sets m_bSetNotifications.
            If m_objMainKeyboard Is Nothing = False AndAlso objAllowedAdjustments.m_bSetNotifications = True Then
                For Each objKeyboardDetRec In objAllowedAdjustments.m_arrAllowedAdjustments
                    ' m_iModifier is the count shown on the badge, so a zero or negative value
                    ' leaves the key without a badge. The "REWARDITEM" tag keeps these badges
                    ' apart from the "REWARD" badges set by InitPaymentKeyboard.
                    If objKeyboardDetRec.m_iModifier > 0 Then
                        SetNotificationQty(objKeyboardDetRec.m_KeyType, objKeyboardDetRec.m_KeyOffset, objKeyboardDetRec.m_iModifier, "REWARDITEM")
                    End If
                Next
            End If

            Return True

        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Fills the keyboard with the reservation keys for lKeyboardNo from GetReservationKeys,
    ''' followed by an Exit key. Exit leaves the table keyboard when a keyboard number above zero is
    ''' given, and leaves the screen otherwise. The keyboard number is stored so a later web server
    ''' callback can rebuild the same view. The returned KEYRETURN_STRUCT is newly constructed and
    ''' is not changed here.
    ''' </summary>
    Private Function InitTableReservationKeyboard(ByVal bForceRefresh As Boolean, ByRef objTrans As cTransaction, ByVal lKeyboardNo As Long) As KEYRETURN_STRUCT
        Dim objKeyboardDetRec As cKeyboardDetRec
        Dim iRow As Integer = 1
        Dim iKeyCol As Integer = 1
        Dim iPageNo As Integer = 1

        Dim objKeyboardButton As CustomControl.KeyboardControl.cButton
        Dim colKeys As New ArrayList
        Dim rtnStruct As KEYRETURN_STRUCT

        rtnStruct = New KEYRETURN_STRUCT

        If objTrans Is Nothing = False Then

            'build it
            Dim lLevel As Long = m_objMainKeyboard.KeyboardLevel

            m_objMainKeyboard.SuspendUpdate = True

            'set this beforeinit - so that the buttons get drawn correctly
            m_objMainKeyboard.KeyGap = KeyGap
            m_objMainKeyboard.ResetBeforeInit(CustomControl.KeyboardControl.cButton.eKeyBoardType.TableReservation)

            'set the keyboard to be not grouped
            m_objMainKeyboard.KeyboardGroupsKeyboard = False
            m_objMainKeyboard.BackgroundImageFile = String.Empty
            m_objMainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eStretch
            m_objMainKeyboard.Title = Me.m_objAdjustmentsRewardKeyboard.m_szTitle

            'find the head rec for this - get the theme etc.
            Dim objKeyboardHead As cKeyboardHeadRec
            objKeyboardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.Default, 1)
            If objKeyboardHead Is Nothing = False Then
                'Force read from ECR??
                If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ForceButtonThemeFromECR) = True Then
                    'read the theme from the ECR
                    m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                Else
                    m_objMainKeyboard.KeyboardTheme = objKeyboardHead.m_Theme
                End If
            End If

            ' GetReservationKeys appends the records for the requested keyboard number to colKeys.
            GetReservationKeys(objTrans, lKeyboardNo, colKeys)

        End If


        objKeyboardDetRec = New cKeyboardDetRec
        ' Only the Exit key's offset depends on the keyboard number. Both variants use the
        ' EXIT_BUTTON key type.
        If lKeyboardNo > 0 Then
            SetKeyDefaults(objKeyboardDetRec, "Exit", CustomControl.KeyboardControl.cButton.enumKeyTypes.EXIT_BUTTON, CustomControl.KeyboardControl.cButton.eExtendedKeyboardOption.EXIT_TABLE_KEYBOARD)
        Else
            SetKeyDefaults(objKeyboardDetRec, "Exit", CustomControl.KeyboardControl.cButton.enumKeyTypes.EXIT_BUTTON, CustomControl.KeyboardControl.cButton.eExtendedKeyboardOption.EXIT_SCREEN)
        End If
        ' The Exit record is appended last, so it is placed after every reservation key.
        colKeys.Add(objKeyboardDetRec)

        'set this so that we can refresh the keyboard from a callback from the webserver
        m_lLoadedReservationKeyboard = lKeyboardNo


        'fill the keyboard
        If colKeys.Count Then


            'setup
            Dim pRect As New Rectangle(0, 0, m_objMainKeyboard.KeyWidth, m_objMainKeyboard.KeyHeight)
            Dim iKeysRight As Integer
            ' This holds the m_ID of the previous record. It starts at -1 so the first record
            ' never forces a row break.
            Dim lCurrentKeyId As Integer = -1


            For Each objKeyboardDetRec In colKeys

                iKeysRight = 1

                ' A change of m_ID after a positive ID starts a new row, which keeps records that
                ' share an ID on the same row. For example, IDs 7, 7, 9 place the 9 at column 1 of
                ' row 2.
                If lCurrentKeyId > 0 AndAlso lCurrentKeyId <> objKeyboardDetRec.m_ID Then
                    iRow = iRow + 1
                    iKeyCol = 1
                End If

                lCurrentKeyId = objKeyboardDetRec.m_ID

                ' The width comes from the record's own m_KeysRight when it is above 1. Otherwise
                ' the key is a single cell.
                If objKeyboardDetRec.m_KeysRight > 1 Then
                    iKeysRight = objKeyboardDetRec.m_KeysRight
                End If

                ' This is the same fit check as the reward keyboard: a key that would pass
                ' KeysAccross moves to column 1 of the next row.
                If (iKeyCol + iKeysRight) - 1 > Me.m_objMainKeyboard.KeysAccross Then
                    iRow = iRow + 1
                    iKeyCol = 1
                End If

                'add it in
                objKeyboardButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objKeyboardDetRec.m_KeyboardNo, iPageNo, iKeyCol, iRow, objKeyboardDetRec.m_TextColour, objKeyboardDetRec.m_KeyColour, objKeyboardDetRec.m_KeyType, objKeyboardDetRec.KeyText, objKeyboardDetRec.m_KeyOffset, iKeysRight, 1, objKeyboardDetRec.m_SecurityEnabled, objKeyboardDetRec.m_SecurityGroups, objKeyboardDetRec.m_BtnImagePos, objKeyboardDetRec.m_szImageFileName, objKeyboardDetRec.m_FontFamily, objKeyboardDetRec.m_FontSize, objKeyboardDetRec.m_FontStyle, objKeyboardDetRec.m_UseItemDescription, objKeyboardDetRec.CountDownGroup, objKeyboardDetRec.ItemData, CustomControl.KeyboardControl.cButton.eKeyBoardType.TableReservation, , objKeyboardDetRec.m_eTextAlignment, objKeyboardDetRec.m_iModifier, objKeyboardDetRec.m_iPromptGroup)

                If objKeyboardButton Is Nothing = False Then

                    'set the ids
                    objKeyboardButton.DatabaseID = objKeyboardDetRec.m_ID

                    'translate it
                    objKeyboardButton.KeyText = cUsrTxt.ProgTxt(objKeyboardButton.KeyText)

                    ' Unlike the reward keys, these buttons carry the record's price, override
                    ' flag, price level, condiment setting and print group.
                    objKeyboardButton.Price = objKeyboardDetRec.m_dPrice
                    objKeyboardButton.OverridePrice = objKeyboardDetRec.m_bOverridePrice
                    objKeyboardButton.PriceLevel = objKeyboardDetRec.m_iPriceLevel
                    objKeyboardButton.IgnoreCondiments = objKeyboardDetRec.m_bIgnoreCondiments
                    objKeyboardButton.PrintGroup = objKeyboardDetRec.m_lPrintGroup

                    'increment the Current Key column by the number of keys
                    iKeyCol = iKeyCol + objKeyboardButton.KeysRight
                    If iKeyCol > Me.m_objMainKeyboard.KeysAccross Then
                        iRow = iRow + 1
                        iKeyCol = 1
                    End If

                    ' Passing KeysDown starts a new page. Drawing with -1 below still opens on
                    ' page 1.
                    If iRow > Me.m_objMainKeyboard.KeysDown Then
                        iKeyCol = 1
                        iRow = 1
                        iPageNo = iPageNo + 1
                    End If


                End If

            Next

        End If


        'draw it - always force it to reset to page 1
        m_objMainKeyboard.DrawKeyboard(, -1)

        m_objMainKeyboard.SuspendUpdate = False

        ' The structure is returned exactly as it was constructed at the start of the method.
        Return rtnStruct

    End Function

    ''' <summary>
    ''' Fills a detail record for a built-in key. It uses the global button and text colours and the
    ''' default font, sets a single-cell size at page 1, row 1, column 1 of keyboard 1, then sets
    ''' the caption, key type and offset from the parameters. A Nothing record is left untouched.
    ''' lKeyOffset is a Long so callers can pass values from other enums, such as the extended
    ''' keyboard options.
    ''' </summary>
    Private Sub SetKeyDefaults(ByRef objKeyDetRec As cKeyboardDetRec, ByVal szText As String, ByVal eKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes, ByVal lKeyOffset As Long)
        If objKeyDetRec Is Nothing = False Then
            objKeyDetRec.m_KeyColour = cGlobalOptions.GetOption.m_ButtonColour.ToArgb
            objKeyDetRec.m_TextColour = cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb
            ' The position fields are set to 1 here. The reward and reservation builders pass
            ' their own cursors to Init, but the reservation builder does read m_KeysRight, which
            ' is 1 here.
            objKeyDetRec.m_KeysDown = 1
            objKeyDetRec.m_KeysRight = 1
            objKeyDetRec.m_PageNo = 1
            objKeyDetRec.m_KeyCol = 1
            objKeyDetRec.m_KeyRow = 1
            objKeyDetRec.m_FontStyle = cGlobalOptions.GetOption.DefaultFontStyle()
            objKeyDetRec.m_FontFamily = cGlobalOptions.GetOption.DefaultFontName()
            objKeyDetRec.m_FontSize = GetDefaultFontSize()
            ' Type and offset are first set to Exit here. They are then replaced by eKeyType and
            ' lKeyOffset at the end, so the parameters decide the values the record keeps.
            objKeyDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.EXIT_BUTTON
            objKeyDetRec.m_KeyOffset = CustomControl.KeyboardControl.cButton.enumKeyTypes.EXIT_BUTTON
            objKeyDetRec.m_KeyboardNo = 1
            objKeyDetRec.KeyText = szText
            objKeyDetRec.m_KeyType = eKeyType
            objKeyDetRec.m_KeyOffset = lKeyOffset
        End If

    End Sub

    ''' <summary>
    ''' Fills the payment keyboard from the cached payment keyboard detail 1. There are three
    ''' layouts: handheld with the QTR screen maps each key through its sector methods; handheld
    ''' without it re-flows the included keys one cell at a time in sorted order; full size uses
    ''' each key's stored page, column, row and size. Only the full-size path collects top-up card
    ''' keys for reward badges and sets the return value. There, any created button makes the result
    ''' True.
    ''' </summary>
    Private Function InitPaymentKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal bForceRefresh As Boolean, ByVal bUseConfigPage As Boolean, ByRef objtrans As EposDatabase.cTransaction) As Boolean


        '>82401
        'START DECLARATIONS AND SET UP PAYMENT SCREEN

        Dim curStarterPrice As Decimal = 0
        Dim objKeyboardButton As CustomControl.KeyboardControl.cButton
        Dim iKey As Integer = 0
        Dim iPageNo As Integer = 1
        Dim bIncludeKey As Boolean
        Dim bNegativeSale As Boolean
        Dim objFunctions As New EposDatabase.cFunctions
        Dim objFunctionRec As cFunctionsRec
        Dim arrRewards As New ArrayList
        Dim defaultPage As Integer = 1
        Dim PromptForInt As Double


        If objJournal Is Nothing = False Then
            PromptForInt = objJournal.AltSubTotal
        End If

        If objtrans Is Nothing = False Then
            ' The amount to pay is rounded to two places with Math.Round's default midpoint rule
            ' (round to even). Every key gets this value through InitPayKey.
            curStarterPrice = CDec(Math.Round(objtrans.TotalToPay, 2))
            ' The negative-sale flag is passed to InitPayKey for each key, together with the
            ' rounded amount.
            bNegativeSale = objtrans.NegativeTypeSale
        End If

        '**changes from version 311 to version 3.15 merge start **
        m_objMainKeyboard.SuspendUpdate = True

        'set this beforeinit - so that the buttons get drawn correctly
        m_objMainKeyboard.KeyGap = KeyGap
        ' Clears the control for the payment keyboard type. Every Init call below uses the same
        ' type through eKey.
        m_objMainKeyboard.ResetBeforeInit(CustomControl.KeyboardControl.cButton.eKeyBoardType.PaymentButtons)

        'set the keyboard to be not grouped
        m_objMainKeyboard.KeyboardGroupsKeyboard = False
        m_objMainKeyboard.BackgroundImageFile = String.Empty
        m_objMainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eStretch

        'no title on this one
        m_objMainKeyboard.Title = String.Empty


        ' This object is used only to fetch cached detail 1 further down.
        Dim objPaymentKeyboardDetail As New cPaymentKeybDet

        Dim objKeyboardHead As cKeyboardHeadRec
        objKeyboardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.Default, 1)
        If objKeyboardHead Is Nothing = False Then

            ' The price level is taken from the default head only when that record is found.
            m_objMainKeyboard.PriceLevel = objKeyboardHead.m_iPriceLevel

            'Force read from ECR??
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ForceButtonThemeFromECR) = True Then
                'read the theme from the ECR
                m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_objMainKeyboard.KeyboardTheme = objKeyboardHead.m_Theme
            End If

            'check the background image
            If objKeyboardHead.BackGroundImage.Length > 0 Then
                ' The background path is the image folder plus a "Keyboard\" subfolder and the
                ' head's file name. An empty name leaves the empty value set above.
                m_objMainKeyboard.BackgroundImageFile = gblOptions.szImageFolders & "Keyboard\" & objKeyboardHead.BackGroundImage
            End If
            ' This replaces the stretch mode set above, but only when the default head record
            ' exists.
            m_objMainKeyboard.ImageScaleFormat = objKeyboardHead.m_eImageScale

            'end of changes from version 311 to version 3.15 merge end

        End If


        '>82990
        '>84553
        'if the payment screen has been forced to refresh then don't
        'use the saved page number in the engine. Instead, leave it
        'to fall down to the default state.
        Dim bDontUseEcrSetting As Boolean
        If bForceRefresh = True Then
            bDontUseEcrSetting = True
        Else
            bDontUseEcrSetting = False
        End If


        '>82401
        'END SET UP PAYMENT SCREEN
        'START CONSTRUCT PAYMENT SCREEN



        Dim iRtnPage As Integer = 0
        Dim bHaveRewards As Boolean = False

        If bForceRefresh = False And Not tpLevelInt Is Nothing Then
            defaultPage = tpLevelInt(m_objMainKeyboard.KeyboardLevel)
        End If

        ' When the cache for keyboard 1 is missing, no keys are added, but the keyboard is still
        ' drawn and the method returns False.
        Dim objKeyBoardCache As cKeyboardDetCache = objPaymentKeyboardDetail.FindCache(1)

        If objKeyBoardCache Is Nothing = False Then


            Dim objKBDet As cKeyboardDetRec


            ' All payment buttons are created with the PaymentButtons keyboard type.
            Const eKey As CustomControl.KeyboardControl.cButton.eKeyBoardType = CustomControl.KeyboardControl.cButton.eKeyBoardType.PaymentButtons
            'fillup keyboard


            If m_eDeviceMode = enumDeviceMode.eSmallDevice Then
                Dim iKey2 As Long = 0

                'see if the QTR screen can be selected by the ECR options
                If gblOptions.cThisECR.HandHeldQtrScreen = True Then

                    'scream the keys past me...
                    Dim objKeyPair As KeyValuePair(Of String, cKeyboardDetRec)
                    ' In the QTR screen each cached key keeps its stored width and height. Its
                    ' page, column and row come from the record's Sector, SectorCol and SectorRow
                    ' methods, in dictionary order.
                    For Each objKeyPair In objKeyBoardCache.m_CollPages

                        objKBDet = objKeyPair.Value


                        ' InitPayKey prepares the record for the sale sign and the rounded total
                        ' before the button is built.
                        InitPayKey(bNegativeSale, objKBDet, curStarterPrice)

                        objKeyboardButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objKBDet.m_KeyboardNo, objKBDet.Sector(10, 8), objKBDet.SectorCol(8), objKBDet.SectorRow(10), objKBDet.m_TextColour, objKBDet.m_KeyColour, objKBDet.m_KeyType, objKBDet.KeyText, objKBDet.m_KeyOffset, objKBDet.m_KeysRight, objKBDet.m_KeysDown, objKBDet.m_SecurityEnabled, objKBDet.m_SecurityGroups, objKBDet.m_BtnImagePos, objKBDet.m_szImageFileName, objKBDet.m_FontFamily, objKBDet.m_FontSize, objKBDet.m_FontStyle, objKBDet.m_UseItemDescription, objKBDet.CountDownGroup, objKBDet.ItemData, eKey, , objKBDet.m_eTextAlignment, objKBDet.m_iModifier, objKBDet.m_iPromptGroup)

                        If objKeyboardButton Is Nothing = False Then

                            iKey2 = iKey2 + 1

                        Else
                            'check the worker threads so no thread capture happening
                            System.Threading.Thread.Sleep(0)
                        End If

                    Next


                Else

                    ' The cache keys are copied and sorted so the re-flow order is the same on
                    ' every build. ArrayList.Sort compares strings, so the order is textual rather
                    ' than numeric.
                    Dim arrKeys As New ArrayList(objKeyBoardCache.m_CollPages.Keys)
                    arrKeys.Sort()

                    Dim iThisPage As Integer = 1
                    Dim iKeyCol As Integer = 1
                    Dim iRow As Integer = 1
                    Dim iKeyRow As Integer = 1
                    Dim bIncludeInScreens As Boolean = True
                    ' Every re-flowed key uses this default font family instead of the one in its
                    ' record.
                    Dim sFontFamily As String = CustomControl.cFonts.DefaultFontName


                    'remember the ordinal position of the keys in the collection as the Ecr 'ArrayIndex's' into that collection
                    'so cant include/exclude keys in the loading of the stuff
                    'unless dont mind ordinal being consistent screen to screen


                    ' add the payment keys
                    Dim sKey As String, objThisDet As cKeyboardDetRec
                    For Each sKey In arrKeys

                        objThisDet = objKeyBoardCache.m_CollPages.Item(sKey)

                        'skip keys that dont fit in the screen and also slip the value key - assumption value key can only be page size 1
                        bIncludeInScreens = objThisDet.HandHeldIncludeKey(False, False)
                        If bIncludeInScreens = True Then
                            InitPayKey(bNegativeSale, objThisDet, curStarterPrice)

                            'skip the value keys
                            If objThisDet.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.BAR_CODE Then
                                bIncludeInScreens = False
                            End If
                        End If

                        If bIncludeInScreens = True Then

                            ' Re-flowed keys are forced to one cell, in regular style at size 7,
                            ' whatever size and font their records hold.
                            objKeyboardButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objThisDet.m_KeyboardNo, iThisPage, iKeyCol, iRow, objThisDet.m_TextColour, objThisDet.m_KeyColour, objThisDet.m_KeyType, objThisDet.KeyText, objThisDet.m_KeyOffset, 1, 1, objThisDet.m_SecurityEnabled, objThisDet.m_SecurityGroups, objThisDet.m_BtnImagePos, objThisDet.m_szImageFileName, sFontFamily, 7, FontStyle.Regular, objThisDet.m_UseItemDescription, objThisDet.CountDownGroup, objThisDet.ItemData, eKey, , objThisDet.m_eTextAlignment, objThisDet.m_iModifier, objThisDet.m_iPromptGroup)

                            If objKeyboardButton Is Nothing = False Then

                                objKeyboardButton.KeyText = cUsrTxt.ProgTxt(objKeyboardButton.KeyText)

                                iKey2 = iKey2 + 1

                                ' Each key takes one cell. For example, with KeysAccross = 3 and
                                ' KeysDown = 2, the seventh included key lands on page 2 at row 1,
                                ' column 1.
                                iKeyCol = iKeyCol + 1
                                If iKeyCol > Me.m_objMainKeyboard.KeysAccross Then
                                    iRow = iRow + 1
                                    iKeyCol = 1
                                End If

                                If iRow > Me.m_objMainKeyboard.KeysDown Then
                                    iKeyCol = 1
                                    iRow = 1
                                    iThisPage = iThisPage + 1
                                    iKeyRow = 0
                                End If

                                iKeyRow = iKeyRow + 1

                            End If

                        End If
                    Next

                End If

                ' the hidden keys have now been set

                If m_objMainKeyboard.Pages > 1 Then
                    'more than one page
                    m_objMainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.eRight
                Else
                    'no more pages needed
                    m_objMainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.eNone
                End If

            Else


                'go through each page
                Dim sKey As String
                ' The full-size layout takes each key's stored page, column, row, size and font
                ' from the record unchanged.
                For Each objKeyPair As KeyValuePair(Of String, cKeyboardDetRec) In objKeyBoardCache.m_CollPages

                    objKBDet = objKeyPair.Value

                    'is it a payment key ?

                    InitPayKey(bNegativeSale, objKBDet, curStarterPrice)

                    objKeyboardButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objKBDet.m_KeyboardNo, objKBDet.m_PageNo, objKBDet.m_KeyCol, objKBDet.m_KeyRow, objKBDet.m_TextColour, objKBDet.m_KeyColour, objKBDet.m_KeyType, objKBDet.KeyText, objKBDet.m_KeyOffset, objKBDet.m_KeysRight, objKBDet.m_KeysDown, objKBDet.m_SecurityEnabled, objKBDet.m_SecurityGroups, objKBDet.m_BtnImagePos, objKBDet.m_szImageFileName, objKBDet.m_FontFamily, objKBDet.m_FontSize, objKBDet.m_FontStyle, objKBDet.m_UseItemDescription, objKBDet.CountDownGroup, objKBDet.ItemData, eKey, , objKBDet.m_eTextAlignment, objKBDet.m_iModifier, objKBDet.m_iPromptGroup)

                    If objKeyboardButton Is Nothing = False Then
                        objKeyboardButton.KeyText = cUsrTxt.ProgTxt(objKeyboardButton.KeyText)
                        ' This flag is set for any created button, not only reward keys, and it
                        ' becomes the method's return value.
                        bHaveRewards = True

                        '>83394
                        'a FuncData value contained within a loyalty card top-up key

                        If objKeyboardButton Is Nothing = False AndAlso objKeyboardButton.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.FUNCTION_KEY Then

                            'has a function been allocated to this key ?
                            If objKeyboardButton Is Nothing = False Then

                                ' For a function key the offset is the function record's ID. Only
                                ' top-up card functions become reward keys, and their FuncData is
                                ' set to the loyalty card type so the badge overload that takes
                                ' FuncData can match them.
                                objFunctionRec = objFunctions.FindCache(objKeyboardButton.KeyOffset)

                                If Not objFunctionRec Is Nothing AndAlso objFunctionRec.m_eFunctionType = EposDatabase.cModuleDets.eFunctionTypes.eKeyTopUpCard Then
                                    Dim objRewardKeyButton As New cRewardKeyButton
                                    objRewardKeyButton.m_objButton = objKeyboardButton
                                    objRewardKeyButton.m_objFunctionRec = objFunctionRec
                                    objRewardKeyButton.m_objFlags = New EposDatabase.FunctionFlags.cLoyaltyRewards(objFunctionRec)
                                    objKeyboardButton.FuncData = objRewardKeyButton.m_objFlags.m_eLoyaltyCardType
                                    arrRewards.Add(objRewardKeyButton)
                                End If

                            End If

                        End If

                    End If

                Next


            End If

        End If

        ' The keyboard opens on the control's current page unless the ECR configuration below
        ' gives a page number above 1.
        iRtnPage = m_objMainKeyboard.CurrentPage()

        ' The default screen

        If bUseConfigPage = True Then
            ' The configured default page is used only when the caller asks for it and the value
            ' is above 1.
            If gblOptions.cThisECR.DefaultPaymentScreenPage > 1 Then
                iRtnPage = gblOptions.cThisECR.DefaultPaymentScreenPage
            End If
        End If

        '>79442

        'bug with notification quantity not clearing off when only 1 button for
        'that loyalty card type is badged

        'set the quantity for each card type
        If arrRewards.Count > 0 Then
            ' First the distinct loyalty card types among the reward keys are collected. Then each
            ' card type is walked once.
            Dim hashByType As New Hashtable
            For Each objRewardKey As cRewardKeyButton In arrRewards
                If hashByType.ContainsKey(objRewardKey.m_objFlags.m_eLoyaltyCardType) = False Then
                    hashByType.Add(objRewardKey.m_objFlags.m_eLoyaltyCardType, Nothing)
                End If
            Next

            ' For each card type, every matching reward key makes its own GetAllowedAdjustments
            ' call. Two keys of the same type therefore look up the count twice and each gets its
            ' own badge.
            For Each objLoyaltyCardType As DictionaryEntry In hashByType
                Dim lyType As cLoyaltyRewards.eLoyaltyType = objLoyaltyCardType.Key
                For Each objRewardKey As cRewardKeyButton In arrRewards
                    'we need to do this inside AFTER all the buttons have been created
                    If objRewardKey.m_objFlags.m_eLoyaltyCardType = lyType Then
                        Dim objAllowedAdjustments As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objtrans, False, lyType)
                        ' The "REWARD" badge is matched on key type, offset and card type. The
                        ' card type was placed in FuncData when the button was built.
                        SetNotificationQty(objRewardKey.m_objButton.KeyType, objRewardKey.m_objButton.KeyOffset, objAllowedAdjustments.m_iQty, "REWARD", lyType)
                    End If
                Next

            Next

        End If

        'DRAW THE KEYBOARD
        '>82990
        m_objMainKeyboard.DrawKeyboard(, , iRtnPage)

        ' Updates resume only after drawing, once the badges above are in place.
        m_objMainKeyboard.SuspendUpdate = False

        'end of changes from version 311 to version 3.15 merge end
        Return bHaveRewards

    End Function

    ''' <summary>
    ''' Sends one badge count, for one key type and offset, to each keyboard surface that currently
    ''' exists. Any surface that is Nothing is skipped.
    ''' </summary>
    Private Sub SetNotificationQty(ByVal eKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes, ByVal lKeyOffset As Long, ByVal iQty As Integer, ByVal szKeyType As String)
        If m_objMainKeyboard Is Nothing = False Then
            m_objMainKeyboard.SetNotificationQty(eKeyType, lKeyOffset, iQty, szKeyType)
        End If
        If m_objFunctionBar Is Nothing = False Then
            m_objFunctionBar.SetNotificationQty(eKeyType, lKeyOffset, iQty, szKeyType)
        End If
        If m_ObjQuickServiceKeyboard Is Nothing = False Then
            'only called from here - the new code since the original menu split
            m_ObjQuickServiceKeyboard.SetNotificationQty(eKeyType, lKeyOffset, iQty, szKeyType)
        End If

    End Sub

    ''' <summary>
    ''' Sends a count by tag string alone, with no key type or offset, to each keyboard surface that
    ''' exists.
    ''' </summary>
    Private Sub SetNotificationQty(ByVal szKeyType As String, ByVal iQty As Integer)
        If m_objMainKeyboard Is Nothing = False Then
            m_objMainKeyboard.SetNotificationQty(szKeyType, iQty)
        End If
        If m_objFunctionBar Is Nothing = False Then
            m_objFunctionBar.SetNotificationQty(szKeyType, iQty)
        End If
        If m_ObjQuickServiceKeyboard Is Nothing = False Then
            'only called from here - the new code since the original menu split
            m_ObjQuickServiceKeyboard.SetNotificationQty(szKeyType, iQty)
        End If

    End Sub
    ''' <summary>
    ''' This is the same fan-out, plus lFuncData. InitPaymentKeyboard passes the loyalty card type
    ''' here, which matches the FuncData it set on the top-up card buttons.
    ''' </summary>
    Private Sub SetNotificationQty(ByVal eKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes, ByVal lKeyOffset As Long, ByVal iQty As Integer, ByVal szKeyType As String, ByVal lFuncData As Long)
        If m_objMainKeyboard Is Nothing = False Then
            m_objMainKeyboard.SetNotificationQty(eKeyType, lKeyOffset, iQty, szKeyType, lFuncData)
        End If
        If m_objFunctionBar Is Nothing = False Then
            m_objFunctionBar.SetNotificationQty(eKeyType, lKeyOffset, iQty, szKeyType, lFuncData)
        End If
        If m_ObjQuickServiceKeyboard Is Nothing = False Then
            'only called from here - the new code since the original menu split
            m_ObjQuickServiceKeyboard.SetNotificationQty(eKeyType, lKeyOffset, iQty, szKeyType, lFuncData)
        End If

    End Sub

End Class

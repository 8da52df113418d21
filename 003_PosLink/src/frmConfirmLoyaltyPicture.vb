' Shows a confirmation dialog for one customer: rows of label and value text, plus an optional
' photo. Each of the four constructors builds the dialog from a different source record: a
' check-in tab with an amount and user details, a loyalty card lookup result, a list view item
' with separate image bytes, or a bare customer record. Each one sets the Title and stacks rows
' with AddText down from Y 52 in 30-pixel steps. It then decodes any image bytes into a Bitmap and
' shrinks PictureBox1 to fit, or hides the box when no picture loads. The OK and Cancel handlers
' close the form with the matching DialogResult for the caller to read.
Imports CustomControl.RoundedListview
Public Class frmConfirmLoyaltyPicture

    ''' <summary>
    ''' Builds the dialog from a check-in tab, an amount to pay and optional user details. It uses a
    ''' two-column layout, with labels aligned right in the left column and values in the right.
    ''' </summary>
    Public Sub New(ByVal objTab As cPepperRequests.cPepperCheckinRec, ByVal dValue As Double, ByVal objUserDetail As cPepperRequests.cGetPepperUserDetailResult)
        ' This call is required by the designer.
        InitializeComponent()
        ' Currency settings are fetched once here so every money row below uses the same symbol.
        Dim objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrencySettings)


        ' Add any initialization after the InitializeComponent() call.
        Me.SuspendLayout()
        ' Painting stays suspended while rows and the picture are placed, and it is switched back
        ' on at the end of the constructor.
        SuspendPaint = True
        Title = EposDatabase.cUsrTxt.Txt("Confirm") + " " + objTab.FullName

        ' Layout numbers: the label column runs from X 30 with width 330 - 30 - 10 = 290, so it
        ' ends at 320. That leaves a 10-pixel gap before the value column at X 330.
        Dim iLineHeight As Integer = 30
        Dim iY As Integer = 52
        Dim iX As Integer = 30
        Dim iXText As Integer = 330
        Dim iWidth As Integer = iXText - iX - 10
        ' Rows in this constructor always advance iY by one line, whatever AddText returns, so
        ' each row keeps its own slot.
        AddText(iX, iY, iWidth, iLineHeight, "Name:", StringAlignment.Far)
        AddText(iXText, iY, 457, iLineHeight, objTab.FullName)
        iY += iLineHeight

        ' The To Pay row appears only for a non-zero amount, and the rows after it move up when it
        ' is skipped. The "#0.00" format gives two decimals, so 2.5 shows as the currency symbol
        ' followed by "2.50".
        If dValue <> 0 Then
            AddText(iX, iY, iWidth, iLineHeight, "To Pay:", StringAlignment.Far)
            AddText(iXText, iY, 457, iLineHeight, objCurrencySettings.CurrencySymbol & Format$(dValue, "#0.00"))
            iY += iLineHeight
        End If

        ' Balance, Status and Checked In are all skipped when no user detail is given. The
        ' check-in time comes from the tab's m_dtCreated, not from the user detail.
        If objUserDetail IsNot Nothing Then
            AddText(iX, iY, iWidth, iLineHeight, "Balance:", StringAlignment.Far)
            AddText(iXText, iY, 457, iLineHeight, objCurrencySettings.CurrencySymbol & Format$(objUserDetail.m_dBalance, "#0.00"))
            iY += iLineHeight

            AddText(iX, iY, iWidth, iLineHeight, "Status:", StringAlignment.Far)
            AddText(iXText, iY, 457, iLineHeight, objUserDetail.m_szState)
            iY += iLineHeight

            AddText(iX, iY, iWidth, iLineHeight, "Checked In:", StringAlignment.Far)
            AddText(iXText, iY, 457, iLineHeight, EposDatabase.cUtilities.FormatDateTime(objTab.m_dtCreated))
            iY += iLineHeight
        End If

        ' With no photo bytes, the picture box is hidden and the text rows stand alone.
        If objTab.m_arrPhotoBytes IsNot Nothing Then
            ' Load Picture
            Dim objMemStream As System.IO.MemoryStream = Nothing
            Dim objPicture As System.Drawing.Bitmap = Nothing

            Try
                ' If copying the bytes into the memory stream throws, the stream is left as
                ' Nothing and decoding is skipped.
                objMemStream = New System.IO.MemoryStream()
                objMemStream.Write(objTab.m_arrPhotoBytes, 0, objTab.m_arrPhotoBytes.Length)
            Catch ex As Exception
                objMemStream = Nothing
            End Try
            If Not (objMemStream Is Nothing) Then
                Try
                    ' Bytes that do not form a readable image make the Bitmap constructor throw.
                    ' The catch turns this into Nothing, which hides the picture box below.
                    objPicture = New Bitmap(objMemStream)
                Catch ex As Exception
                    objPicture = Nothing
                End Try
                objMemStream.Close()
                objMemStream.Dispose()
            End If

            If Not (objPicture Is Nothing) Then
                ' Scale Picture To Fit Window
                Dim iPicWidth As Integer = objPicture.Width
                Dim iPicHeight As Integer = objPicture.Height
                Dim iWinWidth As Integer = PictureBox1.Width
                Dim iWinHeight As Integer = PictureBox1.Height

                ' Only pictures larger than the box in either dimension are scaled. A smaller
                ' picture keeps its own size, and the box shrinks to match it.
                If (iPicHeight > iWinHeight) Or (iPicWidth > iWinWidth) Then
                    ' Picture is physicaly bigger than display window; scale to fit
                    Dim iOldWidth As Integer = iPicWidth
                    Dim iOldHeight As Integer = iPicHeight
                    Dim iNewWidth As Integer = iWinWidth
                    Dim iNewHeight As Integer = iWinHeight
                    ' Example: a 200x250 box and a 400x300 picture give dScaleW 0.5 and dScaleH
                    ' about 0.833.
                    Dim dScaleW As Double = CDbl(iNewWidth) / CDbl(iOldWidth)
                    Dim dScaleH As Double = CDbl(iNewHeight) / CDbl(iOldHeight)

                    ' The smaller factor is applied to both sides, so both fit and the aspect
                    ' ratio is kept. In the example, 0.5 gives 200x150. When the two factors are
                    ' equal, the Else branch gives the same result.
                    If dScaleW < dScaleH Then
                        iPicWidth = CInt(iOldWidth * dScaleW)
                        iPicHeight = CInt(iOldHeight * dScaleW)
                    Else
                        iPicWidth = CInt(iOldWidth * dScaleH)
                        iPicHeight = CInt(iOldHeight * dScaleH)
                    End If
                End If
                ' Resizing the box to the computed size and then stretching the image into it
                ' draws the picture at the scaled size without distortion.
                PictureBox1.Width = iPicWidth
                PictureBox1.Height = iPicHeight
                PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                PictureBox1.Image = objPicture
            Else
                ' A picture that failed to load hides the box instead of showing an empty frame.
                PictureBox1.Visible = False
            End If
        Else
            PictureBox1.Visible = False
        End If


        SuspendPaint = False
        ' Layout resumes only after every row and the picture box size are settled.
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Builds the dialog from a loyalty card lookup. bWantCancel decides whether an exit button is
    ''' offered.
    ''' </summary>
    Public Sub New(ByVal objCardDetails As cPosLinkLoyaltyRequests.GetCardDetailsResult, ByVal bWantCancel As Boolean)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SuspendLayout()
        SuspendPaint = True
        ' This title is replaced further down once the customer name is available from the loyalty
        ' info.
        Title = EposDatabase.cUsrTxt.Txt("Customer Picture")
        WantExitButton = bWantCancel
        Dim objCurrencySettings As EposDatabase.cGlobalSettings.cCurrencySettings = New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eCurrencySettings)

        ' Copies the card, customer and scheme fields into a cLoyaltyInfo. In this constructor
        ' only Name, DailyCreditValue, m_dOpeningCash and CashAvailable are read back from it.
        Dim info As New EposDatabase.cTransactionItems.cLoyaltyInfo()
        info.CardNo = objCardDetails.LoyaltyCard.CardNo
        info.ActivationCode = objCardDetails.LoyaltyCard.ActivationCode
        info.Title = objCardDetails.LoyaltyCard.CustomerDetails.Title
        info.FirstName = objCardDetails.LoyaltyCard.CustomerDetails.Forename
        info.LastName = objCardDetails.LoyaltyCard.CustomerDetails.Surname
        info.m_lCustomerNo = objCardDetails.LoyaltyCard.CustomerDetails.Customer
        info.OpeningPoints = objCardDetails.LoyaltyCard.CustomerDetails.LoyaltyPoints
        info.m_dOpeningCash = objCardDetails.LoyaltyCard.CustomerDetails.CashValue
        info.m_dMinSpend = objCardDetails.LoyaltyCard.SchemeDetails.MinSpend
        info.PeriodAllowanceFromTime = objCardDetails.LoyaltyCard.SchemeDetails.PeriodAllowanceFromTime
        info.PeriodAllowanceToTime = objCardDetails.LoyaltyCard.SchemeDetails.PeriodAllowanceToTime
        info.PeriodAllowancePlu = objCardDetails.LoyaltyCard.SchemeDetails.PeriodAllowancePlu
        info.m_dCashDailyTolerance = objCardDetails.LoyaltyCard.SchemeDetails.CashDailyTolerance
        info.SignUpDate = objCardDetails.LoyaltyCard.CustomerDetails.SignUpDate
        info.CashPeriod = objCardDetails.LoyaltyCard.SchemeDetails.CashPeriod
        info.CashDailyLimit = objCardDetails.LoyaltyCard.SchemeDetails.CashDailyAllowance
        info.DailyCreditValue = objCardDetails.LoyaltyCard.CustomerDetails.DailyCreditValue
        info.m_dDailyDebitValue = objCardDetails.LoyaltyCard.CustomerDetails.DailyDebitValue
        info.m_dTodaysTotalSpend = objCardDetails.LoyaltyCard.CustomerDetails.TotalSpendToday
        info.m_dMaxDailySpend = objCardDetails.LoyaltyCard.SchemeDetails.MaxDailySpend
        info.m_lAdjustmentNo = objCardDetails.LoyaltyCard.SchemeDetails.AdjustmentNo
        info.m_dpercOfSaleAllowedToRedeem = objCardDetails.LoyaltyCard.SchemeDetails.PercOfSaleAllowedToRedeem
        info.m_bOffLine = objCardDetails.OffLineRecord
        info.m_lSchemeNo = objCardDetails.LoyaltyCard.SchemeDetails.SchemeNo
        info.m_dPointValue = objCardDetails.LoyaltyCard.SchemeDetails.RedValue
        info.m_dMaxCreditLimit = objCardDetails.LoyaltyCard.SchemeDetails.MaxCreditLimit
        info.m_eLoyaltySchemeType = objCardDetails.LoyaltyCard.SchemeDetails.LoyaltySchemeType
        info.m_lFlags1 = objCardDetails.LoyaltyCard.SchemeDetails.Flags1
        info.m_dSpendToDateReset = objCardDetails.LoyaltyCard.SpendToDateReset
        info.m_lRedeemBasketNo = objCardDetails.LoyaltyCard.SchemeDetails.RedeemBasketNo
        info.MaxPointsPerTrans = objCardDetails.LoyaltyCard.SchemeDetails.MaxPointsPerTrans

        ' Overrides the earlier title, using the name taken from the populated loyalty info.
        Title = EposDatabase.cUsrTxt.Txt("Confirm") & " " & info.Name

        Dim iLineHeight As Integer = 30
        Dim iY As Integer = 52

        ' All rows here use a single column at X 218. iY advances only when AddText returns True,
        ' so if it returns False for one address line, the next line is drawn at the same Y.
        If AddText(218, iY, 457, iLineHeight, info.Name, StringAlignment.Near) Then iY += iLineHeight
        If AddText(218, iY, 457, iLineHeight, objCardDetails.LoyaltyCard.CustomerDetails.CompanyName, StringAlignment.Near) Then iY += iLineHeight
        If AddText(218, iY, 457, iLineHeight, objCardDetails.LoyaltyCard.CustomerDetails.Address1, StringAlignment.Near) Then iY += iLineHeight
        If AddText(218, iY, 457, iLineHeight, objCardDetails.LoyaltyCard.CustomerDetails.Address2, StringAlignment.Near) Then iY += iLineHeight
        If AddText(218, iY, 457, iLineHeight, objCardDetails.LoyaltyCard.CustomerDetails.Address3, StringAlignment.Near) Then iY += iLineHeight
        If AddText(218, iY, 457, iLineHeight, objCardDetails.LoyaltyCard.CustomerDetails.Address4, StringAlignment.Near) Then iY += iLineHeight
        If AddText(218, iY, 457, iLineHeight, objCardDetails.LoyaltyCard.CustomerDetails.PostCode, StringAlignment.Near) Then iY += iLineHeight
        If AddText(218, iY, 457, iLineHeight, objCardDetails.LoyaltyCard.SchemeDetails.Description, StringAlignment.Near) Then iY += iLineHeight
        ' When the global option to hide loyalty points is set, the points, allowance, cash and
        ' balance rows are all skipped.
        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.eHideLoyaltyPointsTillRoll) = False Then
            ' Points and SpendReachesXGetXPoints schemes show a points row. CashLess schemes show
            ' an optional allowance row plus a cash row. Unknown and
            ' CashLessAdjusmentsAtZeroBalance add nothing here. The Balance row after the Select
            ' is added for every scheme type.
            Select Case objCardDetails.LoyaltyCard.SchemeDetails.LoyaltySchemeType
                Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.Points, cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.SpendReachesXGetXPoints
                    AddText(218, iY, 457, iLineHeight, "Points: " & CStr(objCardDetails.LoyaltyCard.CustomerDetails.LoyaltyPoints), StringAlignment.Near)
                    iY += iLineHeight
                Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.CashLess
                    ' The allowance row needs a positive CashDailyAllowance and one of the four
                    ' listed reset periods. Any other CashPeriod leaves szAllowance empty, and the
                    ' row is skipped.
                    If (objCardDetails.LoyaltyCard.SchemeDetails.CashDailyAllowance > 0) Then
                        Dim szAllowance As String = String.Empty
                        Select Case objCardDetails.LoyaltyCard.SchemeDetails.CashPeriod
                            Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.CashDailyAllowanceResetPeriodType.Daily
                                szAllowance = "Daily Allowance:"
                            Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.CashDailyAllowanceResetPeriodType.Monthly
                                szAllowance = "Monthly Allowance:"
                            Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.CashDailyAllowanceResetPeriodType.Weekly
                                szAllowance = "Weekly Allowance:"
                            Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.CashDailyAllowanceResetPeriodType.Yearly
                                szAllowance = "Yearly Allowance:"
                        End Select
                        If (szAllowance.Length > 0) Then
                            ' The label follows the scheme's reset period, but the amount shown is
                            ' the customer's DailyCreditValue copied into info.
                            AddText(218, iY, 457, iLineHeight, szAllowance & " " & objCurrencySettings.CurrencySymbol & Format$(info.DailyCreditValue, "#0.00"), StringAlignment.Near)
                            iY += iLineHeight
                        End If
                    End If
                    AddText(218, iY, 457, iLineHeight, "Cash: " & objCurrencySettings.CurrencySymbol & Format$(info.m_dOpeningCash, "#0.00"), StringAlignment.Near)
                    iY += iLineHeight
                Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.Unknown

                Case cPosLinkLoyaltyRequests.LoyaltySchemeRec.SchemeItemType.CashLessAdjusmentsAtZeroBalance

            End Select
            ' Balance is formatted with two decimals and the currency symbol, the same as the cash
            ' rows.
            AddText(218, iY, 457, iLineHeight, "Balance: " & objCurrencySettings.CurrencySymbol & Format$(info.CashAvailable, "#0.00"), StringAlignment.Near)
            iY += iLineHeight
        End If

        ' Uses the same decode, fit and hide steps as the first constructor, with the card's
        ' customer PicBytes as the source.
        If objCardDetails.LoyaltyCard.CustomerDetails.PicBytes IsNot Nothing Then
            ' Load Picture
            Dim objMemStream As System.IO.MemoryStream = Nothing
            Dim objPicture As System.Drawing.Bitmap = Nothing

            Try
                objMemStream = New System.IO.MemoryStream()
                objMemStream.Write(objCardDetails.LoyaltyCard.CustomerDetails.PicBytes, 0, objCardDetails.LoyaltyCard.CustomerDetails.PicBytes.Length)
            Catch ex As Exception
                objMemStream = Nothing
            End Try
            If Not (objMemStream Is Nothing) Then
                Try
                    ' Decode failures fall through to Nothing, which hides the picture box below.
                    objPicture = New Bitmap(objMemStream)
                Catch ex As Exception
                    objPicture = Nothing
                End Try
                objMemStream.Close()
                objMemStream.Dispose()
            End If

            If Not (objPicture Is Nothing) Then
                ' Scale Picture To Fit Window
                Dim iPicWidth As Integer = objPicture.Width
                Dim iPicHeight As Integer = objPicture.Height
                Dim iWinWidth As Integer = PictureBox1.Width
                Dim iWinHeight As Integer = PictureBox1.Height

                ' Scaling only shrinks, and it keeps the aspect ratio by applying the smaller of
                ' the width and height factors to both sides.
                If (iPicHeight > iWinHeight) Or (iPicWidth > iWinWidth) Then
                    ' Picture is physicaly bigger than display window; scale to fit
                    Dim iOldWidth As Integer = iPicWidth
                    Dim iOldHeight As Integer = iPicHeight
                    Dim iNewWidth As Integer = iWinWidth
                    Dim iNewHeight As Integer = iWinHeight
                    Dim dScaleW As Double = CDbl(iNewWidth) / CDbl(iOldWidth)
                    Dim dScaleH As Double = CDbl(iNewHeight) / CDbl(iOldHeight)

                    If dScaleW < dScaleH Then
                        iPicWidth = CInt(iOldWidth * dScaleW)
                        iPicHeight = CInt(iOldHeight * dScaleW)
                    Else
                        iPicWidth = CInt(iOldWidth * dScaleH)
                        iPicHeight = CInt(iOldHeight * dScaleH)
                    End If
                End If
                PictureBox1.Width = iPicWidth
                PictureBox1.Height = iPicHeight
                PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                PictureBox1.Image = objPicture
            Else
                ' An image that could not be decoded is hidden, the same as having no image at
                ' all.
                PictureBox1.Visible = False
            End If
        Else
            PictureBox1.Visible = False
        End If

        SuspendPaint = False
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Pass a listview item containing image and details to show.  Will always have a CANCEL button please.
    ''' </summary>
    ''' <param name="objItem"></param>
    ''' <param name="arrImageBytes"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal objItem As RoundedListViewItem, arrImageBytes As Byte())
        InitializeComponent()
        ' Unlike the other constructors, painting is switched back on straight after the title is
        ' set. Only layout stays suspended while the rows are added.
        Me.SuspendLayout()
        SuspendPaint = True
        Title = EposDatabase.cUsrTxt.Txt("Confirm")
        ' This constructor always shows the exit button, whatever the caller wants.
        WantExitButton = True
        SuspendPaint = False

        Dim m_objCustomerData As New cPlaytechNeonRequests.CustomerData()
        ' ItemData must hold a CustomerData for this assignment to succeed.
        m_objCustomerData = objItem.ItemData

        Dim iLineHeight As Integer = 30
        Dim iY As Integer = 52
        ' Labels start at X 220 with width 480 - 220 - 10 = 250. Values are drawn at X 440.
        Dim iX As Integer = 220
        Dim iWidth As Integer = 480 - iX - 10


        ' The label is always drawn. iY moves down only when the value's AddText returns True;
        ' otherwise the next label and value share this Y.
        AddText(iX, iY, iWidth, iLineHeight, "Number:", StringAlignment.Near)
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.Number) Then iY += iLineHeight

        AddText(iX, iY, iWidth, iLineHeight, "Title:", StringAlignment.Near)
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.Title) Then iY += iLineHeight

        AddText(iX, iY, iWidth, iLineHeight, "Forname:", StringAlignment.Near)
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.Forename) Then iY += iLineHeight

        AddText(iX, iY, iWidth, iLineHeight, "Surname:", StringAlignment.Near)
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.Surname) Then iY += iLineHeight

        AddText(iX, iY, iWidth, iLineHeight, "Valid Membership:", StringAlignment.Near)
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.ValidMembership) Then iY += iLineHeight


        AddText(iX, iY, iWidth, iLineHeight, "Age:", StringAlignment.Near)
        ' Age is read through its Value property, not passed as the object itself.
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.Age.Value) Then iY += iLineHeight

        ' Enum.GetName returns Nothing when Gender holds a number that is not a defined member of
        ' the Gender enum.
        Dim strGender As String = [Enum].GetName(GetType(cPlaytechNeonRequests.Gender), m_objCustomerData.Gender)
        AddText(iX, iY, iWidth, iLineHeight, "Gender:", StringAlignment.Near)
        If AddText(440, iY, 457, iLineHeight, strGender) Then iY += iLineHeight

        AddText(iX, iY, iWidth, iLineHeight, "Membership Type Name:", StringAlignment.Near)
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.MembershipTypeName) Then iY += iLineHeight

        AddText(iX, iY, iWidth, iLineHeight, "Loyalty Balance:", StringAlignment.Near)
        ' The balances are passed to AddText as they are, without the currency symbol or
        ' two-decimal formatting used in the other constructors.
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.LoyaltyBalance) Then iY += iLineHeight

        AddText(iX, iY, iWidth, iLineHeight, "Comp Balance:", StringAlignment.Near)
        If AddText(440, iY, 457, iLineHeight, m_objCustomerData.CompBalance) Then iY += iLineHeight

        ' The picture comes from the separate byte array argument, not from the customer data.
        If arrImageBytes IsNot Nothing Then
            ' Load Picture
            Dim objMemStream As IO.MemoryStream = Nothing
            Dim objPicture As Drawing.Bitmap = Nothing

            Try
                objMemStream = New IO.MemoryStream()
                objMemStream.Write(arrImageBytes, 0, arrImageBytes.Length)
            Catch ex As Exception
                objMemStream = Nothing
            End Try
            If Not (objMemStream Is Nothing) Then
                Try
                    ' Unreadable image bytes leave objPicture as Nothing, and the picture box is
                    ' then hidden.
                    objPicture = New Drawing.Bitmap(objMemStream)
                Catch ex As Exception
                    objPicture = Nothing
                End Try
                objMemStream.Close()
                objMemStream.Dispose()
            End If

            If Not (objPicture Is Nothing) Then
                ' Scale Picture To Fit Window
                Dim iPicWidth As Integer = objPicture.Width
                Dim iPicHeight As Integer = objPicture.Height
                Dim iWinWidth As Integer = PictureBox1.Width
                Dim iWinHeight As Integer = PictureBox1.Height

                ' The box is shrunk to the scaled picture size, or to the picture's own size when
                ' it already fits.
                If (iPicHeight > iWinHeight) Or (iPicWidth > iWinWidth) Then
                    ' Picture is physicaly bigger than display window; scale to fit
                    Dim iOldWidth As Integer = iPicWidth
                    Dim iOldHeight As Integer = iPicHeight
                    Dim iNewWidth As Integer = iWinWidth
                    Dim iNewHeight As Integer = iWinHeight
                    Dim dScaleW As Double = CDbl(iNewWidth) / CDbl(iOldWidth)
                    Dim dScaleH As Double = CDbl(iNewHeight) / CDbl(iOldHeight)

                    If dScaleW < dScaleH Then
                        iPicWidth = CInt(iOldWidth * dScaleW)
                        iPicHeight = CInt(iOldHeight * dScaleW)
                    Else
                        iPicWidth = CInt(iOldWidth * dScaleH)
                        iPicHeight = CInt(iOldHeight * dScaleH)
                    End If
                End If
                PictureBox1.Width = iPicWidth
                PictureBox1.Height = iPicHeight
                PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                PictureBox1.Image = objPicture
            Else
                PictureBox1.Visible = False
            End If
        Else
            PictureBox1.Visible = False
        End If

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Builds the dialog from a bare customer record, with each label and value joined into one
    ''' string per row. Every row advances iY, whatever AddText returns.
    ''' </summary>
    Public Sub New(ByVal objCustomerDetails As cPlaytechNeonRequests.CustomerData)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.SuspendLayout()
        SuspendPaint = True
        ' The title joins the word for Confirm from the user text lookup with the forename and
        ' surname.
        Title = EposDatabase.cUsrTxt.Txt("Confirm") + " " + objCustomerDetails.Forename + " " + objCustomerDetails.Surname

        Dim iLineHeight As Integer = 30
        Dim iY As Integer = 52

        AddText(218, iY, 457, iLineHeight, "Customer Number: " & objCustomerDetails.Number)
        iY += iLineHeight

        AddText(218, iY, 457, iLineHeight, "Title: " & objCustomerDetails.Title)
        iY += iLineHeight

        AddText(218, iY, 457, iLineHeight, "Forename: " & objCustomerDetails.Forename)
        iY += iLineHeight

        AddText(218, iY, 457, iLineHeight, "Surname: " & objCustomerDetails.Surname)
        iY += iLineHeight

        ' The membership status is taken from ValidMembership and joined into the row text as it
        ' is.
        AddText(218, iY, 457, iLineHeight, "Membership Status: " & objCustomerDetails.ValidMembership)
        iY += iLineHeight

        AddText(218, iY, 457, iLineHeight, "Membership Type: " & objCustomerDetails.MembershipTypeName)
        iY += iLineHeight

        AddText(218, iY, 457, iLineHeight, "Loyalty Balance: " & objCustomerDetails.LoyaltyBalance)
        iY += iLineHeight

        ' The picture bytes come from the record's ImageData. Without them, the box is hidden.
        If objCustomerDetails.ImageData IsNot Nothing Then
            ' Load Picture
            Dim objMemStream As IO.MemoryStream = Nothing
            Dim objPicture As Drawing.Bitmap = Nothing

            Try
                objMemStream = New IO.MemoryStream()
                objMemStream.Write(objCustomerDetails.ImageData, 0, objCustomerDetails.ImageData.Length)
            Catch ex As Exception
                objMemStream = Nothing
            End Try
            If Not (objMemStream Is Nothing) Then
                Try
                    ' A failed decode leaves objPicture as Nothing, which hides the box below.
                    objPicture = New Drawing.Bitmap(objMemStream)
                Catch ex As Exception
                    objPicture = Nothing
                End Try
                objMemStream.Close()
                objMemStream.Dispose()
            End If

            If Not (objPicture Is Nothing) Then
                ' Scale Picture To Fit Window
                Dim iPicWidth As Integer = objPicture.Width
                Dim iPicHeight As Integer = objPicture.Height
                Dim iWinWidth As Integer = PictureBox1.Width
                Dim iWinHeight As Integer = PictureBox1.Height

                ' OrElse gives the same result here as Or does in the other constructors, because
                ' both comparisons are plain integer checks.
                If (iPicHeight > iWinHeight) OrElse (iPicWidth > iWinWidth) Then
                    ' Picture is physicaly bigger than display window; scale to fit
                    Dim iOldWidth As Integer = iPicWidth
                    Dim iOldHeight As Integer = iPicHeight
                    Dim iNewWidth As Integer = iWinWidth
                    Dim iNewHeight As Integer = iWinHeight
                    Dim dScaleW As Double = CDbl(iNewWidth) / CDbl(iOldWidth)
                    Dim dScaleH As Double = CDbl(iNewHeight) / CDbl(iOldHeight)

                    ' The smaller factor limits both sides. For example, a 300x600 picture in a
                    ' 200x250 box gives factors of about 0.667 and about 0.417, so the picture
                    ' becomes 125x250.
                    If dScaleW < dScaleH Then
                        iPicWidth = CInt(iOldWidth * dScaleW)
                        iPicHeight = CInt(iOldHeight * dScaleW)
                    Else
                        iPicWidth = CInt(iOldWidth * dScaleH)
                        iPicHeight = CInt(iOldHeight * dScaleH)
                    End If
                End If
                PictureBox1.Width = iPicWidth
                PictureBox1.Height = iPicHeight
                PictureBox1.SizeMode = PictureBoxSizeMode.StretchImage
                PictureBox1.Image = objPicture
            Else
                ' A picture that failed to load hides the box instead of leaving it empty.
                PictureBox1.Visible = False
            End If
        Else
            PictureBox1.Visible = False
        End If

        SuspendPaint = False
        ' Painting and layout resume together once the picture box is sized.
        Me.ResumeLayout()

    End Sub

    Private Sub frmLoyaltyTopup_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        ' The Cancel button closes the dialog with DialogResult.Cancel so the caller can tell a
        ' refusal from a confirmation.
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmConfirmLoyaltyPicture_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        ' The OK button closes the dialog with DialogResult.OK, which the caller treats as the
        ' customer being confirmed.
        CloseForm(DialogResult.OK)
    End Sub
End Class

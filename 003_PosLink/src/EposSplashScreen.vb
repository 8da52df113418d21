Public Class EposSplashScreen

#Region "Form Delegates"
    Private Delegate Sub DelegateUpdateText(ByVal szText As String)
    Public Sub UpdateText(ByVal szText As String)
        If lblStatus.InvokeRequired Then
            ' Create a new instance of our delegate
            Dim d As New DelegateUpdateText(AddressOf UpdateText)

            ' Invoke the delegate
            Try
                ' Invoke blocks until the UI thread has run the delegate; if the call throws, the
                ' exception is discarded and the text is simply not shown.
                lblStatus.Invoke(d, New Object() {szText})
            Catch ex As Exception
            End Try
            ' All Okay now
        Else
            lblStatus.Text = szText
            ' Update repaints the label at once, so the text appears even while the UI thread is
            ' busy with start-up work.
            lblStatus.Update()
        End If
    End Sub

    Private Delegate Sub DelegateSetLocation()
    Public Sub SetLocation()
        If Me.InvokeRequired Then
            Dim d As New DelegateSetLocation(AddressOf SetLocation)
            Try
                Me.Invoke(d)
            Catch ex As Exception
            End Try
        Else
            'Termsplashscreen.Startposition = Manual doesnt work properly

            Dim screenHeight As Integer    'screen height
            Dim screenWidth As Integer     'screen width

            'To find the screen height and width
            screenHeight = Screen.PrimaryScreen.Bounds.Height
            screenWidth = Screen.PrimaryScreen.Bounds.Width

            'The point where the Splash Screen will appear
            Dim p As New System.Drawing.Point(CInt((screenWidth / 2) - (Me.Width / 2)), CInt((screenHeight / 2) - (Me.Height / 2)))

            'Set the forms location to the point p
            Me.Location = p
        End If
    End Sub

    Private Delegate Sub DelegateScaleSplashScreen()
    Public Sub ScaleSplashScreen()


        If Me.InvokeRequired Then
            Dim d As New DelegateScaleSplashScreen(AddressOf ScaleSplashScreen)
            Try
                Me.Invoke(d)
            Catch ex As Exception
            End Try
            ' Exit Sub is required because the scaling code is not in an Else branch and would
            ' otherwise also run on the calling thread.
            Exit Sub
        End If

        'Scale the splash screen to the resolution of the screen
        If Me.Width > gblOptions.ScreenRect.Width Or Me.Height > gblOptions.ScreenRect.Height Then

            Dim CurrentWidthOfSplashScreen As Integer = Me.Width
            Dim CurrentHeightOfSplashScreen As Integer = Me.Height
            Dim ScreenWidth As Integer = gblOptions.ScreenRect.Width - 10
            Dim ScreenHeight As Integer = gblOptions.ScreenRect.Height - 10
            Dim WidthToScreen As Integer
            Dim HeightToScreen As Integer
            Dim WidthScaleFactor As Double
            Dim HeightScaleFactor As Double

            ' The smaller factor wins, so the aspect ratio is kept and the form fits within a
            ' 10-pixel margin: a 1000x600 form with an 800x600 ScreenRect gets factors 0.79 and
            ' 0.983 and becomes 790x474.
            WidthScaleFactor = ScreenWidth / CurrentWidthOfSplashScreen
            HeightScaleFactor = ScreenHeight / CurrentHeightOfSplashScreen
            If WidthScaleFactor < HeightScaleFactor Then
                WidthToScreen = CInt(CurrentWidthOfSplashScreen * WidthScaleFactor)
                HeightToScreen = CInt(CurrentHeightOfSplashScreen * WidthScaleFactor)
            Else
                WidthToScreen = CInt(CurrentWidthOfSplashScreen * HeightScaleFactor)
                HeightToScreen = CInt(CurrentHeightOfSplashScreen * HeightScaleFactor)
            End If
            Me.Width = WidthToScreen : Me.Height = HeightToScreen


        End If

    End Sub

    Private Delegate Sub DelegateIncrementProgress()
    Public Sub IncrementProgress()
        If MyProgBar4.InvokeRequired Then
            Dim d As New DelegateIncrementProgress(AddressOf IncrementProgress)
            Try
                MyProgBar4.Invoke(d)
            Catch ex As Exception

            End Try
        Else
            MyProgBar4.Increment(1)
        End If
    End Sub

    Private Delegate Sub DelegateInitProgressBar(ByVal iMax As Integer)
    Public Sub InitProgressBar(ByVal iMax As Integer)
        If MyProgBar4.InvokeRequired Then
            Dim d As New DelegateInitProgressBar(AddressOf InitProgressBar)
            Try
                MyProgBar4.Invoke(d, New Object() {iMax})
            Catch ex As Exception

            End Try
        Else
            MyProgBar4.ResetBar(True)
            MyProgBar4.Min = 0
            ' Each IncrementProgress call adds 1, so iMax is the number of calls needed to fill
            ' the bar.
            MyProgBar4.Max = iMax
            Me.BringToFront()
        End If
    End Sub

#End Region

    Private Function CopyRightInfo() As String
        Dim CopyRight As String, FVI As FileVersionInfo
        CopyRight = ""

        ' Get the copyright message out of the version info of the executing assembly.
        Try
            FVI = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetEntryAssembly.Location)
            If Not FVI Is Nothing Then
                CopyRight = FVI.LegalCopyright
            End If
        Catch ex As Exception
        End Try
        Return CopyRight
    End Function

    Public Sub New(ByVal szVersionString As String, ByVal bSmallDevice As Boolean)
        InitializeComponent()

        lblVersion.Text = szVersionString
        lblCopyright.Text = CopyRightInfo()
        ' This runs after InitializeComponent, so the default font replaces the designer fonts on
        ' the form and its controls.
        If bSmallDevice Then
            Me.Font = CustomControl.cFonts.GetDefaultFont
            CustomControl.cFonts.SetAllDefaultFont(Me)
        End If
    End Sub

End Class

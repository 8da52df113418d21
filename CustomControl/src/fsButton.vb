''' <summary>
''' A button that ignores presses while DisableClick is set, plays a key click on each accepted
''' press unless BeepDisabled is set, and raises its own OnButtonClick right after the standard
''' Click, so handlers of either event see the same presses. ButtonImage reads and writes the base
''' Image as a Bitmap, and SetCancelImage uses it to put a picture left of the text. The remaining
''' properties are stored values that callers set, such as the popup keyboard dialog setting
''' ButtonTheme from its theme argument.
''' </summary>
Public Class fsButton
    Inherits Button
    ''' <summary>
    ''' The themes a caller can pick from; ButtonTheme holds the chosen one.
    ''' </summary>
    Public Enum Themes
        Default_Theme
        WINDOWS7
        Primary
        BlueGel
        White
        eAuto
        eDarkOnLight
        Self
        Custom
        fsButtonTheme4
        NavigationKey
        BtnGreen
        ColourSwirl1
        None
        eWindows10
        Standard
        BlackWhite
        ThemeBlue
        Squared_Red
        Graphical_Red
        Graphical_Blue
        RegularWithoutIcon
        eKeyButton_SideSwipeLight
        eButton_Flat
        System
        K_ClubGreen
        Blue
        SideGradient
        Custom9
        GlossyRoundGradientGreen
        Style7Monitor
        eFlatLight
        WhiteOnBlack
        ButtonStyle9
        GoldTheme
        SystemDefault
        eShinyWhite
        eShinyBlack
        WhiteBlack_AngleGradient
        Red_Solid_Border
        Gradient
        [Default]
        Highlight
        Ice
        Flat
        DefaultTheme
        WhiteTheme
        ePurpleAmythest
        Eight
        AquaNoRounding
        Georgia
        eListContainer
        WinLiveWhite
        Colour9
        ImageColor
        Theme1
        Theme5
        Outlook
        PlainBackColour
        Green
        LightBlue_Glass
        NormalBlack
        Theme9
        Clear
        CSSOrange
        Theme_Green
        Theme8
        Black
        Theme_Grey
        Modern
        eNone
        Cancel
        Windows2000
        Grey
        eStyle8
        Navy
        Unthemed
        Trendy
        eUpper
        RoundNoColour
        Light
        XPRoyaleBlue
        Colour1
        eThemeOrange3
        eThemeGreen3
        Mint
        Colorful
        Silver
        SilverGradient
        EposDefault
        WinXP
        PaleGradients_ltGreen_Dark
        DefaultColor
        Info
        MultiColour1
        TransparentWithBorder
        eNoTheme
        eBlue
        eGreen
        eBrown
        eSquare
        eSquare2
        eSquare3
        eAqua
        eOffice2003
        eMacintosh
        eSoftTouch
        eVista
        eOrangeSquare
        eWindows8Square
        eFlatRoundedTheme
        Red
        Style10
        BrownGradient
        Normal
        OrangeForeground
        Orange
        Elite
        eWhiteButton
        eGray
        Gradiant
        SoftTouch
        Office2003
        Theme6
        Popup
        LiquidChrome
        SoftGlassXP
        WindowsXP
        Square
        Square2
        Square3
        Aqua
        Office
        MacOSX
        Vista
        ButtonMaxx
        Windows8
        Glass
        Dull
        Royal
        Theme2
        Theme16
        eBlackButtonWithBlackBorder
        Theme7
        Transparent
        ButtonHighlightColour_Light1Updated
        ButtonHighlightColour_Light1
        UnSelectedItem
    End Enum

    Public Enum eButtonTypes
        FunctionButton
    End Enum

    ''' <summary>
    ''' Raised from OnClick only, after Click, and never for a press blocked by DisableClick.
    ''' </summary>
    Public Event OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)

    Public Property BeepDisabled As Boolean
    Public Property ButtonTheme As Themes
    Public Property DisableClick As Boolean
    Public Property ImagePosition As Theme.ImagePosition
    Public Property IsButtonDown As Boolean
    Public Property ShowTextEffects As Boolean
    Public Property StickyKey As Boolean
    Public Property TextPosition As Theme.TextAlignment
    Public Property ThemeColor As Color

    ''' <summary>The picture shown on the button.</summary>
    Public Property ButtonImage As Bitmap
        Get
            ' TryCast gives Nothing when the base Image holds an image that is not a Bitmap,
            ' instead of throwing.
            Return TryCast(MyBase.Image, Bitmap)
        End Get
        Set(ByVal objValue As Bitmap)
            MyBase.Image = objValue
        End Set
    End Property

    ''' <summary>A press raises Click and then OnButtonClick; with DisableClick the button takes no press.</summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' Leaving before MyBase.OnClick means that no sound plays and neither Click nor
        ' OnButtonClick is raised, so PerformClick does nothing either; the popup keyboard's Enter
        ' key, which calls PerformClick on OK, is blocked the same way.
        If DisableClick Then Exit Sub
        ' The click sound comes before the events, so it plays even if a handler then shows a
        ' dialog.
        If Not BeepDisabled Then Sounds.KeyClick()
        MyBase.OnClick(e)
        RaiseEvent OnButtonClick(Me, e)
    End Sub

    ''' <summary>Shows the cancel picture on the button, left of its text (the art is the blank placeholder).</summary>
    Public Sub SetCancelImage()
        ' A new 1 by 1 bitmap is made on each call.
        ButtonImage = New Bitmap(1, 1)
        ImagePosition = Theme.ImagePosition.LeftOfText
        ' Repaints at once so the new picture and its position show without waiting for another
        ' change.
        Invalidate()
    End Sub
End Class

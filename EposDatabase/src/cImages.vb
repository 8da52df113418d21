' Numbers the kinds of image the till handles, counting up from All = 0. Three members are second
' names for the member just before them (eRearDisplayImages, eSlideShow, eTablePlanImages). The
' explicit value after each of these skips one number, so 23, 28 and 32 have no name, and the list
' ends at Till_Receipt_Logo = 51.
Partial Public Class cImages

    Public Enum eImageType
        All
        BIOSCAN
        Coin_Denomination_Images_Jpg
        Coin_Selector_Logo
        DOUBLESCREEN
        eBackground
        eBioMetrics
        eClerkBioMetricTemplate
        EFT_APK_FLAGS
        eImageButton
        eImageCustomButton
        eImageFooter
        eImageHeader
        eImageModifiers
        eImageScreen
        eImageSlideShow1
        eKeyboardImages
        eKioskImages
        eKioskScreenSaverImages
        eNotesImages
        eOrderButton
        ePrinterLogoImages
        eRearDisplay
        ''' <summary>
        ''' Equals eRearDisplay (22), so Enum.ToString on 22 may give either name.
        ''' </summary>
        eRearDisplayImages = eRearDisplay
        eRearDisplayPole = 24
        eRearDisplayVideos
        eReceiptImages
        eScreenSaverImages
        eSlideShow = eScreenSaverImages
        eSlideShowVideo = 29
        eSplashImage2
        eTablePlan
        eTablePlanImages = eTablePlan
        eWhiteZapper = 33
        eZapperImages
        Image_Config_Xml
        KEYBOARD
        KIOSK
        KIOSKSCREENSAVER
        m_kiRearImage
        ParkingImages
        PLU
        PRINTERLOGO
        RECEIPTIMAGE
        SCREENSAVER
        TABLEPLAN
        Tender_Denomination_Images
        Tender_Denomination_Images_Jpg
        TickSnake
        TickSparkle
        TickStripe
        Till_Receipt_Logo
    End Enum

End Class

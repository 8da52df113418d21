''' <summary>
''' The interface records: each names its settings (text settings in StringVal slots, numbers and
''' choices in Combo slots, flags in Flags1) and the screen layout, field number and caption of each.
''' </summary>
Partial Public Class cInterfaces

    Partial Public Class c5LoyaltyInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the 5 Loyalty settings: four text fields in text slots 1 to 4, the time-out in
        ''' number slot 1, and flags from eNumFlags1. One object serves all eight 5 Loyalty names,
        ''' all folded onto the e5Loyalty row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            ' The first argument numbers the field across all of the record's fields, and the last
            ' number is the slot. The properties read by slot, so a field's number and its slot
            ' may differ.
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            ' Passwords, keys, secrets and tokens in this file are added with an extra True
            ' argument, while plain settings such as the URL leave it out.
            AddText(3, "Password", 3, True)
            AddText(4, "QR Code Format", 4)
            ' Numbers and choices share their own run of slots starting at 1, separate from the
            ' text slots, so this field 5 is number slot 1 and TimeOut reads Number(1).
            AddNumber(5, "Time Out (Seconds)", 1)
            ' Registers eNumFlags1 as this record's flag set; Flag1 below takes the same enum.
            SetFlags(GetType(eNumFlags1))
        End Sub

        Public ReadOnly Property URL As String
            Get
                ' Text(n) takes the slot number, so moving a field to another slot in the
                ' constructor means changing every property that reads it.
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property QRCodeFormat As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                ' CInt throws OverflowException if the stored number lies outside the Integer
                ' range. The other Integer time-outs in this file convert the same way.
                Return CInt(Number(1))
            End Get
        End Property

        Public Function Flag1(ByVal eFlag As eNumFlags1) As Boolean
            ' FlagSet checks the flag against the row's Flags1 setting. The parameter takes
            ' eNumFlags1, the enum registered in the constructor.
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cAcrelecKioskInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the Acrelec kiosk settings: two text slots, then six numbers in number slots 1
        ''' to 6. Two choices follow in number slots 7 and 8, listing eOrderSequence and eVersion.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "SSL Certificate Name", 1)
            AddText(2, "Export Folder", 2)
            AddNumber(3, "Port", 1)
            AddNumber(4, "Eat In Price Level", 2)
            AddNumber(5, "Take Out Price Level", 3)
            AddNumber(6, "Eat In Seating Area", 4)
            AddNumber(7, "Take Out Seating Area", 5)
            AddNumber(8, "Media No", 6)
            ' A choice is stored as a number in the shared number slots (here slot 7) and is read
            ' back with CType to eOrderSequence.
            AddChoice(9, "Order Sequence", 7, GetType(eOrderSequence))
            AddChoice(10, "Version", 8, GetType(eVersion))
        End Sub

        Public ReadOnly Property SSLFriendlyName As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property ExportFoler As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property PortNo As Integer
            Get
                ' The listen port, read as an Integer. A stored 0 comes back as 0, with no default
                ' applied here.
                Return CInt(Number(1))
            End Get
        End Property

        ''' <summary>
        ''' The eat-in and take-out price levels are number slots 2 and 3, both read with CInt.
        ''' </summary>
        Public ReadOnly Property EatInPriceLevel As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        Public ReadOnly Property TakeOutPriceLevel As Integer
            Get
                Return CInt(Number(3))
            End Get
        End Property

        ''' <summary>
        ''' Returned as the stored number without narrowing, unlike the price levels above, which go
        ''' through CInt.
        ''' </summary>
        Public ReadOnly Property EatInSeatingArea As Long
            Get
                Return Number(4)
            End Get
        End Property

        Public ReadOnly Property TakeOutInSeatingArea As Long
            Get
                Return Number(5)
            End Get
        End Property

        Public ReadOnly Property MediaNo As Integer
            Get
                ' The media number from number slot 6, read with CInt.
                Return CInt(Number(6))
            End Get
        End Property

        Public ReadOnly Property OrderSequence As eOrderSequence
            Get
                ' CType to an enum does not check that the number names a member, so any stored
                ' value comes back as an eOrderSequence.
                Return CType(Number(7), eOrderSequence)
            End Get
        End Property

        Public ReadOnly Property Version As eVersion
            Get
                ' Converted to eVersion with CType, unchecked like OrderSequence.
                Return CType(Number(8), eVersion)
            End Get
        End Property

    End Class

    Partial Public Class cAtreeMoInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the Atreemo settings: five text fields, the time-out in number slot 1, and
        ''' flags from eNumFlags. Brand ID is field 8 but text slot 7, so BrandId reads Text(7), not
        ''' Text(8).
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "Reservation Supplier Code", 4)
            AddText(5, "Location ID", 5)
            AddNumber(6, "Time Out (Seconds)", 1)
            ' The slot (7), not the field number (8), is what BrandId reads and writes.
            AddText(8, "Brand ID", 7)
            SetFlags(GetType(eNumFlags))
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property ReservationSupplierCode As String
            Get
                ' Text slot 4, returned as entered; Location ID follows in slot 5.
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property LocationID As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public Property BrandId As Long
            Get
                ' The brand id is kept as text and parsed with cUtilities.StringToLong on each
                ' read.
                Return cUtilities.StringToLong(Text(7))
            End Get
            Set(ByVal value As Long)
                ' Writes CStr(value) into the same slot, so 42 is stored as "42" and read back as
                ' 42.
                Text(7) = CStr(value)
            End Set
        End Property

        Public Function Flag1(ByVal eFlag As eNumFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cComoInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, API key and time-out. The same layout serves eComo (with its aliases)
        ''' and eColloCard, and each type loads its own row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddNumber(3, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cDrinkExchangeInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, token, time-out, price level and an Enabled yes/no field. The yes/no
        ''' value is held as a number in number slot 3.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "Token", 2, True)
            AddNumber(3, "Time Out (Seconds)", 1)
            AddNumber(4, "Price Level", 2)
            ' AddYesNo uses the number slots like AddNumber does, which is why Enabled reads
            ' Number(3).
            AddYesNo(5, "Enabled", 3)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property Token As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property DefaultPriceLevel As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean
            Get
                ' Any nonzero number counts as yes, not just 1.
                Return Number(3) <> 0
            End Get
        End Property

        ''' <summary>True when the service's address and token are set.</summary>
        Public ReadOnly Property InterfaceValid As Boolean
            Get
                ' Enabled is not part of this test. A record with a URL and token but Enabled off
                ' still reports True, and one with an empty token reports False.
                Return URL.Length > 0 AndAlso Token.Length > 0
            End Get
        End Property

    End Class

    Partial Public Class cEagleEyeInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out two sets of Eagle Eye credentials in text slots 1 to 7: first the main URL,
        ''' user, password and merchant, then the POS Connect URL, client id and secret. The
        ''' time-out goes in number slot 1, with flags from eNumFlags. eEagleEye and
        ''' eEagleEyeGiftCards each load this layout from their own row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "Merchant ID", 4)
            AddText(5, "POS Connect URL", 5)
            AddText(6, "POS Connect Client ID", 6)
            AddText(7, "POS Connect Secret", 7, True)
            AddNumber(8, "Time Out (Seconds)", 1)
            SetFlags(GetType(eNumFlags))
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property MerchantID As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property POSConnect_URL As String
            Get
                ' The POS Connect URL is a second address, held separately from the URL in slot 1.
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property POSConnect_ClientID As String
            Get
                Return Text(6)
            End Get
        End Property

        Public ReadOnly Property POSConnect_Secret As String
            Get
                ' The POS Connect secret from text slot 7, added with the extra True like the
                ' password in slot 3.
                Return Text(7)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public Function Flag1(ByVal eFlag As eNumFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class ceMailInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the SMTP server, user, password and sender address in text slots 1 to 4, the
        ''' port in number slot 1, and flags from eEmailFlags.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "SMTP Server", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "From Address", 4)
            AddNumber(5, "Port", 1)
            SetFlags(GetType(eEmailFlags))
        End Sub

        Public ReadOnly Property SMTPServer As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property FromAddress As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property Port As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public Function Flag1(ByVal eFlag As eEmailFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cFishBowlInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out nine text fields in text slots 1 to 9 and four numbers in number slots 1 to 4.
        ''' Store ID, Brand ID and Max Override Value are kept as text and parsed when read.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "Store ID", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "Utility User Name", 4)
            AddText(5, "Utility Password", 5, True)
            AddText(6, "Utility App Key", 6)
            AddText(7, "Utility App Secret", 7, True)
            AddText(8, "Brand ID", 8)
            AddText(9, "Max Override Value", 9)
            AddNumber(10, "Time Out (Seconds)", 1)
            AddNumber(11, "Take Out Seating Area", 2)
            AddNumber(12, "Delivery Seating Area", 3)
            AddNumber(13, "On Line Order Seating Area", 4)
        End Sub

        Public Property URL As String
            Get
                Return Text(1)
            End Get
            Set(ByVal value As String)
                ' Unlike most properties in this file, URL, StoreID and Password can be written.
                ' Each setter fills the same text slot its getter reads.
                Text(1) = value
            End Set
        End Property

        Public Property StoreID As Long
            Get
                ' Parsed from text slot 2 with cUtilities.StringToLong; the setter stores
                ' CStr(value).
                Return cUtilities.StringToLong(Text(2))
            End Get
            Set(ByVal value As Long)
                Text(2) = CStr(value)
            End Set
        End Property

        Public Property Password As String
            Get
                Return Text(3)
            End Get
            Set(ByVal value As String)
                Text(3) = value
            End Set
        End Property

        Public ReadOnly Property UtilityUserName As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property UtilityPassword As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property UtilityAppKey As String
            Get
                Return Text(6)
            End Get
        End Property

        Public ReadOnly Property UtilityAppSecret As String
            Get
                Return Text(7)
            End Get
        End Property

        Public ReadOnly Property BrandID As Long
            Get
                Return cUtilities.StringToLong(Text(8))
            End Get
        End Property

        Public ReadOnly Property MaxOverrideValue As Double
            Get
                ' Held as text in slot 9 and parsed with cUtilities.StringToDouble on each read.
                Return cUtilities.StringToDouble(Text(9))
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property TakeOutArea As Long
            Get
                ' The seating areas for take out, delivery and on-line orders sit in number slots
                ' 2 to 4, after the time-out in slot 1.
                Return Number(2)
            End Get
        End Property

        Public ReadOnly Property DeliveryArea As Long
            Get
                Return Number(3)
            End Get
        End Property

        Public ReadOnly Property OnLineOrderArea As Long
            Get
                Return Number(4)
            End Get
        End Property

    End Class

    Partial Public Class cFLYPayInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL and API key in text slots 1 and 2 and the time-out in number slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddNumber(3, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cGaltatiaCubcardInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, API key, app key token and supplier code in text slots 1 to 4 and the
        ''' time-out in number slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddText(3, "App Key Token", 3, True)
            AddText(4, "Supplier Code", 4)
            AddNumber(5, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property AppkeyToken As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property SupplierCode As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cGammaInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, user, password and customer id in text slots 1 to 4 and the time-out
        ''' in number slot 1. eGammaRewards and GammaV2 share this row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "Customer ID", 4)
            AddNumber(5, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property CustomerID As Long
            Get
                ' The customer id is kept as text and parsed with cUtilities.StringToLong on each
                ' read.
                Return cUtilities.StringToLong(Text(4))
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property HasCredentials As Boolean
            Get
                ' True only when the URL, user name and password are all non-empty; the customer
                ' id and time-out are not checked. With a URL and user name but an empty password,
                ' it gives False.
                Return URL.Length > 0 AndAlso UserName.Length > 0 AndAlso Password.Length > 0
            End Get
        End Property

    End Class

    Partial Public Class cGenericKioskInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Field 1 is a choice in number slot 1, field 2 is the port in number slot 2, and field 3
        ''' is the certificate name in text slot 1. Slots are counted per kind, not per field.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddChoice(1, "Order Sequence", 1, GetType(eOrderSequence))
            AddNumber(2, "Port No", 2)
            AddText(3, "SSL Certificate Name", 1)
        End Sub

        Public ReadOnly Property OrderSequence As eOrderSequence
            Get
                ' The same eOrderSequence choice as the Acrelec kiosk's, here in number slot 1
                ' instead of 7.
                Return CType(Number(1), eOrderSequence)
            End Get
        End Property

        ''' <summary>The port the kiosks' order server listens on (0: not started).</summary>
        Public ReadOnly Property PortNo As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        ''' <summary>The friendly name of the certificate the order server uses for HTTPS (empty: plain HTTP).</summary>
        Public ReadOnly Property SSLFriendlyName As String
            Get
                Return Text(1)
            End Get
        End Property

    End Class

    Partial Public Class cGivexInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out two URLs, the user id, the password and two description texts in text slots 1
        ''' to 6. The time-out, two ports and the comms mode take number slots 1 to 4, with flags
        ''' from eNumGivexFlags.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL 1", 1)
            AddText(2, "URL 2", 2)
            AddText(3, "User ID", 3)
            AddText(4, "Password", 4, True)
            AddText(5, "Gift Card Description", 5)
            AddText(6, "Loyalty Description", 6)
            AddNumber(7, "Time Out (Seconds)", 1)
            AddNumber(8, "Port 1", 2)
            AddNumber(9, "Port 2", 3)
            AddNumber(10, "Comms Mode", 4)
            ' Registers eNumGivexFlags; Flag1 below takes that enum.
            SetFlags(GetType(eNumGivexFlags))
        End Sub

        Public ReadOnly Property URL1 As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property URL2 As String
            Get
                ' The second URL from text slot 2, paired by caption with Port 2 in number slot 3.
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property UserID As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property GiftCardDescription As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property LoyaltyDescription As String
            Get
                Return Text(6)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        ''' <summary>
        ''' Port 1 and Port 2 pair with URL 1 and URL 2 by caption, and each is read from its own
        ''' number slot (2 and 3).
        ''' </summary>
        Public ReadOnly Property Port1 As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        Public ReadOnly Property Port2 As Integer
            Get
                Return CInt(Number(3))
            End Get
        End Property

        Public ReadOnly Property CommsMode As Integer
            Get
                ' The comms mode is a plain number field, not a choice, so no enum bounds what is
                ' stored; it is returned as an Integer.
                Return CInt(Number(4))
            End Get
        End Property

        Public Function Flag1(ByVal eFlag As eNumGivexFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cGuestVoucherInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, API key and site id in text slots 1 to 3 and the time-out in number
        ''' slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddText(3, "Site ID", 3)
            AddNumber(4, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property ApiKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property SiteID As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cHugggInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, user, password, client id, location id and client secret in text slots
        ''' 1 to 6 and the time-out in number slot 1. Huggg and HuuuggSolutions share this row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "Client ID", 4)
            AddText(5, "Location ID", 5)
            AddText(6, "Client Secret", 6, True)
            AddNumber(7, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property ClientID As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property LocationID As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property ClientSecret As String
            Get
                ' The client secret from text slot 6, the last text slot, added with the extra
                ' True like the password.
                Return Text(6)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class ciCouponInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out six texts in text slots 1 to 6, then the time-out, media number, adjustment
        ''' number and adjustment group in number slots 1 to 4.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddText(3, "Client ID", 3)
            AddText(4, "Location Ref", 4)
            AddText(5, "Service Provider Ref", 5)
            AddText(6, "Trading Outlet Ref", 6)
            AddNumber(7, "Time Out (Seconds)", 1)
            AddNumber(8, "Media No", 2)
            AddNumber(9, "Adjustment No", 3)
            AddNumber(10, "Adjustment Group", 4)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property ClientID As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property LocationRef As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property ServiceProviderRef As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property TradingOutletRef As String
            Get
                ' The trading outlet ref is text slot 6, the last of the six texts.
                Return Text(6)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property MediaNo As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        Public ReadOnly Property AdjustmentNo As Long
            Get
                ' The adjustment number and group are returned as the stored number without CInt,
                ' so they are not narrowed to Integer here.
                Return Number(3)
            End Get
        End Property

        Public ReadOnly Property AdjustmentGroup As Long
            Get
                Return Number(4)
            End Get
        End Property

    End Class

    Partial Public Class cKitchenBrainsInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Holds only a URL (text slot 1) and a time-out (number slot 1). cLiveStoreInterface,
        ''' cPassBookInterface, cRippleEffectInterface and cTimeServerInterface use the same
        ''' two-slot layout.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddNumber(2, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cLiveStoreInterface
        Inherits cBaseInterfaceRec

        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddNumber(2, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cLogicGroupInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, password and scheme in text slots 1 to 3 and the time-out in number
        ''' slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "Password", 2, True)
            AddText(3, "Scheme", 3)
            AddNumber(4, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Scheme As String
            Get
                ' The scheme name as entered; it is not part of HasCredentials.
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property HasCredentials As Boolean
            Get
                ' True when the URL and password are both non-empty; the scheme may still be
                ' empty.
                Return URL.Length > 0 AndAlso Password.Length > 0
            End Get
        End Property

    End Class

    Partial Public Class cLokeInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL and API key in text slots 1 and 2, then the time-out and adjustment
        ''' number in number slots 1 and 2.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddNumber(3, "Time Out (Seconds)", 1)
            AddNumber(4, "Adjustment No", 2)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property AdjustmentNo As Long
            Get
                ' Returned as the stored number without CInt, like the other adjustment numbers in
                ' this file.
                Return Number(2)
            End Get
        End Property

    End Class

    Partial Public Class cMenuManagerInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL and secret in text slots 1 and 2 and the time-out in number slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "Secret", 2, True)
            AddNumber(3, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property Secret As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cNoIPInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the user, password and domain in text slots 1 to 3, and the service choice
        ''' (listing eNoIPSystem) in number slot 1. There is no time-out field.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "User Name", 1)
            AddText(2, "Password", 2, True)
            AddText(3, "Domain", 3)
            AddChoice(4, "Service", 1, GetType(eNoIPSystem))
        End Sub

        Public ReadOnly Property UserName As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Domain As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property InterfaceType As eNoIPSystem
            Get
                ' The service choice comes back under the name InterfaceType. CType does not check
                ' it against the members of eNoIPSystem.
                Return CType(Number(1), eNoIPSystem)
            End Get
        End Property

    End Class

    Partial Public Class cOLDRoomsInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Field 1 is the rooms system choice in number slot 1, so the time-out (field 5) moves to
        ''' number slot 2. The Service ID field is numbered 25 and placed in text slot 10, apart
        ''' from slots 1 to 3.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddChoice(1, "Rooms System", 1, GetType(enumRoomsSystem))
            AddText(2, "URL", 1)
            AddText(3, "User Name", 2)
            AddText(4, "Password", 3, True)
            AddNumber(5, "Time Out (Seconds)", 2)
            AddText(25, "Service ID", 10)
        End Sub

        Public ReadOnly Property RoomsSystem As enumRoomsSystem
            Get
                ' The rooms system choice, converted with CType and no check, so a stored 1 reads
                ' as Mews.
                Return CType(Number(1), enumRoomsSystem)
            End Get
        End Property

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                ' Read from number slot 2 because slot 1 holds the rooms system choice.
                Return CInt(Number(2))
            End Get
        End Property

        ''' <summary>
        ''' The choices listed for the Rooms System field: a stored 0 reads as eNone and 1 as Mews.
        ''' </summary>
        Public Enum enumRoomsSystem
            eNone
            Mews
        End Enum

    End Class

    Partial Public Class cOrderGenie
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL and API key in text slots 1 and 2 and the time-out in number slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddNumber(3, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cPassBookInterface
        Inherits cBaseInterfaceRec

        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddNumber(2, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cPaydiantQRScanInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Number and text fields alternate here. The integration type takes number slot 1, the URL
        ''' text slot 1 and the time-out number slot 2; the merchant id, merchant key and store
        ''' location id fill text slots 2 to 4.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddNumber(1, "Integration Type", 1)
            AddText(2, "URL", 1)
            AddNumber(3, "Time Out (Seconds)", 2)
            AddText(4, "Merchant ID", 2)
            AddText(5, "Merchant Key", 3, True)
            AddText(6, "Store Location ID", 4)
        End Sub

        Public ReadOnly Property IntegrationType As Integer
            Get
                ' The integration type is a plain number field, not a choice, so any stored value
                ' is returned as an Integer.
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        ''' <summary>
        ''' Text slot 2, since the URL took text slot 1 even though it is field 2.
        ''' </summary>
        Public ReadOnly Property MerchantID As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property MerchantKey As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property StoreLocationID As String
            Get
                ' The store location id from text slot 4, the last text field.
                Return Text(4)
            End Get
        End Property

    End Class

    Partial Public Class cPaymentSenseCloud
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, API key, Dojo API key and installer id in text slots 1 to 4 and the
        ''' time-out in number slot 1. Three PaymentSense names share this row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddText(3, "Dojo API Key", 3, True)
            AddText(4, "Installer ID", 4)
            AddNumber(5, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property DoJoAPIKey As String
            Get
                ' A second key, held apart from APIKey in slot 2; each key is read from its own
                ' slot.
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property InstallerId As String
            Get
                ' The installer id from text slot 4, held as text.
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    ''' <summary>The Adyen card payment platform: its address, API key and time-out.</summary>
    Public Class cAdyen
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL and API key in text slots 1 and 2 and the time-out in number slot 1,
        ''' all under the eAdyen row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddNumber(3, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    ''' <summary>GuestPay card payments: the environment (whose address and key head office gives), the site and time-out.</summary>
    Public Class cGuestPayInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' The environment is free text in text slot 1, not a choice, and the site id is text slot
        ''' 2. The time-out is number slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "Environment", 1)
            AddText(2, "Site ID", 2)
            AddNumber(3, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property Enviroment As String
            Get
                ' Whatever text was entered is returned as is; no list of environments bounds it
                ' here.
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property SiteID As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cPepperInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' The time-out is field 2 but number slot 1, between text fields, so the texts that follow
        ''' run from field 3 in slot 2 to field 9 in slot 8. The auto apply choice takes number slot
        ''' 2, and flags come from eNumPepperFlags. ePepper (with its aliases) and eElviDor each
        ''' load this layout from their own row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddNumber(2, "Time Out (Seconds)", 1)
            AddText(3, "Application ID", 2)
            AddText(4, "API Token", 3, True)
            AddText(5, "Menu URL", 4)
            AddText(6, "Location ID", 5)
            AddText(7, "Notification URL", 6)
            AddText(8, "Notification Application ID", 7)
            AddText(9, "Notification API Token", 8, True)
            ' The auto apply choice is number slot 2 because the time-out holds slot 1.
            AddChoice(10, "Auto Apply Method", 2, GetType(eNumAutoApplyMetods))
            SetFlags(GetType(eNumPepperFlags))
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property ApplicationID As String
            Get
                ' Field 3 but text slot 2, because field 2 is the time-out.
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property APIToken As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property MenuURL As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property LocationID As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property NotificationURL As String
            Get
                Return Text(6)
            End Get
        End Property

        Public ReadOnly Property NotificationApplicationID As String
            Get
                Return Text(7)
            End Get
        End Property

        Public ReadOnly Property NotificationAPIToken As String
            Get
                ' Going by their captions, the notification settings in slots 6 to 8 mirror the
                ' URL, application id and API token in slots 1 to 3, for a second address.
                Return Text(8)
            End Get
        End Property

        Public ReadOnly Property AutoApplyMethod As eNumAutoApplyMetods
            Get
                Return CType(Number(2), eNumAutoApplyMetods)
            End Get
        End Property

        Public Function PepperFlag(ByVal eFlag As eNumPepperFlags) As Boolean
            ' Checks a flag of eNumPepperFlags, the enum registered in the constructor, against
            ' the row's flags.
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cPlaytechNeonInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' The time-out is field 4 in number slot 1. The item posting code and casino id are fields
        ''' 5 and 6 in text slots 5 and 6, so this layout does not set text slot 4.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddNumber(4, "Time Out (Seconds)", 1)
            AddText(5, "Item Posting Code", 5)
            AddText(6, "Casino ID", 6)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property ItemPostingCode As Long
            Get
                ' Kept as text and parsed with cUtilities.StringToLong on each read, as CasinoID
                ' is.
                Return cUtilities.StringToLong(Text(5))
            End Get
        End Property

        Public ReadOnly Property CasinoID As Long
            Get
                Return cUtilities.StringToLong(Text(6))
            End Get
        End Property

    End Class

    Partial Public Class cProxyInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the address, user, password and domain in text slots 1 to 4, the port in number
        ''' slot 1, and flags from eProxyFlags. eProxyInterface, ePosUpdate and ePosLinkLiveSupport
        ''' each load it from their own row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "Address", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "Domain", 4)
            AddNumber(5, "Port", 1)
            SetFlags(GetType(eProxyFlags))
        End Sub

        Public ReadOnly Property Address As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property Domain As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property Port As Integer
            Get
                ' The proxy port as stored; a 0 is returned unchanged.
                Return CInt(Number(1))
            End Get
        End Property

        Public Function Flag1(ByVal eFlag As eProxyFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cRetailForceInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, API key, API secret and identification text in text slots 1 to 4. The
        ''' identification type choice takes number slot 1, so the time-out is number slot 2.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddText(3, "API Secret", 3, True)
            AddText(4, "Identification", 4)
            AddChoice(5, "Identification Type", 1, GetType(eIdentificationType))
            AddNumber(6, "Time Out (Seconds)", 2)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property ApiKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property ApiSecret As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property IdentificationText As String
            Get
                ' The identification text from slot 4; its kind is given separately by
                ' IdentificationType.
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property IdentificationType As eIdentificationType
            Get
                ' CType to eIdentificationType does not check the number against the enum's
                ' members.
                Return CType(Number(1), eIdentificationType)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        ''' <summary>True when the service's address, key and secret are set.</summary>
        Public ReadOnly Property InterfaceValid As Boolean
            Get
                ' Neither the identification nor the time-out is checked. With the URL and key set
                ' but an empty secret, the result is False.
                Return URL.Length > 0 AndAlso ApiKey.Length > 0 AndAlso ApiSecret.Length > 0
            End Get
        End Property

    End Class

    Partial Public Class cRippleEffectInterface
        Inherits cBaseInterfaceRec

        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddNumber(2, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cSMSInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, API key, API password and sender name in text slots 1 to 4. The text
        ''' service choice (eTextService) is number slot 1, so the time-out is number slot 2.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddText(3, "API Password", 3, True)
            AddText(4, "Sender Name", 4)
            AddChoice(5, "Text Service", 1, GetType(eTextService))
            AddNumber(6, "Time Out (Seconds)", 2)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property APIPassword As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property SenderName As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property TextService As eTextService
            Get
                Return CType(Number(1), eTextService)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

    End Class

    Partial Public Class cSodaVouchersInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the user and password in text slots 1 and 2. The environment is a choice from
        ''' eEnviroment in number slot 1, unlike GuestPay's free-text environment, and the time-out
        ''' is number slot 2.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "User Name", 1)
            AddText(2, "Password", 2, True)
            AddChoice(3, "Environment", 1, GetType(eEnviroment))
            AddNumber(4, "Time Out (Seconds)", 2)
        End Sub

        Public ReadOnly Property UserName As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Enviroment As eEnviroment
            Get
                ' The environment choice from number slot 1; CType leaves an unlisted number as
                ' is.
                Return CType(Number(1), eEnviroment)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

    End Class

    Partial Public Class cSteltronicInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Holds only a certificate name in text slot 1 and a port in number slot 1. eSteltronic
        ''' and eSteltronicKiosk share this row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "SSL Certificate Name", 1)
            AddNumber(2, "Port", 1)
        End Sub

        Public ReadOnly Property SSLFriendlyName As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property PortNo As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cStockLinkInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out six service addresses in text slots 1 to 6, with flags from eNumFlags and no
        ''' number fields. MakeUrl picks among the six by slot.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "Epos Manager Address", 1)
            AddText(2, "Web Socket Address", 2)
            AddText(3, "Orders Api Address", 3)
            AddText(4, "Pos Services Api Address", 4)
            AddText(5, "Service Address", 5)
            AddText(6, "StockNet Api Address", 6)
            SetFlags(GetType(eNumFlags))
        End Sub

        Public Function Flag1(ByVal eFlag As eNumFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

        ''' <summary>
        ''' The address of one of the stock system's services: scheme://host/path, the host being the
        ''' one set for that service, else the host of szBaseUrl (the file import service's address).
        ''' </summary>
        Public Function MakeUrl(ByVal eType As UrlType, ByVal szScheme As String, ByVal szPath As String, ByVal szBaseUrl As String) As String
            ' The slot is the UrlType value plus one: a UrlType of 0 reads slot 1 (Epos Manager
            ' Address) and 5 reads slot 6 (StockNet Api Address). Reordering UrlType or these
            ' fields changes which address is used.
            Dim szHost As String = Text(CInt(eType) + 1)
            ' An empty slot means no host was set for that service, so the host is taken from
            ' szBaseUrl instead.
            If szHost.Length = 0 Then
                Dim objBase As Uri = Nothing
                ' A base that does not parse as an absolute URI gives String.Empty, which callers
                ' must check before using the result.
                If Uri.TryCreate(cUtilities.StringtoString(szBaseUrl), UriKind.Absolute, objBase) = False Then Return String.Empty
                ' Authority keeps a non-default port, so a base on port 8443 gives a host ending
                ' in ":8443". The scheme and path of the base are dropped.
                szHost = objBase.Authority
            End If
            ' Trims a trailing slash off the host and a leading one off the path, so exactly one
            ' slash joins them. A host of "srv:81/" and a path of "/api" give srv:81/api after the
            ' scheme and "://".
            Return szScheme & "://" & szHost.TrimEnd("/"c) & "/" & cUtilities.StringtoString(szPath).TrimStart("/"c)
        End Function

    End Class

    Partial Public Class cTableCodeInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the QR code format in text slot 1 and the QR code print choice (enumQRCode) in
        ''' number slot 1. TableCode and TableCodeInterface share this row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "QR Code Format", 1)
            AddChoice(2, "QR Code Print", 1, GetType(enumQRCode))
        End Sub

        Public ReadOnly Property QRCodeFormat As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property QRCodePrint As enumQRCode
            Get
                ' The print choice as enumQRCode, read from number slot 1 without a check.
                Return CType(Number(1), enumQRCode)
            End Get
        End Property

    End Class

    Partial Public Class cTableResInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out four texts in text slots 1 to 4. The reservation system choice is number slot
        ''' 1, so the port, time-out, price level, adjustment number, deposit media and table
        ''' duration take number slots 2 to 7, and the loyalty system choice takes slot 8. Flags
        ''' come from eTableResFlags.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "Location", 2)
            AddText(3, "App ID", 3)
            AddText(4, "Second Secret", 4, True)
            AddChoice(5, "Reservation System", 1, GetType(enumReservationInterface))
            AddNumber(6, "Port", 2)
            AddNumber(7, "Time Out (Seconds)", 3)
            AddNumber(8, "Price Level", 4)
            AddNumber(9, "Adjustment No", 5)
            AddNumber(10, "Deposit Media", 6)
            AddNumber(11, "Table Duration (Minutes)", 7)
            AddChoice(12, "Loyalty System", 8, GetType(enumLoyaltySystem))
            SetFlags(GetType(eTableResFlags))
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property Location As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property AppID As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property SecondSecret As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property InterfaceType As enumReservationInterface
            Get
                ' The reservation system choice, under the name InterfaceType. Six reservation
                ' names share this row, so this choice, not the type, records which system is set
                ' up.
                Return CType(Number(1), enumReservationInterface)
            End Get
        End Property

        Public ReadOnly Property Port As Integer
            Get
                ' The port is number slot 2 because the reservation system choice holds slot 1.
                Return CInt(Number(2))
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(3))
            End Get
        End Property

        Public ReadOnly Property DefaultPriceLevel As Integer
            Get
                Return CInt(Number(4))
            End Get
        End Property

        Public ReadOnly Property DefaultAdjustmentNo As Long
            Get
                ' The adjustment number and deposit media are returned as the stored number
                ' without CInt.
                Return Number(5)
            End Get
        End Property

        Public ReadOnly Property DepositMedia As Long
            Get
                Return Number(6)
            End Get
        End Property

        Public ReadOnly Property TableDuration As Integer
            Get
                ' The table duration in minutes, per its caption, converted with CInt.
                Return CInt(Number(7))
            End Get
        End Property

        Public ReadOnly Property LoyaltySystem As enumLoyaltySystem
            Get
                ' The loyalty system choice in number slot 8, the last of this record's number
                ' slots.
                Return CType(Number(8), enumLoyaltySystem)
            End Get
        End Property

        Public Function Flag1(ByVal eFlag As eTableResFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cTabPaymentsInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the first and last tab numbers in number slots 1 and 2 and the clerk choice
        ''' (eDefaultClerk) in number slot 3, with no text fields. Four type numbers each load this
        ''' layout from their own row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddNumber(1, "First Tab", 1)
            AddNumber(2, "Last Tab", 2)
            AddChoice(3, "Clerk", 3, GetType(eDefaultClerk))
            SetFlags(GetType(eNumFlags))
        End Sub

        Public ReadOnly Property AllocateTabStart As Long
            Get
                ' The start of the tab range, paired with AllocateTabEnd in number slot 2.
                Return Number(1)
            End Get
        End Property

        Public ReadOnly Property AllocateTabEnd As Long
            Get
                ' The end of the tab range, from number slot 2.
                Return Number(2)
            End Get
        End Property

        Public ReadOnly Property AppClerk As eDefaultClerk
            Get
                ' The clerk choice from number slot 3 as eDefaultClerk; an unlisted number is not
                ' checked here.
                Return CType(Number(3), eDefaultClerk)
            End Get
        End Property

        Public Function Flag1(ByVal eFlag As eNumFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

        ''' <summary>
        ''' The values for the Clerk choice, numbered 0 to 2 in order, so a stored 0 reads as
        ''' eFirstClerk.
        ''' </summary>
        Public Enum eDefaultClerk
            eFirstClerk
            eLatestPin
            eMostActual
        End Enum

    End Class

    Partial Public Class cThankQInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, user, password and API key in text slots 1 to 4 and the time-out in
        ''' number slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "API Key", 4, True)
            AddNumber(5, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                ' The API key is text slot 4 (field 4); HasCredentials accepts it in place of a
                ' user and password.
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        ''' <summary>True when the address and either the API key or a user name and password are set.</summary>
        Public ReadOnly Property HasCredentials As Boolean
            Get
                ' Either credential is enough: a URL with only an API key gives True, as does a
                ' URL with a user and password. A URL with a user but no password and no key gives
                ' False.
                Return URL.Length > 0 AndAlso (APIKey.Length > 0 OrElse (UserName.Length > 0 AndAlso Password.Length > 0))
            End Get
        End Property

    End Class

    Partial Public Class cTimeAttendanceInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out five texts in text slots 1 to 5, then choices and numbers in number slots 1 to
        ''' 7. These are the system choice (1), the time-out (2), the break system choice (3), and
        ''' then the break interval, default break, show-break-after and hours tolerance (4 to 7).
        ''' Flags come from eTAFlags.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddText(3, "Arguments", 3)
            AddText(4, "Clock Off Prompt", 4)
            AddText(5, "API User", 5)
            AddChoice(6, "Time Attendance System", 1, GetType(enumTimeAttendanceSystem))
            AddNumber(7, "Time Out (Seconds)", 2)
            AddChoice(8, "Break System", 3, GetType(enumBreakSystem))
            AddNumber(9, "Break Interval (Minutes)", 4)
            AddNumber(10, "Default Break (Minutes)", 5)
            AddNumber(11, "Show Break After (Minutes)", 6)
            AddNumber(12, "Hours Tolerance", 7)
            SetFlags(GetType(eTAFlags))
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Arguments As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property ClockOffPrompt As String
            Get
                ' The clock-off prompt text from slot 4, returned as entered.
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property APIUser As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property TimeAttendanceSystem As enumTimeAttendanceSystem
            Get
                ' The system choice is number slot 1, which is why TimeOut reads slot 2.
                Return CType(Number(1), enumTimeAttendanceSystem)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        Public ReadOnly Property BreakSystem As enumBreakSystem
            Get
                Return CType(Number(3), enumBreakSystem)
            End Get
        End Property

        Public ReadOnly Property BreakInterval As Integer
            Get
                ' The break interval, default break and show-break-after are minute counts by
                ' their captions, each read with CInt from slots 4 to 6.
                Return CInt(Number(4))
            End Get
        End Property

        Public ReadOnly Property DefaultBreakTime As Integer
            Get
                ' The default break in minutes from slot 5, per the Default Break caption.
                Return CInt(Number(5))
            End Get
        End Property

        Public ReadOnly Property ShowBreakAfterMins As Integer
            Get
                Return CInt(Number(6))
            End Get
        End Property

        Public ReadOnly Property HoursTolerance As Integer
            Get
                ' The hours tolerance from number slot 7, the last number field, converted with
                ' CInt.
                Return CInt(Number(7))
            End Get
        End Property

        Public Function Flag1(ByVal eFlag As eTAFlags) As Boolean
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cTimeServerInterface
        Inherits cBaseInterfaceRec

        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddNumber(2, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cToggleInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, user, password, merchant ref and unit id in text slots 1 to 5 and the
        ''' time-out in number slot 1.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "Merchant Ref", 4)
            AddText(5, "Unit ID", 5)
            AddNumber(6, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property MerchantRef As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property UnitID As String
            Get
                ' The unit id from text slot 5, the last text field.
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cTransactionXMLInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out two destinations side by side: the URL, HTTP header name and header value go in
        ''' text slots 1 to 3 for the first and 4 to 6 for the second. Their time-outs take number
        ''' slots 1 and 2, plus flags from eNumFlags.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL 1", 1)
            AddText(2, "HTTP Header 1", 2)
            AddText(3, "HTTP Value 1", 3, True)
            AddText(4, "URL 2", 4)
            AddText(5, "HTTP Header 2", 5)
            AddText(6, "HTTP Value 2", 6, True)
            AddNumber(7, "Time Out 1 (Seconds)", 1)
            AddNumber(8, "Time Out 2 (Seconds)", 2)
            SetFlags(GetType(eNumFlags))
        End Sub

        Public ReadOnly Property URL_1 As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property HTTPHeader_1 As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property HTTPValue_1 As String
            Get
                ' The value paired with HTTPHeader_1; the second destination's header and value
                ' are in slots 5 and 6.
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property URL_2 As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property HTTPHeader_2 As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property HTTPValue_2 As String
            Get
                Return Text(6)
            End Get
        End Property

        Public ReadOnly Property TimeOut_1 As Integer
            Get
                ' The time-out for the first destination, in number slot 1; TimeOut_2 in slot 2
                ' goes with URL_2.
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property TimeOut_2 As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

        Public Function GetFlag1(ByVal eFlag As eNumFlags) As Boolean
            ' Named GetFlag1 here, where most other records in this file name it Flag1; it checks
            ' the flag the same way.
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cVivaInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, user, password and workstation code in text slots 1 to 4 and the
        ''' time-out in number slot 1. eVivaInterface and eVivaVouchers share this row.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "User Name", 2)
            AddText(3, "Password", 3, True)
            AddText(4, "Workstation Code", 4)
            AddNumber(5, "Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property WorkstationCode As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

    End Class

    Partial Public Class cYOYOInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out the URL, API key and client id in text slots 1 to 3, the time-out in number
        ''' slot 1, and flags from eNumYOYOFlags.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "API Key", 2, True)
            AddText(3, "Client ID", 3)
            AddNumber(4, "Time Out (Seconds)", 1)
            SetFlags(GetType(eNumYOYOFlags))
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property APIKey As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property ClientID As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public Function YoYoFlag(ByVal eFlag As eNumYOYOFlags) As Boolean
            ' Checks a flag of eNumYOYOFlags, the enum registered in the constructor.
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cZapperInterface
        Inherits cBaseInterfaceRec

        ''' <summary>
        ''' Lays out eight texts in text slots 1 to 8: URL, merchant, site, key, secret, image name,
        ''' restaurant name and currency code. The time-out and media number take number slots 1 and
        ''' 2 and the tip option choice (eZapperTipOption) slot 3, with flags from eNumZapperFlags.
        ''' </summary>
        Public Sub New(ByVal eType As eInterfaceType)
            MyBase.New(eType)
            AddText(1, "URL", 1)
            AddText(2, "Merchant ID", 2)
            AddText(3, "Site ID", 3)
            AddText(4, "Key", 4, True)
            AddText(5, "Secret", 5, True)
            AddText(6, "Image Name", 6)
            AddText(7, "Restaurant Name", 7)
            AddText(8, "Currency Code", 8)
            AddNumber(9, "Time Out (Seconds)", 1)
            AddNumber(10, "Media No", 2)
            AddChoice(11, "Tip Option", 3, GetType(eZapperTipOption))
            SetFlags(GetType(eNumZapperFlags))
        End Sub

        Public ReadOnly Property URL As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property MechantID As String
            Get
                ' The merchant id from text slot 2, exposed as MechantID.
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property SiteID As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property Key As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property Secret As String
            Get
                Return Text(5)
            End Get
        End Property

        Public ReadOnly Property ImageName As String
            Get
                Return Text(6)
            End Get
        End Property

        Public ReadOnly Property RestaurantName As String
            Get
                ' The restaurant name from text slot 7; the image name is slot 6.
                Return Text(7)
            End Get
        End Property

        Public ReadOnly Property CurrencyCode As String
            Get
                Return Text(8)
            End Get
        End Property

        Public ReadOnly Property TimeOut As Integer
            Get
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property MediaNo As Integer
            Get
                ' The media number from number slot 2, after the time-out in slot 1.
                Return CInt(Number(2))
            End Get
        End Property

        Public ReadOnly Property TipOption As eZapperTipOption
            Get
                ' CType does not check that the stored number is one of eZapperTipOption's
                ' members.
                Return CType(Number(3), eZapperTipOption)
            End Get
        End Property

        Public Function ZapperFlag(ByVal eFlag As eNumZapperFlags) As Boolean
            ' Checks a flag of eNumZapperFlags, the enum registered in the constructor.
            Return FlagSet(eFlag)
        End Function

    End Class

End Class

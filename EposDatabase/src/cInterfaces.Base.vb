''' <summary>
''' The settings of the till's integrations, one row of the Interfaces table (a cSettingsRec) per
''' interface type, shown on frmInterfaces.
''' </summary>
Partial Public Class cInterfaces
    Inherits cRecordset

    ''' <summary>
    ''' Builds the recordset on the Interfaces table. The program entry and offset column set below
    ''' must agree with the key that each cBaseInterfaceRec uses.
    ''' </summary>
    Public Sub New()
        MyBase.New("Interfaces")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramGlobalServers, .Description = "Interfaces", .SetupForm = "frmInterfaces", .HasOffsets = True, .CanSend = True, .CanAddTo = True})
        ' InterfaceType is the same column that each cBaseInterfaceRec passes to cSettingsRec
        ' along with CInt of its type, so a row's offset here is its interface type number.
        m_szOffsetField = "InterfaceType"
    End Sub

    ''' <summary>The settings of that interface type (a cBaseInterfaceRec kind), or Nothing for a type with no settings.</summary>
    Public Function GetInterFace(ByVal eType As eInterfaceType, Optional ByVal szAppPath As String = "") As Object
        ' Picks the record class for the type, folding alias names onto one type number, and loads
        ' that type's row before handing it back. For a type that NewInterfaceRec does not list,
        ' nothing is loaded and Nothing is returned.
        Dim objRec As cBaseInterfaceRec = NewInterfaceRec(eType)
        If objRec IsNot Nothing Then objRec.Load()
        ' The result is typed As Object, so the caller casts it to the class NewInterfaceRec
        ' chose, e.g. cZapperInterface for eInterfaceType.Zapper.
        Return objRec
    End Function

    ''' <summary>The interface type's name as a title: "eTimeAttendance" gives "Time Attendance".</summary>
    Public Shared Function GetInterfaceDesc(ByVal eType As eInterfaceType) As String
        ' Builds a display title from the enum member's name alone, so renaming an enum member
        ' changes the text shown.
        Dim szName As String = eType.ToString()
        ' Drops a lower-case first letter only when an upper-case letter follows it:
        ' "eTimeAttendance" loses its "e". "e5Loyalty" (digit second) and "eistimeserver"
        ' (lower-case second) keep theirs, and "FLYPay" keeps its "F".
        If szName.Length > 1 AndAlso Char.IsLower(szName(0)) AndAlso Char.IsUpper(szName(1)) Then szName = szName.Substring(1)
        ' Underscores become spaces, then a space goes before each capital that follows a
        ' lower-case letter or digit. "ePOSLink_AcrelecKiosk" gives "POSLink Acrelec Kiosk" (no
        ' space inside the capitals "POSL"), "e5Loyalty" gives "e5 Loyalty" and "INT_PLAYTECHNEON"
        ' gives "INT PLAYTECHNEON". Trim removes any space an underscore left at either end.
        Return System.Text.RegularExpressions.Regex.Replace(szName.Replace("_", " "), "(?<=[a-z0-9])(?=[A-Z])", " ").Trim()
    End Function

    Partial Public Class cBaseInterfaceRec
        Inherits cSettingsRec

        ''' <summary>
        ''' The type this record was built for. Several types share a class (cComoInterface serves
        ''' both eComo and eColloCard), so a subclass can read this to tell which one it holds.
        ''' </summary>
        Protected ReadOnly m_eType As eInterfaceType

        Public Sub New(ByVal eType As eInterfaceType)
            ' Addresses the one row of Interfaces whose InterfaceType column holds this type's
            ' number; the row for eAdyen, for example, is keyed by CInt(eInterfaceType.eAdyen).
            MyBase.New("Interfaces", "InterfaceType", CInt(eType))
            m_eType = eType
        End Sub

        Public Function LoadRecord(ByVal objForm As Form, ByVal eType As eInterfaceType) As Boolean
            Return ShowOnForm()
        End Function

    End Class

    ''' <summary>
    ''' The record for an interface type. The names one integration goes by share one row (the first
    ''' name's); a type with no settings gives Nothing.
    ''' </summary>
    Private Shared Function NewInterfaceRec(ByVal eType As eInterfaceType) As cBaseInterfaceRec
        ' Each Case gathers the names one integration goes by and builds its class with a single
        ' canonical type, so all those names load and save the same row.
        ' GetInterFace(eInterfaceType.Loyalty) and GetInterFace(eInterfaceType.e5Loyalty) both
        ' read the e5Loyalty row. A new alias must join the existing Case; given a Case of its
        ' own, it would get a row of its own.
        Select Case eType
            Case eInterfaceType.e5Loyalty, eInterfaceType.c5LoyaltyInterface, eInterfaceType.e5LoyaltyEngine, eInterfaceType.e5LoyaltyInterface, eInterfaceType.eLoyalty5, eInterfaceType.FiveLoyalty, eInterfaceType.i5Loyalty, eInterfaceType.Loyalty
                Return New c5LoyaltyInterface(eInterfaceType.e5Loyalty)
            Case eInterfaceType.eAdyen
                Return New cAdyen(eInterfaceType.eAdyen)
            Case eInterfaceType.eGuestPay
                Return New cGuestPayInterface(eInterfaceType.eGuestPay)
            ' The three Acrelec kiosk names, including the POS Link one, all share the
            ' eAcrelecKiosk row.
            Case eInterfaceType.eAcrelecKiosk, eInterfaceType.AcrelecKioskInterface, eInterfaceType.ePOSLink_AcrelecKiosk
                Return New cAcrelecKioskInterface(eInterfaceType.eAcrelecKiosk)
            Case eInterfaceType.eAtreemo, eInterfaceType.Atreemo, eInterfaceType.eAtreemoInterface, eInterfaceType.iAtreemo
                Return New cAtreeMoInterface(eInterfaceType.eAtreemo)
            Case eInterfaceType.eComo, eInterfaceType.eComoInterface, eInterfaceType.eInterfaceCOMO, eInterfaceType.iComoVoucher
                Return New cComoInterface(eInterfaceType.eComo)
            ' eColloCard reuses the Como settings layout but keeps its own row, because its type
            ' is passed through unchanged rather than folded onto eComo.
            Case eInterfaceType.eColloCard
                Return New cComoInterface(eInterfaceType.eColloCard)
            Case eInterfaceType.eDrinksExchange, eInterfaceType.DrinksExchange, eInterfaceType.eDrinksExchane
                Return New cDrinkExchangeInterface(eInterfaceType.eDrinksExchange)
            Case eInterfaceType.eEagleEye, eInterfaceType.EagleEye, eInterfaceType.eEagleEyeInterface, eInterfaceType.eit_EagleEye, eInterfaceType.iEagleEye
                Return New cEagleEyeInterface(eInterfaceType.eEagleEye)
            ' Gift cards use the Eagle Eye fields under a separate row, so their credentials can
            ' differ from those of eEagleEye.
            Case eInterfaceType.eEagleEyeGiftCards
                Return New cEagleEyeInterface(eInterfaceType.eEagleEyeGiftCards)
            Case eInterfaceType.eMailOption, eInterfaceType.emailInterface, eInterfaceType.eICMEmail
                Return New ceMailInterface(eInterfaceType.eMailOption)
            Case eInterfaceType.eFishBowl
                Return New cFishBowlInterface(eInterfaceType.eFishBowl)
            Case eInterfaceType.FLYPay
                Return New cFLYPayInterface(eInterfaceType.FLYPay)
            Case eInterfaceType.eGaltatiaCubcardInterface
                Return New cGaltatiaCubcardInterface(eInterfaceType.eGaltatiaCubcardInterface)
            Case eInterfaceType.eGammaRewards, eInterfaceType.GammaV2
                Return New cGammaInterface(eInterfaceType.eGammaRewards)
            Case eInterfaceType.eGenericKiosk, eInterfaceType.eGenericKioskType, eInterfaceType.GenericKioskInterface
                Return New cGenericKioskInterface(eInterfaceType.eGenericKiosk)
            Case eInterfaceType.eGivex, eInterfaceType.eGiveXEx, eInterfaceType.givex
                Return New cGivexInterface(eInterfaceType.eGivex)
            Case eInterfaceType.eGuestVoucher, eInterfaceType.GuestVoucher, eInterfaceType.iGuestVoucher
                Return New cGuestVoucherInterface(eInterfaceType.eGuestVoucher)
            Case eInterfaceType.Huggg, eInterfaceType.HuuuggSolutions
                Return New cHugggInterface(eInterfaceType.Huggg)
            Case eInterfaceType.eiCouponInterface, eInterfaceType.ciCoupon_Rest_API, eInterfaceType.iCoupon, eInterfaceType.iCouponScheme
                Return New ciCouponInterface(eInterfaceType.eiCouponInterface)
            Case eInterfaceType.eKitchenBrains, eInterfaceType.KitchenBrains
                Return New cKitchenBrainsInterface(eInterfaceType.eKitchenBrains)
            Case eInterfaceType.eLiveStoreInterface, eInterfaceType.LiveStore
                Return New cLiveStoreInterface(eInterfaceType.eLiveStoreInterface)
            Case eInterfaceType.ciLogicGroupInterface
                Return New cLogicGroupInterface(eInterfaceType.ciLogicGroupInterface)
            Case eInterfaceType.eLoke, eInterfaceType.LokeInterface, eInterfaceType.LokeService
                Return New cLokeInterface(eInterfaceType.eLoke)
            Case eInterfaceType.MenuManager
                Return New cMenuManagerInterface(eInterfaceType.MenuManager)
            Case eInterfaceType.eNoIPInterface
                Return New cNoIPInterface(eInterfaceType.eNoIPInterface)
            ' MEWS is the one type built on cOLDRoomsInterface.
            Case eInterfaceType.MEWS
                Return New cOLDRoomsInterface(eInterfaceType.MEWS)
            Case eInterfaceType.OrderGenie
                Return New cOrderGenie(eInterfaceType.OrderGenie)
            Case eInterfaceType.ePassBook, eInterfaceType.PassBook
                Return New cPassBookInterface(eInterfaceType.ePassBook)
            Case eInterfaceType.PaydiantQR
                Return New cPaydiantQRScanInterface(eInterfaceType.PaydiantQR)
            Case eInterfaceType.ePaymentSenseCloud, eInterfaceType.ePaymentSenseApi, eInterfaceType.ePaySenseCloud
                Return New cPaymentSenseCloud(eInterfaceType.ePaymentSenseCloud)
            Case eInterfaceType.ePepper, eInterfaceType.enumPepper, eInterfaceType.ePepperInterface, eInterfaceType.ite_Pepper, eInterfaceType.Pepper, eInterfaceType.PepperInterface
                Return New cPepperInterface(eInterfaceType.ePepper)
            ' eElviDor takes the Pepper layout with its own row, as eColloCard does with Como.
            Case eInterfaceType.eElviDor
                Return New cPepperInterface(eInterfaceType.eElviDor)
            Case eInterfaceType.ePlaytechNeon, eInterfaceType.ePlaytechNeonInterface, eInterfaceType.INT_PLAYTECHNEON, eInterfaceType.iPlaytechNeon, eInterfaceType.PLAYTECH_NEON, eInterfaceType.PlaytechNeon
                Return New cPlaytechNeonInterface(eInterfaceType.ePlaytechNeon)
            Case eInterfaceType.eProxyInterface, eInterfaceType.ePROXY
                Return New cProxyInterface(eInterfaceType.eProxyInterface)
            ' Three separate rows share the proxy layout: eProxyInterface (with its alias ePROXY),
            ' ePosUpdate and ePosLinkLiveSupport.
            Case eInterfaceType.ePosUpdate
                Return New cProxyInterface(eInterfaceType.ePosUpdate)
            Case eInterfaceType.ePosLinkLiveSupport
                Return New cProxyInterface(eInterfaceType.ePosLinkLiveSupport)
            Case eInterfaceType.eRetailForce, eInterfaceType.ieRetailForce
                Return New cRetailForceInterface(eInterfaceType.eRetailForce)
            Case eInterfaceType.RippleEffect
                Return New cRippleEffectInterface(eInterfaceType.RippleEffect)
            Case eInterfaceType.eSMSInterface, eInterfaceType.eIConnectSMS
                Return New cSMSInterface(eInterfaceType.eSMSInterface)
            Case eInterfaceType.eSodaVoucher, eInterfaceType.iSoda, eInterfaceType.SodaGiftVouchers
                Return New cSodaVouchersInterface(eInterfaceType.eSodaVoucher)
            Case eInterfaceType.eSteltronic, eInterfaceType.eSteltronicKiosk
                Return New cSteltronicInterface(eInterfaceType.eSteltronic)
            ' eStockNet and RestApi fold onto the eStockLink row, whose addresses
            ' cStockLinkInterface.MakeUrl builds on.
            Case eInterfaceType.eStockLink, eInterfaceType.eStockNet, eInterfaceType.RestApi
                Return New cStockLinkInterface(eInterfaceType.eStockLink)
            Case eInterfaceType.TableCode, eInterfaceType.TableCodeInterface
                Return New cTableCodeInterface(eInterfaceType.TableCode)
            ' Six table reservation names share one row; the Reservation System choice inside that
            ' row says which system is set up.
            Case eInterfaceType.eTableReservation, eInterfaceType.TableResInterface, eInterfaceType.eDMNBookingBooking, eInterfaceType.iiTableRes, eInterfaceType.eResLink, eInterfaceType.eRezlink
                Return New cTableResInterface(eInterfaceType.eTableReservation)
            ' cTabPaymentsInterface serves four rows (TabPaymentsInterface,
            ' TabPaymentsInterfaceV2, ePosLink and ePosLinkV2), each kept under its own number.
            ' Only the first two have aliases folded onto them.
            Case eInterfaceType.TabPaymentsInterface, eInterfaceType.eTAB_Payments
                Return New cTabPaymentsInterface(eInterfaceType.TabPaymentsInterface)
            Case eInterfaceType.TabPaymentsInterfaceV2, eInterfaceType.eTAB_PaymentsV2
                Return New cTabPaymentsInterface(eInterfaceType.TabPaymentsInterfaceV2)
            Case eInterfaceType.ePosLink
                Return New cTabPaymentsInterface(eInterfaceType.ePosLink)
            Case eInterfaceType.ePosLinkV2
                Return New cTabPaymentsInterface(eInterfaceType.ePosLinkV2)
            Case eInterfaceType.eThankQ, eInterfaceType.eThankQInterface
                Return New cThankQInterface(eInterfaceType.eThankQ)
            Case eInterfaceType.eTimeAttendance, eInterfaceType.eTimeAttendanceInterface, eInterfaceType.TimeAttendance
                Return New cTimeAttendanceInterface(eInterfaceType.eTimeAttendance)
            Case eInterfaceType.eTimeServer, eInterfaceType.eistimeserver, eInterfaceType.TimeSync
                Return New cTimeServerInterface(eInterfaceType.eTimeServer)
            Case eInterfaceType.eToggle, eInterfaceType.eToggleInterface, eInterfaceType.Toggle
                Return New cToggleInterface(eInterfaceType.eToggle)
            Case eInterfaceType.eTransactionXML, eInterfaceType.eXMLSender
                Return New cTransactionXMLInterface(eInterfaceType.eTransactionXML)
            Case eInterfaceType.eVivaInterface, eInterfaceType.eVivaVouchers
                Return New cVivaInterface(eInterfaceType.eVivaInterface)
            Case eInterfaceType.eYOYOInterface, eInterfaceType.YOYO, eInterfaceType.YOYOInterface
                Return New cYOYOInterface(eInterfaceType.eYOYOInterface)
            Case eInterfaceType.eZapperWebInterface, eInterfaceType.Zapper, eInterfaceType.ZapperInterface
                Return New cZapperInterface(eInterfaceType.eZapperWebInterface)
        End Select
        ' Reached for any type that no Case lists. GetInterFace then returns Nothing without
        ' loading anything, so callers must check before casting.
        Return Nothing
    End Function

End Class

Public Class cInterfaces

    Public Class cAtreeMoInterface
    End Class

    Public Class cBaseInterfaceRec
    End Class

    Public Class cDrinkExchangeInterface
    End Class

    Public Class cFishBowlInterface
    End Class

    Public Class cLokeInterface
    End Class

    Public Class cNoIPInterface

        Public Enum eNoIPSystem
            eDynDNS
            ehe_net_IPv4
            eNO_IPSystem
            eNot_Defined
        End Enum

    End Class

    Public Class cPepperInterface

        Public Enum eNumAutoApplyMetods
            AddItem
            eActivate
            eAlwaysApply
            eAutoApplyBasedOnOffer
            eNeverApply
            eSubTotal
            SubTotal
        End Enum

    End Class

    Public Class cRetailForceInterface

        Public Enum eIdentificationType
            eTaxNumber
            eVatNumber
        End Enum

    End Class

    Public Class cSMSInterface

        Public Enum eTextService
            eComAPI
            eEposManager
            eTextLocal
        End Enum

    End Class

    Public Class cSodaVouchersInterface

        Public Enum eEnviroment
            Live
            Playpen
            QA
        End Enum

    End Class

    Public Class cStockLinkInterface

        Public Enum UrlType
            EposManager
            eWebSocket
            OrdersApi
            PosServicesApi
            Service
            StockNetApi
        End Enum

    End Class

    Public Class cTableResInterface

        Public Enum enumLoyaltySystem
            eNone
            None
            enumAtreemo
        End Enum

        Public Enum enumReservationInterface
            eNone
            alchemy
            DESIGNMYNIGHT
            dmn
            eDesignMyNight
            eDMNRes
            eEpos
            eInternal
            eMatrixReservations
            eMiniPC
            eMyCheck
            eMyCheckCloud
            eNewEposRes
            eNoInterface
            enumResyLink
            ePlanday
            eQueueBuster_TCP
            eRCloud
            eRCloudExchange
            eRCloudJSON
            eRCloudRes
            eResDiary
            eResDiaryWeb
            eRestaurantCo
            eRestaurantDiary
            eRestaurantSquare
            eResult
            eRtouches
            eThirdPartyInterface
            eZentavio
            eZonalBookingProtocol
            iiDirect
            iiOpenTable
            iiStartTimes
            iiTableRes
            MYCHECK
            NoInterface
            PARS_TS
            RCLOUD
            rcloudv4
            rcloudv5
            StockNetReservation
            tblNone
        End Enum

    End Class

    Public Class cTabPaymentsInterface
    End Class

    Public Class cTimeAttendanceInterface
    End Class

    Public Class cZapperInterface

        Public Enum eZapperTipOption
            eNone
            eAt10Percent
            eAt12And5Percent
            eAt15Percent
            eAt17And5Percent
            eAt18Percent
            eAt20Percent
        End Enum

    End Class

End Class

Namespace AdapterInfo

    Public Class IPInfo

        Public Class cInterfaceInfoRec

            Public Enum eOperationalStatus
                Operational
            End Enum

        End Class

        Public Class cIPInfoRec
        End Class

    End Class

End Namespace

Public Class cThemes

    Public Class cControlRec

        Public Enum eTable
            eConfig
            eGlobalOptions
            eTable1
        End Enum

    End Class

    Public Class cThemeRec
    End Class

End Class

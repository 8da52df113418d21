''' <summary>
''' Installs a piece of third-party software the till needs (remote access, card-terminal services).
''' </summary>
Public Class frmInstallSoftware
    Inherits Form

    Public Enum eInstallType
        eAccessTeamviewer
        eWorldPayFixedPed
        eWorldPayAtTable
        ePayScenceV1
        eGuardianService
    End Enum

End Class

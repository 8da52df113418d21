''' <summary>The printer control flags of a PLU, sales group, major or primary group (their PrinterFlags column).</summary>
Public Class cPrinterControlFlags

    ''' <summary>
    ''' The low four bits apply to a normal line, and the high four apply to the same line printed
    ''' as a condiment; each high bit is its low partner times 16.
    ''' </summary>
    <Flags> Public Enum eFlags
        PrintDblHeight = 1
        PrintDblWidth = 2
        PrintInRedOnKP = 4
        PrintInBoldOnKP = 8
        PrintDblHeightWhenCondiment = 16
        PrintDblWidthWhenCondiment = 32
        PrintInRedOnKPWhenCondiment = 64
        PrintInBoldOnKPWhenCondiment = 128
    End Enum

    ''' <summary>
    ''' Flag holds the raw PrinterFlags value, and every property tests it when read, so a change to
    ''' Flag shows at once.
    ''' </summary>
    Public Flag As Long

    ''' <summary>The flags' names, bit 1 first, for a flags control.</summary>
    Public Shared ReadOnly Descriptions() As String = {"Print Double Height", "Print Double Width", "Print In Red On KP", "Print In Bold On KP",
        "Print Double Height When Condiment", "Print Double Width When Condiment", "Print In Red On KP When Condiment", "Print In Bold On KP When Condiment"}

    ''' <summary>
    ''' The default of 0 leaves every property False.
    ''' </summary>
    Public Sub New(Optional ByVal lFlag As Long = 0)
        Flag = lFlag
    End Sub

    ''' <summary>
    ''' True when any bit of eFlag is set in Flag; for example, Flag = 20 (16 + 4) makes only
    ''' PrintInRedOnKP and PrintDblHeightWhenCondiment True.
    ''' </summary>
    Private Function IsSet(ByVal eFlag As eFlags) As Boolean
        Return (Flag And eFlag) <> 0
    End Function

    Public ReadOnly Property PrintDblHeight As Boolean
        Get
            Return IsSet(eFlags.PrintDblHeight)
        End Get
    End Property

    Public ReadOnly Property PrintDblWidth As Boolean
        Get
            Return IsSet(eFlags.PrintDblWidth)
        End Get
    End Property

    Public ReadOnly Property PrintInRedOnKP As Boolean
        Get
            Return IsSet(eFlags.PrintInRedOnKP)
        End Get
    End Property

    Public ReadOnly Property PrintInBoldOnKP As Boolean
        Get
            Return IsSet(eFlags.PrintInBoldOnKP)
        End Get
    End Property

    Public ReadOnly Property PrintDblHeightWhenCondiment As Boolean
        Get
            Return IsSet(eFlags.PrintDblHeightWhenCondiment)
        End Get
    End Property

    Public ReadOnly Property PrintDblWidthWhenCondiment As Boolean
        Get
            Return IsSet(eFlags.PrintDblWidthWhenCondiment)
        End Get
    End Property

    Public ReadOnly Property PrintInRedOnKPWhenCondiment As Boolean
        Get
            Return IsSet(eFlags.PrintInRedOnKPWhenCondiment)
        End Get
    End Property

    Public ReadOnly Property PrintInBoldOnKPWhenCondiment As Boolean
        Get
            Return IsSet(eFlags.PrintInBoldOnKPWhenCondiment)
        End Get
    End Property

End Class

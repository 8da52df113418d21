''' <summary>
''' The site's global settings, one row of the GlobalSettings table (a cSettingsRec) per kind of
''' settings, shown on frmGlobalSettings. The names one kind goes by share its row.
''' </summary>
Partial Public Class cGlobalSettings
    Inherits cRecordset

    Public Sub New()
        ' Every kind of settings lives in this one table, so the offset field is SettingsType and
        ' a kind's number picks its row.
        MyBase.New("GlobalSettings")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramGlobalSettings, .Description = "Global Settings", .SetupForm = "frmGlobalSettings", .HasOffsets = True, .CanSend = True, .CanAddTo = True})
        m_szOffsetField = "SettingsType"
    End Sub

    ''' <summary>The settings of that kind (a cBaseGlobalSettingsRec kind), or Nothing for a kind with no settings.</summary>
    Public Function GetInterFace(ByVal eType As eGlobalSettingsType) As Object
        ' Only four kinds get a record, and Load reads its row. eAuditRoll, eTouchScreen and
        ' eWebFilters fall through and return Nothing without touching the database. An alias such
        ' as eCurrencySettings has the value 1, so it takes the Currency case.
        Dim objRec As cBaseGlobalSettingsRec = Nothing
        Select Case eType
            Case eGlobalSettingsType.Currency
                objRec = New cCurrencySettings(eGlobalSettingsType.Currency)
            Case eGlobalSettingsType.eRearDisplay
                objRec = New cRearDisplaySettings(eGlobalSettingsType.eRearDisplay)
            Case eGlobalSettingsType.eCashDrawer
                objRec = New cCashDrawerSettings(eGlobalSettingsType.eCashDrawer)
            Case eGlobalSettingsType.eScreenSaver
                objRec = New cScreenSaverSettings(eGlobalSettingsType.eScreenSaver)
        End Select
        If objRec IsNot Nothing Then objRec.Load()
        Return objRec
    End Function

    ''' <summary>The kind's name as a title: "eRearDisplaySettings" gives "Rear Display Settings".</summary>
    Public Shared Function GetInterfaceDesc(ByVal eType As eGlobalSettingsType) As String
        Dim szName As String = eType.ToString()
        ' One leading lower-case letter is dropped only when a capital follows it. So
        ' "eRearDisplaySettings" becomes "RearDisplaySettings", while "gsCurrenciesSetting" and
        ' "IFRS" keep their first letter.
        If szName.Length > 1 AndAlso Char.IsLower(szName(0)) AndAlso Char.IsUpper(szName(1)) Then szName = szName.Substring(1)
        ' Underscores turn into spaces first. The lookarounds then insert a space, without
        ' consuming a character, wherever a capital follows a lower-case letter or digit. So
        ' "RearDisplaySettings" gives "Rear Display Settings", "gsCurrenciesSetting" gives "gs
        ' Currencies Setting", and "IFRS" stays whole. Trim removes the spaces an edge underscore
        ' leaves.
        Return System.Text.RegularExpressions.Regex.Replace(szName.Replace("_", " "), "(?<=[a-z0-9])(?=[A-Z])", " ").Trim()
    End Function

    Partial Public Class cBaseGlobalSettingsRec
        Inherits cSettingsRec

        Public Sub New(ByVal eType As eGlobalSettingsType)
            ' The row is chosen by SettingsType equal to the kind's number, so Currency reads the
            ' row with SettingsType 1 and eScreenSaver the row with 4.
            MyBase.New("GlobalSettings", "SettingsType", CInt(eType))
        End Sub

        Public Function LoadRecord(ByVal objForm As Form, ByVal lOffset As Long) As Boolean
            ' The result comes straight from ShowOnForm.
            Return ShowOnForm()
        End Function

    End Class

    Partial Public Class cCurrencySettings
        Inherits cBaseGlobalSettingsRec

        Public Sub New(ByVal eType As eGlobalSettingsType)
            MyBase.New(eType)
            ' For texts the first and last arguments match, and Text(n) below reads that number:
            ' Text(1) is the base currency.
            AddText(1, "Base Currency", 1)
            AddText(2, "Currency Symbol", 2)
        End Sub

        ''' <summary>The site's currency code: "GBP".</summary>
        Public ReadOnly Property BaseCurrency As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property CurrencySymbol As String
            Get
                Return Text(2)
            End Get
        End Property

        ''' <summary>The symbol as amounts are written after it: a symbol of more than one letter ("CHF") takes a space.</summary>
        Public ReadOnly Property CurrencySymbolFormatted As String
            Get
                ' A symbol longer than one character gets a trailing space so the amount doesn't
                ' run into it: "CHF" gives "CHF 12.50" while "£" gives "£12.50". An empty symbol
                ' stays empty.
                If CurrencySymbol.Length > 1 Then Return CurrencySymbol & " "
                Return CurrencySymbol
            End Get
        End Property

    End Class

    Partial Public Class cRearDisplaySettings
        Inherits cBaseGlobalSettingsRec

        Public Sub New(ByVal eType As eGlobalSettingsType)
            MyBase.New(eType)
            AddText(1, "Rear Message 1", 1)
            AddText(2, "Rear Message 2", 2)
            AddText(3, "Terminal Locked Message 1", 3)
            AddText(4, "Terminal Locked Message 2", 4)
            ' Numbers keep their own count. The last argument, 1 or 2, is what Number(1) and
            ' Number(2) read below, while the first argument carries on after the four texts.
            AddNumber(5, "Rear LCD Items", 1)
            AddNumber(6, "Picture Delay (Seconds)", 2)
        End Sub

        Public ReadOnly Property RearMessage1 As String
            Get
                Return Text(1)
            End Get
        End Property

        Public ReadOnly Property RearMessage2 As String
            Get
                Return Text(2)
            End Get
        End Property

        Public ReadOnly Property TerminalLockedMessage1 As String
            Get
                Return Text(3)
            End Get
        End Property

        Public ReadOnly Property TerminalLockedMessage2 As String
            Get
                Return Text(4)
            End Get
        End Property

        Public ReadOnly Property RearLCDItems As Integer
            Get
                ' CInt rounds any fraction to the nearest whole number, halves to even, and fails
                ' on a value outside the Integer range.
                Return CInt(Number(1))
            End Get
        End Property

        Public ReadOnly Property RearScreenPictureDelay As Integer
            Get
                Return CInt(Number(2))
            End Get
        End Property

    End Class

    Partial Public Class cCashDrawerSettings
        Inherits cBaseGlobalSettingsRec

        Public Sub New(ByVal eType As eGlobalSettingsType)
            MyBase.New(eType)
            ' The flag set is the eCashDrawerFlags enum declared alongside this class. Each flag
            ' is one bit of the row, for example ShowChangeDialog is 8.
            SetFlags(GetType(eCashDrawerFlags))
        End Sub

        Public Function CashDrawerFlags(ByVal eFlag As eCashDrawerFlags) As Boolean
            ' Tests a single member, so passing a combined value such as 3 asks about more than
            ' one bit at once.
            Return FlagSet(eFlag)
        End Function

    End Class

    Partial Public Class cScreenSaverSettings
        Inherits cBaseGlobalSettingsRec

        Public Sub New(ByVal eType As eGlobalSettingsType)
            MyBase.New(eType)
            ' The only number of this kind, and it is read back as Number(1) by
            ' ScreenSaverTimeout.
            AddNumber(1, "Screen Saver Time Out (Seconds)", 1)
        End Sub

        Public ReadOnly Property ScreenSaverTimeout As Integer
            Get
                ' Same CInt rounding as the rear display numbers: a stored 30.5 reads as 30.
                Return CInt(Number(1))
            End Get
        End Property

    End Class

End Class

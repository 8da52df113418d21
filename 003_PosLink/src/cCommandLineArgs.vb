' Parses the program's command line into a fixed table of known switches, which callers then query
' by enum value. The constructor builds the table of cArg entries and reads the raw argument text.
' It splits that text at switch markers with a regular expression, then marks each recognised
' switch as selected and stores the words after it as its value. Selected and Data only read that
' table afterwards, so all parsing happens once, during construction. When the "?" switch is
' present the constructor also shows a modal help box listing the switches, and HelpShown reports
' that this happened.
Imports System.Text.RegularExpressions

Public Class cCommandLineArgs

    ''' <summary>
    ''' Values identify switches separately from their text. eUnknown has no table entry, so
    ''' Selected and Data return False and an empty string for it.
    ''' </summary>
    Public Enum eCommandArg

        eUnknown = 0
        eRunInWindow
        eGetDemo
        eShowConfig
        eDropSales
        eFixSuspectDB
        eDropTable
        eShowHelp
        eRebuildMaster
        eShinkDatabase
        eSQLSelectServer
        eExecSql
        eSetWidth
        eSetHeight
        eNoPopup
        eNoBackup
        eClearAllTracks
    End Enum


    ''' <summary>
    ''' One known switch. Its enum type, upper-case name and help text are set once in the
    ''' constructor, while Selected and Data are filled in by the parent's constructor when the
    ''' switch appears on the command line.
    ''' </summary>
    Public Class cArg

        Private m_eType As eCommandArg
        Private m_szData As String = String.Empty
        Private m_szCommand As String = String.Empty
        Private m_bSelected As Boolean = False
        Private m_szHelpText As String = String.Empty

        Public ReadOnly Property HelpText() As String
            Get
                Return m_szHelpText
            End Get
        End Property


        Public Property Selected() As Boolean
            Get
                Return m_bSelected
            End Get
            Set(ByVal Value As Boolean)
                m_bSelected = Value
            End Set
        End Property

        Public Property Type() As eCommandArg
            Get
                Return m_eType
            End Get
            Set(ByVal Value As eCommandArg)
                m_eType = Value
            End Set
        End Property


        Public Property Data() As String
            Get
                Return m_szData
            End Get
            Set(ByVal Value As String)
                m_szData = Value
            End Set
        End Property


        Public ReadOnly Property Command() As String
            Get
                Return m_szCommand
            End Get
        End Property

        Public Sub New(ByVal eType As eCommandArg, ByVal szCommand As String, ByVal szHelpText As String)
            MyBase.New()
            m_eType = eType
            m_szCommand = szCommand
            m_szHelpText = szHelpText
        End Sub

    End Class

#Region "Private Member Variables"

    ''' <summary>
    ''' Table of cArg entries. Its order decides the order the help box lists switches in, and the
    ''' first entry whose name matches is the one that gets selected.
    ''' </summary>
    Private m_arrCommands As ArrayList = New ArrayList()

    ''' <summary>
    ''' Set only when "?" was parsed, which is also the only condition for showing the help box.
    ''' </summary>
    Private m_bHelpShown As Boolean = False

#End Region

#Region "Methods"

    Public Sub New()
        ' Command Line Args

        m_bHelpShown = False

        m_arrCommands.Clear()
        m_arrCommands.Add(New cArg(eCommandArg.eDropSales, "DROPSALES", "Removes ALL Data From The Sales Table And Recreates The Table"))
        m_arrCommands.Add(New cArg(eCommandArg.eFixSuspectDB, "SUSPECT", "Fixes The Database If In Suspect Mode"))
        m_arrCommands.Add(New cArg(eCommandArg.eRunInWindow, "WINDOWMODE", "Runs PosLink In Window Mode Not Full Screen"))
        m_arrCommands.Add(New cArg(eCommandArg.eGetDemo, "GETDEMO", "Installs The Demo Program"))
        m_arrCommands.Add(New cArg(eCommandArg.eDropTable, "DROP", "Drops A Specified Table"))
        m_arrCommands.Add(New cArg(eCommandArg.eShowConfig, "CONFIG", "Displays The Terminal Config Screen At Startup"))
        ' Empty help text keeps this switch itself out of the help listing.
        m_arrCommands.Add(New cArg(eCommandArg.eShowHelp, "?", ""))
        m_arrCommands.Add(New cArg(eCommandArg.eRebuildMaster, "REBUILDMASTER", "Rebuilds The Tracking Master Database From The Track Files"))
        m_arrCommands.Add(New cArg(eCommandArg.eShinkDatabase, "SHRINK", "Shrinks Database"))
        m_arrCommands.Add(New cArg(eCommandArg.eSQLSelectServer, "SQL", "Config Sql Database"))
        m_arrCommands.Add(New cArg(eCommandArg.eExecSql, "EXECSQL", "Execute Sql Command"))
        m_arrCommands.Add(New cArg(eCommandArg.eSetWidth, "WIDTH", "Set Window Width ie: -WIDTH 500"))
        m_arrCommands.Add(New cArg(eCommandArg.eSetHeight, "HEIGHT", "Set Window Height ie: -HEIGHT 500"))
        m_arrCommands.Add(New cArg(eCommandArg.eNoPopup, "NOPOPUP", "No popups on boot"))
        m_arrCommands.Add(New cArg(eCommandArg.eNoBackup, "NOBACKUP", "No Backup on EOD"))
        m_arrCommands.Add(New cArg(eCommandArg.eClearAllTracks, "CLEARALLTRACKS", "Clear All Tracks"))

        Dim szArg As String

        ' Either character starts a new switch only where it begins a word and is followed by a
        ' known switch name; elsewhere it stays inside the value.
        szArg = "-/"

        Dim szParams As String = String.Empty

        Dim args As String()

        Try
            ' Command() returns the argument text after the program name; any failure is treated
            ' as no arguments.
            szParams = Microsoft.VisualBasic.Command()
        Catch objExcept As Exception
            szParams = String.Empty
        End Try

        ' When that text is empty, the CommandLineArgs entries are joined with single spaces so
        ' the same splitting applies to them.
        If szParams.Length = 0 AndAlso Not CommandLineArgs Is Nothing Then
            Dim singleArg As String

            For Each singleArg In CommandLineArgs
                If szParams.Length > 0 Then
                    szParams = szParams & " "
                End If
                szParams = szParams & singleArg
            Next

        End If

        If szParams.Length > 0 Then
            ' For "-WIDTH 500 /nobackup" this gives "", "WIDTH 500" and "nobackup"; the empty
            ' first part is skipped below.
            Dim szNames As String = String.Empty
            For Each nameArg As cArg In m_arrCommands
                ' Escaping is needed because "?" is a regex quantifier. The loop leaves a leading
                ' "|", which Substring(1) removes.
                szNames = szNames & "|" & Regex.Escape(nameArg.Command)
            Next
            ' The marker and the whitespace before it are consumed, while the lookahead keeps the
            ' name, which must be followed by whitespace or the end. So "-DROPSALES" is never
            ' taken as DROP, and "-DROPX" does not split at all. Any text before the first switch
            ' becomes its own part and is matched like a command, so unrecognised leading text is
            ' ignored.
            args = Regex.Split(szParams, "(?:^|\s)[" & szArg & "](?=(?:" & szNames.Substring(1) & ")(?:\s|$))", RegexOptions.IgnoreCase)
        End If

        ' args stays Nothing when there was no argument text, which skips parsing entirely.
        If args Is Nothing = False AndAlso args.Length >= 0 Then

            Dim szParam As String
            Dim szCommand As String
            Dim szData As String
            Dim bFound As Boolean = False
            Dim cmd As cArg

            For Each szParam In args

                szCommand = String.Empty
                szData = String.Empty

                If Not szParam Is Nothing AndAlso szParam.Length > 0 Then

                    ' The first word is the switch and the remaining words form its value, so
                    ' "DROP sales x" gives command "DROP" and data "sales x".
                    Dim p() As String = szParam.Split(" "c)

                    If Not p Is Nothing Then
                        Try
                            ' Upper-casing makes matching case-insensitive against the upper-case
                            ' names; the value keeps its case.
                            szCommand = p(0).ToUpper
                        Catch objExcept As Exception

                        End Try
                        ' Each later word is appended with a trailing space that is trimmed below.
                        ' A run of spaces produces empty words, so "WIDTH  500" still yields data
                        ' "500", while inner spaces within a value survive.
                        If p.Length > 1 Then
                            Try
                                Dim i As Int32
                                For i = 1 To p.Length - 1
                                    szData = szData & p(i) & " "
                                Next
                            Catch objExcept As Exception
                            End Try
                        End If
                    End If

                    szCommand = szCommand.Trim
                    szData = szData.Trim

                    bFound = False
                    ' A switch given twice stays selected and keeps the value of its last
                    ' occurrence. A command that matches no entry changes nothing.
                    For Each cmd In m_arrCommands
                        If cmd.Command = szCommand Then
                            cmd.Selected = True
                            cmd.Data = szData
                            bFound = True
                            If cmd.Type = eCommandArg.eShowHelp Then
                                m_bHelpShown = True
                                Exit For
                            Else
                                Exit For
                            End If
                        End If
                    Next


                End If

            Next

        End If

        If m_bHelpShown Then

            Dim szHelpText As String = String.Empty

            ' Each line reads like "-SHRINK  Shrinks Database", in table order.
            For Each commandArg As cArg In m_arrCommands
                If commandArg.HelpText.Length > 0 Then
                    szHelpText = szHelpText & "-" & commandArg.Command & "  " & commandArg.HelpText & vbCrLf
                End If
            Next

            If szHelpText.Length > 0 Then
                ' MsgBox is modal, so construction does not finish until the user dismisses the
                ' box.
                MsgBox(szHelpText, MsgBoxStyle.OkOnly, "Command Args")
            End If

        End If

    End Sub

    ReadOnly Property HelpShown() As Boolean
        Get
            Return m_bHelpShown
        End Get
    End Property


    ''' <summary>
    ''' Linear search by enum type; returns False when the switch was absent or has no table entry.
    ''' </summary>
    Public Function Selected(ByVal eArg As eCommandArg) As Boolean
        Dim arg As cArg
        For Each arg In m_arrCommands
            If arg.Type = eArg Then
                Return arg.Selected
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the raw words that followed the switch, so "-WIDTH 500" gives the string "500".
    ''' Returns an empty string when the switch was absent, had no words after it, or has no entry.
    ''' </summary>
    Public Function Data(ByVal eArg As eCommandArg) As String

        Dim arg As cArg

        For Each arg In m_arrCommands
            If arg.Type = eArg Then
                Return arg.Data
            End If
        Next


        Return String.Empty
    End Function

#End Region

End Class

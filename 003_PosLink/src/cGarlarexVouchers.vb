Imports EposDatabase
''' <summary>
''' Class holds a list of voucher PLU numbers linked to a qrcoded ticket number. 
''' </summary>
Public Class cGarlarexVouchers

    ''' <summary>
    ''' A HT of VoucherPLU in Garlarex labels with a plu no
    ''' to qrcode reference.
    ''' </summary>
    Private m_arrPlus As Hashtable = New Hashtable
    ''' <summary>
    ''' Garlarex Printer No 
    ''' </summary>
    Private m_lPrinterNo As Long
    ''' <summary>
    ''' List of Garlarex commands to send to the garlarex to set it up for a voucher
    ''' </summary>
    Private m_arrCommands As New ArrayList
    ''' <summary>
    ''' Collection of user prompts for the garlarex label
    ''' </summary>
    Private m_arrUserPrompt As New Hashtable

    ''' <summary>
    ''' Array of retreivable user prompts
    ''' </summary>
    Public ReadOnly Property GetPrompts() As Hashtable
        Get
            Return m_arrUserPrompt
        End Get
    End Property
    ''' <summary>
    ''' Sets a user prompt to garlarex
    ''' </summary>
    ''' <param name="iPos">Position 1-5 usually but will allow higher</param>
    ''' <param name="value">Prompt to be displayed</param>
    Public Sub SetUserPrompt(ByVal iPos As Integer, ByVal value As String)
        ' Hashtable.Add throws on an existing key, so the old prompt is removed first. A later
        ' PROMPT line with the same number replaces the earlier one.
        If m_arrUserPrompt.ContainsKey(iPos) Then
            m_arrUserPrompt.Remove(iPos)
        End If
        ' Keys are boxed Integer values, so callers reading GetPrompts must look them up with an
        ' Integer, not a Long.
        m_arrUserPrompt.Add(iPos, value)
    End Sub
    ''' <summary>
    ''' Get the garlarex printer no
    ''' </summary>
    Public ReadOnly Property PrinterNo() As Long
        Get
            PrinterNo = m_lPrinterNo
        End Get
    End Property

    ''' <summary>
    ''' Array of Garlarex commands
    ''' </summary>
    Public ReadOnly Property PrintCommands() As ArrayList
        Get
            Return m_arrCommands
        End Get
    End Property

    ''' <summary>
    ''' Get the Voucher PLUNo
    ''' </summary>
    Public Function GetPLUVoucher(ByVal lPluNo As Long) As cVoucherPLU
        ' Keys are stored as Long, so every PLU inside a loaded range finds the same shared
        ' cVoucherPLU. A PLU that is not listed returns Nothing.
        If m_arrPlus.ContainsKey(lPluNo) Then
            GetPLUVoucher = CType(m_arrPlus(lPluNo), cVoucherPLU)
        Else
            GetPLUVoucher = Nothing
        End If
    End Function

    ''' <summary>
    ''' Class hold the relationship between a voucher PLU and a real PLU
    ''' </summary>
    Public Class cVoucherPLU
        Public m_lPluNoFrom As Long
        Public m_lPluNoTo As Long
        Public m_lVoucherPLU As Long
        Private m_szTicketType As String
        ''' <summary>
        ''' One or more character ticketTypeSwitch
        ''' </summary>
        Public Property TicketType() As String
            Get
                ' Never returns Nothing. An unset ticket type reads as an empty string.
                Return IIf(m_szTicketType Is Nothing, String.Empty, m_szTicketType)
            End Get
            Set(ByVal value As String)
                m_szTicketType = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Load the GarlarexLabels.txt file from the app directory
    ''' </summary>
    ''' <param name="szAppPath">PosLink Directory</param>
    ''' <returns>True if file exists </returns>
    ''' <remarks>The file is text and items are separated by commas. The file is used to assist when 
    ''' processing keyboard button pressed. The file should be located in the \PosLink directory.
    ''' PRINTER,printer no
    ''' PROMPT,prompt text,prompt no (treated as 1 if omitted)
    ''' PRINTCMD,command passed straight to the garlarex
    ''' PLU,plu no (can use a plu range 1001-1002),voucher plu no,ticket type
    ''' </remarks>
    Public Function LoadFile(ByVal szAppPath As String) As Boolean
        Dim szFile As String
        Dim rsFile As IO.StreamReader
        Dim szLine As String
        Dim szParam() As String
        Dim szPlus() As String
        Dim lPluno As Long
        Dim lPluFrom As Long
        Dim lPluto As Long
        Dim lVoucherPLU As Long
        Dim iPromptNo As Integer
        Dim szTicketType As String
        Dim szCommand As String


        ' These are reset before checking for the file, so a missing file leaves printer 0 and no
        ' PLU links. Prompts and commands are kept from any earlier call.
        m_lPrinterNo = 0
        m_arrPlus.Clear()

        szFile = szAppPath & "GarlarexLabels.txt"
        ' This is True once the file opens, even if no line in it is valid.
        LoadFile = False
        If cUtilities.FileExists(szFile) = True Then
            rsFile = cUtilities.OpenFileStreamReader(szFile)
            If rsFile Is Nothing = False Then
                szLine = (String.Empty)
                LoadFile = True
                'Read each line of the file 
                While Not szLine Is Nothing
                    ' ReadLine returns Nothing at end of file, which ends the loop. Blank lines
                    ' are skipped.
                    szLine = rsFile.ReadLine
                    If szLine Is Nothing = False AndAlso szLine.Length > 0 Then

                        'Seperate the parameters
                        szParam = szLine.Split(",")

                        'Make sure there is something there
                        If szParam.Length >= 1 Then
                            ' Keywords match in any case, but each keyword expects an exact field
                            ' count, so a line with extra commas is ignored. Prompt text therefore
                            ' cannot contain a comma.
                            Select Case szParam(0).ToUpper
                                Case "PRINTER"
                                    'Work out the printer no no
                                    If szParam.Length = 2 Then
                                        'We have a printer no
                                        m_lPrinterNo = cUtilities.StringToLong(szParam(1))
                                    End If
                                Case "PROMPT"
                                    'Set up the prompts
                                    If szParam.Length = 2 Then
                                        'we have a prompt without a prompt no treat it as 1
                                        SetUserPrompt(1, cUtilities.StringtoString(szParam(1)))
                                    ElseIf szParam.Length = 3 Then
                                        'We have a prompt with a prompt number
                                        iPromptNo = cUtilities.StringToInt(szParam(2))
                                        ' A prompt number of zero or below is ignored.
                                        If iPromptNo > 0 Then
                                            SetUserPrompt(iPromptNo, cUtilities.StringtoString(szParam(1)))
                                        End If
                                    End If
                                Case "PRINTCMD"
                                    'not broken down as passed straight to garlarex
                                    '9 characters omitted at the start
                                    szCommand = Mid(szLine, 10)
                                    If szCommand.Length > 0 Then
                                        m_arrCommands.Add(szCommand)
                                    End If
                                Case "PLU"
                                    'Load the plus here
                                    'There are three fields the plu no, the relating voucher plu no and the ticket type
                                    If szParam.Length = 4 Then
                                        ' For example, "1001-1003" links 1001, 1002 and 1003 to
                                        ' one cVoucherPLU, and a single number gives a range of
                                        ' one. Only the first two parts of the split are used.
                                        szPlus = szParam(1).Split("-")
                                        lPluFrom = 0
                                        lPluto = 0
                                        lVoucherPLU = cUtilities.StringToLong(szParam(2))
                                        szTicketType = cUtilities.StringtoString(szParam(3))
                                        If lVoucherPLU > 0 Then
                                            If szPlus.Length = 1 Then
                                                lPluFrom = cUtilities.StringToLong(szPlus(0))
                                                lPluto = lPluFrom
                                            Else
                                                lPluFrom = cUtilities.StringToLong(szPlus(0))
                                                lPluto = cUtilities.StringToLong(szPlus(1))
                                            End If
                                            ' A zero from or to value skips the line. If from is
                                            ' above to, the loop adds nothing.
                                            If lPluFrom > 0 AndAlso lPluto > 0 Then
                                                Dim oVoucherPLU As New cVoucherPLU
                                                oVoucherPLU.m_lPluNoFrom = lPluFrom
                                                oVoucherPLU.m_lPluNoTo = lPluto
                                                oVoucherPLU.m_lVoucherPLU = lVoucherPLU
                                                oVoucherPLU.TicketType = szTicketType
                                                For lPluno = lPluFrom To lPluto
                                                    ' The first line that links a PLU wins, and later
                                                    ' lines covering it are skipped. This is unlike
                                                    ' PROMPT and PRINTER, where the last line wins.
                                                    If m_arrPlus.ContainsKey(lPluno) = False Then
                                                        m_arrPlus.Add(lPluno, oVoucherPLU)
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                End While
            End If
            cUtilities.CloseStreamReader(rsFile)
        End If
    End Function
End Class

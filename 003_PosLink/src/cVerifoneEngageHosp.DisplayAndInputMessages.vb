' Builds the JSON text for Verifone Engage display and input requests, and holds the start of a
' per-connection session object. cVerifoneDisplayMessage collects plain lines, and its JSONString
' wraps them in a DisplaySaleToPOIRequest with fixed header values. cVerifoneInputMessage does the
' same for an InputSaleToPOIRequest, and the last Add call it received decides its output format
' and input command. Both pass each line through OutputContent.AddOutPutText into OutputText
' objects. OutputContent.JSON joins their JSON, and DisplayOutput.JSON embeds the result. cSession
' copies configuration and the client's remote endpoint, and keys itself by a new GUID.
Imports System
Imports System.Runtime.InteropServices
Imports EposDatabase
Imports PosLink.cVerifoneEngageHosp.MessageHeader
Imports EposWebComms

Imports PosLink.cVerifoneEngageHosp.Output
Imports PosLink.cVerifoneEngageHosp.Input
Imports PosLink.cVerifoneEngageHosp.External
Imports PosLink.cVerifoneEngageHosp.Payment
Imports PosLink.cVerifoneEngageHosp.PrintRequest

Imports System.Net.Sockets
Imports System.Threading

Imports EposComms

Imports PosLink.cHosp.cWaiter
Imports PosLink.cHosp.CheckDetailArray



Partial Public Class cVerifoneEngageHosp

    ''' <summary>
    ''' Holds an ordered array of display lines plus one format; the format decides which JSON keys
    ''' are written and in which order.
    ''' </summary>
    Public Class OutputContent

        Public OutputText() As OutputText
        Public OutputFormat As eOutputFormat

        ''' <summary>
        ''' Maps the format to its wire name; eNone and any unlisted value give an empty string.
        ''' </summary>
        Public ReadOnly Property OutPutFormatString As String
            Get
                Select Case Me.OutputFormat
                    Case eOutputFormat.eText
                        Return "Text"
                    Case eOutputFormat.eNone
                        Return ""
                    Case eOutputFormat.eMenuEntry
                        Return "MenuEntry"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Appends one line by growing the array by exactly one slot. Colour and end-of-line go
        ''' through the constructor, and the format is set per line. For example, with two lines
        ''' already stored iLen is 2, ReDim Preserve (2) gives three slots, and the new line lands
        ''' at index 2.
        ''' </summary>
        Public Sub AddOutPutText(ByVal szText As String, ByVal OutputFormat As eOutputFormat, ByVal enumColour As eColour, ByVal bEndOfLine As Boolean)

            Dim objCloudOutputText As New OutputText(enumColour, bEndOfLine)
            objCloudOutputText.OutputFormat = OutputFormat
            objCloudOutputText.Text = szText

            ' Stays 0 when the array is Nothing, so the first call creates a one-element array
            ' instead of failing on Length.
            Dim iLen As Integer = 0

            If Me.OutputText Is Nothing = False Then
                iLen = Me.OutputText.Length
            End If

            ReDim Preserve Me.OutputText(iLen)
            Me.OutputText(iLen) = objCloudOutputText

        End Sub

        ''' <summary>
        ''' Joins every line's own JSON with commas and wraps the list under a key chosen by the
        ''' content's format, not by each line's format.
        ''' </summary>
        Public ReadOnly Property JSON As String
            Get

                Dim szJSON As String = String.Empty
                Dim szOutputText As String = String.Empty

                ' With no lines szOutputText stays empty, so text format still writes an empty
                ' OutputText array.
                If Me.OutputText Is Nothing = False AndAlso Me.OutputText.Length > 0 Then
                    For Each ListObj As OutputText In Me.OutputText
                        If szOutputText.Length > 0 Then
                            szOutputText &= ","
                        End If
                        szOutputText &= ListObj.JSON
                    Next
                End If

                ' Text format writes the line array before OutputFormat, while menu format writes
                ' OutputFormat first and then the MenuEntry array. The manual comma after the text
                ' array keeps the two parts separated. Any other format leaves szJSON empty.
                Select Case Me.OutputFormat
                    Case eOutputFormat.eText
                        szJSON &= cUtilities.AddJSONArray("OutputText", szOutputText) & ","
                        szJSON &= cUtilities.AddJSONField("OutputFormat", Me.OutPutFormatString, True, False)
                    Case eOutputFormat.eMenuEntry
                        szJSON &= cUtilities.AddJSONField("OutputFormat", Me.OutPutFormatString, True, True)
                        szJSON &= cUtilities.AddJSONArray("MenuEntry", szOutputText)
                End Select

                ' Wraps the result under the OutputContent key even when szJSON is empty, for
                ' example when the format is eNone.
                Return cUtilities.AddJSONElement("OutputContent", szJSON)

            End Get
        End Property

    End Class

    ''' <summary>
    ''' One display line; only Text and OutputFormat reach its JSON, and the font, position, style
    ''' and alignment fields are not written by the JSON property here.
    ''' </summary>
    Public Class OutputText

        Private _text As String = String.Empty
        Private _OutputFormat As eOutputFormat

        Public CharacterSet As Integer
        Public Font As String
        Public StartRow As Integer
        Public StartColumn As Integer
        Public Color As eColour
        Public CharacterWidth As eCharacterWidth
        Public CharacterHeight As eCharacterHeight
        Public CharacterStyle As eCharacterStyle
        Public Alignment As eAlignment
        Public EndOfLineFlag As Boolean
        ''' <summary>
        ''' Sets only colour and end-of-line; callers must set Text and OutputFormat afterwards, as
        ''' AddOutPutText does.
        ''' </summary>
        Public Sub New(ByVal enumColour As eColour, ByVal bEndOfLineFlag As Boolean)

            Me.Color = enumColour
            Me.EndOfLineFlag = bEndOfLineFlag
        End Sub
        Public Property OutputFormat As eOutputFormat
            Get
                Return Me._OutputFormat
            End Get
            Set(ByVal value As eOutputFormat)
                Me._OutputFormat = value
            End Set
        End Property

        ''' <summary>
        ''' Unknown colour values fall back to "Black", the same as an explicit Black.
        ''' </summary>
        Public ReadOnly Property ColourString As String
            Get
                Select Case Me.Color
                    Case cVerifoneEngageHosp.eColour.Black
                        Return "Black"
                    Case cVerifoneEngageHosp.eColour.Blue
                        Return "Blue"
                    Case cVerifoneEngageHosp.eColour.Cyan
                        Return "Cyan"
                    Case cVerifoneEngageHosp.eColour.Green
                        Return "Green"
                    Case cVerifoneEngageHosp.eColour.Magenta
                        Return "Magenta"
                    Case cVerifoneEngageHosp.eColour.Red
                        Return "Red"
                    Case cVerifoneEngageHosp.eColour.White
                        Return "White"
                    Case cVerifoneEngageHosp.eColour.Yellow
                        Return "Yellow"
                    Case Else
                        Return "Black"
                End Select
            End Get
        End Property

        Public Property Text As String
            Get
                Return Me._text
            End Get
            Set(ByVal value As String)
                Me._text = value
            End Set
        End Property

        ''' <summary>
        ''' Builds a single-field object: key "Text" for text lines and "TextLine" for menu entries;
        ''' any other format yields "{}".
        ''' </summary>
        Public ReadOnly Property JSON As String
            Get

                Dim szJSON As String = String.Empty
                szJSON &= "{"

                Select Case Me.OutputFormat
                    Case eOutputFormat.eText
                        szJSON &= cUtilities.AddJSONField("Text", Me.Text, True, False)
                    Case eOutputFormat.eMenuEntry
                        szJSON &= cUtilities.AddJSONField("TextLine", Me.Text, True, False)
                End Select

                szJSON &= "}"
                Return szJSON

            End Get
        End Property
    End Class

    ''' <summary>
    ''' Collects plain text lines for one cashier display request, with a display time and an
    ''' information qualifier.
    ''' </summary>
    Public Class cVerifoneDisplayMessage
        ''' <summary>
        ''' Strings in the order they were added; each becomes one OutputText line.
        ''' </summary>
        Private m_arrMessage As New ArrayList
        Private m_iMinimumDisplayTime As Integer
        Private m_eInfoQualify As DisplayOutput.eInfoQualify

        Public Sub New(ByVal iMinimumDisplayTime As Integer, ByVal eInfoQualify As DisplayOutput.eInfoQualify)
            Me.m_iMinimumDisplayTime = iMinimumDisplayTime
            Me.m_eInfoQualify = eInfoQualify
        End Sub

        ''' <summary>
        ''' Values below 1 read back as 1, so 0 or -5 give 1 while the stored value is unchanged.
        ''' This means DisplayOutput.JSON, which drops MinimumDisplayTime unless it is above 0,
        ''' always writes it for these messages.
        ''' </summary>
        Public Property MinimumDisplayTime As Integer
            Get
                If Me.m_iMinimumDisplayTime < 1 Then
                    Return 1
                End If

                Return Me.m_iMinimumDisplayTime
            End Get
            Set(ByVal iMinimumDisplayTime As Integer)
                Me.m_iMinimumDisplayTime = iMinimumDisplayTime
            End Set
        End Property
        Public Sub AddMessage(ByVal szMessage As String)
            'Add the message to the ArrayList
            Me.m_arrMessage.Add(szMessage)
        End Sub
        ''' <summary>
        ''' Builds a fresh request on every read, so later AddMessage calls show up next time.
        ''' Header values are fixed literals. Each line is black with its end-of-line flag set, and
        ''' a response is always required. With no messages, the line array stays Nothing and an
        ''' empty OutputText array is written.
        ''' </summary>
        Public ReadOnly Property JSONString As String
            Get
                Dim objCloudDisplayRequest As New DisplaySaleToPOIRequest
                'Header properties
                objCloudDisplayRequest.MessageHeader.MessageClass = "Device"
                objCloudDisplayRequest.MessageHeader.ServiceID = "498"
                objCloudDisplayRequest.MessageHeader.SaleID = "SaleTermA"
                objCloudDisplayRequest.MessageHeader.MessageCategory = eMessageCategory.Display
                objCloudDisplayRequest.MessageHeader.MessageType = eMessageType.Request
                objCloudDisplayRequest.MessageHeader.DeviceID = 1
                objCloudDisplayRequest.MessageHeader.POIID = "POITerm1"
                Dim objDisplayOutput As New DisplayOutput
                objDisplayOutput.MinimumDisplayTime = Me.MinimumDisplayTime
                objDisplayOutput.Device = "CashierDisplay"
                objDisplayOutput.m_eInfoQualify = Me.InfoQualify
                objDisplayOutput.ResponseRequiredFlag = True
                ' Set before the lines are added, because each line copies the content's format
                ' through the second argument.
                objDisplayOutput.OutputContent.OutputFormat = eOutputFormat.eText
                For Each szMessage As String In Me.m_arrMessage
                    objDisplayOutput.OutputContent.AddOutPutText(szMessage, objDisplayOutput.OutputContent.OutputFormat, eColour.Black, True)
                Next
                ' Each request carries a single DisplayOutput built from this message.
                objCloudDisplayRequest.DisplayRequest.AddDisplayOutPut(objDisplayOutput)

                Return objCloudDisplayRequest.JSON
            End Get
        End Property


        Public Property InfoQualify As DisplayOutput.eInfoQualify
            Get
                Return Me.m_eInfoQualify
            End Get
            Set(ByVal value As DisplayOutput.eInfoQualify)
                Me.m_eInfoQualify = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Describes a prompt and the kind of input expected back. Format and command start as text and
    ''' DigitString, and AddMenuEntry or AddConfirmationEntry switch them.
    ''' </summary>
    Public Class cVerifoneInputMessage

        Private m_szOutPutText As String = String.Empty
        Private m_eFormat As eOutputFormat = eOutputFormat.eText
        Private m_eInputCommand As eInputCommand = eInputCommand.eDigitString
        Private m_arrMenuEntry As New ArrayList
        Private m_eInfoQualify As DisplayOutput.eInfoQualify
        ''' <summary>
        ''' Passed to the InputSaleToPOIRequest constructor; defaults to 0.
        ''' </summary>
        Private m_iMaxInputTime As Integer = 0

        Public Property InfoQualify As DisplayOutput.eInfoQualify
            Get
                Return Me.m_eInfoQualify
            End Get
            Set(ByVal value As DisplayOutput.eInfoQualify)
                Me.m_eInfoQualify = value
            End Set
        End Property
        ''' <summary>
        ''' This overload fixes the command to DigitString; both constructors start with InfoQualify
        ''' set to Display.
        ''' </summary>
        Public Sub New(ByVal szOutPutText As String, ByVal iMaxInPutTime As Integer)
            Me.m_eFormat = eOutputFormat.eText
            Me.m_eInputCommand = eInputCommand.eDigitString
            Me.m_szOutPutText = szOutPutText
            Me.m_iMaxInputTime = iMaxInPutTime
            Me.m_eInfoQualify = DisplayOutput.eInfoQualify.Display
        End Sub

        Public Sub New(ByVal szOutPutText As String, ByVal eInputType As eInputCommand, ByVal iMaxInputTime As Integer)
            Me.m_eFormat = eOutputFormat.eText
            Me.m_eInputCommand = eInputType
            Me.m_szOutPutText = szOutPutText
            Me.m_iMaxInputTime = iMaxInputTime
            Me.m_eInfoQualify = DisplayOutput.eInfoQualify.Display
        End Sub

        ''' <summary>
        ''' Pairs the text shown for an entry with caller data, so the caller can map the chosen
        ''' entry back to its own object through GetMenuOption.
        ''' </summary>
        Public Class MenuEntryOption
            Public m_szText As String
            Public m_objItemData As Object

            Public Sub New(ByVal szText As String, ByVal objItemData As Object)
                Me.m_szText = szText
                Me.m_objItemData = objItemData
            End Sub

        End Class

        ''' <summary>
        ''' Options are numbered from 1 in the order they were added. Zero or a negative number
        ''' returns Nothing without a lookup. An index past the end throws inside the ArrayList;
        ''' that exception is caught and Nothing is returned. With three entries, 3 returns the
        ''' third and 4 returns Nothing.
        ''' </summary>
        Public Function GetMenuOption(ByVal iOption As Integer) As MenuEntryOption

            Dim objMenuOption As MenuEntryOption = Nothing

            If iOption > 0 Then
                Try
                    objMenuOption = DirectCast(Me.m_arrMenuEntry(iOption - 1), MenuEntryOption)
                Catch oEx As Exception

                End Try
            End If

            Return objMenuOption
        End Function

        ''' <summary>
        ''' Switches the whole message to menu mode. Mixing this with AddConfirmationEntry leaves
        ''' the mode of whichever was called last, while all entries stay in the same list.
        ''' </summary>
        Public Sub AddMenuEntry(ByVal szMenuOption As String, ByVal objItemData As Object)
            'Add the message to the ArrayList
            Me.m_eFormat = eOutputFormat.eMenuEntry
            Me.m_eInputCommand = eInputCommand.eGetMenuEntry

            Dim objMenuOption As New MenuEntryOption(szMenuOption, objItemData)
            Me.m_arrMenuEntry.Add(objMenuOption)
        End Sub

        ''' <summary>
        ''' Right-pads the text with spaces to at least iMinWidth, so "Yes" with width 6 becomes
        ''' "Yes   ". A width of 0 or less, or text already that long, is left unchanged. The entry
        ''' has no item data.
        ''' </summary>
        Public Sub AddConfirmationEntry(ByVal szText As String, ByVal iMinWidth As Integer)
            'Add the message to the ArrayList
            Me.m_eFormat = eOutputFormat.eText
            Me.m_eInputCommand = eInputCommand.eGetConfirmation
            If iMinWidth > 0 AndAlso szText.Length < iMinWidth Then
                szText = szText.PadRight(iMinWidth, " "c)
            End If
            Dim objMenuOption As New MenuEntryOption(szText, Nothing)
            Me.m_arrMenuEntry.Add(objMenuOption)
        End Sub

        Public Property MaxInputTime As Integer
            Get
                Return Me.m_iMaxInputTime
            End Get
            Set(ByVal iMaxInputTime As Integer)
                Me.m_iMaxInputTime = iMaxInputTime
            End Set
        End Property

        ''' <summary>
        ''' Builds a fresh request on each read from the current prompt, entries, format and
        ''' command.
        ''' </summary>
        Public ReadOnly Property JSONString As String
            Get
                Dim objCloudInputRequest As New InputSaleToPOIRequest(Me.MaxInputTime)
                'Header properties
                objCloudInputRequest.MessageHeader.MessageClass = "Device"
                objCloudInputRequest.MessageHeader.ServiceID = "498"
                objCloudInputRequest.MessageHeader.SaleID = "SaleTermA"
                objCloudInputRequest.MessageHeader.MessageCategory = eMessageCategory.Input
                objCloudInputRequest.MessageHeader.MessageType = eMessageType.Request
                objCloudInputRequest.MessageHeader.DeviceID = 1
                objCloudInputRequest.MessageHeader.POIID = "POITerm1"

                ' Defaults to 5. The confirmation and menu commands below reset it to 0, which
                ' makes DisplayOutput.JSON omit the field.
                objCloudInputRequest.InputRequest.DisplayOutput.MinimumDisplayTime = 5
                objCloudInputRequest.InputRequest.DisplayOutput.Device = "CashierDisplay"
                objCloudInputRequest.InputRequest.DisplayOutput.m_eInfoQualify = Me.m_eInfoQualify
                objCloudInputRequest.InputRequest.DisplayOutput.ResponseRequiredFlag = True
                objCloudInputRequest.InputRequest.DisplayOutput.OutputContent.OutputFormat = Me.m_eFormat
                ' In text mode the prompt is always added even when empty, followed by any
                ' entries, such as confirmation text, as further text lines. In menu mode the
                ' prompt is added only when non-empty, and each entry follows as a TextLine.
                Select Case Me.m_eFormat
                    Case eOutputFormat.eText
                        objCloudInputRequest.InputRequest.DisplayOutput.OutputContent.AddOutPutText(Me.m_szOutPutText, Me.m_eFormat, eColour.Black, True)
                        If Me.m_arrMenuEntry.Count > 0 Then
                            For Each opt As MenuEntryOption In Me.m_arrMenuEntry
                                objCloudInputRequest.InputRequest.DisplayOutput.OutputContent.AddOutPutText(opt.m_szText, Me.m_eFormat, eColour.Black, True)
                            Next
                        End If
                    Case eOutputFormat.eMenuEntry
                        If Me.m_szOutPutText.Length > 0 Then
                            objCloudInputRequest.InputRequest.DisplayOutput.OutputContent.AddOutPutText(Me.m_szOutPutText, Me.m_eFormat, eColour.Black, True)
                        End If
                        For Each opt As MenuEntryOption In Me.m_arrMenuEntry
                            objCloudInputRequest.InputRequest.DisplayOutput.OutputContent.AddOutPutText(opt.m_szText, Me.m_eFormat, eColour.Black, True)
                        Next
                End Select

                objCloudInputRequest.InputRequest.InputData.Device = "CashierInput"
                objCloudInputRequest.InputRequest.InputData.InfoQualify = "Input"
                ' Chooses the command string from the stored command. Confirmation also turns off
                ' ResponseRequiredFlag, and any unlisted command falls back to DigitString.
                Select Case Me.m_eInputCommand
                    Case eInputCommand.eDigitString
                        objCloudInputRequest.InputRequest.InputData.InputCommand = "DigitString"
                    Case eInputCommand.eDecimalString
                        objCloudInputRequest.InputRequest.InputData.InputCommand = "DecimalString"
                    Case eInputCommand.eGetConfirmation
                        objCloudInputRequest.InputRequest.InputData.InputCommand = "GetConfirmation"
                        objCloudInputRequest.InputRequest.DisplayOutput.MinimumDisplayTime = 0
                        objCloudInputRequest.InputRequest.DisplayOutput.ResponseRequiredFlag = False
                    Case eInputCommand.eGetMenuEntry
                        objCloudInputRequest.InputRequest.DisplayOutput.MinimumDisplayTime = 0
                        objCloudInputRequest.InputRequest.InputData.InputCommand = "GetMenuEntry"
                    Case Else
                        objCloudInputRequest.InputRequest.InputData.InputCommand = "DigitString"
                End Select

                Return objCloudInputRequest.JSON
            End Get
        End Property
    End Class

    Partial Public Class DisplayOutput

        ''' <summary>
        ''' Explicit numbers fix each qualifier's integer value regardless of declaration order.
        ''' </summary>
        Public Enum eInfoQualify
            NotSet = 0
            Status = 1
            ErrorMsg = 2
            Display = 3
            Sound = 4
            Input = 5
            POIReplication = 6
            CustomerAssistance = 7
            Receipt = 8
            Document = 9
            Voucher = 10
        End Enum

        ''' <summary>
        ''' Writes fields in a fixed order. MinimumDisplayTime appears only when above 0.
        ''' OutputContent is added, with its trailing comma, only when its JSON is non-empty.
        ''' ResponseRequiredFlag comes last as CStr of a Boolean, that is "True" or "False".
        ''' </summary>
        Public ReadOnly Property JSON As String
            Get
                Dim szJSON As String = String.Empty

                'Sort out JSON string here
                szJSON &= "{"
                If Me.MinimumDisplayTime > 0 Then
                    szJSON &= cUtilities.AddJSONField("MinimumDisplayTime", CStr(Me.MinimumDisplayTime), True, True)
                End If
                szJSON &= cUtilities.AddJSONField("Device", Me.Device, True, True)
                szJSON &= cUtilities.AddJSONField("InfoQualify", Me.InfoQualify, True, True)
                If Me.OutputContent Is Nothing = False Then
                    Dim szOutputContent As String = Me.OutputContent.JSON
                    If szOutputContent.Length > 0 Then
                        szJSON &= szOutputContent & ","
                    End If
                End If
                szJSON &= cUtilities.AddJSONField("ResponseRequiredFlag", CStr(Me.ResponseRequiredFlag), True, False)

                szJSON &= "}"

                Return szJSON
            End Get
        End Property

    End Class

    Partial Public Class cSession

        ''' <summary>
        ''' Log category cast from a fixed integer rather than a named enum member.
        ''' </summary>
        Public m_eLogID As cLog.eLogType = CType(122, cLog.eLogType)
        Public Event OnPacketRecieved As OnPacketRecievedEventHandler
        Public Event OnTransactionResult As OnTransactionResultEventHandler
        Public Event OnPrepareSubTotal As OnPrepareSubTotalEventHandler
        Public Event OnSessionEnd As OnSessionEndEventHandler
        Public Event OnTransactionLock As OnTransactionLockEventHandler
        Public Event OnSessionStart(ByVal sender As Object, ByVal args As PacketArgs)
        Public Event OnDisconnectError(ByVal sender As Object, ByVal args As PacketArgs)

        ''' <summary>
        ''' Declared WithEvents so its events can be handled with Handles clauses in this class.
        ''' </summary>
        Private WithEvents m_objProgressClient As cTCP
        Private m_Client As TcpClient = Nothing
        Private m_iDeviceID As Integer
        Dim m_lThreadID As Long
        Dim m_dtTransactionTimeOut As DateTime
        Dim m_objEFTDeviceRec As EposDatabase.cEFTDeviceRec = Nothing
        Dim m_szClientIP As String
        Dim m_bAbortSession As Boolean = False
        Dim m_iClientPort As Integer
        Dim m_szAppPath As String
        Dim m_szSessionGUID As String
        Dim m_bSessionRunning As Boolean
        Dim m_objDoWorkThread As System.Threading.Thread
        Dim m_bOnlyShowTracksWithBillPrinted As Boolean

        Dim m_bShowClerks As Boolean
        Dim m_bShowTables As Boolean
        Dim m_bShowTabs As Boolean
        Dim m_iCashMediaNo As Integer
        Dim m_dtBusDate As Date
        Dim m_szCurrencyCode As String
        Dim m_szLocation As String
        Dim m_iThisEcrNo As Integer
        Dim m_bCustomerReceiptPrinted As Boolean = False
        Dim m_bMerchantReceiptPrinted As Boolean = False

        'user credentials    
        Dim m_szUserID As String = String.Empty
        Dim m_szPassword As String = String.Empty

        ''' <summary>
        ''' Shared, so one lock object serves every cSession instance across threads.
        ''' </summary>
        Private Shared m_TrackUpdateLock As New Object

        ''' <summary>
        ''' Copies the configuration, creates a new GUID as the session key, and then, only when a
        ''' client is given, tunes the socket and records the remote IP and port.
        ''' </summary>
        Public Sub New(ByVal szAppPath As String, ByVal objclient As TcpClient, ByVal bOnlyShowTracksWithBillPrinted As Boolean, ByVal bShowClerks As Boolean, ByVal bShowTables As Boolean, ByVal bShowTabs As Boolean, ByVal dtBusDate As Date, ByVal szLocation As String, ByVal iThisEcrNo As Integer, ByVal szCurrencyCode As String, ByVal iCashMediaNo As Integer)
            Me.m_Client = objclient
            Me.m_szAppPath = szAppPath
            Me.m_szSessionGUID = System.Guid.NewGuid.ToString()
            Me.m_bOnlyShowTracksWithBillPrinted = bOnlyShowTracksWithBillPrinted
            Me.m_bShowClerks = bShowClerks
            Me.m_bShowTables = bShowTables
            Me.m_bShowTabs = bShowTabs
            Me.m_iCashMediaNo = iCashMediaNo
            Me.m_dtBusDate = dtBusDate
            Me.m_szCurrencyCode = szCurrencyCode
            Me.m_szLocation = szLocation
            Me.m_iThisEcrNo = iThisEcrNo

            If Not Me.m_Client Is Nothing Then

                ' Disables Nagle's algorithm so small writes are sent at once instead of being
                ' buffered.
                Me.m_Client.NoDelay = True

                Dim szIPPort As String = String.Empty
                ' Reading RemoteEndPoint can throw, for example once the socket is closed; the
                ' empty string then leaves the IP empty and the port at 0.
                Try
                    szIPPort = Me.m_Client.Client.RemoteEndPoint.ToString 'This can bomb out accordingly
                Catch ex As Exception
                    szIPPort = String.Empty
                End Try

                ' Splits "host:port" on colons, so "host:5000" gives IP "host" and port 5000. An
                ' empty string splits into one empty element, so the IP is set to empty and the
                ' port keeps 0.
                Dim szVals() As String = szIPPort.Split(":"c)
                If szVals.Length >= 1 Then
                    Me.m_szClientIP = szVals(0)
                End If

                If szVals.Length >= 2 Then
                    Me.m_iClientPort = cUtilities.StringToInt(szVals(1))
                End If

            End If

        End Sub

        ''' <summary>
        ''' The GUID made in the constructor, so it is unique per instance and does not change for
        ''' the session's lifetime.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Return Me.m_szSessionGUID
            End Get
        End Property

    End Class

End Class

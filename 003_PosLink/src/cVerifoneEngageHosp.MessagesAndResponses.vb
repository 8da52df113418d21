' Defines the message classes for a JSON request/response exchange, as nested classes of
' cVerifoneEngageHosp. Outgoing requests (MessageHeader, DisplayRequest, InputRequest, InputData)
' each build their own JSON text in a read-only JSON property, calling the AddJSONField,
' AddJSONElement, AddJSONArray and AppendJSONField helpers. Incoming text goes to
' SaleToPOIResponse.Decode, which reads values by dotted path through cSimpleJSONRead and writes
' them into nested objects that already exist. ResponseString, ConfirmedFlag, IsCancel and
' MenuResponse then read those decoded values. DecodeError and VerifoneErrorRec.Decode handle a
' comma-separated error line instead of JSON.
Imports EposDatabase
Imports EposDatabase.cUtilities

Partial Public Class cVerifoneEngageHosp

    Partial Public Class MessageHeader

        ''' <summary>
        ''' NotSet is first, so it has the value 0 and is what an unassigned field of this type
        ''' holds.
        ''' </summary>
        Enum eMessageType
            NotSet
            Request
            Response
            Notification
        End Enum

        ''' <summary>
        ''' NotSet (value 0) is the default and is also what the MessageCategoryString setter stores
        ''' for any text it does not recognise. The other members each map to a wire name in
        ''' MessageCategoryString.
        ''' </summary>
        Enum eMessageCategory
            NotSet
            Abort
            Admin
            BalanceInquiry
            Batch
            CardAcquisition
            CardReaderAPDU
            CardReaderInit
            CardReaderPowerOff
            Diagnosis
            Display
            EnableService
            EventType
            GetTotals
            Input
            InputUpdate
            Login
            Logout
            Loyalty
            Payment
            PIN
            Print
            Reconciliation
            Reversal
            Sound
            StoredValue
            TransactionStatus
            Transmit
        End Enum

        ''' <summary>
        ''' Converts between the enum and the text used in the JSON. Most members map to their own
        ''' name, but EventType is written as "Event". The getter returns "" for NotSet.
        ''' </summary>
        Public Property MessageCategoryString() As String
            Get
                Select Case Me.MessageCategory
                    Case eMessageCategory.Abort
                        Return "Abort"
                    Case eMessageCategory.Admin
                        Return "Admin"
                    Case eMessageCategory.BalanceInquiry
                        Return "BalanceInquiry"
                    Case eMessageCategory.Batch
                        Return "Batch"
                    Case eMessageCategory.CardAcquisition
                        Return "CardAcquisition"
                    Case eMessageCategory.CardReaderAPDU
                        Return "CardReaderAPDU"
                    Case eMessageCategory.CardReaderInit
                        Return "CardReaderInit"
                    Case eMessageCategory.CardReaderPowerOff
                        Return "CardReaderPowerOff"
                    Case eMessageCategory.Diagnosis
                        Return "Diagnosis"
                    Case eMessageCategory.Display
                        Return "Display"
                    Case eMessageCategory.EnableService
                        Return "EnableService"
                    Case eMessageCategory.EventType
                        ' The wire name is "Event", not the member name. The setter accepts both
                        ' spellings, so "EventType" read in comes back out as "Event".
                        Return "Event"
                    Case eMessageCategory.GetTotals
                        Return "GetTotals"
                    Case eMessageCategory.Input
                        Return "Input"
                    Case eMessageCategory.InputUpdate
                        Return "InputUpdate"
                    Case eMessageCategory.Login
                        Return "Login"
                    Case eMessageCategory.Logout
                        Return "Logout"
                    Case eMessageCategory.Loyalty
                        Return "Loyalty"
                    Case eMessageCategory.Payment
                        Return "Payment"
                    Case eMessageCategory.PIN
                        Return "PIN"
                    Case eMessageCategory.Print
                        Return "Print"
                    Case eMessageCategory.Reconciliation
                        Return "Reconciliation"
                    Case eMessageCategory.Reversal
                        Return "Reversal"
                    Case eMessageCategory.Sound
                        Return "Sound"
                    Case eMessageCategory.StoredValue
                        Return "StoredValue"
                    Case eMessageCategory.TransactionStatus
                        Return "TransactionStatus"
                    Case eMessageCategory.Transmit
                        Return "Transmit"
                    Case Else
                        Return ""
                End Select
            End Get
            Set(value As String)
                ' The match uses exact strings, and any unmatched value sets NotSet rather than
                ' keeping the old category. For example, "payment" in lower case becomes NotSet,
                ' and GetString's result for a missing field takes the Case Else path unless it
                ' equals one of the listed names.
                Select Case value
                    Case "Abort"
                        Me.MessageCategory = eMessageCategory.Abort
                    Case "Admin"
                        Me.MessageCategory = eMessageCategory.Admin
                    Case "BalanceInquiry"
                        Me.MessageCategory = eMessageCategory.BalanceInquiry
                    Case "Batch"
                        Me.MessageCategory = eMessageCategory.Batch
                    Case "CardAcquisition"
                        Me.MessageCategory = eMessageCategory.CardAcquisition
                    Case "CardReaderAPDU"
                        Me.MessageCategory = eMessageCategory.CardReaderAPDU
                    Case "CardReaderInit"
                        Me.MessageCategory = eMessageCategory.CardReaderInit
                    Case "CardReaderPowerOff"
                        Me.MessageCategory = eMessageCategory.CardReaderPowerOff
                    Case "Diagnosis"
                        Me.MessageCategory = eMessageCategory.Diagnosis
                    Case "Display"
                        Me.MessageCategory = eMessageCategory.Display
                    Case "EnableService"
                        Me.MessageCategory = eMessageCategory.EnableService
                    Case "Event", "EventType"
                        Me.MessageCategory = eMessageCategory.EventType
                    Case "GetTotals"
                        Me.MessageCategory = eMessageCategory.GetTotals
                    Case "Input"
                        Me.MessageCategory = eMessageCategory.Input
                    Case "InputUpdate"
                        Me.MessageCategory = eMessageCategory.InputUpdate
                    Case "Login"
                        Me.MessageCategory = eMessageCategory.Login
                    Case "Logout"
                        Me.MessageCategory = eMessageCategory.Logout
                    Case "Loyalty"
                        Me.MessageCategory = eMessageCategory.Loyalty
                    Case "Payment"
                        Me.MessageCategory = eMessageCategory.Payment
                    Case "PIN"
                        Me.MessageCategory = eMessageCategory.PIN
                    Case "Print"
                        Me.MessageCategory = eMessageCategory.Print
                    Case "Reconciliation"
                        Me.MessageCategory = eMessageCategory.Reconciliation
                    Case "Reversal"
                        Me.MessageCategory = eMessageCategory.Reversal
                    Case "Sound"
                        Me.MessageCategory = eMessageCategory.Sound
                    Case "StoredValue"
                        Me.MessageCategory = eMessageCategory.StoredValue
                    Case "TransactionStatus"
                        Me.MessageCategory = eMessageCategory.TransactionStatus
                    Case "Transmit"
                        Me.MessageCategory = eMessageCategory.Transmit
                    Case Else
                        Me.MessageCategory = eMessageCategory.NotSet
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Builds the header object with its fields in a fixed order. The category is written as
        ''' text via MessageCategoryString, and DeviceID is written via CStr, so a DeviceID of 3
        ''' becomes "3".
        ''' </summary>
        Public ReadOnly Property JSON() As String
            Get
                Dim szJSON As String = String.Empty

                szJSON &= AddJSONField("MessageClass", Me.MessageClass, True, True)
                szJSON &= AddJSONField("ServiceID", Me.ServiceID, True, True)
                szJSON &= AddJSONField("SaleID", Me.SaleID, True, True)
                szJSON &= AddJSONField("MessageCategory", Me.MessageCategoryString, True, True)
                szJSON &= AddJSONField("MessageType", Me.MessageTypeString, True, True)
                szJSON &= AddJSONField("DeviceID", CStr(Me.DeviceID), True, True)
                ' POIID is the last field written, and it is the only call here whose final flag
                ' is False.
                szJSON &= AddJSONField("POIID", Me.POIID, True, False)

                ' The seven concatenated fields become the body of an element named MessageHeader.
                Return AddJSONElement("MessageHeader", szJSON)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the outputs to show. Each output is appended with AddDisplayOutPut, and the JSON
    ''' property serialises them all as one array.
    ''' </summary>
    Public Class DisplayRequest
        ''' <summary>
        ''' Stays Nothing until the first AddDisplayOutPut call, and grows by exactly one slot per
        ''' call after that.
        ''' </summary>
        Public DisplayOutput() As DisplayOutput

        Public Sub AddDisplayOutPut(DisplayOutputRec As DisplayOutput)
            ' Grows the array by one slot and puts the new record in the last slot. With no array
            ' yet, iIndex stays 0, and ReDim creates a one-element array. With two records already
            ' held, iIndex is 2, and ReDim Preserve (2) gives three slots with the first two kept.
            Dim iIndex As Integer = 0

            If Me.DisplayOutput Is Nothing = False Then
                iIndex = Me.DisplayOutput.Length
            End If

            ' ReDim takes the upper bound, not the length, so passing the old length adds exactly
            ' one slot. Each call copies the whole array, so building n records costs time that
            ' grows with n squared.
            ReDim Preserve Me.DisplayOutput(iIndex)

            Me.DisplayOutput(iIndex) = DisplayOutputRec
        End Sub

        ''' <summary>
        ''' Joins each output's own JSON with commas, wraps the joined text as the DisplayOutput
        ''' array, and then wraps that in a DisplayRequest element.
        ''' </summary>
        Public ReadOnly Property JSON() As String
            Get
                Dim szJSON As String = String.Empty
                Dim szDisplayOutput As String = String.Empty

                ' When no output was ever added, the loop is skipped and an empty string is passed
                ' to AddJSONArray.
                If Me.DisplayOutput Is Nothing = False AndAlso Me.DisplayOutput.Length > 0 Then
                    For Each theOutput In Me.DisplayOutput
                        ' A comma goes in only before the second and later items, so two outputs
                        ' give "A,B" with no leading or trailing comma.
                        If szDisplayOutput.Length > 0 Then
                            szDisplayOutput &= ","
                        End If
                        szDisplayOutput &= theOutput.JSON
                    Next
                End If
                szJSON &= AddJSONArray("DisplayOutput", szDisplayOutput)

                Return AddJSONElement("DisplayRequest", szJSON)
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Carries the result text of one output or input step. The constructor fills every field with
    ''' an empty string, so string methods such as the ToLower in IsCancel can be called before any
    ''' decode has run.
    ''' </summary>
    Public Class Response
        Public Result As String
        Public ErrorCondition As String
        Public AdditionalResponse As String

        Public Sub New()
            Result = String.Empty
            ErrorCondition = String.Empty
            AdditionalResponse = String.Empty
        End Sub
    End Class

    ''' <summary>
    ''' Response is created together with the object, so Decode can assign Response.Result and its
    ''' siblings straight away without a Nothing check.
    ''' </summary>
    Public Class OutputResult
        Public Device As String
        Public InfoQualify As String
        Public Response As New Response

        Public Sub New()
            Me.Device = String.Empty
            Me.InfoQualify = String.Empty
        End Sub
    End Class

    ''' <summary>
    ''' Both parts are created eagerly. SaleToPOIResponse.Decode writes into their nested fields
    ''' directly, and the Nothing checks in the reading properties pass unless a caller has replaced
    ''' them.
    ''' </summary>
    Public Class InputResponse
        Public OutputResult As New OutputResult
        Public InputResult As New InputResult
    End Class

    Public Class DisplayResponse
        ''' <summary>
        ''' Stays Nothing until Decode finds DisplayResponse.OutputResult entries. Decode then
        ''' rebuilds it from scratch, one slot per array element.
        ''' </summary>
        Public OutputResult() As OutputResult
    End Class

    ''' <summary>
    ''' Holds the code and message taken from a comma-separated error line.
    ''' </summary>
    Public Class VerifoneErrorRec
        Public Code As Integer
        Public Message As String = String.Empty

        ''' <summary>
        ''' Splits on commas and uses only field 0 (the code) and field 17 (the message). Other
        ''' positions are ignored. With fewer than 18 fields, Message keeps its previous value.
        ''' Because the split is on every comma, a message containing a comma keeps only its text up
        ''' to that comma.
        ''' </summary>
        Public Sub Decode(ByVal szData As String)
            Dim szFields() As String

            szFields = szData.Split(",")
            For iLoop As Integer = 0 To szFields.Length - 1
                Select Case iLoop
                    Case 0
                        ' Field 0 is converted with StringToInt, as DecodeError does; DecodeError
                        ' also skips empty fields.
                        Me.Code = StringToInt(szFields(iLoop))
                    ' Unlike DecodeError, an empty field 17 here overwrites Message with an empty
                    ' string.
                    Case 17
                        Me.Message = szFields(iLoop)
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' All four parts are created eagerly. Decode and DecodeError fill them in place, and the
    ''' properties below read from them.
    ''' </summary>
    Public Class SaleToPOIResponse
        Public MessageHeader As New MessageHeader
        Public InputResponse As New InputResponse
        Public DisplayResponse As New DisplayResponse
        Public VerifoneErrorRec As New VerifoneErrorRec

        ''' <summary>
        ''' Fills the same code and message as VerifoneErrorRec.Decode from fields 0 and 17, but an
        ''' empty field leaves the earlier value untouched. For example, "12,,,...," with an empty
        ''' 18th field sets Code from "12" and keeps the existing Message.
        ''' </summary>
        Public Sub DecodeError(ByVal szData As String)
            Dim szFields() As String

            szFields = szData.Split(",")
            For iLoop As Integer = 0 To szFields.Length - 1
                Dim szValue As String

                szValue = szFields(iLoop)
                If szValue.Length > 0 Then
                    Select Case iLoop
                        Case 0
                            Me.VerifoneErrorRec.Code = StringToInt(szValue)
                        Case 17
                            Me.VerifoneErrorRec.Message = szValue
                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns the digits the user entered, taken from InputResult.Input.DigitInput.
        ''' </summary>
        Public ReadOnly Property ResponseString() As String
            Get
                If Me.InputResponse Is Nothing = False AndAlso
                    Me.InputResponse.InputResult Is Nothing = False AndAlso
                    Me.InputResponse.InputResult.Response Is Nothing = False Then
                    Return Me.InputResponse.InputResult.Input.DigitInput
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the entered text converted by cUtilities.StringToDecimal.
        ''' </summary>
        Public ReadOnly Property ResponseDecimal() As Decimal
            Get
                If Me.InputResponse Is Nothing = False AndAlso
                    Me.InputResponse.InputResult Is Nothing = False AndAlso
                    Me.InputResponse.InputResult.Response Is Nothing = False Then
                    Return cUtilities.StringToDecimal(Me.InputResponse.InputResult.Input.TextInput)
                Else
                    Return String.Empty
                End If
            End Get
        End Property


        ''' <summary>
        ''' Returns the user's confirmation from InputResult.Input. When the checked chain is
        ''' broken, Nothing is returned, which converts to False for a Boolean.
        ''' </summary>
        Public ReadOnly Property ConfirmedFlag() As Boolean
            Get
                If Me.InputResponse Is Nothing = False AndAlso
                    Me.InputResponse.InputResult Is Nothing = False AndAlso
                    Me.InputResponse.InputResult.Response Is Nothing = False Then
                    Return Me.InputResponse.InputResult.Input.ConfirmedFlag
                Else
                    Return Nothing
                End If
            End Get
        End Property


        ''' <summary>
        ''' True only when the input result text equals "failure" ignoring case, so "Failure" or
        ''' "FAILURE" gives True. "Success" or an empty result gives Nothing, which is False for a
        ''' Boolean.
        ''' </summary>
        Public ReadOnly Property IsCancel() As Boolean
            Get
                If Me.InputResponse Is Nothing = False AndAlso
                    Me.InputResponse.InputResult Is Nothing = False AndAlso
                    Me.InputResponse.InputResult.Response Is Nothing = False AndAlso
                    Me.InputResponse.InputResult.Response.Result.ToLower = "failure" Then
                    Return True
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Returns the chosen menu entry number. Input.MenuEntryNumber starts at 0, and Nothing for
        ''' an Integer is also 0, so a missing selection and a broken chain read the same.
        ''' </summary>
        Public ReadOnly Property MenuResponse() As Integer
            Get
                If Me.InputResponse Is Nothing = False AndAlso
                    Me.InputResponse.InputResult Is Nothing = False AndAlso
                    Me.InputResponse.InputResult.Response Is Nothing = False Then
                    Return Me.InputResponse.InputResult.Input.MenuEntryNumber
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Reads the header fields and then, only where those nodes exist, the InputResponse and
        ''' DisplayResponse parts. Everything is read through dotted paths rooted at
        ''' SaleToPOIResponse. Values are written into the objects this instance already holds, so
        ''' sections absent from szData keep whatever they held before.
        ''' </summary>
        Public Sub Decode(ByVal szData As String)
            Dim thejs As New cSimpleJSONRead(szData)

            Me.MessageHeader.MessageClass = thejs.GetString("SaleToPOIResponse.MessageHeader.MessageClass")
            Me.MessageHeader.ServiceID = thejs.GetString("SaleToPOIResponse.MessageHeader.ServiceID")
            Me.MessageHeader.SaleID = thejs.GetString("SaleToPOIResponse.MessageHeader.SaleID")
            ' Category and type go through the string properties, so an unrecognised category
            ' becomes NotSet rather than raising an error.
            Me.MessageHeader.MessageCategoryString = thejs.GetString("SaleToPOIResponse.MessageHeader.MessageCategory")
            Me.MessageHeader.MessageTypeString = thejs.GetString("SaleToPOIResponse.MessageHeader.MessageType")
            Me.MessageHeader.DeviceID = thejs.GetInteger("SaleToPOIResponse.MessageHeader.DeviceID")
            Me.MessageHeader.POIID = thejs.GetString("SaleToPOIResponse.MessageHeader.POIID")

            ' The whole InputResponse block is skipped when that node is absent, leaving the
            ' earlier input values in place.
            If thejs.GetValue("SaleToPOIResponse.InputResponse") Is Nothing = False Then
                Me.InputResponse.OutputResult.Device = thejs.GetString("SaleToPOIResponse.InputResponse.OutputResult.Device")
                Me.InputResponse.OutputResult.InfoQualify = thejs.GetString("SaleToPOIResponse.InputResponse.OutputResult.InfoQualify")
                Me.InputResponse.OutputResult.Response.Result = thejs.GetString("SaleToPOIResponse.InputResponse.OutputResult.Response.Result")

                Me.InputResponse.InputResult.Device = thejs.GetString("SaleToPOIResponse.InputResponse.InputResult.Device")
                Me.InputResponse.InputResult.InfoQualify = thejs.GetString("SaleToPOIResponse.InputResponse.InputResult.InfoQualify")
                Me.InputResponse.InputResult.Response.Result = thejs.GetString("SaleToPOIResponse.InputResponse.InputResult.Response.Result")
                Me.InputResponse.InputResult.Input.InputCommand = thejs.GetString("SaleToPOIResponse.InputResponse.InputResult.Input.InputCommand")
                Me.InputResponse.InputResult.Input.DigitInput = thejs.GetString("SaleToPOIResponse.InputResponse.InputResult.Input.DigitInput")
                Me.InputResponse.InputResult.Input.TextInput = thejs.GetString("SaleToPOIResponse.InputResponse.InputResult.Input.TextInput")
                Me.InputResponse.InputResult.Input.MenuEntryNumber = thejs.GetInteger("SaleToPOIResponse.InputResponse.InputResult.Input.MenuEntryNumber")
                Me.InputResponse.InputResult.Input.ConfirmedFlag = thejs.GetBool("SaleToPOIResponse.InputResponse.InputResult.Input.ConfirmedFlag")
            End If
            ' Display outputs are rebuilt only when DisplayResponse is present. If DisplayResponse
            ' exists but has no OutputResult node, the previous array is kept.
            If thejs.GetValue("SaleToPOIResponse.DisplayResponse") Is Nothing = False Then
                Dim theParent As cSimpleJSONRead.cFieldRec

                theParent = thejs.GetValue("SaleToPOIResponse.DisplayResponse.OutputResult")
                If theParent Is Nothing = False Then
                    ' Clears the old array first so that outputs from an earlier decode are not
                    ' mixed with these. If the array node has no elements, OutputResult ends as
                    ' Nothing.
                    Me.DisplayResponse.OutputResult = Nothing
                    ' Each string from ArrayFields is used as the path prefix of one array
                    ' element, and the sub-fields are read by appending names such as ".Device".
                    For Each szElement As String In theParent.ArrayFields()
                        Dim theOutputResult As New OutputResult

                        theOutputResult.Device = thejs.GetString(szElement & ".Device")
                        theOutputResult.InfoQualify = thejs.GetString(szElement & ".InfoQualify")
                        theOutputResult.Response.Result = thejs.GetString(szElement & ".Response.Result")
                        theOutputResult.Response.ErrorCondition = thejs.GetString(szElement & ".Response.ErrorCondition")
                        theOutputResult.Response.AdditionalResponse = thejs.GetString(szElement & ".Response.AdditionalResponse")

                        ' Appends one slot per element in the same way as AddDisplayOutPut, which
                        ' keeps the elements in the order ArrayFields yields them.
                        Dim iIndex As Integer = 0
                        If Me.DisplayResponse.OutputResult Is Nothing = False Then
                            iIndex = Me.DisplayResponse.OutputResult.Length
                        End If
                        ReDim Preserve Me.DisplayResponse.OutputResult(iIndex)
                        Me.DisplayResponse.OutputResult(iIndex) = theOutputResult
                    Next
                End If
            End If
        End Sub
    End Class
    ''' <summary>
    ''' Input and Response are created eagerly so Decode can set their fields directly.
    ''' </summary>
    Public Class InputResult
        Public Device As String = String.Empty
        Public InfoQualify As String = String.Empty
        Public Response As New Response
        Public Input As New Input
    End Class

    Public Class Input
        Public InputCommand As String = String.Empty
        Public DigitInput As String = String.Empty
        Public TextInput As String = String.Empty
        ''' <summary>
        ''' Defaults to 0, which is also what MenuResponse returns when the input chain is missing.
        ''' </summary>
        Public MenuEntryNumber As Integer = 0
        Public ConfirmedFlag As Boolean
    End Class


    ''' <summary>
    ''' Builds an InputRequest element from the display output to show and the input settings. Both
    ''' parts are created eagerly, so JSON can call their JSON properties without a Nothing check.
    ''' </summary>
    Public Class InputRequest
        Public DisplayOutput As New DisplayOutput
        Public InputData As New InputData

        Public ReadOnly Property JSON() As String
            Get
                Dim szJSON As String = String.Empty

                ' The member names and the comma between the two parts are written by hand here,
                ' unlike the helper calls used in the other JSON properties.
                szJSON &= """DisplayOutput""" & ": " & DisplayOutput.JSON & ","
                szJSON &= """InputData""" & ": " & InputData.JSON
                Return AddJSONElement("InputRequest", szJSON)
            End Get
        End Property
    End Class

    Public Class InputData
        Public Device As String = String.Empty
        Public InfoQualify As String = String.Empty
        Public InputCommand As String = String.Empty
        Public NotifyCardInputFlag As Boolean
        Public MaxInputTime As Integer
        Public ImmediateResponseFlag As Boolean
        Public MinLength As Integer
        Public MaxLength As Integer
        Public MaxDecimalLength As Integer
        Public WaitUserValidationFlag As Boolean
        Public DefaultInputString As String = String.Empty
        Public StringMask As String = String.Empty
        Public FromRightToLeftFlag As Boolean
        Public MaskCharactersFlag As Boolean
        Public BeepKeyFlag As Boolean
        Public GlobalCorrectionFlag As Boolean
        Public DisableCancelFlag As Boolean
        Public DisableCorrectFlag As Boolean
        Public DisableValidFlag As Boolean
        Public MenuBackFlag As Boolean

        ''' <summary>
        ''' Writes its own braces rather than using AddJSONElement, because InputRequest.JSON places
        ''' this text directly after the "InputData" name. Device, InfoQualify and InputCommand are
        ''' always written.
        ''' </summary>
        Public ReadOnly Property JSON() As String
            Get
                Dim szJSON As String = String.Empty

                szJSON &= "{"
                AppendJSONField(szJSON, "Device", Me.Device, True)
                AppendJSONField(szJSON, "InfoQualify", Me.InfoQualify, True)
                AppendJSONField(szJSON, "InputCommand", Me.InputCommand, True)
                ' MaxInputTime is written only when positive, via CStr and with the flag set
                ' False, unlike the string fields. For example, 30 is written from "30", while 0
                ' or a negative value leaves the field out.
                If Me.MaxInputTime > 0 Then
                    AppendJSONField(szJSON, "MaxInputTime", CStr(Me.MaxInputTime), False)
                End If
                ' An empty default string leaves DefaultInputString out of the output entirely.
                If Me.DefaultInputString.Length > 0 Then
                    AppendJSONField(szJSON, "DefaultInputString", Me.DefaultInputString, True)
                End If
                szJSON &= "}"

                Return szJSON
            End Get
        End Property
    End Class

    Partial Public Class DisplayOutput
        Public MinimumDisplayTime As Integer
        Public Device As String = String.Empty
        Public OutputContent As New OutputContent
        Public ResponseRequiredFlag As Boolean

        ''' <summary>
        ''' Starts at NotSet, for which the InfoQualify property returns "".
        ''' </summary>
        Public m_eInfoQualify As eInfoQualify = eInfoQualify.NotSet

        ''' <summary>
        ''' Maps the enum to its wire name. ErrorMsg is written as "Error", and every other listed
        ''' member uses its own name.
        ''' </summary>
        Public ReadOnly Property InfoQualify() As String
            Get
                Select Case Me.m_eInfoQualify
                    Case eInfoQualify.Status
                        Return "Status"
                    Case eInfoQualify.ErrorMsg
                        Return "Error"
                    Case eInfoQualify.Display
                        Return "Display"
                    Case eInfoQualify.Sound
                        Return "Sound"
                    Case eInfoQualify.Input
                        Return "Input"
                    Case eInfoQualify.POIReplication
                        Return "POIReplication"
                    Case eInfoQualify.CustomerAssistance
                        Return "CustomerAssistance"
                    Case eInfoQualify.Receipt
                        Return "Receipt"
                    Case eInfoQualify.Document
                        Return "Document"
                    Case eInfoQualify.Voucher
                        Return "Voucher"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

    End Class


End Class

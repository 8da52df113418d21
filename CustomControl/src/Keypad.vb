Public Class Keypad
    Inherits UserControl
    Public Enum eMaskOptions
        [NOTHING]
        eNone
        Currency
        NoMask
        None
        Password
        AllowAll
        AlphaNumeric
        NumericEntry
    End Enum

    Public Class KeypadEventArgs
        Inherits EventArgs
        Public Property KeyType As Keypadkey.enumButtonType
        Public Property Text As String
        Public Property ItemData As Object
        Public Property Col As Integer
        Public Property Row As Integer
        Public Property ButtonNo As Integer
        Public Property Cancel As Boolean
        Public Property CancelEventRaised As Boolean
    End Class

    Public Class Keypadkey
        Public Enum enumButtonType
            Enter
            Blank
            Delete
            BackSpace
            Value
            Cancel
            Ok
            Standard
            eButtonNormal
            ButtonEntry
            eFunction
            xNormal
            eNormal
            ssButton_StayDown
            BUTTON_TEXT
            NoCursorSetUserKey
            eCommand
            eNone
            Text
            KEY1
            KEY2
            KEY3
            KEY4
            KEY5
            KEY6
            KEY7
            KEY8
            KEY9
            ALPHAKEY
            KEY0
            eCaption
            eScan
            eGenerate
            eBtnTypeENTER
            eBtnTypeESC
            eBtnTypeCLEAR
            eBtnTypeSPACE
            Normal
            PRINTABLE
            NORMAL_KEY
            eComboButton
        End Enum

        Public Property fsTheme As Object
        Public Property fsThemeColour As Object
        Public m_objItemData As Object
        Public m_objItemData2 As Object
    End Class

    Public Event OnButton(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonCancel(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonEnter(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonOK(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonQuantity(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonUserKey(ByVal sender As Object, ByVal e As KeypadEventArgs)

    Public Property BeepDisabled As Boolean
    Public Property ButtonPadding As Integer
    Public Property ButtonTheme As fsButton.Themes
    Public Property Cols As Integer
    Public Property DecimalPlaces As Integer
    Public Property DisplayControl As Object
    Public Property EnableRaisingEvents As Boolean
    Public Property FontName As String
    Public Property FontSize As Single
    Public Property FontStyle As FontStyle
    Public Property FreeDecimal As Boolean
    Public Property Keygap As Integer
    Public Property Mask As eMaskOptions
    Public Property MaxEntryLength As Integer
    Public Property MaxValue As Long
    Public Property MinEntryLength As Integer
    Public Property MouseEventsDisabled As Boolean
    Public Property Password As Boolean
    Public Property Rows As Integer
    Public Property SizeToFit As Boolean
    Public Property Value As String
    Public Property WantABCText As Boolean
End Class

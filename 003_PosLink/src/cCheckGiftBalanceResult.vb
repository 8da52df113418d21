''' <summary>
''' Result of a gift card balance check: return code, card number, balance and issued value,
''' validity dates, print type and lines, the gift system, and message box title and lines.
''' arrPrintDocLines starts as Nothing, while arrMsgLines starts empty.
''' </summary>
Public Class cCheckGiftBalanceResult
    Public iRetCode As EngineEnums.eNumRetCode
    Public szError As String = ""
    Public szCardNo As String = ""
    Public dBalance As Decimal
    Public dIssuedValue As Decimal
    Public dtValidFrom As Date
    Public iPrintType As Integer
    Public arrPrintDocLines As ArrayList
    Public bAskToPrint As Boolean
    Public dtValidTo As Date
    Public eGiftType As EposDatabase.FunctionFlags.cCheckGiftCardBalance.eGiftCardSystem
    Public szMsgBoxTitleText As String = ""
    Public bResetFunctionBarPage As Boolean
    Public arrMsgLines As New List(Of String)
End Class

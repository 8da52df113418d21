Imports EposDatabase
Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' What a reward key built for the rewards keyboard redeems. The key's database ID carries it,
    ''' and UseLoyaltyReward_Keyaction reads it back as an eUseRewardType, so the shared kinds take
    ''' the same values. Hole punch and web lookup rewards have no eUseRewardType of their own.
    ''' </summary>
    Public Enum enumKey_Types
        AdjustRewardPoints = eUseRewardType.eRedeemPoints
        AdjustReward = eUseRewardType.eRedeemLoyaltyReward
        AdjustStampReward = eUseRewardType.eRedeemStamp
        AdjustRewardLoyaltyAdjustment = eUseRewardType.eRedeemLoyaltyAdjustment
        AdjustRewardPepper = eUseRewardType.eRedeemPepperReward
        AdjustRewardHolePunch = eUseRewardType.eRedeemEagleEyeReward + 1
        AdjustRewardWebLookuup
    End Enum

    ''' <summary>
    ''' How the Como entry dialogs format what is typed.
    ''' </summary>
    Public Enum eTextFormat
        eSingles
        eComoNo
    End Enum

    ''' <summary>
    ''' Seconds a message box waits before it closes on its default button.
    ''' </summary>
    Public Enum eDefaultButtonTimeout
        SomeUserInput = 30
    End Enum

    ''' <summary>
    ''' The unit separator (ASCII 31) between the fields of a line in the loyalty files.
    ''' </summary>
    Private Shared ReadOnly strArray_Seperator_ASCII_31 As Char() = {ChrW(31)}

    ''' <summary>
    ''' The picture list layout a list dialog opens with; the dialog reads it as the least number of
    ''' entries that are shown as buttons.
    ''' </summary>
    Public Enum eListViewType
        ePic500_75_1Hor = 1
    End Enum

    ''' <summary>
    ''' What an entry dialog takes; frmEntry reads it as its longest entry, and a numerical entry
    ''' has no set length.
    ''' </summary>
    Public Enum EntryType
        eNumerical = 0
    End Enum

    ' The logs the loyalty file senders write to.
    Private Const LOGTYPE_THANKQ_FILE_SEND As cLog.eLogType = cLog.eLogType.eLoyalty
    Private Const LOGTYPE_PLAYTECH_NEON_FILE_SENDER As cLog.eLogType = cLog.eLogType.eLoyalty
    Private Const LOGTYPE_EAGLE_EYE_FILE_SETNDER As cLog.eLogType = cLog.eLogType.EAGLEEYE
    Private Const LOGTYPE_ATREEMO_FILE_SENDER As cLog.eLogType = cLog.eLogType.eLoyalty


    Public Sub OnCompleteOrderProc(ByVal bDeductStock As Boolean, ByVal arrPLUS As ArrayList, ByVal objTransaction As EposDatabase.cTransaction, ByVal szCallingProc As String, ByVal objWebOrderTill As cECRRec, ByVal szDefaultClerkDesc As String)
        ' With no transaction, nothing happens.
        If objTransaction IsNot Nothing Then
            ' The kitchen hand-off below still runs when stock deduction is skipped.
            If bDeductStock AndAlso arrPLUS IsNot Nothing Then
                Dim cPlu As New cPlu

                For Each TITM As cTransItem In arrPLUS
                    Dim rPlu As cPluRec

                    rPlu = cPlu.FindCache(TITM.Offset)

                    DoDeductProc(objTransaction, objWebOrderTill, TITM, rPlu, Nothing, szCallingProc, False, Nothing)

                Next

            End If

            Dim ClerkUsage As cClerkUsageResut = objTransaction.GetClerkUsage(True)

            Dim clerk As cClerkRec = Nothing

            ' Clerk stays Nothing unless the last clerk ID is above zero, and is passed on as
            ' Nothing with the default description.
            If ClerkUsage.m_lLastClerkID > 0 Then
                clerk = New cClerk().FindCache(ClerkUsage.m_lLastClerkID)
            End If

            HandleKitchenBrains(objTransaction, clerk, True, szDefaultClerkDesc)
        End If
    End Sub


End Class

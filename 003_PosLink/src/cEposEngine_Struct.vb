Imports EposDatabase
Partial Public Class cEposEngine
    Inherits cEngineBase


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

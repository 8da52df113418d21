' Sends a sold line and the bill's total to each rear display that is present.
Partial Public Class cTransaction

    ' The customer's display and the rear screen show the line sold (its quantity and value) and the bill's total.
    Private Sub ShowOnDisplays(ByVal szDescription As String, ByVal szCurrencySymbol As String, ByVal iQty As Integer, ByVal dValue As Double,
                               ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay)
        ' Either display may be Nothing, and each is fed on its own, so one can be used without
        ' the other.
        If objRearDisplay IsNot Nothing Then
            Dim objLines As New cRearDisplayLines
            ' The display device is given a fixed quantity of 1, while the rear screen below gets
            ' iQty.
            objLines.AddLine1WithValue(szDescription, szCurrencySymbol, 1, CDec(dValue), True, False)
            objLines.AddLine2WithValue(cUsrTxt.Txt("TOTAL") & ":", szCurrencySymbol, 1, TotalToPay(), True, False)
            objRearDisplay.AddDisplayLines(objLines)
        End If
        If objRearForm IsNot Nothing Then
            ' The rear screen takes Double values, so the total is converted with CDbl.
            objRearForm.AddLine1WithValue(szDescription, szCurrencySymbol, iQty, dValue, True, CustomControl.frmRearScreen.eLineType.eJournalLine)
            objRearForm.AddLine2WithValue(cUsrTxt.Txt("TOTAL") & ":", szCurrencySymbol, 1, CDbl(TotalToPay()), True, CustomControl.frmRearScreen.eLineType.eTotal)
        End If
    End Sub

End Class

' Holds one adjustment for an exported menu, together with a list of clerk security group IDs
' built from comma-separated text.
Namespace Classes.OrderGenie
Public Class AdjustmentsRec
    Public Property adjustmentNo As Long
    Public Property adjustmentName As String
    Public Property isServiceCharge As Boolean
    Public Property clerkSecurityAllowed As List(Of Long)

    Public Sub AddClerkSecurity(szSecurity As String)
        If String.IsNullOrEmpty(szSecurity) = False Then
            Dim arrSplit = szSecurity.Split(","c)
            ' The list stays Nothing until a non-empty string arrives.
            If Me.clerkSecurityAllowed Is Nothing Then Me.clerkSecurityAllowed = New List(Of Long)

            For Each szID In arrSplit
                Dim lID As Long = EposDatabase.cUtilities.StringToLong(szID)
                ' Only IDs that convert to a positive value are kept, and each is kept once, so a
                ' group repeated in the text or across calls is added just one time.
                If lID > 0 AndAlso Me.clerkSecurityAllowed.Contains(lID) = False Then
                    Me.clerkSecurityAllowed.Add(lID)
                End If
            Next
        End If
    End Sub
End Class
End Namespace

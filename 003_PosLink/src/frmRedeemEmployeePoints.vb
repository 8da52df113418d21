' Shows a popup listing the transaction lines whose product carries employee points, lets the
' operator set how many of each to redeem in a spin column capped at the line quantity, and posts
' the net change to the loyalty web service as one points redemption. The constructor fills the
' list and records the points already used. The quantity-changed handler keeps a running points
' balance and rejects changes that exceed it. The OK handler compares each spin value with the
' line's existing redemption quantity, and only after the service returns a GUID are the changed
' lines given the redemption and passed back through RedeptionItems and RedemptionGUID.
Imports System.Drawing
Imports EposDatabase
Imports CustomControl
Imports SoapApis

Public Class frmRedeemEmployeePoints
    Inherits frmPopupBase

    Private m_objCurrentClerk As cClerkRec
    Private m_arrPointItems As ArrayList = Nothing
    ''' <summary>
    ''' Remaining points balance; starts as the value passed in and is reduced by each accepted spin
    ''' change in RoundedListview1_OnItemQtyChanged.
    ''' </summary>
    Private m_lAvailablePoints As Long = 0
    Private m_objEmployee As cTransItem
    ''' <summary>
    ''' Points already taken by the lines' existing EmployeeRedemptionQty, summed once in the
    ''' constructor and not changed afterwards.
    ''' </summary>
    Private m_lTotalPointsUsed As Long = 0
    Private m_szEmployeeID As String
    Private m_lClerkID As Long
    Private m_lSchemeNo As Long
    ''' <summary>
    ''' Lines given a redemption by the last successful OK; cleared at the start of each OK press.
    ''' </summary>
    Private m_arrRedemptionItems As New ArrayList
    ''' <summary>
    ''' Set only from a successful service result, so it stays empty when OK closes without a net
    ''' change.
    ''' </summary>
    Private m_szRedemptionGUID As String = String.Empty

    Public Sub New(ByRef objCurrentClerk As cClerkRec, ByRef arrPointItems As ArrayList, ByVal objEmployee As cTransItem, lAvailablePoints As Long)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        SetControlFonts()

        m_objCurrentClerk = objCurrentClerk
        m_arrPointItems = arrPointItems
        m_objEmployee = objEmployee
        m_lAvailablePoints = lAvailablePoints
        m_szEmployeeID = m_objEmployee.CardNoUsed
        m_lClerkID = objCurrentClerk.ClerkID
        m_lSchemeNo = m_objEmployee.SchemeNoUsed

        txtPointsTitle.Text = "Points Available: " & m_lAvailablePoints

        If gblOptions.cThisECR IsNot Nothing Then
            RoundedListview1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableBeeps)
        End If
        RoundedListview1.ItemPadding = 12
        RoundedListview1.Visible = True

        Title = "Employee Points Redemption"

        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            WantPrintButton = True
        Else
            WantPrintButton = False

        End If

        ' Column 6 is the editable spin quantity; columns 5 and 6 start from the line's existing
        ' redemption so OK can work on the difference.
        RoundedListview1.AddCol(1, 1, "QtyX", StringAlignment.Near, "Qty")
        RoundedListview1.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
        RoundedListview1.AddCol(3, 1, "999.9999", StringAlignment.Far, "Value")
        RoundedListview1.AddCol(4, 1, "Points ValueX", StringAlignment.Near, "Points Value")
        RoundedListview1.AddCol(5, 1, "Points UsedX", StringAlignment.Near, "Points Used")
        RoundedListview1.AddCol(6, 1, "XXXXXXXX", StringAlignment.Near, "Qty", RoundedListview.eColType.SpinButton)
        RoundedListview1.ShowHeaders = True

        Dim objNewItem As RoundedListview.RoundedListViewItem
        Dim objPluDB As cPlu = New cPlu
        Dim objPluRec As cPluRec

        If m_arrPointItems IsNot Nothing AndAlso m_arrPointItems.Count > 0 Then
            For Each objTransItem As cTransItem In m_arrPointItems
                objPluRec = objPluDB.FindCache(objTransItem.Offset)
                ' Lines whose product is not in the cache or earns no employee points are left
                ' out, so they cannot be redeemed here.
                If objPluRec IsNot Nothing AndAlso objPluRec.EmployeePoints > 0 Then
                    objNewItem = New RoundedListview.RoundedListViewItem
                    objNewItem.SetItem(1, 1, objTransItem.Quantity)
                    objNewItem.SetItem(2, 1, objTransItem.Description)
                    objNewItem.SetItem(3, 1, objTransItem.TotalValue)
                    objNewItem.SetItem(4, 1, objPluRec.EmployeePoints)
                    objNewItem.SetItem(5, 1, objTransItem.EmployeeRedemptionQty * objPluRec.EmployeePoints)
                    objNewItem.SetItem(6, 1, objTransItem.EmployeeRedemptionQty)
                    ' The row keeps both the transaction line and its product record so the OK and
                    ' quantity handlers can read points and values without another lookup.
                    objNewItem.ItemData = objTransItem
                    objNewItem.ItemData2 = objPluRec
                    ' Caps the spin at the line quantity, so a line cannot redeem more units than
                    ' it holds.
                    objNewItem.SetMaxVal(6, 1, objTransItem.Quantity)
                    Me.RoundedListview1.Items.Add(objNewItem)
                    m_lTotalPointsUsed += objTransItem.EmployeeRedemptionQty * objPluRec.EmployeePoints
                End If
            Next
        End If

        RoundedListview1.SizeToCols(2)
        RoundedListview1.SafeInvalidate()
    End Sub
    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed

        Me.DoCloseForm(System.Windows.Forms.DialogResult.Cancel)

    End Sub
    Public ReadOnly Property RedemptionGUID() As String
        Get
            Return If(m_szRedemptionGUID IsNot Nothing, m_szRedemptionGUID, "")
        End Get
    End Property
    Public ReadOnly Property RedeptionItems() As ArrayList
        Get
            Return m_arrRedemptionItems
        End Get
    End Property
    Private Sub frmWastageBook_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed

        Dim nTotalPointsUsed As Integer = 0
        m_arrRedemptionItems.Clear()
        Dim bAllOK As Boolean = False
        Dim objTI As cTransItem
        Dim objPluRec As cPluRec
        Dim nQtyDiff As Integer

        ' First pass only sums the net points change, e.g. a row moved from 1 to 3 on a 10-point
        ' product adds 20; a reduction gives a negative figure, which is sent as it stands.
        For Each objItem As RoundedListview.RoundedListViewItem In RoundedListview1.Items
            objTI = objItem.ItemData
            objPluRec = objItem.ItemData2
            nQtyDiff = cUtilities.StringToInt(objItem.Item(6, 1)) - objTI.EmployeeRedemptionQty
            If nQtyDiff <> 0 Then
                nTotalPointsUsed += nQtyDiff * objPluRec.EmployeePoints
            End If
        Next

        ' A net of zero, including changes that cancel each other out, closes OK without calling
        ' the service and leaves RedemptionGUID and RedeptionItems empty.
        If nTotalPointsUsed <> 0 Then
            Dim objReq As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
            Dim objResult As Loyalty.AddEmployeeTransactionResult = objReq.AddEmployeeTransaction(String.Empty, m_szEmployeeID, m_lClerkID, CInt(m_lSchemeNo), DateTime.Now, SoapApis.PosLinkLoyaltyWebService.eNumTransType.Redeem, SoapApis.PosLinkLoyaltyWebService.eNumValueType.Points, nTotalPointsUsed, 1, String.Empty)
            ' On a null result or a service error the form stays open, so the operator can retry
            ' or cancel.
            If objResult IsNot Nothing Then
                If objResult.m_bError Then
                    ShowError("Error", objResult.m_szError)
                Else
                    m_szRedemptionGUID = objResult.m_szGUID
                    Dim nUnitVal As Decimal
                    ' Second pass repeats the per-row difference and records it against the
                    ' returned GUID; it runs only after the service has accepted the total.
                    For Each objItem As RoundedListview.RoundedListViewItem In RoundedListview1.Items
                        objTI = objItem.ItemData
                        objPluRec = objItem.ItemData2
                        nQtyDiff = cUtilities.StringToInt(objItem.Item(6, 1)) - objTI.EmployeeRedemptionQty
                        If nQtyDiff <> 0 Then
                            ' Unit value is the line value over its quantity, e.g. 9.00 over 3
                            ' gives 3.00, so a 2-unit redemption is worth 6.00; a zero quantity
                            ' gives zero instead of dividing by zero.
                            If objTI.Quantity <> 0 Then
                                nUnitVal = CDec(objTI.TotalValue / objTI.Quantity)
                            Else
                                nUnitVal = 0
                            End If

                            objTI.AddEmployeeRedemption(objResult.m_szGUID, objPluRec.EmployeePoints, nQtyDiff, nUnitVal, nQtyDiff * nUnitVal, m_szEmployeeID, m_lSchemeNo)
                            m_arrRedemptionItems.Add(objTI)
                        End If
                    Next
                    bAllOK = True
                End If
            Else
                ShowError("Error", objReq.LastException)
            End If
            ' The request object is disposed whether or not the call succeeded.
            objReq.Dispose()
            objReq = Nothing
            If bAllOK Then
                Me.DoCloseForm(System.Windows.Forms.DialogResult.OK)
            End If
        Else
            Me.DoCloseForm(System.Windows.Forms.DialogResult.OK)
        End If

    End Sub
    Private Sub DoCloseForm(ByVal objRes As System.Windows.Forms.DialogResult)

        Me.CloseForm(objRes)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Column 6 is read as the quantity before this change, with e.NewValue as the proposed one;
    ''' setting e.Cancel rejects it.
    ''' </summary>
    Private Sub RoundedListview1_OnItemQtyChanged(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles RoundedListview1.OnItemQtyChanged
        Dim nNewQty As Integer = cUtilities.StringToInt(e.NewValue)
        Dim objPluRec As cPluRec = e.Item.ItemData2
        Dim nOrigQty As Integer = CInt(e.Item.Item(6, 1))
        Dim nPointsToAdd As Integer = (nNewQty - nOrigQty) * objPluRec.EmployeePoints
        ' Adds this step's points to the constructor's fixed used total and compares with the
        ' running balance, e.g. used 20 and balance 100, a 10-point product moving from 1 to 3
        ' adds 20: 40 is within 100, so the balance drops to 80.
        If m_lTotalPointsUsed + nPointsToAdd > m_lAvailablePoints Then
            e.Cancel = True
            ShowError("Error", "Insufficient Points")
        Else

            m_lAvailablePoints -= nPointsToAdd
            ' Only the Points Used column is refreshed; the Points Available title keeps its
            ' opening value.
            e.Item.SetItem(5, 1, nNewQty * objPluRec.EmployeePoints)
        End If
    End Sub
End Class

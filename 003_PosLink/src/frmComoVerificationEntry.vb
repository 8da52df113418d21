''' <summary>
''' Keypad entry of the verification code for a Como card payment or top-up.
''' </summary>
Partial Public Class frmComoVerificationEntry
    Private m_objTrans As EposDatabase.cTransaction
    Private m_szObjectRef As String
    Private m_eIdentifier As EposDatabase.cTransItem.eComoIdentifier
    Private m_iTextFormat As Integer

    Public Sub New(ByVal objTrans As EposDatabase.cTransaction, ByVal szObjectRef As String, ByVal eIdentifier As EposDatabase.cTransItem.eComoIdentifier, _
                   ByVal szTitle As String, ByVal SwipeType As EposDatabase.cMagCardConfig.eNumCardTypes, ByVal iTextFormat As Integer, ByVal bShowQtyButton As Boolean)
        MyBase.New(szTitle, SwipeType, 0, bShowQtyButton, False, String.Empty)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objTrans = objTrans
        m_szObjectRef = szObjectRef
        m_eIdentifier = eIdentifier
        m_iTextFormat = iTextFormat
        AddHandler KeyPadControl1.OnButton, AddressOf ComoKeyPad_OnButton
    End Sub

    ''' <summary>
    ''' Places a key on the entry's keypad, as the engine adds its Generate Code key.
    ''' </summary>
    Public Function InitKey(ByVal iCol As Integer, ByVal iRow As Integer, ByVal objColour As Color, ByVal bVisible As Boolean,
                            ByVal eType As CustomControl.Keypad.Keypadkey.enumButtonType, ByVal szText As String, Optional ByVal objImage As Image = Nothing,
                            Optional ByVal eImagePos As CustomControl.Theme.ImagePosition = CustomControl.Theme.ImagePosition.Center, Optional ByVal bRepeat As Boolean = False,
                            Optional ByVal iKeyWidth As Integer = 1, Optional ByVal szAbcText As String = "", Optional ByVal objItemData As Object = Nothing,
                            Optional ByVal iButtonNo As Integer = 0) As CustomControl.Keypad.Keypadkey
        Return KeyPadControl1.InitKey(iCol, iRow, objColour, bVisible, eType, szText, objImage, eImagePos, bRepeat, iKeyWidth, szAbcText, objItemData, iButtonNo)
    End Function

    Private Sub ComoKeyPad_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs)
        If e.KeyType = CustomControl.Keypad.Keypadkey.enumButtonType.eGenerate Then
            GenerateCode()
        End If
    End Sub

    ''' <summary>
    ''' Asks Como to send the customer a verification code for the card this entry is for. A
    ''' failure shows its message in the title; the entry stays open either way.
    ''' </summary>
    Private Sub GenerateCode()
        Try
            Dim objInterfaceComo As cInterfaces.cComoInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eComoInterface, gblOptions.szAppPath)
            Dim objThisEcr As EposDatabase.cECRRec = gblOptions.cThisECR
            Dim objRequests As New cComoRequests(objThisEcr.EcrNo, objThisEcr.Description, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, objInterfaceComo.URL, objInterfaceComo.APIKey, objInterfaceComo.TimeOut, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
            Dim objResult As cComoRequests.cGetVerificationCodeResult = objRequests.GetVerificationCode(m_szObjectRef, m_objTrans, m_eIdentifier)
            objRequests.Dispose()
            If objResult.m_bError Then
                Title = objResult.m_szError
            End If
        Catch ex As Exception
            Title = ex.Message
        End Try
    End Sub
End Class

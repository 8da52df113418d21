''' <summary>
''' Fetches the wastage reason codes from the loyalty web service and resolves them into one chosen
''' reason. ShowReasons builds a selection list from every usable code. A single usable code is
''' taken without showing the list, and several codes prompt the user. The outcome comes back in a
''' cReasonResult that holds the code number and translation, or an error or cancel flag. The
''' service request object and the list form are disposed before returning.
''' </summary>
Public Class cWastageReasons

    ''' <summary>
    ''' m_bError and m_bCancel are independent flags. m_szError is filled only when the service
    ''' reports an error or returns nothing, and m_objReasonRec is filled only on a successful pick.
    ''' </summary>
    Public Class cReasonResult
        Public m_bError As Boolean
        Public m_szError As String = ""
        Public m_bCancel As Boolean
        Public m_objReasonRec As New EposDatabase.cReasonCodesRec
    End Class

    Public Shared Function ShowReasons(ByVal objBaseForm As frmBase) As cReasonResult

        Dim objLoyaltyRequests As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, _
                                                              EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                              EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                              EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                              EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                              gblOptions.objLicenceInfo, _
                                                              gblOptions.szVersionString)

        ' A Nothing result means the request itself failed, so the message is taken from
        ' LastException further down rather than from the result.
        Dim objData As Global.SoapApis.Loyalty.GetCodesResult = objLoyaltyRequests.GetCodes("WREASON")
        Dim objResult As New cReasonResult

        If Not objData Is Nothing Then
            If objData.m_eErrorCode <> SoapApis.Loyalty.eNumErrorStatus.eError Then
                ' When the service returns no codes array, both flags stay False and the reason
                ' record stays unfilled.
                If Not objData.m_arrCodes Is Nothing Then

                    Dim objCodesRec As Global.SoapApis.Loyalty.CodesRec
                    Dim frmList As New frmListSelection
                    Dim lvItem As CustomControl.RoundedListview.RoundedListViewItem
                    Dim iCount As Int32 = 0

                    frmList.Title = EposDatabase.cUsrTxt.Txt("Select Wastage Reason")
                    For Each objCodesRec In objData.m_arrCodes
                        ' Entries without a code are skipped and not counted, so iCount matches
                        ' the number of rows actually added to the list.
                        If Not objCodesRec Is Nothing AndAlso _
                           Not objCodesRec.m_szCode Is Nothing Then

                            lvItem = New CustomControl.RoundedListview.RoundedListViewItem
                            lvItem.SetItem(1, 1, objCodesRec.m_szCode)
                            lvItem.SetItem(2, 1, objCodesRec.m_szTranslation)
                            lvItem.ItemData = objCodesRec.m_szCode
                            frmList.AddItem(lvItem)
                            iCount += 1
                        End If
                    Next
                    If iCount > 0 Then
                        ' Exactly one entry qualified, so this loop stops on it with Exit For and
                        ' leaves objCodesRec pointing at that entry.
                        If iCount = 1 Then
                            For Each objCodesRec In objData.m_arrCodes
                                If Not objCodesRec Is Nothing AndAlso _
                                   Not objCodesRec.m_szCode Is Nothing Then Exit For
                            Next
                            ' The code text is converted to a number, so a code of "12" gives
                            ' m_lCodeNo 12.
                            objResult.m_objReasonRec.m_lCodeNo = EposDatabase.cUtilities.StringToLong(objCodesRec.m_szCode)
                            objResult.m_objReasonRec.Description = objCodesRec.m_szTranslation
                        Else
                            frmList.ShowDialog(objBaseForm)
                            If frmList.DialogResult = Windows.Forms.DialogResult.OK Then
                                lvItem = frmList.SelectedListItem
                                If Not lvItem Is Nothing Then
                                    objResult.m_objReasonRec.m_lCodeNo = CLng(lvItem.ItemData)
                                    ' Column 2 of the chosen row holds the translation set when
                                    ' the row was built.
                                    objResult.m_objReasonRec.Description = CStr(lvItem.Item(2, 1))
                                Else
                                    ' OK was returned with no row selected, which is reported as
                                    ' an error rather than a cancel.
                                    objResult.m_bError = True
                                End If
                            Else
                                objResult.m_bCancel = True
                            End If

                        End If
                    Else
                        ' Codes existed but none had a code value, giving an error with no
                        ' message.
                        objResult.m_bError = True
                    End If
                    ' The form is disposed on every path through this branch, including the
                    ' single-code case where it was never shown.
                    frmList.Dispose()
                    frmList = Nothing
                Else
                    objResult.m_bCancel = False
                End If
            Else
                objResult.m_bError = True
                objResult.m_szError = objData.m_szError
            End If
        Else
            objResult.m_bError = True
            objResult.m_szError = objLoyaltyRequests.LastException
        End If

        objLoyaltyRequests.Dispose()
        objLoyaltyRequests = Nothing
        Return objResult

    End Function

End Class

' Holds the outcome of processing one media entry. CopyIn moves the fields the key handler needs
' into a KEYRETURN_STRUCT.
Imports PosLink.EngineEnums
Imports EposDatabase

Public Class cProcessMediaResult
    Public szText As String = String.Empty
    Public iRetCode As eNumRetCode
    Public szReference As String = String.Empty
    Public szJournalText As String = String.Empty
    Public szMsgBoxTitleText As String = String.Empty
    Public bMakeFormFocus As Boolean
    Public bShowTextIfOKResult As Boolean
    Public bResetFunctionBarPage As Boolean ' Patch 4.2312
    Public objMediaItem As cTransItem
    Public bComplete As Boolean
    Public m_objKPResult As cPrinting.cSendToKPsResult = Nothing

    ''' <summary>
    ''' Copies eight fields. The media item, the completion flag and the kitchen-printer result are
    ''' not copied. The target is taken ByRef, so the assignments reach the caller's variable even
    ''' when it is a value type.
    ''' </summary>
    Public Sub CopyIn(ByRef objRetValue As KEYRETURN_STRUCT)
        objRetValue.szText = szText
        objRetValue.iRetCode = iRetCode
        objRetValue.szReference = szReference
        objRetValue.szJournalText = szJournalText
        objRetValue.szMsgBoxTitleText = szMsgBoxTitleText
        objRetValue.bMakeFormFocus = bMakeFormFocus
        objRetValue.bShowTextIfOKResult = bShowTextIfOKResult
        objRetValue.bResetFunctionBarPage = bResetFunctionBarPage ' Patch 4.2312
    End Sub
End Class

' A dialog that edits one room charge code mapping record passed in by the caller. The constructor
' fills three combos: shifts and PMS codes from the supplied lists, and seating areas from the
' database. It then selects each combo's first entry and applies the record's stored values. On OK
' the selections are written back into that same record object, which the caller can read through
' Record. The shift combo is shown only while a specific seating area is selected.
Imports EposDatabase
Imports System.Windows.Forms
Imports CustomControl

Public Class frmRoomChargeCodeMappingsEdit

    Inherits PosLink.frmProgramBase
    Private m_objNode As TreeNode
    Private m_objTreeControl As CustomControl.TriStateTreeViewEx
    Private m_objRec As EposDatabase.cRoomChargeCodeMappingsRec
    Private m_bNewRecord As Boolean = False
    Private m_lSiteId As Long


    Public Sub New(ByVal bNewRecord As Boolean, ByVal lSiteId As Long, ByRef objRec As EposDatabase.cRoomChargeCodeMappingsRec, ByVal objNode As TreeNode, ByVal objTreeControl As CustomControl.TriStateTreeViewEx, ByVal arrShittItems() As cListHandler.cGetListItem, ByVal arrPmsCodes() As cListHandler.cGetListItem)

        InitializeComponent()
        m_bDoesNotBroadcast = True
        m_lSiteId = lSiteId
        ' The Default entry carries 0, so a record whose shift number is 0 selects it.
        comShiftNo.Items.Add(New ComboBoxExItem("Default", 0))

        If arrShittItems IsNot Nothing Then
            Dim aItem As cListHandler.cGetListItem

            For Each aItem In arrShittItems
                ' Each shift shows m_szVal2 and carries m_szVal1 converted to a number, e.g. the
                ' pair ("3", "Late") gives the text "Late" with data 3.
                comShiftNo.Items.Add(New CustomControl.ComboBoxExItem(aItem.m_szVal2, cUtilities.StringToLong(aItem.m_szVal1)))
            Next

        End If


        m_objTreeControl = objTreeControl
        m_objNode = objNode
        m_objRec = objRec
        m_bNewRecord = bNewRecord

        Dim objCodes As New EposDatabase.cReasonCodes
        Dim objCodeRec As EposDatabase.cReasonCodesRec


        If arrPmsCodes IsNot Nothing Then

            For Each objItem As cListHandler.cGetListItem In arrPmsCodes

                ' The text falls back to the code when the description is empty. The item data
                ' always holds the code string m_szVal1, which is what MappedChargeCode is matched
                ' against and saved from.
                Dim szText As String = objItem.m_szVal2

                If szText.Length = 0 Then

                    szText = objItem.m_szVal1

                End If

                Dim aNewItem As New CustomControl.ComboBoxExItem(szText, 0)
                aNewItem.ItemData = objItem.m_szVal1
                comMapping.Items.Add(aNewItem)

            Next

        End If

        ' A positive PoS charge code names a reason code, looked up among sale reason codes for
        ' MapToReasonCodeSale and among PMS charge codes otherwise. Zero or less titles the form
        ' as the default mapping.
        If (objRec.m_lPoSChargeCode > 0) Then

            If (objRec.m_eCodeType = cRoomChargeCodeMappings.enumCodeType.MapToReasonCodeSale) Then

                objCodeRec = objCodes.FindCache(EposDatabase.cReasonCodes.eReasonCodes.REASON_SALE_RC, objRec.m_lPoSChargeCode)

            Else

                objCodeRec = objCodes.FindCache(EposDatabase.cReasonCodes.eReasonCodes.REASON_PMS_CHARGE, objRec.m_lPoSChargeCode)

            End If


            ' A code missing from the cache gives an Unknown title rather than an error.
            If objCodeRec IsNot Nothing Then

                Title = "Mapping For " & objCodeRec.Description

            Else

                Title = "Unknown Mapping"

            End If
        Else
            Title = "Default Mapping"
        End If


        WantDeleteConfirmation = False

        ' Delete is offered only for an existing record, and it runs without a confirmation
        ' prompt.
        If bNewRecord = True Then
            DELETEButtonVisible = False
        Else
            DELETEButtonVisible = True
        End If

        Dim objAreas As New EposDatabase.cSeatingAreas
        Dim lAreaNo As Long

        comSeatingArea.Items.Clear()
        ' There is a single display column, which SetItem(1, ...) fills for each entry.
        comSeatingArea.AddCol(1, 400)

        Dim objItemNew As New CustomControl.ComboBoxExItem

        objItemNew.SetItem(1, "Default")
        objItemNew.ItemData = 0
        comSeatingArea.Items.Add(objItemNew)

        ' After the Default entry with data 0, each seating area adds its description with AreaNo
        ' as item data.
        If objAreas.Find("", True) Then

            While (objAreas.EOF = False)
                lAreaNo = objAreas.Fields("AreaNo")

                objItemNew = New CustomControl.ComboBoxExItem

                objItemNew.SetItem(1, objAreas.Fields("Description"))
                objItemNew.ItemData = lAreaNo

                comSeatingArea.Items.Add(objItemNew)

                objAreas.MoveNext()

            End While

        End If

        ' The recordset is closed whether or not Find returned rows.
        objAreas.Close()

        ' Each combo gets a starting selection before the record's values are applied below.
        If (comShiftNo.Items.Count > 0) Then

            comShiftNo.SelectedIndex = 0

        End If

        If (comSeatingArea.Items.Count > 0) Then

            comSeatingArea.SelectedIndex = 0

        End If

        If (comMapping.Items.Count > 0) Then

            comMapping.SelectedIndex = 0

        End If

        ' Setting the seating area fires comSeatingArea_SelectedIndexChanged, which shows or hides
        ' the shift combo for the record's area.
        comSeatingArea.SelectedItemData = m_objRec.m_lSeatingArea
        comShiftNo.SelectedItemData = m_objRec.m_lShiftNumber

        comMapping.SelectedItemData = m_objRec.MappedChargeCode
    End Sub

    Public ReadOnly Property Record() As EposDatabase.cRoomChargeCodeMappingsRec
        Get
            Return m_objRec
        End Get
    End Property

    ''' <summary>
    ''' The selections go into the same record instance the caller supplied, and the form then
    ''' closes with OK.
    ''' </summary>
    Private Sub frmTaxGroupLinksAdd_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        m_objRec.m_lShiftNumber = comShiftNo.SelectedItemData
        m_objRec.m_lSeatingArea = comSeatingArea.SelectedItemData
        m_objRec.MappedChargeCode = comMapping.SelectedItemData
        CloseForm(System.Windows.Forms.DialogResult.OK)

    End Sub

    Private Sub comSeatingArea_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comSeatingArea.SelectedIndexChanged

        ' Only a specific area (data above 0) shows the shift combo and its label; Default hides
        ' both.
        If comSeatingArea.SelectedItemData > 0 Then
            comShiftNo.Visible = True
            lblShiftNo.Visible = True
        Else
            comShiftNo.Visible = False
            lblShiftNo.Visible = False
        End If

    End Sub
End Class

''' <summary>
''' Edits one function record, keyed by FunctionNo, with m_lCurrentOffset as the key. LoadRecord
''' finds the row and fills the controls; if there is no row, it resets the cached record and hides
''' the delete button. Choosing a function type then lets that type's flag class decide which value
''' controls are shown and how they are labelled. SaveRecord writes every field, storing zero or an
''' empty string for any control left hidden, and DeleteRecord removes the rows and the cached copy.
''' The OK and delete events route to these two methods, and both drop-downs pass their changes on
''' to the selected type's flag class.
''' </summary>
Public Class frmFunctions

#Region "Member vars"
    ''' <summary>
    ''' Record set used to find, edit, add and update rows; LoadRecord and SaveRecord each close it
    ''' when they finish.
    ''' </summary>
    Private m_rstFunctions As New EposDatabase.cFunctions
    ''' <summary>
    ''' Holds the loaded record; the type-change handler applies type defaults only when its m_lID
    ''' is below 1.
    ''' </summary>
    Private m_objFunctionRec As New EposDatabase.cFunctionsRec

#End Region

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        lstFunctionType.HeaderHeight = -1

        ' Each list item carries the type number as ItemData, which is saved as FunctionType, and
        ' a cFunctionKeyTypes object as ItemData2, which the handlers below read.
        m_rstFunctions.InitFunctionTypesListView(lstFunctionType)

    End Sub


    Public Overrides Function DeleteRecord() As Boolean

        ' Removes every row whose FunctionNo matches the current offset and returns the result of
        ' that removal.
        DeleteRecord = m_rstFunctions.DeleteALL("FunctionNo = " & m_lCurrentOffset)
        ' Drops the cached copy so the cache stays in step with the table.
        m_rstFunctions.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean


        Dim objItem As EposDatabase.cFunctions.cFunctionKeyTypes

        ' A blank description takes the selected type's own description, so the saved row always
        ' gets some text when a type is chosen.
        If lstFunctionType.SelectedItem IsNot Nothing Then
            objItem = lstFunctionType.SelectedItem.ItemData2

            If objItem IsNot Nothing Then
                If txtDescription.Text = String.Empty Then txtDescription.Text = objItem.m_szDescription
            End If
        End If

        ' An existing row is edited in place; a new row is added, and only a new row needs its
        ' FunctionNo key set.
        If m_rstFunctions.Find("FunctionNo = " & m_lCurrentOffset) Then
            m_rstFunctions.Edit()
        Else
            m_rstFunctions.AddNew()
            m_rstFunctions.SetFields("FunctionNo", m_lCurrentOffset)
        End If

        m_rstFunctions.SetFields("Description", txtDescription.Text)

        If lstFunctionType.SelectedItem IsNot Nothing Then
            m_rstFunctions.SetFields("FunctionType", lstFunctionType.SelectedItem.ItemData)
        Else
            m_rstFunctions.SetFields("FunctionType", 0)
        End If

        ' Hidden controls belong to no field of the chosen type, so their columns are zeroed;
        ' otherwise values from a previously chosen type would persist. Val reads the leading
        ' number, so "12.5x" saves as 12.5 and "" saves as 0.
        If txtDoubleVal1.Visible Then
            m_rstFunctions.SetFields("DoubleValue1", Val(txtDoubleVal1.Text))
        Else
            m_rstFunctions.SetFields("DoubleValue1", 0)
        End If

        If txtDoubleVal2.Visible Then
            m_rstFunctions.SetFields("DoubleValue2", Val(txtDoubleVal2.Text))
        Else
            m_rstFunctions.SetFields("DoubleValue2", 0)
        End If

        If comDropDown1.Visible Then
            m_rstFunctions.SetFields("DropDownValue1", comDropDown1.SelectedItemData)
        Else
            m_rstFunctions.SetFields("DropDownValue1", 0)
        End If

        If comDropDown2.Visible Then
            m_rstFunctions.SetFields("DropDownValue2", comDropDown2.SelectedItemData)
        Else
            m_rstFunctions.SetFields("DropDownValue2", 0)
        End If

        If FlagsControl1.Visible Then
            m_rstFunctions.SetFields("Flag1", FlagsControl1.Flag)
        Else
            m_rstFunctions.SetFields("Flag1", 0)
        End If


        If txtStringVal1.Visible Then
            m_rstFunctions.SetFields("StringValue1", txtStringVal1.Text)
        Else
            m_rstFunctions.SetFields("StringValue1", "")
        End If


        If txtStringVal2.Visible Then
            m_rstFunctions.SetFields("StringValue2", txtStringVal2.Text)
        Else
            m_rstFunctions.SetFields("StringValue2", "")
        End If

        ' Commits the row and then closes the record set, as LoadRecord does.
        m_rstFunctions.Update()
        m_rstFunctions.Close()

        Return True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        ' Kept so that later saves and deletes act on this same FunctionNo.
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset


        If m_rstFunctions.Find("FunctionNo = " & m_lCurrentOffset) Then

            ' Filled before the type is selected, because the selection handler reads m_lID from
            ' it to decide whether to apply defaults.
            m_objFunctionRec.InitFromDatabase(m_rstFunctions)

            txtDescription.Text = m_rstFunctions.Fields("Description")
            lstFunctionType.SelectItemFromItemData(m_rstFunctions.Fields("FunctionType"))

            txtDoubleVal1.Text = m_rstFunctions.DoubleValue("DoubleValue1")
            txtDoubleVal2.Text = m_rstFunctions.DoubleValue("DoubleValue2")


            comDropDown1.SelectedItemData = m_rstFunctions.Fields("DropDownValue1")
            FlagsControl1.Flag = m_rstFunctions.Fields("Flag1")

            txtStringVal1.Text = m_rstFunctions.StringValue("StringValue1")
            txtStringVal2.Text = m_rstFunctions.StringValue("StringValue2")

        Else

            ' Reset before type 0 is selected, so the handler does not see the previously loaded
            ' record.
            m_objFunctionRec.Reset()

            lstFunctionType.SelectItemFromItemData(0)
            ' There is no stored row yet, so there is nothing to delete.
            Me.DELETEButtonVisible = False

        End If

        m_rstFunctions.Close()

        Return True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub


    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub lstFunctionType_OnItemSelChanged(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstFunctionType.OnItemSelChanged

        Dim objItem As EposDatabase.cFunctions.cFunctionKeyTypes

        ' Every value control is hidden first; the flag class re-shows only those its type uses. A
        ' type without a flag class leaves them all hidden, so SaveRecord stores zeros and empty
        ' strings for it.
        txtDoubleVal1.Visible = False
        txtDoubleVal2.Visible = False

        comDropDown1.Visible = False
        comDropDown2.Visible = False

        FlagsControl1.Visible = False

        lblDoubleVal1.Visible = False
        lblDoubleVal2.Visible = False
        lbComboVal1.Visible = False
        lbComboVal2.Visible = False

        lblStringVal1.Visible = False
        txtStringVal1.Visible = False

        lblStringVal2.Visible = False
        txtStringVal2.Visible = False


        If Not e.Item Is Nothing Then
            objItem = e.Item.ItemData2

            'If we use flags for combobox prompt, need to set these up here dynamically!
            'They will overwrite the previous comboboxes.


            If objItem.m_objFlagClass IsNot Nothing Then

                objItem.m_objFlagClass.InitCombo1(lbComboVal1, comDropDown1)
                objItem.m_objFlagClass.InitCombo2(lbComboVal2, comDropDown2)

                objItem.m_objFlagClass.InitDoubleValue1(lblDoubleVal1, txtDoubleVal1)
                objItem.m_objFlagClass.InitDoubleValue2(lblDoubleVal2, txtDoubleVal2)

                objItem.m_objFlagClass.InitStringValue1(lblStringVal1, txtStringVal1)
                objItem.m_objFlagClass.InitStringValue2(lblStringVal2, txtStringVal2)

                objItem.m_objFlagClass.InitFlags1(FlagsControl1)

                objItem.m_objFlagClass.InitSetupScreen(m_objFunctionRec)

                ' Defaults are applied only to a record that has no ID yet, so the values of an
                ' existing record are not overwritten.
                If m_objFunctionRec.m_lID < 1 Then
                    objItem.m_objFlagClass.SetDefaults(comDropDown1, comDropDown2, txtDoubleVal1, txtStringVal1, txtStringVal2, FlagsControl1, txtDoubleVal2)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Tells the selected type's flag class that drop-down 1 changed; nothing happens when no type
    ''' or no flag class is selected.
    ''' </summary>
    Private Sub comDropDown1_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comDropDown1.SelectedValueChanged
        If lstFunctionType.SelectedItem IsNot Nothing Then
            Dim objItem As EposDatabase.cFunctions.cFunctionKeyTypes = lstFunctionType.SelectedItem.ItemData2
            If objItem IsNot Nothing Then
                If objItem.m_objFlagClass IsNot Nothing Then
                    objItem.m_objFlagClass.ComboChanged(sender, 1)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as above for drop-down 2, passing 2 so the flag class can tell the two apart.
    ''' </summary>
    Private Sub comDropDown2_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comDropDown2.SelectedValueChanged
        If lstFunctionType.SelectedItem IsNot Nothing Then
            Dim objItem As EposDatabase.cFunctions.cFunctionKeyTypes = lstFunctionType.SelectedItem.ItemData2
            If objItem IsNot Nothing Then
                If objItem.m_objFlagClass IsNot Nothing Then
                    objItem.m_objFlagClass.ComboChanged(sender, 2)
                End If
            End If
        End If
    End Sub

End Class

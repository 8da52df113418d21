' Edits one options record per KP or KV number, choosing the record type from the current program
' number and keying rows in the cKPKVOptions table by RecType and Offset. LoadRecord stores the
' offset in m_lCurrentOffset, fills the mapping combo and flag descriptions for that type, then
' shows the stored Mapping and Flags1 values or zeros. Pressing OK runs SaveRecord, which adds or
' edits the row and on success calls DeleteRedirector for the type. Pressing Delete removes the
' row and its cache entry. Both depend on the offset set by LoadRecord.
Imports EposDatabase
Public Class frmKPKVOptions
    Inherits frmProgramBase

    ''' <summary>
    ''' Reused by every method; SaveRecord and LoadRecord each open a query on it and close it
    ''' before returning.
    ''' </summary>
    Dim m_KPKVOptions As New cKPKVOptions
    Public Sub New()


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Overrides Function DeleteRecord() As Boolean
        ' Stays False for any other program number, so nothing is deleted.
        Dim bRet As Boolean
        Select Case CurrentProgram.ProgramNo
            Case cProgramItems.enumProgramOptions.KPProgramOptions
                bRet = m_KPKVOptions.DeleteALL("RecType=" & cKPKVOptions.ePrinterRecType.KP & " AND Offset=" & m_lCurrentOffset)
                ' The cache key joins the record type value and the offset with a colon.
                Call m_KPKVOptions.RemoveCacheRec(cKPKVOptions.ePrinterRecType.KP & ":" & m_lCurrentOffset)
            Case cProgramItems.enumProgramOptions.KVProgramOptions
                bRet = m_KPKVOptions.DeleteALL("RecType=" & cKPKVOptions.ePrinterRecType.KV & " AND Offset=" & m_lCurrentOffset)
                Call m_KPKVOptions.RemoveCacheRec(cKPKVOptions.ePrinterRecType.KV & ":" & m_lCurrentOffset)
        End Select
        DeleteRecord = bRet
    End Function
    Public Overrides Function SaveRecord() As Boolean
        Dim bRet As Boolean = False
        Dim rt As cKPKVOptions.ePrinterRecType
        Select Case CurrentProgram.ProgramNo
            Case cProgramItems.enumProgramOptions.KPProgramOptions
                rt = cKPKVOptions.ePrinterRecType.KP
            Case cProgramItems.enumProgramOptions.KVProgramOptions
                rt = cKPKVOptions.ePrinterRecType.KV
        End Select
        ' rt keeps its default of zero when neither case matches, so nothing is saved and False is
        ' returned.
        If rt <> 0 Then
            If m_KPKVOptions.Open("Select * From " & m_KPKVOptions.TableName & " Where RecType=" & rt & " AND Offset = " & m_lCurrentOffset, False) Then
                ' No row yet for this type and offset, so a new one is created with its key
                ' fields; otherwise the existing row is edited in place.
                If m_KPKVOptions.EOF Then
                    Call m_KPKVOptions.AddNew()
                    Call m_KPKVOptions.SetFields("RecType", rt)
                    Call m_KPKVOptions.SetFields("Offset", m_lCurrentOffset)
                Else
                    Call m_KPKVOptions.Edit()
                End If
                Call m_KPKVOptions.SetFields("Mapping", comMapping.SelectedItemData)
                Call m_KPKVOptions.SetFields("Flags1", Flags1.Flag)
                bRet = m_KPKVOptions.Update()
            End If
            ' Runs whether or not Open succeeded.
            Call m_KPKVOptions.Close()
            If bRet Then
                ' Only reached after a successful Update.
                Call cKPKVOptions.DeleteRedirector(mainModule.gblOptions.szAppPath, rt)
            End If
        End If
        SaveRecord = bRet
    End Function
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Dim rt As cKPKVOptions.ePrinterRecType
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        DELETEButtonVisible = False

        Select Case CurrentProgram.ProgramNo

            Case cProgramItems.enumProgramOptions.KPProgramOptions
                rt = cKPKVOptions.ePrinterRecType.KP

                lblOffset.Text = "KP No:"
                Title = "KP Options"
                Call (New cPrinters).InitKPMappingsCombo(comMapping)

            Case cProgramItems.enumProgramOptions.KVProgramOptions
                rt = cKPKVOptions.ePrinterRecType.KV
                lblOffset.Text = "KV No:"
                Title = "KV Options"
                Call (New cKitchenVideo).InitKVMappingsCombo(comMapping)


            Case Else
                lblOffset.Text = String.Empty

        End Select

        ' Descriptions are set up before the stored flags are assigned below, and this call runs
        ' even when rt is zero.
        Call cKPKVOptions.InitFlagDescriptions(rt, Flags1)
        If rt <> 0 Then
            If m_KPKVOptions.Open("Select * From " & m_KPKVOptions.TableName & " Where RecType=" & rt & " AND Offset = " & m_lCurrentOffset, False) Then
                If Not m_KPKVOptions.EOF Then
                    comMapping.SelectedItemData = m_KPKVOptions.IntValue("Mapping")
                    Flags1.Flag = m_KPKVOptions.LongValue("Flags1")
                Else
                    ' With no stored row the form shows mapping 0 and no flags set.
                    comMapping.SelectedItemData = 0
                    Flags1.Flag = 0
                End If
            End If
            Call m_KPKVOptions.Close()
        End If
        LoadRecord = True
    End Function
    ''' <summary>
    ''' The Boolean results of DeleteRecord and SaveRecord are not used by these handlers.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub
End Class

' Edits which kitchen printers (KP) and kitchen videos (KV) are enabled for one external
' application type, stored as two flag words in the ExternalAppConfig row whose AppType is the
' current offset. InitScreen labels each flag with the description of that slot's default mapping.
' LoadRecord sets both flag sets to &HFFFF, then replaces them with the app's row. If that row is
' missing or the query fails, it uses the first terminal config row instead. SaveRecord adds or
' edits the app's row on OK, and DeleteRecord does nothing but return True.
Option Explicit On

Imports EposDatabase

Public Class frmExternalAppConfig

    Private m_Recordset As New cExternalAppConfiguration()

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        InitScreen()

    End Sub

    Private Sub InitScreen()

        Dim lLoop As Integer

        Dim rsKVs As New cKitchenVideo()
        Dim rsKPKVoptions As New cKPKVOptions()
        Dim rsPrinters As New cPrinters()

        KPFlags.ClearFlagDescriptions()
        KVFlags.ClearFlagDescriptions()

        ' KP's
        With rsKPKVoptions
            For lLoop = 1 To .MaxKP
                ' DefaultMapping(1, n) is the default mapping for KP n, and its printer
                ' description becomes the label of flag n.
                KPFlags.SetFlagText(lLoop, rsPrinters.GetKPMappingDesc(.DefaultMapping(1, lLoop)))
            Next
        End With


        ' KV's
        With rsKPKVoptions
            For lLoop = 1 To .MaxKV
                ' Row index 2 selects the KV defaults, which are labelled from the kitchen video
                ' descriptions.
                KVFlags.SetFlagText(lLoop, rsKVs.GetKVMappingDesc(.DefaultMapping(2, lLoop)))
            Next
        End With


    End Sub


    Public Overrides Function DeleteRecord() As Boolean
        Return True
    End Function

    Public Overrides Function SaveRecord() As Boolean

        Dim bRet As Boolean = False
        With m_Recordset

            ' If Open fails, nothing is written and the function returns False.
            If .Open("Select * From ExternalAppConfig Where Apptype=" & m_lCurrentOffset, False) Then

                ' EOF straight after the query means this AppType has no row yet, so a new row is
                ' added and its key is set.
                If .EOF Then
                    'Add

                    .AddNew()
                    .SetFields("AppType", m_lCurrentOffset)

                Else
                    'Edit

                    .Edit()

                End If

                .SetFields("EnabledKPs", KPFlags.Flag)
                .SetFields("EnabledKVs", KVFlags.Flag)

                ' The return value follows Update, so a failed write shows up to the caller.
                bRet = .Update()
            End If

            .Close()
        End With

        Return bRet


    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Me.SuspendLayout()
        Dim bData As Boolean = True

        m_lCurrentOffset = lOffset

        ' &HFFFF sets the low 16 bits, which leaves every flag enabled when neither table provides
        ' a value.
        KPFlags.Flag = &HFFFFL
        KVFlags.Flag = &HFFFFL

        With m_Recordset

            If .Open("Select * From ExternalAppConfig Where Apptype=" & m_lCurrentOffset, False) Then

                If Not .EOF Then

                    KPFlags.Flag = .LongValue("EnabledKps")
                    KVFlags.Flag = .LongValue("EnabledKvs")

                Else
                    'Check if there is existing configuration from terminal config table.
                    Dim rst As New cTerminalConfig
                    ' The fallback takes the first terminal config row and reads its
                    ' EnabledPrinters column as the KP flags.
                    If rst.Open("Select * From " & rst.TableName, True) Then

                        If Not rst.EOF Then
                            KPFlags.Flag = rst.LongValue("EnabledPrinters")
                            KVFlags.Flag = rst.LongValue("EnabledKVs")
                        End If

                    End If
                    rst.Close()
                End If

            Else
                'Check if there is existing configuration from terminal config table.
                Dim rst As New cTerminalConfig
                If rst.Open("Select * From " & rst.TableName, True) Then

                    If Not rst.EOF Then
                        KPFlags.Flag = rst.LongValue("EnabledPrinters")
                        KVFlags.Flag = rst.LongValue("EnabledKVs")
                    End If

                End If
                rst.Close()

                ' bData is False only when the ExternalAppConfig query itself fails; a missing row
                ' still returns True.
                bData = False
                DELETEButtonVisible = False
            End If

            .Close()

            ' Delete is hidden in every path, in line with DeleteRecord removing nothing.
            DELETEButtonVisible = False
        End With
        Me.ResumeLayout()
        Return bData
    End Function


    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub
End Class

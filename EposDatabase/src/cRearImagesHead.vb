''' <summary>The image sets of the customer (rear) screen (RearImagesHead table: Offset, Description, Enabled, ShowType); their images are cRearImagesDetail's.</summary>
Public Class cRearImagesHead
    Inherits cRecordset

    Public Sub New()
        MyBase.New("RearImagesHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramRearImages, .Description = "Rear Images", .SetupForm = "frmRearImages", .HasOffsets = True, .CanSend = True, .CanDelete = True, .CanAddTo = True})
        m_szOffsetField = "Offset"
    End Sub

    ''' <summary>When a rear image set is shown on the customer screen.</summary>
    Public Enum eShowType
        eWhenIdle
        eDuringSale
        eAlways
    End Enum

    Public Shared Sub InitShowTypeCombo(ByVal objCombo As CustomControl.ComboBoxEx)
        StartCombo(objCombo.Items, String.Empty)
        AddEnumItems(objCombo.Items, GetType(eShowType))
    End Sub

End Class

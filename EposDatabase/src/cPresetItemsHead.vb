''' <summary>The preset lists (PresetItemsHead table: a row a PresetType); their lines are cPresetItemsDetail's.</summary>
Public Class cPresetItemsHead
    Inherits cRecordset

    ' The kinds of preset list; the names of one kind share its value.
    Public Enum eNumType
        Amount = 1
        Quantity = 2
        LocationNo = 3
        CustomerName = 4
        TrackPreset = 5
        CreditCard = 5
        eCashBackValues = 6
        Cashbacks = 6
        ePresetCollectionTimes = 7
    End Enum

    Public Sub New()
        MyBase.New("PresetItemsHead")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPresetItems, .Description = "Preset Items", .SetupForm = "frmPresetItems", .HasOffsets = True, .CanSend = True, .CanAddTo = True})
        m_szOffsetField = "PresetType"
    End Sub

    ''' <summary>Sets up the lines list of the preset screen: the text and the two values, each a column.</summary>
    Public Sub InitListView(ByVal objList As ListView)
        objList.Columns.Clear()
        objList.Columns.Add("Text", cUsrTxt.Txt("Text"), 300)
        objList.Columns.Add("1", cUsrTxt.Txt("Value 1"), 150)
        objList.Columns.Add("2", cUsrTxt.Txt("Value 2"), 150)
        objList.View = View.Details
        objList.FullRowSelect = True
    End Sub

End Class

''' <summary>
''' Names nine check-box states, valued 0 to 8 in the order listed.
''' </summary>
Public Enum CheckBoxState
    NoAction
    HideCheckBox
    UnCheckedCheckBox
    CheckedCheckBox
    Unchecked
    Checked
    None
    UnCheckedNormal
    eNone
End Enum

''' <summary>A function key: its number, description, type and the values and flags its type takes.</summary>
Public Class cFunctionsRec

    Public m_lFunctionNo As Long
    Public m_lID As Long
    Public m_szDescription As String = String.Empty
    Public m_szStringVal1 As String = String.Empty
    Public m_szStringVal2 As String = String.Empty
    Public m_eFunctionType As cFunctions.FunctionKey
    Public m_lFlag1 As Long
    Public m_dDoubleVal1 As Double
    Public m_dDoubleVal2 As Double
    Public m_lDropDownVal1 As Long
    Public m_lDropDownVal2 As Long

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_lID = objRs.LongValue("ID")
        m_lFunctionNo = objRs.LongValue("FunctionNo")
        m_szDescription = objRs.StringValue("Description")
        ' CType does not check the number against the enum, so a FunctionType with no named member
        ' is kept as its raw value.
        m_eFunctionType = CType(objRs.IntValue("FunctionType"), cFunctions.FunctionKey)
        m_lFlag1 = objRs.LongValue("Flag1")
        m_dDoubleVal1 = objRs.DoubleValue("DoubleValue1")
        m_dDoubleVal2 = objRs.DoubleValue("DoubleValue2")
        m_lDropDownVal1 = objRs.LongValue("DropDownValue1")
        m_lDropDownVal2 = objRs.LongValue("DropDownValue2")
        m_szStringVal1 = objRs.StringValue("StringValue1")
        m_szStringVal2 = objRs.StringValue("StringValue2")
    End Sub

    ''' <summary>Empties the record, for a function number that has no row yet.</summary>
    Public Sub Reset()
        ' A fresh instance supplies the defaults: String.Empty for the strings, zero for the
        ' numbers and eNoFunction for the type.
        Dim objEmpty As New cFunctionsRec
        ' GetFields() with no flags returns public fields only; every field here is public, so
        ' each one is reset, but a field made private would keep its old value.
        For Each objField As Reflection.FieldInfo In GetType(cFunctionsRec).GetFields()
            objField.SetValue(Me, objField.GetValue(objEmpty))
        Next
    End Sub

End Class

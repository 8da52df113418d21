''' <summary>
''' A column of a table as the StockNet exchange and key-building code need it: its local name, its kind, and
''' the character that quotes its values in SQL ("'" for text and dates, none for numbers).
''' </summary>
Public Class cFieldInfo

    Public Enum enumdbFieldType
        dbText
        dbLong
        dbDouble
        dbBoolean
        dbDate
    End Enum

    Public Property FieldName As String = String.Empty
    Public Property Type As enumdbFieldType
    Public Property Seperator As String = String.Empty

    ''' <summary>The field info of a column declared with szDeclaredType (the schema's INTEGER, DOUBLE, BIT, DATETIME, TEXT ...).</summary>
    Public Sub New(ByVal szFieldName As String, ByVal szDeclaredType As String)
        FieldName = szFieldName
        Dim szType As String = If(szDeclaredType, String.Empty).ToUpperInvariant()
        If szType.Contains("INT") Then
            Type = enumdbFieldType.dbLong
        ElseIf szType.Contains("BIT") OrElse szType.Contains("BOOL") Then
            Type = enumdbFieldType.dbBoolean
        ElseIf szType.Contains("DOUBLE") OrElse szType.Contains("FLOAT") OrElse szType.Contains("REAL") OrElse szType.Contains("NUMERIC") OrElse szType.Contains("DECIMAL") OrElse szType.Contains("MONEY") Then
            Type = enumdbFieldType.dbDouble
        ElseIf szType.Contains("DATE") OrElse szType.Contains("TIME") Then
            Type = enumdbFieldType.dbDate
            Seperator = "'"
        Else
            Type = enumdbFieldType.dbText
            Seperator = "'"
        End If
    End Sub

    ''' <summary>A value as text (from a StockNet line) turned into this column's kind; an empty or unreadable number is 0.</summary>
    Public Function FromText(ByVal szValue As String) As Object
        Select Case Type
            Case enumdbFieldType.dbLong
                Return CLng(Val(szValue))
            Case enumdbFieldType.dbDouble
                Return Val(szValue)
            Case enumdbFieldType.dbBoolean
                Dim bValue As Boolean
                If Boolean.TryParse(szValue, bValue) Then Return bValue
                Return Val(szValue) <> 0
            Case enumdbFieldType.dbDate
                Dim dtValue As Date
                If Date.TryParse(szValue, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtValue) Then Return dtValue
                Return Nothing
            Case Else
                Return szValue
        End Select
    End Function

End Class

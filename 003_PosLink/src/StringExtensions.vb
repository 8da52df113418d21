Imports System.Runtime.CompilerServices

''' <summary>
''' cUtilities' text conversions called on a string, as the print document's file lines and the
''' engine call them (szData.StringToInt ...).
''' </summary>
Public Module StringExtensions

    <Extension()>
    Public Function StringtoString(ByVal szValue As String) As String
        Return cUtilities.StringtoString(szValue)
    End Function

    <Extension()>
    Public Function StringToInt(ByVal szValue As String) As Integer
        Return cUtilities.StringToInt(szValue)
    End Function

    <Extension()>
    Public Function StringToLong(ByVal szValue As String) As Long
        Return cUtilities.StringToLong(szValue)
    End Function

    <Extension()>
    Public Function StringToDouble(ByVal szValue As String) As Double
        Return cUtilities.StringToDouble(szValue)
    End Function

    <Extension()>
    Public Function StringToBool(ByVal szValue As String) As Boolean
        Return cUtilities.StringToBool(szValue)
    End Function

End Module

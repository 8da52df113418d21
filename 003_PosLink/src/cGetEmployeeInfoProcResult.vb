''' <summary>
''' Holds the transaction item, key return and loyalty service result of an employee lookup.
''' </summary>
Public Class cGetEmployeeInfoProcResult
    Public m_objTransItem As EposDatabase.cTransItem
    Public m_objKeyRet As KEYRETURN_STRUCT
    Public m_objServiceRes As SoapApis.Loyalty.GetEmployeeDetailsResult
End Class

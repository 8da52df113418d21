' Holds an error flag and message together with the transaction line from a PLU sale.
Option Strict On
Option Explicit On

Public Class cSellPLUResult
    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_objTransItem As EposDatabase.cTransItem
End Class

' Pulls program tables from a remote import service into local recordsets, one recordset type at a
' time. GetProgram builds the service client on first use from the details the constructor stored,
' requests the table for each eligible type and passes each good result to GetProgProc.
' GetProgProc decodes the returned lines into the recordset and caches it. A shared count of
' loaded results decides whether a failed request ends the run.
Imports System.Collections.Generic
Public Class cGetStockNetProgramData
#Region "Members"
    Private m_szCompanyCode As String
    Private m_szLocation As String
    Private m_szUserName As String
    Private m_szPassword As String
    Private m_objThisEcr As EposDatabase.cECRRec
    Private m_szAppPath As String
    ''' <summary>
    ''' Created on the first GetProgram call and reused until Close disposes it and resets it to
    ''' Nothing.
    ''' </summary>
    Private m_objService As cEPOSFileImportRequests = Nothing
#End Region
#Region "Private Procedures"
    ''' <summary>
    ''' Loads one non-error result into obj and adds one to iCount, which is ByRef so GetProgram
    ''' sees the running total; an error or Nothing result leaves iCount unchanged.
    ''' </summary>
    Private Sub GetProgProc(ByVal objRes As cEPOSFileImportRequests.GetProgramResult, _
                            ByVal objProgInfo As EposDatabase.cRecordset.cProgInfo, _
                            ByVal obj As EposDatabase.cRecordset, _
                            ByRef iCount As Integer, ByVal szEncoding As String)
        If objRes IsNot Nothing AndAlso Not objRes.IsError Then
            Dim arrFields As New ArrayList
            If objRes.Fields IsNot Nothing Then
                Dim fl As cEPOSFileImportRequests.FieldInfo
                For Each fl In objRes.Fields
                    Dim fi As EposDatabase.cFieldInfo
                    ' The id column gets a Nothing placeholder instead of being skipped, so
                    ' arrFields keeps the same positions as objRes.Fields.
                    If fl.Field.ToLower <> "id" Then
                        fi = obj.GetStockNetFieldInfo(fl.Field)
                    Else
                        fi = Nothing
                    End If
                    arrFields.Add(fi)
                Next
            End If
            If objRes.DataLines IsNot Nothing Then
                If objRes.DataLines.Count > 0 Then
                    ' Lines are decoded only when the prefetch returns True; otherwise they are
                    ' dropped, but the recordset is still cached below.
                    If obj.StockNetGetDataPreFetch(objProgInfo) Then

                        For Each dl As cEPOSFileImportRequests.DataLine In objRes.DataLines
                            If dl IsNot Nothing AndAlso dl.Bytes IsNot Nothing Then
                                Dim szLine As String
                                ' Names are matched exactly, so any other value, including
                                ' lower-case spellings, falls back to ASCII.
                                Select Case szEncoding
                                    Case "UNICODE"
                                        szLine = System.Text.Encoding.Unicode.GetString(dl.Bytes, 0, dl.Bytes.Length)
                                    Case "UTF8"
                                        szLine = System.Text.Encoding.UTF8.GetString(dl.Bytes, 0, dl.Bytes.Length)
                                    Case "UTF7"
                                        szLine = System.Text.Encoding.UTF7.GetString(dl.Bytes, 0, dl.Bytes.Length)
                                    Case "UTF32"
                                        szLine = System.Text.Encoding.UTF32.GetString(dl.Bytes, 0, dl.Bytes.Length)
                                    Case Else
                                        szLine = System.Text.Encoding.ASCII.GetString(dl.Bytes, 0, dl.Bytes.Length)
                                End Select
                                If szLine IsNot Nothing Then obj.DecodeStockNetLine(arrFields, objProgInfo, szLine)
                            End If
                        Next
                    End If
                End If
                ' Runs whenever DataLines exists, even if it is empty or the prefetch failed.
                obj.Cache()
            End If
            iCount += 1
        End If
    End Sub
#End Region
#Region "Public Procedures"
    Function GetProgram(ByVal eProgram As EposDatabase.cProgramItems.enumProgramOptions, _
                       ByVal szEncoding As String) As cEPOSFileImportRequests.GetProgramResult
        If m_objService Is Nothing Then m_objService = New cEPOSFileImportRequests(m_szCompanyCode, m_szLocation, m_szUserName, m_szPassword, m_objThisEcr, m_szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim arrDef As New SortedList
        Dim iCount As Integer = 0
        Dim objRes As cEPOSFileImportRequests.GetProgramResult = Nothing
        ' A type is requested only when it has the program, a non-empty table name,
        ' CanSendToStockNet set and field info.
        For Each DbType As Type In gblOptions.arrDataBaseTypes
            Dim obj As EposDatabase.cRecordset = Activator.CreateInstance(DbType.UnderlyingSystemType)
            Dim objProgInfo As EposDatabase.cRecordset.cProgInfo = obj.HasProgramIncLinked(eProgram)
            If objProgInfo IsNot Nothing Then
                If obj.StockNetTableName.Length > 0 Then
                    If objProgInfo.CanSendToStockNet Then
                        If obj.FieldInfo IsNot Nothing Then
                            objRes = m_objService.GetProgram(obj.StockNetTableName, objProgInfo.StockNetWhereClause, 0, 0, szEncoding)
                            If objRes IsNot Nothing Then
                                If Not objRes.IsError Then
                                    GetProgProc(objRes, objProgInfo, obj, iCount, szEncoding)
                                    ' PLU also gets the PLUPosLink table, decoded into the same
                                    ' recordset with the same where clause.
                                    If obj.StockNetTableName.ToUpper = "PLU" Then
                                        objRes = m_objService.GetProgram("PLUPosLink", objProgInfo.StockNetWhereClause, 0, 0, szEncoding)
                                        If objRes IsNot Nothing AndAlso Not objRes.IsError Then
                                            GetProgProc(objRes, objProgInfo, obj, iCount, szEncoding)
                                        ElseIf iCount = 0 Then
                                            Exit For
                                        End If
                                    End If
                                ElseIf iCount = 0 Then
                                    Exit For
                                End If
                            ElseIf iCount = 0 Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' The last result received, which may be an error, or Nothing if no type qualified.
        Return objRes
    End Function
    Sub Close()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Only stores the connection details; the client is created later, in GetProgram.
    ''' </summary>
    Sub New(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String)
        m_szCompanyCode = szCompanyCode
        m_szLocation = szLocation
        m_szUserName = szUserName
        m_szPassword = szPassword
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
    End Sub
#End Region
End Class

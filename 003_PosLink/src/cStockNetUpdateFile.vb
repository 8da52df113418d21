''' <summary>
''' Applies an update file to the local database, one line at a time, and gathers what changed for
''' the caller. Fields on each line are split on character 31, and the first field sets the line
''' type. An "H" line picks the record set whose table name matches and keeps its field names. A "K"
''' line sets the key field names. Lines "5", "1" and "3" delete, update or add records through
''' MakeKeySql and UpdateRecSet. Options and clerk values are saved when their header arrives and
''' written back as records are saved. The image, table, clerk and PLU collections can then be read
''' through the public properties.
''' </summary>
Public Class cStockNetUpdateFile
    Private m_szFileName As String = String.Empty
    ''' <summary>
    ''' Record set for the table named by the latest header; Nothing before the first header or when
    ''' the header matched no known type, and while Nothing every data line is ignored.
    ''' </summary>
    Private m_CurrentRecordSet As EposDatabase.cRecordset = Nothing
    ''' <summary>
    ''' Field names from the latest header (its fields from position 2 on), passed to the record set
    ''' so data columns can be mapped to fields.
    ''' </summary>
    Private m_arrFields() As String
    ''' <summary>
    ''' Key field names from the latest "K" line; entry n pairs with data column n+1 in MakeKeySql,
    ''' and a new header does not clear them.
    ''' </summary>
    Private m_arrKeys() As String
    ''' <summary>
    ''' Table name from the header, replaced by the matched record set's own TableName, and used as
    ''' the target of DELETE statements.
    ''' </summary>
    Private m_szCurrentTable As String = String.Empty

    ''' <summary>
    ''' m_lRecordCount is filled only when a progress bar is passed, because lines are counted only
    ''' in that pass; otherwise it stays 0.
    ''' </summary>
    Public Class cExtractUpdateResult
        Public m_bError As Boolean
        Public m_szError As String
        Public m_lRecordCount As Long
    End Class

    ''' <summary>
    ''' CompanyCode and LocationCode read from Options row 1 when the options header arrives, so the
    ''' next options record saved keeps the local values.
    ''' </summary>
    Private Class cOptionsBackup
        Public m_szCompanyCode As String
        Public m_szLocationCode As String
    End Class

    ''' <summary>
    ''' Distinct TableName values of record sets that were current, added when the next header or
    ''' the end of the file closes them; never cleared, so it grows across calls.
    ''' </summary>
    Private m_arrTables As New ArrayList
    ''' <summary>
    ''' Snapshot of every clerk read at the clerk header, used by UpdateRecSet to restore per-clerk
    ''' codes and restrictions.
    ''' </summary>
    Private m_arrClerks As New ArrayList
    Private m_objOptionsBackup As cOptionsBackup = Nothing
    ''' <summary>
    ''' Keyed by PluNo, holding a cPluRec with the disabled flag for PLUs whose PluDisabled differs
    ''' from the cache or that are not cached.
    ''' </summary>
    Private m_arrDisabledKeys As Hashtable = New Hashtable
    ''' <summary>
    ''' Keys are positive clerk IDs that were saved; the values are Nothing, so only the keys carry
    ''' information.
    ''' </summary>
    Private m_arrClerksUpdated As Hashtable = New Hashtable

    ''' <summary>
    ''' Image tables use the file name as both key and value, so each name is stored once however
    ''' many records refer to it.
    ''' </summary>
    Private m_arrKeyboardImages As Hashtable = New Hashtable
    Private m_arrPluImages As Hashtable = New Hashtable
    Private m_arrRearDisplayImages As Hashtable = New Hashtable
    Private m_arrTablePlanImages As Hashtable = New Hashtable

    ''' <summary>
    ''' Turns a Nothing field into an empty string, so callers can take .Length and .ToUpper without
    ''' a null check.
    ''' </summary>
    Private ReadOnly Property CurrentTable() As String
        Get
            If m_szCurrentTable Is Nothing Then
                m_szCurrentTable = String.Empty
            End If

            Return m_szCurrentTable
        End Get
    End Property

    ''' <summary>
    ''' Empty when no "K" line has been read or the position is past the last key, and MakeKeySql
    ''' then skips that column.
    ''' </summary>
    Private Function GetKey(ByVal xPos As Integer) As String
        If Not m_arrKeys Is Nothing AndAlso m_arrKeys.Length > xPos Then Return m_arrKeys(xPos)

        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds an AND-joined equality clause. Data column iStartFromData+n pairs with key n. A
    ''' column is left out when its data is empty, it has no key name, GetFieldInfoFromStockNet
    ''' gives Nothing, or a Long or Boolean value is negative. Example: keys "A","B", with B a
    ''' dbLong and no separator. Data "12","-1" gives "&lt;FieldName of A&gt; = 12" only.
    ''' </summary>
    Private Function MakeKeySql(ByVal iStartFromData As Integer, ByVal arrDataFields() As String) As String
        Dim szKeySql As String = String.Empty
        Dim iPos As Integer = 0

        ' With no current record set the result is an empty string.
        If m_CurrentRecordSet Is Nothing = False Then
            For iLoop As Integer = iStartFromData To arrDataFields.Length - 1
                Dim szData As String = arrDataFields(iLoop)
                ' Empty or Nothing data is skipped, but iPos still advances below, so later
                ' columns stay paired with the right keys.
                If Not szData Is Nothing AndAlso szData.Length > 0 Then
                    Dim bADD As Boolean = True

                    If GetKey(iPos).Length > 0 Then
                        Dim objInfo As EposDatabase.cFieldInfo = m_CurrentRecordSet.GetFieldInfoFromStockNet(GetKey(iPos))
                        If objInfo Is Nothing = False Then

                            ' Val takes the leading numeric part, so "-3" is left out while "abc"
                            ' gives 0 and is kept; an overflow in CLng is caught and leaves the
                            ' column included.
                            If objInfo.Type = EposDatabase.cFieldInfo.enumdbFieldType.dbLong Then
                                Try
                                    If CLng(Val(szData)) < 0 Then
                                        bADD = False
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                            ' Boolean key columns use the same negative test, so a value such as
                            ' "-1" keeps the column out of the clause.
                            If objInfo.Type = EposDatabase.cFieldInfo.enumdbFieldType.dbBoolean Then
                                Try
                                    If CLng(Val(szData)) < 0 Then
                                        bADD = False
                                    End If
                                Catch ex As Exception

                                End Try
                            End If


                            If bADD = True Then
                                If szKeySql.Length > 0 Then
                                    szKeySql &= " AND "
                                End If

                                Dim szValue As String = szData
                                ' A quote-delimited value has its quotes doubled, so O'Neil
                                ' becomes 'O''Neil' in the SQL.
                                If objInfo.Seperator = "'" Then
                                    szValue = szData.Replace("'", "''")
                                ElseIf String.IsNullOrEmpty(objInfo.Seperator) Then
                                    Dim dValue As Double
                                    Dim bValue As Boolean
                                    If Not Double.TryParse(szData, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, dValue) AndAlso Not Boolean.TryParse(szData, bValue) Then
                                        szValue = Val(szData).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                    End If
                                Else
                                    ' For any other separator, that character is stripped from the
                                    ' value so it cannot end the literal early.
                                    szValue = szData.Replace(objInfo.Seperator, String.Empty)
                                End If

                                szKeySql &= objInfo.FieldName & " = " & objInfo.Seperator & szValue & objInfo.Seperator
                            End If
                        End If
                    End If
                End If

                ' Advanced for every column, kept or skipped, which is what keeps data column and
                ' key index in step.
                iPos += 1
            Next
        End If

        Return szKeySql
    End Function

    ''' <summary>
    ''' Signature used to marshal UpdateProgressBar onto the control's own thread.
    ''' </summary>
    Private Delegate Sub DelegateUpdateProgressBar(ByVal objControl As ProgressBar, ByVal iVal As Integer)

    ''' <summary>
    ''' Off the UI thread it calls itself again through Invoke, waiting for it, and any exception
    ''' from that call is swallowed. A value of 0 resets the range to 0–100 and shows the bar.
    ''' Invalidate and Update force an immediate repaint.
    ''' </summary>
    Private Sub UpdateProgressBar(ByVal objControl As ProgressBar, ByVal iVal As Integer)
        If objControl Is Nothing = False Then
            If objControl.InvokeRequired = True Then

                Dim objDelegate As New DelegateUpdateProgressBar(AddressOf UpdateProgressBar)

                Try

                    objControl.Invoke(objDelegate, New Object() {objControl, iVal})

                Catch ex As Exception

                End Try
            Else


                If iVal = 0 Then
                    objControl.Maximum = 100
                    objControl.Minimum = 0
                    objControl.Visible = True
                End If

                objControl.Value = iVal
                objControl.Invalidate()
                objControl.Update()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports an error only when the file cannot be opened. Failures on single lines are written
    ''' to the log and processing goes on. With a progress bar the file is read twice: once to count
    ''' lines, then to apply them.
    ''' </summary>
    Public Function ExtractUpdate(ByVal szFileName As String, ByVal objProgress As ProgressBar, ByVal szAppPath As String) As cExtractUpdateResult
        Dim objRead As System.IO.StreamReader = Nothing
        Dim objReturn As New cExtractUpdateResult
        objReturn.m_szError = String.Empty
        objReturn.m_bError = False
        objReturn.m_lRecordCount = 0

        m_szFileName = szFileName

        ' A record set left open by an earlier call is closed so this run starts with no current
        ' table.
        If m_CurrentRecordSet Is Nothing = False Then
            m_CurrentRecordSet.Close()
            m_CurrentRecordSet = Nothing
        End If

        '******************************************************************
        '                       if need to show progress bar
        '******************************************************************
        If Not objProgress Is Nothing Then
            ' The first pass only counts lines, giving the progress denominator and the returned
            ' record count.
            objRead = EposDatabase.cUtilities.OpenFileStreamReader(m_szFileName)

            If Not objRead Is Nothing Then

                Do
                    Dim szLine As String = objRead.ReadLine()
                    If szLine Is Nothing Then Exit Do

                    objReturn.m_lRecordCount += 1
                Loop
            End If

            EposDatabase.cUtilities.CloseStreamReader(objRead)

            ' Value 0 makes UpdateProgressBar reset the range and show the bar before processing
            ' starts.
            UpdateProgressBar(objProgress, 0)
        End If


        ' Opened again so the second pass reads from the first line.
        objRead = EposDatabase.cUtilities.OpenFileStreamReader(m_szFileName)

        If Not objRead Is Nothing Then
            Try
            Dim objType As Type
            Dim objRecordSet As EposDatabase.cRecordset
            Dim arrLine() As String
            Dim szType As String
            Dim szLine As String
            Dim iFieldNo As Integer
            Dim iDataNo As Integer
            Dim iProgress As Integer

            Dim szSQL As String = String.Empty
            Dim szKeySql As String = String.Empty

            Dim lLinePos As Long = 0
            Dim iPos As Integer = 0

            Do
                ' Progress is worked out before each read from lines done so far. Example: 50 of
                ' 200 lines gives (50/200)*100 = 25, and the floating result is rounded into the
                ' Integer.
                If objProgress Is Nothing = False AndAlso objReturn.m_lRecordCount > 0 Then

                    iProgress = (lLinePos / objReturn.m_lRecordCount) * 100

                    ' Only values up to 100 are sent, since the bar's Maximum is 100 and a larger
                    ' Value would throw.
                    If iProgress < 101 Then
                        UpdateProgressBar(objProgress, iProgress)
                    End If
                End If

                szLine = objRead.ReadLine()
                If szLine Is Nothing Then Exit Do

                ' Split always gives at least one element, so arrLine(0) exists. An empty line
                ' gives type "" and falls to Case Else.
                arrLine = szLine.Split(ChrW(31))

                szType = arrLine(0).ToUpper

                Select Case szType
                    ' The record set of the previous header is recorded in TablesUsed and closed
                    ' before the new table is chosen.
                    Case "H" '    Header
                        '******************************************************************
                        '                If header then set current table name
                        '******************************************************************
                        If m_CurrentRecordSet Is Nothing = False Then
                            If m_arrTables.Contains(m_CurrentRecordSet.TableName) = False Then
                                m_arrTables.Add(m_CurrentRecordSet.TableName)
                            End If
                            m_CurrentRecordSet.Close()
                            m_CurrentRecordSet = Nothing
                        End If

                        ' A header with no table field throws here, and the exception leaves
                        ' ExtractUpdate once the Finally closes the reader.
                        m_szCurrentTable = arrLine(1)

                        iFieldNo = 0

                        ' If the header has no field names the loop does not run, and m_arrFields
                        ' keeps the previous header's names.
                        For iLoop As Integer = 2 To arrLine.Length - 1
                            If iFieldNo = 0 Then
                                ReDim m_arrFields(iFieldNo)
                            Else
                                ReDim Preserve m_arrFields(iFieldNo)
                            End If

                            m_arrFields(iFieldNo) = arrLine(iLoop)

                            iFieldNo += 1
                        Next

                        If CurrentTable.Length > 0 Then

                            Dim iLoopTablers As Integer = 0
                            ' First pass: each registered type is created and matched on
                            ' TableName, ignoring case. A type that fails to construct or is not a
                            ' cRecordset is skipped through the caught exception.
                            For Each objType In gblOptions.arrDataBaseTypes
                                Try
                                    objRecordSet = CType(System.Activator.CreateInstance(objType.UnderlyingSystemType), EposDatabase.cRecordset)
                                Catch ex As Exception
                                    objRecordSet = Nothing
                                End Try

                                '******************************************************************
                                '                        find file name
                                '******************************************************************
                                If Not objRecordSet Is Nothing Then '    Find which database
                                    If objRecordSet.TableName.ToUpper = CurrentTable.ToUpper Then
                                        EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.JustFileAppend, "Adding Records For Table: " & CurrentTable.ToUpper)
                                        m_CurrentRecordSet = objRecordSet
                                        ' The local TableName replaces the header's name, so
                                        ' DELETE statements target the local table.
                                        m_szCurrentTable = objRecordSet.TableName
                                        iLoopTablers = iLoopTablers + 1
                                        Exit For '    Exit For Each
                                    End If
                                End If
                            Next

                            ' Second pass, run only when no TableName matched, compares
                            ' StockNetTableName instead, so a TableName match always wins.
                            If iLoopTablers = 0 Then
                                For Each objType In gblOptions.arrDataBaseTypes
                                    Try
                                        objRecordSet = CType(System.Activator.CreateInstance(objType.UnderlyingSystemType), EposDatabase.cRecordset)
                                    Catch ex As Exception
                                        objRecordSet = Nothing
                                    End Try

                                    '******************************************************************
                                    '                        find file name
                                    '******************************************************************
                                    If Not objRecordSet Is Nothing Then '    Find which database
                                        If objRecordSet.StockNetTableName.ToUpper = CurrentTable.ToUpper Then
                                            EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.JustFileAppend, "Adding (StockNet) Records For Table: " & CurrentTable.ToUpper)
                                            m_CurrentRecordSet = objRecordSet
                                            m_szCurrentTable = objRecordSet.TableName
                                            iLoopTablers = iLoopTablers + 1
                                            Exit For '    Exit For Each
                                        End If
                                    End If
                                Next
                            End If

                            If iLoopTablers = 0 Then
                                EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.JustFileAppend, "Did Not Find Database For " & CurrentTable)
                            End If

                        End If

                        ' Nothing when this header matched no known record set. Such
                        ' headers skip the options and clerk backups.
                        If m_CurrentRecordSet Is Nothing Then
                            EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.JustFileAppend, "m_CurrentRecordSet NULL For " & CurrentTable)
                            Exit Select
                        End If


                        '    only options and clerk rec can be preserved
                        If TypeOf m_CurrentRecordSet Is EposDatabase.cGlobalOptions Then
                            m_objOptionsBackup = Nothing

                            ' The record set is closed afterwards, as each data branch also closes
                            ' it after its own save.
                            If m_CurrentRecordSet.Open("Select * From Options Where RowNo=1", False) Then
                                If m_CurrentRecordSet.EOF = False Then
                                    m_objOptionsBackup = New cOptionsBackup
                                    m_objOptionsBackup.m_szCompanyCode = m_CurrentRecordSet.StringValue("CompanyCode")
                                    m_objOptionsBackup.m_szLocationCode = m_CurrentRecordSet.StringValue("LocationCode")
                                End If
                            End If

                            m_CurrentRecordSet.Close()
                        End If


                        ' Every clerk reached from Find until EOF is copied into m_arrClerks,
                        ' replacing any earlier snapshot.
                        If TypeOf m_CurrentRecordSet Is EposDatabase.cClerk Then
                            m_arrClerks.Clear()

                            m_CurrentRecordSet.Find("", True)

                            While m_CurrentRecordSet.EOF = False

                                Dim objClerk As New EposDatabase.cClerkRec()
                                objClerk.InitFromDatabase(m_CurrentRecordSet)

                                m_arrClerks.Add(objClerk)

                                m_CurrentRecordSet.MoveNext()
                            End While

                            m_CurrentRecordSet.Close()
                        End If


                    ' Key names start at position 1. A "K" line with nothing after the type keeps
                    ' the previous keys.
                    Case "K" '    Key
                        iFieldNo = 0

                        For iLoop As Integer = 1 To arrLine.Length - 1

                            If iFieldNo = 0 Then
                                ReDim m_arrKeys(iFieldNo)
                            Else
                                ReDim Preserve m_arrKeys(iFieldNo)
                            End If

                            m_arrKeys(iFieldNo) = arrLine(iLoop)

                            iFieldNo += 1
                        Next
                    Case "5" '    Delete
                        If arrLine(1).Length > 0 Then
                            Try
                                Dim lKeyNo As Long = CLng(arrLine(1))
                            Catch ex As Exception

                            End Try
                        End If

                        ' The DELETE targets m_szCurrentTable, which is the local name once a
                        ' record set matched.
                        szSQL = "DELETE FROM " & m_szCurrentTable
                        szKeySql = MakeKeySql(1, arrLine)


                        ' If no column gives a clause, the statement has no WHERE part.
                        If szKeySql.Length > 0 Then
                            szSQL &= " WHERE " & szKeySql
                        End If

                        If Not m_CurrentRecordSet Is Nothing Then
                            ' The record set gets the key clause through ExtractUpdate_Delete
                            ' before the DELETE statement itself runs.
                            m_CurrentRecordSet.ExtractUpdate_Delete(szKeySql)

                            ' A failed Execute is logged with the SQL and does not stop the file
                            ' or set the result's error flag.
                            If m_CurrentRecordSet.Execute(szSQL, True) = False Then
                                EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.JustFileAppend, "Failed To Execute: " & szSQL)
                            End If
                        End If

                    Case "1" '    Update
                        If Not m_CurrentRecordSet Is Nothing Then
                            ' Update lines build their key from column 1 on. ExtractWithKey gets
                            ' the whole line, the clause and the header's field names, and
                            ' UpdateRecSet then saves.
                            szKeySql = MakeKeySql(1, arrLine)

                            m_CurrentRecordSet.ExtractWithKey(szAppPath, arrLine, szKeySql, m_arrFields)

                            If UpdateRecSet() = False Then
                                EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.JustFileAppend, "Failed To Update " & m_CurrentRecordSet.TableName & " SQL: " & szKeySql)
                            End If

                            m_CurrentRecordSet.Close()
                        End If
                    Case "3" '    Add
                        If Not m_CurrentRecordSet Is Nothing Then
                            ' Add lines build no key clause; the line and the header's field names
                            ' go straight to ExtractWithAddNoFind before saving.
                            m_CurrentRecordSet.ExtractWithAddNoFind(szAppPath, arrLine, m_arrFields)

                            If UpdateRecSet() = False Then
                                EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.JustFileAppend, "Failed To AddNew Update " & m_CurrentRecordSet.TableName)
                            End If

                            m_CurrentRecordSet.Close()
                        End If

                    Case Else
                        ' Unknown types, including empty lines, are logged and skipped.
                        EposDatabase.cLog.Log(szAppPath, EposDatabase.cLog.eLogType.JustFileAppend, "Unknown Type:" & szType)

                End Select
                ' Counts every line, including header and key lines, so it matches the first
                ' pass's count.
                lLinePos += 1
            Loop
            Finally
            ' Runs whether the loop ends or an exception leaves it, so the reader is always
            ' closed.
            EposDatabase.cUtilities.CloseStreamReader(objRead)
            End Try
        Else
            ' The only path that sets the error flag.
            objReturn.m_bError = True
            objReturn.m_szError = "Failed To Open Update File: " & m_szFileName
        End If

        If Not objProgress Is Nothing Then
            ' The calling thread waits 200 ms after the last progress update before returning.
            Threading.Thread.Sleep(200)
        End If

        ' The table that is still current when the file ends is added to TablesUsed here.
        If m_CurrentRecordSet Is Nothing = False Then
            If m_arrTables.Contains(m_CurrentRecordSet.TableName) = False Then
                m_arrTables.Add(m_CurrentRecordSet.TableName)
            End If


            m_CurrentRecordSet.Close()
            m_CurrentRecordSet = Nothing
        End If

        Return objReturn
    End Function


    ''' <summary>
    ''' Returns the live table, not a copy, and entries from earlier calls stay in it.
    ''' </summary>
    Public ReadOnly Property GetPluDisabledStatus() As Hashtable
        Get
            Return m_arrDisabledKeys
        End Get
    End Property


    ''' <summary>
    ''' Called before each save. It records image names by record type and writes back saved options
    ''' and clerk values. It notes PLU disabled changes and clerk IDs. The result of Update is
    ''' returned, or False when no record set is current.
    ''' </summary>
    Private Function UpdateRecSet() As Boolean
        If m_CurrentRecordSet Is Nothing = False Then

            If TypeOf m_CurrentRecordSet Is EposDatabase.cKeyboardHead Then
                ' Each image check adds a name only when it is non-empty and not yet present, so
                ' Hashtable.Add never meets a duplicate key.
                If m_CurrentRecordSet.StringValue("BackImage").Length > 0 AndAlso m_arrKeyboardImages.ContainsKey(m_CurrentRecordSet.StringValue("BackImage")) = False Then

                    m_arrKeyboardImages.Add(m_CurrentRecordSet.StringValue("BackImage"), m_CurrentRecordSet.StringValue("BackImage"))
                End If
            End If


            If TypeOf m_CurrentRecordSet Is EposDatabase.cQuickServiceKeyboardDet Then
                If m_CurrentRecordSet.StringValue("ImageFileName").Length > 0 AndAlso m_arrKeyboardImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageFileName")) = False Then

                    m_arrKeyboardImages.Add(m_CurrentRecordSet.StringValue("ImageFileName"), m_CurrentRecordSet.StringValue("ImageFileName"))
                End If
            End If

            If TypeOf m_CurrentRecordSet Is EposDatabase.cKeyboardDet Then
                If m_CurrentRecordSet.StringValue("ImageFileName").Length > 0 AndAlso m_arrKeyboardImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageFileName")) = False Then

                    m_arrKeyboardImages.Add(m_CurrentRecordSet.StringValue("ImageFileName"), m_CurrentRecordSet.StringValue("ImageFileName"))
                End If
            End If


            If TypeOf m_CurrentRecordSet Is EposDatabase.cFunctionBarDet Then
                If m_CurrentRecordSet.StringValue("ImageFileName").Length > 0 AndAlso m_arrKeyboardImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageFileName")) = False Then

                    m_arrKeyboardImages.Add(m_CurrentRecordSet.StringValue("ImageFileName"), m_CurrentRecordSet.StringValue("ImageFileName"))
                End If
            End If

            If TypeOf m_CurrentRecordSet Is EposDatabase.cPaymentKeybDet Then
                If m_CurrentRecordSet.StringValue("ImageFileName").Length > 0 AndAlso m_arrKeyboardImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageFileName")) = False Then

                    m_arrKeyboardImages.Add(m_CurrentRecordSet.StringValue("ImageFileName"), m_CurrentRecordSet.StringValue("ImageFileName"))
                End If
            End If

            If TypeOf m_CurrentRecordSet Is EposDatabase.cReportsKeybDet Then
                If m_CurrentRecordSet.StringValue("ImageFileName").Length > 0 AndAlso m_arrKeyboardImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageFileName")) = False Then

                    m_arrKeyboardImages.Add(m_CurrentRecordSet.StringValue("ImageFileName"), m_CurrentRecordSet.StringValue("ImageFileName"))
                End If
            End If

            If TypeOf m_CurrentRecordSet Is EposDatabase.cProgramKeybDet Then
                If m_CurrentRecordSet.StringValue("ImageFileName").Length > 0 AndAlso m_arrKeyboardImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageFileName")) = False Then

                    m_arrKeyboardImages.Add(m_CurrentRecordSet.StringValue("ImageFileName"), m_CurrentRecordSet.StringValue("ImageFileName"))
                End If
            End If

            If TypeOf m_CurrentRecordSet Is EposDatabase.cMainMenuKeybDet Then
                If m_CurrentRecordSet.StringValue("ImageFileName").Length > 0 AndAlso m_arrKeyboardImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageFileName")) = False Then

                    m_arrKeyboardImages.Add(m_CurrentRecordSet.StringValue("ImageFileName"), m_CurrentRecordSet.StringValue("ImageFileName"))
                End If
            End If


            ' Table plan images go to their own table, separate from the keyboard images collected
            ' above.
            If TypeOf m_CurrentRecordSet Is EposDatabase.cTablePlanHead Then
                If m_CurrentRecordSet.StringValue("ImageFileName").Length > 0 AndAlso m_arrTablePlanImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageFileName")) = False Then

                    m_arrTablePlanImages.Add(m_CurrentRecordSet.StringValue("ImageFileName"), m_CurrentRecordSet.StringValue("ImageFileName"))
                End If
            End If


            If TypeOf m_CurrentRecordSet Is EposDatabase.cPluInfo Then
                If m_CurrentRecordSet.StringValue("PluImage").Length > 0 AndAlso m_arrPluImages.ContainsKey(m_CurrentRecordSet.StringValue("PluImage")) = False Then

                    m_arrPluImages.Add(m_CurrentRecordSet.StringValue("PluImage"), m_CurrentRecordSet.StringValue("PluImage"))
                End If
            End If

            If TypeOf m_CurrentRecordSet Is EposDatabase.cRearImagesDetail Then
                If m_CurrentRecordSet.StringValue("ImageName").Length > 0 AndAlso m_arrRearDisplayImages.ContainsKey(m_CurrentRecordSet.StringValue("ImageName")) = False Then

                    m_arrRearDisplayImages.Add(m_CurrentRecordSet.StringValue("ImageName"), m_CurrentRecordSet.StringValue("ImageName"))
                End If
            End If

            ' The backup is cleared after use, so only the first options record saved gets the
            ' preserved codes.
            If TypeOf m_CurrentRecordSet Is EposDatabase.cGlobalOptions AndAlso Not m_objOptionsBackup Is Nothing Then
                m_CurrentRecordSet.SetFields("CompanyCode", m_objOptionsBackup.m_szCompanyCode)
                m_CurrentRecordSet.SetFields("LocationCode", m_objOptionsBackup.m_szLocationCode)
                m_objOptionsBackup = Nothing
            End If

            If TypeOf m_CurrentRecordSet Is EposDatabase.cClerk Then

                ' The first snapshot clerk with the same ID supplies the values. Each group is
                ' copied back unless its global flag stops that, so those local values survive the
                ' update.
                For Each objClerk As EposDatabase.cClerkRec In m_arrClerks

                    If objClerk.ClerkID = m_CurrentRecordSet.LongValue("CLERKID") Then

                        If Not EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.StopClerkDallasUpdates) Then
                            m_CurrentRecordSet.SetFields("DallasCode", objClerk.DallasCode)
                        End If

                        If Not EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.StopClerkSwipeCardUpdates) Then
                            m_CurrentRecordSet.SetFields("SwipeCardCode", objClerk.SwipeCardCode)
                        End If

                        If Not EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.StopClerkRestrictionsOverwritten) Then
                            m_CurrentRecordSet.SetFields("OnlyAllowedOnEcr", objClerk.OnlyAllowedOnEcr)
                            m_CurrentRecordSet.SetFields("OnlyAllowedOnPosLocation", objClerk.OnlyAllowedOnPosLocation)
                        End If

                        Exit For
                    End If
                Next


                ' A ClerkID that cannot be read counts as 0 and is not recorded, and only positive
                ' IDs go into ClerksUpdated.
                Dim lClerkID As Long = 0
                Try
                    lClerkID = m_CurrentRecordSet.LongValue("ClerkID")
                Catch ex As Exception
                    lClerkID = 0
                End Try

                If lClerkID > 0 Then
                    If m_arrClerksUpdated.ContainsKey(lClerkID) = False Then
                        m_arrClerksUpdated.Add(lClerkID, Nothing)
                    End If
                End If

            End If


            If TypeOf m_CurrentRecordSet Is EposDatabase.cPlu Then
                ' The new PluDisabled is compared with the cached PLU. A difference, or no cached
                ' PLU, marks it for m_arrDisabledKeys.
                Dim objPlu As EposDatabase.cPluRec = (New EposDatabase.cPlu).FindCache(m_CurrentRecordSet.LongValue("PluNo"))

                Dim bAdd As Boolean = False

                If objPlu Is Nothing = False Then
                    If objPlu.m_bDisabled <> m_CurrentRecordSet.BoolValue("PluDisabled") Then
                        bAdd = True
                    End If

                Else
                    bAdd = True

                End If


                If bAdd = True Then
                    ' Only the first entry for a PluNo is kept; later changes to the same PLU, in
                    ' this call or later ones, leave it unchanged.
                    If m_arrDisabledKeys.ContainsKey(m_CurrentRecordSet.LongValue("PluNo")) = False Then
                        Dim objPluHolder As New EposDatabase.cPluRec
                        objPluHolder.m_bDisabled = m_CurrentRecordSet.BoolValue("PluDisabled")
                        objPluHolder.m_lPluNo = m_CurrentRecordSet.LongValue("PluNo")

                        m_arrDisabledKeys.Add(m_CurrentRecordSet.LongValue("PluNo"), objPluHolder)
                    End If
                End If
            End If


            Return m_CurrentRecordSet.Update()
        End If

        Return False
    End Function

    ''' <summary>
    ''' Like the other collection properties, it returns the live field, which builds up across
    ''' calls on the same instance.
    ''' </summary>
    Public ReadOnly Property ClerksUpdated() As Hashtable
        Get
            Return m_arrClerksUpdated
        End Get
    End Property

    Public ReadOnly Property TablesUsed() As ArrayList
        Get
            Return m_arrTables
        End Get
    End Property

    Public ReadOnly Property KeyboardImages() As Hashtable
        Get
            Return m_arrKeyboardImages
        End Get
    End Property

    Public ReadOnly Property PluImages() As Hashtable
        Get
            Return m_arrPluImages
        End Get
    End Property

    Public ReadOnly Property RearDisplayImages() As Hashtable
        Get
            Return m_arrRearDisplayImages
        End Get
    End Property

    Public ReadOnly Property TablePlanImages() As Hashtable
        Get
            Return m_arrTablePlanImages
        End Get
    End Property


End Class

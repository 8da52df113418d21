' Collects the details of a walk-in party for a table: the customer name, typed through the
' on-screen keyboard, the number of covers, and the tables and booking time to use. The first
' constructor takes a fixed time and maximum covers and does no table lookup. The second
' constructor gathers joined tables from TablePlanDet, derives the minimum and maximum covers from
' them, then calls Init with a free-tables result. Init rebuilds SelectedTables and the table and
' time labels, with a branch for each reservation interface type. Each cover change goes through
' CheckCoversProc, which checks the bounds and, on a changed count, asks for free tables again and
' reruns Init.
Imports EposDatabase
Imports EposDatabase.cInterfaces
Imports EposDatabase.cInterfaces.cTableResInterface

Public Class frmResWalkin
    Inherits frmPopupBase

    ''' <summary>
    ''' Reservation back end. Its InterfaceType chooses the Init branch, and it also supplies
    ''' FindTable, GetNextFreeTables, MakeNextBookingTime and TableDuration.
    ''' </summary>
    Dim m_objResInterface As cResTableInterface
    ''' <summary>
    ''' Holds cTableAvailInfo entries built by Init. The OpenTable, Direct and TableRes branches
    ''' clear it first; the StartTimes branch leaves it as it was.
    ''' </summary>
    Dim m_arrSelectedTables As New ArrayList
    Dim m_dtBookingTime As Date
    ''' <summary>
    ''' The accepted cover count. The constructors set it to the minimum or the maximum according to
    ''' the UseMinCovers flag, and it changes only in CheckCoversProc once a new value passes the
    ''' bounds.
    ''' </summary>
    Dim m_iCovers As Integer
    ''' <summary>
    ''' Bounds enforced by CheckCoversProc. The second constructor clamps the minimum so it never
    ''' exceeds the maximum.
    ''' </summary>
    Dim m_iMinCovers As Integer
    Dim m_iMaxCovers As Integer
    Dim m_lPosLinkTableNo As Long
    ''' <summary>
    ''' Passed to FindTable in the TableRes fallback of Init, and appended to the title by the
    ''' second constructor.
    ''' </summary>
    Dim m_szTableReservationRef As String = String.Empty
    ''' <summary>
    ''' Maps a table number (a TableJoinNo or TableNo column value) to its cTableInfo. Only the
    ''' second constructor fills it, so after the first constructor it stays empty.
    ''' </summary>
    Dim m_arrTables As New Hashtable

    Public ReadOnly Property SelectedTables() As System.Collections.ArrayList
        Get
            Return m_arrSelectedTables
        End Get
    End Property

    Public ReadOnly Property CustomerName() As String
        Get
            Return txtName.Text
        End Get
    End Property


    ''' <summary>
    ''' Uses the supplied time and table number directly. It does not look up tables and does not
    ''' call Init, so SelectedTables stays empty until CheckCoversProc reruns Init.
    ''' </summary>
    Public Sub New(ByVal objResInterface As cResTableInterface, ByVal iMaxCovers As Integer, ByVal lPosLinkTableNo As Long, ByVal dtDateTime As Date, ByVal szTableReservationRef As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        Dim objInterface As New EposDatabase.cInterfaces
        Dim objTableResInterface As cTableResInterface = objInterface.GetInterFace(cInterfaces.eInterfaceType.iiTableRes)

        m_objResInterface = objResInterface
        m_szTableReservationRef = szTableReservationRef

        OnScreenKeyboard1.FocusControl = txtName

        ' A maximum below 1 falls back to 20, so the bounds check in CheckCoversProc always has a
        ' positive ceiling.
        If iMaxCovers < 1 Then
            iMaxCovers = 20
        End If

        m_iMaxCovers = iMaxCovers
        m_iMinCovers = 1

        m_lPosLinkTableNo = lPosLinkTableNo
        m_dtBookingTime = dtDateTime

        ' With UseMinCovers set, the default is 1, since the minimum is fixed at 1 here; otherwise
        ' the default is the maximum.
        If objTableResInterface.Flag1(cTableResInterface.eTableResFlags.UseMinCovers) Then
            m_iCovers = m_iMinCovers
        Else
            m_iCovers = m_iMaxCovers
        End If

        txtCovers.PopUpTitle = "Min: " & m_iMinCovers & " Max: " & m_iMaxCovers
        txtCovers.Text = m_iCovers

        lblTable.Text = lPosLinkTableNo.ToString
        ' Shows the time as zero-padded hours and minutes, for example 9:05 becomes "09:05".
        lblTime.Text = m_dtBookingTime.Hour.ToString.PadLeft(2, "0"c) & ":" & m_dtBookingTime.Minute.ToString.PadLeft(2, "0"c)

    End Sub

    ''' <summary>
    ''' Number of entries Init put in SelectedTables.
    ''' </summary>
    Public ReadOnly Property FoundTableCount() As Integer
        Get
            Return m_arrSelectedTables.Count
        End Get
    End Property

    ''' <summary>
    ''' Works out the tables joined to lPosLinkTableNo and their cover limits. The iMaxCovers
    ''' argument is the starting value that table covers are added to. It then asks the back end for
    ''' the next booking time and lets Init choose the tables.
    ''' </summary>
    Public Sub New(ByVal objResInterface As cResTableInterface, ByVal objNextTables As cResTableInterface.cGetNextFreeTablesResult, ByVal lPosLinkTableNo As Long, ByVal iMaxCovers As Integer, ByVal szTableReservationRef As String)
        Dim objTable As cResTableInterface.cTableInfo

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        m_objResInterface = objResInterface
        m_szTableReservationRef = szTableReservationRef

        OnScreenKeyboard1.FocusControl = txtName

        Dim objTables As New EposDatabase.cTablePlanDet
        Dim iTableSeats As Integer = 0
        Dim iFoundMinCovers As Integer = 0
        Dim objTP As cTablePlanDetRec

        Dim objInterface As New EposDatabase.cInterfaces
        Dim objTableResInterface As cTableResInterface = objInterface.GetInterFace(cInterfaces.eInterfaceType.iiTableRes)

        m_iMinCovers = 1

        ' First direction: rows for this table that carry a join number. Each distinct join number
        ' adds its seats and, if FindTable finds it, its cTableInfo.
        If objTables.Open("Select * From TablePlanDet Where TableNo=" & lPosLinkTableNo, False) Then
            Do Until objTables.EOF
                Dim objSeatRec As New cTablePlanDetRec
                objSeatRec.InitFromDatabase(objTables)
                Dim iSeats As Long = objSeatRec.TotalSeats
                If objTables.LongValue("TableJoinNo") > 0 Then
                    ' The key check stops a join number that appears again from being added twice.
                    ' Seats are counted before the lookup, so they count even when FindTable
                    ' returns Nothing.
                    If m_arrTables.ContainsKey(objTables.LongValue("TableJoinNo")) = False Then
                        objTP = New cTablePlanDetRec
                        objTP.InitFromDatabase(objTables)
                        iTableSeats += objTP.TotalSeats
                        objTable = objResInterface.FindTable(-1, objTables.LongValue("TableJoinNo"), objTables.StringValue("ResTableRef"))
                        If objTable IsNot Nothing Then
                            m_arrTables.Add(objTables.LongValue("TableJoinNo"), objTable)
                        End If
                    End If
                End If
                objTables.MoveNext()
            Loop
        End If

        objTables.Close()

        ' Second direction: rows whose TableJoinNo points at this table, keyed by their own
        ' TableNo.
        If objTables.Open("Select * From TablePlanDet Where TableJoinNo=" & lPosLinkTableNo, False) Then
            Do Until objTables.EOF
                If objTables.LongValue("TableNo") > 0 Then
                    If m_arrTables.ContainsKey(objTables.LongValue("TableNo")) = False Then
                        objTP = New cTablePlanDetRec
                        objTP.InitFromDatabase(objTables)
                        iTableSeats += objTP.TotalSeats
                        objTable = objResInterface.FindTable(-1, objTables.LongValue("TableNo"), objTables.StringValue("ResTableRef"))
                        If objTable IsNot Nothing Then
                            m_arrTables.Add(objTables.LongValue("TableNo"), objTable)
                        End If
                    End If
                End If
                objTables.MoveNext()
            Loop
        End If

        objTables.Close()

        Title = "Walk In For Table: " & lPosLinkTableNo
        If szTableReservationRef.Length > 0 Then
            Title &= " (" & szTableReservationRef & ")"
        End If

        ' If we have found no tables, then only one table is assigned to the booking
        If m_arrTables.Count = 0 Then
            ' Only the first matching row is used here, so an unjoined table contributes itself
            ' alone.
            If objTables.Open("Select * From TablePlanDet Where TableNo=" & lPosLinkTableNo, False) Then
                If objTables.EOF = False Then
                    If m_arrTables.ContainsKey(objTables.LongValue("TableNo")) = False Then
                        objTP = New cTablePlanDetRec
                        objTP.InitFromDatabase(objTables)
                        iTableSeats += objTP.TotalSeats
                        objTable = objResInterface.FindTable(-1, objTables.LongValue("TableNo"), objTables.StringValue("ResTableRef"))
                        If objTable IsNot Nothing Then
                            m_arrTables.Add(objTables.LongValue("TableNo"), objTable)
                        End If
                    End If
                End If
            End If

            objTables.Close()

        End If

        ' Adds every positive Covers to the maximum and keeps the smallest positive MinCovers. For
        ' example, a start of 0 and two tables with Covers 4 and 2 and MinCovers 2 and 0 give a
        ' maximum of 6 and a minimum of 2.
        Dim de As IDictionaryEnumerator = m_arrTables.GetEnumerator()
        Do While de.MoveNext()
            Dim de2 As DictionaryEntry = de.Current
            objTable = de2.Value

            If objTable.Covers > 0 Then
                iMaxCovers += objTable.Covers
            End If

            If objTable.MinCovers > 0 Then
                If iFoundMinCovers = 0 Then
                    iFoundMinCovers = objTable.MinCovers
                End If
                If objTable.MinCovers < iFoundMinCovers Then
                    iFoundMinCovers = objTable.MinCovers
                End If
            End If


        Loop


        ' If no table reported covers, the counted seat total is used, and 20 is the last resort.
        If iMaxCovers = 0 Then
            If iTableSeats > 0 Then
                iMaxCovers = iTableSeats
            End If
        End If

        If iFoundMinCovers = 0 Then
            iFoundMinCovers = 1
        End If

        If iMaxCovers = 0 Then
            iMaxCovers = 20
        End If

        ' Keeps the range valid. For example, a minimum of 8 with a maximum of 6 becomes 6.
        If iFoundMinCovers > iMaxCovers Then
            iFoundMinCovers = iMaxCovers
        End If

        m_iMaxCovers = iMaxCovers


        m_lPosLinkTableNo = lPosLinkTableNo

        m_iMinCovers = iFoundMinCovers

        If objTableResInterface.Flag1(cTableResInterface.eTableResFlags.UseMinCovers) Then
            m_iCovers = m_iMinCovers
        Else
            m_iCovers = m_iMaxCovers
        End If

        txtCovers.PopUpTitle = "Min: " & m_iMinCovers & " Max: " & m_iMaxCovers
        txtCovers.Text = m_iCovers

        ' A default time; Init may replace it with the time of a matched free table.
        m_dtBookingTime = m_objResInterface.MakeNextBookingTime

        Init(objNextTables)

    End Sub

    ''' <summary>
    ''' Compares table names case-insensitively against the tables gathered in m_arrTables. A null
    ''' or empty name never matches.
    ''' </summary>
    Private Function ConTainsTable(ByVal szTableName As String) As Boolean

        If szTableName IsNot Nothing Then
            If szTableName.Length > 0 Then
                If m_arrTables IsNot Nothing Then
                    Dim de As IDictionaryEnumerator = m_arrTables.GetEnumerator()
                    Do While de.MoveNext()
                        Dim de2 As DictionaryEntry = de.Current
                        If CType(de2.Value, cResTableInterface.cTableInfo).TableName.ToLower() = szTableName.ToLower() Then
                            Return True
                        End If
                    Loop
                End If
            End If
        End If


        Return False

    End Function

    ''' <summary>
    ''' Rebuilds SelectedTables, the booking time and the labels from a free-tables result. It is
    ''' called from the second constructor and again after each change of cover count.
    ''' </summary>
    Private Sub Init(ByVal objNextTables As cResTableInterface.cGetNextFreeTablesResult)
        Dim objTable As cResTableInterface.cTableInfo
        Dim objTime As cResTableInterface.cTableAvailInfo
        Dim szTables As String = String.Empty
        Dim objInterface As enumReservationInterface = m_objResInterface.InterfaceType

        Select Case objInterface

            Case enumReservationInterface.iiOpenTable

                ' Each gathered table is matched to a free entry by TableID, and the matched
                ' entry's time becomes the booking time, so the last match wins. An unmatched
                ' table gets an entry built from its own data, with no time set.
                m_arrSelectedTables.Clear()
                If objNextTables IsNot Nothing Then
                    If objNextTables.m_eErrorState = ceErrorState.Success Then
                        If objNextTables.m_arrTables IsNot Nothing Then
                            If objNextTables.m_arrTables.Length > 0 Then

                                Dim de As IDictionaryEnumerator = m_arrTables.GetEnumerator()
                                Do While de.MoveNext()
                                    Dim de2 As DictionaryEntry = de.Current
                                    objTable = de2.Value

                                    Dim bFound As Boolean = False
                                    For Each objTime In objNextTables.m_arrTables
                                        If objTable.TableID = objTime.m_lTableId Then
                                            m_dtBookingTime = objTime.m_dtTime
                                            m_arrSelectedTables.Add(objTime)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bFound Then
                                        objTime = New cResTableInterface.cTableAvailInfo(objTable.TableNo, objTable.AreaId)
                                        objTime.m_iCovers = objTable.Covers
                                        objTime.m_szNumber = objTable.TableNo
                                        objTime.m_lTableId = objTable.TableID
                                        objTime.m_lAreaID = objTable.AreaId
                                        m_arrSelectedTables.Add(objTime)
                                    End If

                                Loop
                            End If
                        End If
                    End If
                End If
                ' Reached when the result was missing, failed or empty, or when no tables were
                ' gathered. Every gathered table is then used, at the next booking time.
                If m_arrSelectedTables.Count = 0 Then
                    m_dtBookingTime = m_objResInterface.MakeNextBookingTime

                    Dim de As IDictionaryEnumerator = m_arrTables.GetEnumerator()
                    Do While de.MoveNext()
                        Dim de2 As DictionaryEntry = de.Current
                        objTable = de2.Value
                        objTime = New cResTableInterface.cTableAvailInfo(objTable.TableNo, objTable.AreaId)
                        objTime.m_iCovers = objTable.Covers
                        objTime.m_szNumber = objTable.TableNo
                        objTime.m_lTableId = objTable.TableID
                        objTime.m_lAreaID = objTable.AreaId
                        m_arrSelectedTables.Add(objTime)
                    Loop

                End If

                lblTime.Text = m_dtBookingTime.Hour.ToString.PadLeft(2, "0"c) & ":" & m_dtBookingTime.Minute.ToString.PadLeft(2, "0"c)
                ' Lists the table numbers separated by commas, for example "12,13". The label is
                ' left unchanged when nothing was selected.
                If m_arrSelectedTables.Count > 0 Then
                    For Each objTime In m_arrSelectedTables

                        If szTables.Length > 0 Then
                            szTables &= ","
                        End If
                        szTables &= objTime.TableNo
                    Next
                    lblTable.Text = szTables
                End If

            ' A single entry for the given table number, using the current covers and booking
            ' time, with area 0.
            Case enumReservationInterface.iiDirect

                m_arrSelectedTables.Clear()

                objTime = New cResTableInterface.cTableAvailInfo(m_lPosLinkTableNo, 0)
                objTime.m_iCovers = m_iCovers
                objTime.m_szNumber = m_lPosLinkTableNo
                objTime.m_lTableId = m_lPosLinkTableNo
                objTime.m_lAreaID = 0
                objTime.m_dtTime = m_dtBookingTime
                m_arrSelectedTables.Add(objTime)
                lblTable.Text = m_lPosLinkTableNo
                lblTime.Text = m_dtBookingTime.Hour.ToString.PadLeft(2, "0"c) & ":" & m_dtBookingTime.Minute.ToString.PadLeft(2, "0"c)


            ' Keeps only the free entries whose name matches a gathered table. The time label and
            ' booking time follow the last match.
            Case enumReservationInterface.iiTableRes


                m_arrSelectedTables.Clear()

                lblTime.Text = m_dtBookingTime.Hour.ToString.PadLeft(2, "0"c) & ":" & m_dtBookingTime.Minute.ToString.PadLeft(2, "0"c)
                If objNextTables IsNot Nothing Then
                    If objNextTables.m_eErrorState = ceErrorState.Success Then
                        If objNextTables.m_arrTables IsNot Nothing Then

                            For Each objTime In objNextTables.m_arrTables

                                If ConTainsTable(objTime.m_szTableName) = True Then
                                    lblTime.Text = objTime.m_dtTime.Hour.ToString.PadLeft(2, "0"c) & ":" & objTime.m_dtTime.Minute.ToString.PadLeft(2, "0"c)

                                    If szTables.Length > 0 Then
                                        szTables &= ","
                                    End If
                                    szTables &= objTime.m_szNumber
                                    m_dtBookingTime = objTime.m_dtTime
                                    m_arrSelectedTables.Add(objTime)
                                End If
                            Next
                            lblTable.Text = szTables
                        End If
                    End If
                End If

                ' The fallback entry uses the current covers, the booking time and the back end's
                ' table duration.
                If m_arrSelectedTables.Count = 0 Then
                    ' Did not find a table, assume the one they gave us is the one

                    Dim objFoundTable As cResTableInterface.cTableInfo = m_objResInterface.FindTable(-1, m_lPosLinkTableNo, m_szTableReservationRef)
                    If objFoundTable IsNot Nothing Then

                        objTime = New cResTableInterface.cTableAvailInfo(m_lPosLinkTableNo, 0)
                        objTime.m_iCovers = m_iCovers
                        objTime.m_szNumber = m_lPosLinkTableNo
                        objTime.m_lAreaID = objFoundTable.AreaId
                        objTime.m_szTableID = objFoundTable.TableNo
                        objTime.m_szTableName = objFoundTable.TableName
                        objTime.m_dtTime = m_dtBookingTime
                        objTime.m_szTime = cUtilities.FormatTime(m_dtBookingTime, False)
                        objTime.m_iDuration = m_objResInterface.TableDuration

                        m_arrSelectedTables.Add(objTime)

                        If objFoundTable.TableName.Length > 0 Then
                            lblTable.Text = objFoundTable.TableName
                        Else
                            lblTable.Text = m_lPosLinkTableNo
                        End If
                    Else

                        ' The table label then shows this message, and SelectedTables stays empty.
                        lblTable.Text = "Failed To Find Table In DMN"


                    End If

                End If

            ' No action, so the selection and labels stay as they were.
            Case enumReservationInterface.iiStartTimes

        End Select

    End Sub

    Private Sub frmResWalkin_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed

        CloseForm(Windows.Forms.DialogResult.Cancel)

    End Sub

    ''' <summary>
    ''' Checks the value in the covers box once more, so an out-of-range count keeps the dialog
    ''' open.
    ''' </summary>
    Private Sub frmResWalkin_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed

        Dim iCovers As Integer = txtCovers.IntValue
        Dim bCancel As Boolean

        CheckCoversProc(iCovers, bCancel)
        If bCancel = False Then

            CloseForm(Windows.Forms.DialogResult.OK)

        End If

    End Sub

    Public ReadOnly Property Covers() As Integer
        Get
            Return m_iCovers
        End Get
    End Property

    Public ReadOnly Property BookingTime() As Date
        Get
            Return m_dtBookingTime
        End Get
    End Property

    ''' <summary>
    ''' Runs when the covers popup is confirmed. Sets e.Cancel when the entered value is rejected.
    ''' </summary>
    Private Sub txtCovers_OnPopUpOK(ByVal sender As System.Object, ByVal e As CustomControl.InputBox.cInputEventArgs) Handles txtCovers.OnPopUpOK

        Dim iCovers As Integer = cUtilities.StringToInt(e.DataString)

        CheckCoversProc(iCovers, e.Cancel)

    End Sub

    ''' <summary>
    ''' Rejects a value of 0 or below, including text that converts to 0, by setting bCancel without
    ''' showing a message. A positive value outside the range shows an error. For example, with a
    ''' minimum of 2 and a maximum of 6, a value of 7 is rejected. A value of 4, differing from the
    ''' current 6, triggers GetNextFreeTables(4), stores 4 and reruns Init.
    ''' </summary>
    Private Sub CheckCoversProc(ByVal iCovers As Integer, ByRef bCancel As Boolean)

        If iCovers > 0 Then
            If m_iMinCovers > 0 Then
                If iCovers < m_iMinCovers Then
                    ShowError("Error", "Covers Must Be Greater Than Or Equal To: " & m_iMinCovers)
                    bCancel = True
                    Return
                End If
            End If
            If m_iMaxCovers > 0 Then
                If iCovers > m_iMaxCovers Then
                    ShowError("Error", "Covers Must Be Less Then Or Equal To: " & m_iMaxCovers)
                    bCancel = True
                    Return
                End If
            End If

            ' An unchanged count skips the free-table query, which keeps the current selection.
            If iCovers <> m_iCovers Then
                Dim objNextTables As cResTableInterface.cGetNextFreeTablesResult

                objNextTables = m_objResInterface.GetNextFreeTables(iCovers)

                m_iCovers = iCovers

                Init(objNextTables)

            End If

        Else

            bCancel = True

        End If

    End Sub

End Class

Public Class ComboBoxEx
    Inherits ComboBox
    Private m_objColWidths As New Dictionary(Of Integer, Integer)

    ''' <summary>Sets the width of a column of the drop-down list.</summary>
    Public Sub AddCol(ByVal iCol As Integer, ByVal iWidth As Integer)
        m_objColWidths(iCol) = iWidth
    End Sub

    ''' <summary>
    ''' Draws an item of the list, and the selected item in the box: a ComboBoxExItem in the columns
    ''' AddCol set (each column's text in its width, left to right), any other item or a list with
    ''' no columns as its text.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index >= 0 AndAlso e.Index < Me.Items.Count Then
            Dim objItem As ComboBoxExItem = TryCast(Me.Items(e.Index), ComboBoxExItem)
            Using objBrush As New SolidBrush(e.ForeColor),
                  objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
                If objItem Is Nothing OrElse m_objColWidths.Count = 0 Then
                    e.Graphics.DrawString(Me.GetItemText(Me.Items(e.Index)), e.Font, objBrush, e.Bounds, objFormat)
                Else
                    Dim iLeft As Integer = e.Bounds.Left
                    For Each iCol As Integer In m_objColWidths.Keys.OrderBy(Function(i) i)
                        e.Graphics.DrawString(Convert.ToString(objItem.Item(iCol)), e.Font, objBrush, New Rectangle(iLeft, e.Bounds.Top, m_objColWidths(iCol), e.Bounds.Height), objFormat)
                        iLeft += m_objColWidths(iCol)
                    Next
                End If
            End Using
        End If
        e.DrawFocusRectangle()
        MyBase.OnDrawItem(e)
    End Sub

    ''' <summary>The ItemData of the selected item; setting it selects the item that carries it.</summary>
    Public Property SelectedItemData As Object
        Get
            Dim objItem As ComboBoxExItem = TryCast(Me.SelectedItem, ComboBoxExItem)
            If objItem Is Nothing Then Return Nothing
            Return objItem.ItemData
        End Get
        Set(ByVal value As Object)
            Me.SelectedIndex = FindItemData(value, False)
        End Set
    End Property

    Public Property SelectedItemData2 As Object
        Get
            Dim objItem As ComboBoxExItem = TryCast(Me.SelectedItem, ComboBoxExItem)
            If objItem Is Nothing Then Return Nothing
            Return objItem.ItemData2
        End Get
        Set(ByVal value As Object)
            Me.SelectedIndex = FindItemData(value, True)
        End Set
    End Property

    Public ReadOnly Property LongSelectedItemData As Long
        Get
            Dim objData As Object = SelectedItemData
            If objData Is Nothing Then Return 0
            Return CLng(objData)
        End Get
    End Property

    Private Function FindItemData(ByVal objData As Object, ByVal bData2 As Boolean) As Integer
        For iLoop As Integer = 0 To Me.Items.Count - 1
            Dim objItem As ComboBoxExItem = TryCast(Me.Items(iLoop), ComboBoxExItem)
            If objItem Is Nothing Then Continue For
            Dim objValue As Object = If(bData2, objItem.ItemData2, objItem.ItemData)
            If objValue Is Nothing AndAlso objData Is Nothing Then Return iLoop
            If objValue IsNot Nothing AndAlso objData IsNot Nothing AndAlso DataText(objValue) = DataText(objData) Then Return iLoop
        Next
        Return -1
    End Function

    ''' <summary>An item value as it is compared: an enum value as its number, so it meets the number read back from a table.</summary>
    Private Shared Function DataText(ByVal objData As Object) As String
        If TypeOf objData Is [Enum] Then Return Convert.ToInt64(objData).ToString()
        Return objData.ToString()
    End Function

    Public Sub SelectFirstItem()
        If Me.Items.Count > 0 Then Me.SelectedIndex = 0
    End Sub

    Private Sub AddItems(ByVal ParamArray arrItems() As Object)
        For iLoop As Integer = 0 To arrItems.Length - 1 Step 2
            Me.Items.Add(New ComboBoxExItem(CStr(arrItems(iLoop)), arrItems(iLoop + 1)))
        Next
    End Sub

    ''' <summary>Lists the serial ports COM1 to COM32, after an entry for none (ItemData 0).</summary>
    Public Sub InitComPorts(ByVal szNoneText As String)
        Me.Items.Clear()
        AddItems(szNoneText, 0)
        For iPort As Integer = 1 To 32
            AddItems("COM" & iPort, iPort)
        Next
    End Sub

    Public Sub InitLPTPorts()
        Me.Items.Clear()
        For iPort As Integer = 1 To 3
            AddItems("LPT" & iPort, iPort)
        Next
    End Sub

    Public Sub InitBaudRates()
        Me.Items.Clear()
        For Each iRate As Integer In New Integer() {1200, 2400, 4800, 9600, 14400, 19200, 38400, 57600, 115200}
            AddItems(CStr(iRate), iRate)
        Next
    End Sub

    Public Sub InitDataBits()
        Me.Items.Clear()
        For iBits As Integer = 5 To 8
            AddItems(CStr(iBits), iBits)
        Next
    End Sub

    Public Sub InitParity()
        Me.Items.Clear()
        For Each eParity As IO.Ports.Parity In [Enum].GetValues(GetType(IO.Ports.Parity))
            AddItems(eParity.ToString(), CInt(eParity))
        Next
    End Sub

    Public Sub InitStopBits()
        Me.Items.Clear()
        For Each eStop As IO.Ports.StopBits In [Enum].GetValues(GetType(IO.Ports.StopBits))
            AddItems(eStop.ToString(), CInt(eStop))
        Next
    End Sub

    Public Sub InitHandshake()
        Me.Items.Clear()
        For Each eHand As IO.Ports.Handshake In [Enum].GetValues(GetType(IO.Ports.Handshake))
            AddItems(eHand.ToString(), CInt(eHand))
        Next
    End Sub

    ''' <summary>Lists font sizes 6 to 72 points, after an entry for the default size (ItemData 0).</summary>
    Public Sub InitFontSize(ByVal szDefaultText As String)
        Me.Items.Clear()
        AddItems(szDefaultText, 0)
        For Each iSize As Integer In New Integer() {6, 7, 8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72}
            AddItems(CStr(iSize), iSize)
        Next
    End Sub
End Class

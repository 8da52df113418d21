Public Class ComboBoxEx2
    Inherits UserControl
    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Property BackgroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color
    Public Property ButtonTextColour As Color
    Public Property ButtonTheme As fsButton.Themes
    Public Property MaxDropItems As Integer
    Public Property SingleClickSelection As Boolean
    Private m_arrItems As New ArrayList
    Private m_iSelectedIndex As Integer = -1
    Private m_objColWidths As New Dictionary(Of Integer, Integer)

    Public ReadOnly Property Items As ArrayList
        Get
            Return m_arrItems
        End Get
    End Property

    Public Property SelectedIndex As Integer
        Get
            If m_iSelectedIndex >= m_arrItems.Count Then Return -1
            Return m_iSelectedIndex
        End Get
        Set(ByVal value As Integer)
            If value < -1 OrElse value >= m_arrItems.Count Then value = -1
            If value = m_iSelectedIndex Then Exit Property
            m_iSelectedIndex = value
            Me.Text = If(SelectedItem Is Nothing, String.Empty, SelectedItem.ToString())
            SafeInvalidate()
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            RaiseEvent SelectedValueChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property SelectedItem As Object
        Get
            If SelectedIndex < 0 Then Return Nothing
            Return m_arrItems(SelectedIndex)
        End Get
        Set(ByVal value As Object)
            SelectedIndex = m_arrItems.IndexOf(value)
        End Set
    End Property

    ''' <summary>The ItemData of the selected item; setting it selects the item that carries it.</summary>
    Public Property SelectedItemData As Object
        Get
            Dim objItem As ComboBoxExItem = TryCast(SelectedItem, ComboBoxExItem)
            If objItem Is Nothing Then Return Nothing
            Return objItem.ItemData
        End Get
        Set(ByVal value As Object)
            For iLoop As Integer = 0 To m_arrItems.Count - 1
                Dim objItem As ComboBoxExItem = TryCast(m_arrItems(iLoop), ComboBoxExItem)
                If objItem Is Nothing Then Continue For
                If (objItem.ItemData Is Nothing AndAlso value Is Nothing) OrElse
                   (objItem.ItemData IsNot Nothing AndAlso value IsNot Nothing AndAlso objItem.ItemData.ToString() = value.ToString()) Then
                    SelectedIndex = iLoop
                    Exit Property
                End If
            Next
            SelectedIndex = -1
        End Set
    End Property

    Public Sub AddCol(ByVal iCol As Integer, ByVal iWidth As Integer)
        m_objColWidths(iCol) = iWidth
    End Sub

    Public Sub SelectFirstItem()
        If m_arrItems.Count > 0 Then SelectedIndex = 0
    End Sub

    Public Sub InitComPorts(ByVal szNoneText As String)
        m_arrItems.Clear()
        m_arrItems.Add(New ComboBoxExItem(szNoneText, 0))
        For iPort As Integer = 1 To 32
            m_arrItems.Add(New ComboBoxExItem("COM" & iPort, iPort))
        Next
    End Sub

    Public Sub InitBaudRates()
        m_arrItems.Clear()
        For Each iRate As Integer In New Integer() {1200, 2400, 4800, 9600, 14400, 19200, 38400, 57600, 115200}
            m_arrItems.Add(New ComboBoxExItem(CStr(iRate), iRate))
        Next
    End Sub

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub
End Class

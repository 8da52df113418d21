''' <summary>
''' Collects what a stock taking entry needs (category, location, supplier, note number) before the
''' entry form for the module opens.
''' </summary>
Partial Public Class frmGetStockTakingUpdates
    Private m_iModule As Integer
    Private m_lCategory As Long = 0
    Private m_szLocationCode As String = String.Empty
    Private m_szSupplierCode As String = String.Empty
    Private m_szNoteNumber As String = String.Empty

    Public Sub New(ByVal iModule As Integer, ByVal szLocation As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_iModule = iModule
        If szLocation IsNot Nothing Then m_szLocationCode = szLocation
    End Sub

    Public ReadOnly Property Category() As Long
        Get
            Return m_lCategory
        End Get
    End Property

    Public ReadOnly Property LocationCode() As String
        Get
            Return m_szLocationCode
        End Get
    End Property

    Public ReadOnly Property SupplierCode() As String
        Get
            Return m_szSupplierCode
        End Get
    End Property

    Public ReadOnly Property NoteNumber() As String
        Get
            Return m_szNoteNumber
        End Get
    End Property
End Class

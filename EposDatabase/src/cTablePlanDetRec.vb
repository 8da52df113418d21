''' <summary>A table of a table plan level: a row of TablePlanDet.</summary>
Public Class cTablePlanDetRec

    ' The size and seats a table has before it is laid out on a plan.
    Private Const DEFAULT_SIZE As Integer = 40
    Private Const DEFAULT_SEATS_ACROSS As Integer = 2
    Private Const DEFAULT_SEATS_DOWN As Integer = 1

    Public m_Level As Long
    Public m_TableNo As Long
    Public m_TableType As CustomControl.TablePlanDetRec.TableType
    Public m_Width As Integer
    Public m_Height As Integer
    Public m_SeatsAccross As Integer
    Public m_SeatsDown As Integer

    Public Property Description As String = String.Empty
    Public Property ResTableRef As String = String.Empty

    Public Sub InitFromDatabase(ByVal rst As cRecordset)
        m_Level = rst.LongValue("LevelNo")
        m_TableNo = rst.LongValue("TableNo")
        m_TableType = CType(rst.IntValue("TableType"), CustomControl.TablePlanDetRec.TableType)
        m_Width = rst.IntValue("Width")
        m_Height = rst.IntValue("Height")
        m_SeatsAccross = rst.IntValue("SeatsAccross")
        m_SeatsDown = rst.IntValue("SeatsDown")
        Description = rst.StringValue("Description")
        ResTableRef = rst.StringValue("ResTableRef")
    End Sub

    ''' <summary>A table with no row of its own: a square table named by its number.</summary>
    Public Sub InitDefault(ByVal lLevel As Long, ByVal lTableNo As Long)
        m_Level = lLevel
        m_TableNo = lTableNo
        m_TableType = CustomControl.TablePlanDetRec.TableType.Square
        m_Width = DEFAULT_SIZE
        m_Height = DEFAULT_SIZE
        m_SeatsAccross = DEFAULT_SEATS_ACROSS
        m_SeatsDown = DEFAULT_SEATS_DOWN
        Description = CStr(lTableNo)
        ResTableRef = String.Empty
    End Sub

    ''' <summary>The seats round the table: seats across on two sides and down on two, or across alone round a circle.</summary>
    Public ReadOnly Property TotalSeats As Integer
        Get
            Select Case m_TableType
                Case CustomControl.TablePlanDetRec.TableType.Circular, CustomControl.TablePlanDetRec.TableType.Circle, CustomControl.TablePlanDetRec.TableType.CircleTable
                    Return m_SeatsAccross
                Case Else
                    Return 2 * (m_SeatsAccross + m_SeatsDown)
            End Select
        End Get
    End Property

End Class

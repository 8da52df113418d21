''' <summary>The lines of the printer texts (PrinterTextDetail table: TextType, LineNum, LineText, Bold, DBLHeight, DBLWidth, Justification) and their cache.</summary>
Public Class cPrinterTextDetail
    Inherits cRecordset

    Public Sub New()
        MyBase.New("PrinterTextDetail")
        AddProgInfo(New cProgInfo With {.ProgramNo = cProgramItems.enumProgramOptions.eProgramPrinterText, .Description = "Printer Text Lines", .LinkedItem = True, .HasOffsets = True, .CanSend = True})
        m_szOffsetField = "TextType"
    End Sub

    ''' <summary>A line of a printer text: its text, how it prints and its place.</summary>
    Public Class cPrinterTextDetailRec

        Public m_bBold As Boolean
        Public m_bDBLHeight As Boolean
        Public m_bDBLWidth As Boolean
        Public m_iLineNum As Integer
        Public m_szText As String = String.Empty
        Public m_eJustification As ePrintAlign
        Public m_eTextType As cPrinterTextHead.eNumTextType

        Public Sub InitFromDatabase(ByVal objRs As cRecordset)
            m_eTextType = CType(objRs.IntValue("TextType"), cPrinterTextHead.eNumTextType)
            m_iLineNum = objRs.IntValue("LineNum")
            m_szText = objRs.StringValue("LineText")
            m_bBold = objRs.BoolValue("Bold")
            m_bDBLHeight = objRs.BoolValue("DBLHeight")
            m_bDBLWidth = objRs.BoolValue("DBLWidth")
            m_eJustification = CType(objRs.IntValue("Justification"), ePrintAlign)
        End Sub

        Public ReadOnly Property JustificationString As String
            Get
                Return EnumText(m_eJustification)
            End Get
        End Property

        ''' <summary>Adds the line to its text (the screen deletes the text's lines before it writes them again) and reads the text's cached lines again, which printing reads.</summary>
        Public Function UpdateRec() As Boolean
            Dim objRs As New cPrinterTextDetail
            objRs.AddNew()
            objRs.SetFields("TextType", CInt(m_eTextType))
            objRs.SetFields("LineNum", m_iLineNum)
            objRs.SetFields("LineText", m_szText)
            objRs.SetFields("Bold", m_bBold)
            objRs.SetFields("DBLHeight", m_bDBLHeight)
            objRs.SetFields("DBLWidth", m_bDBLWidth)
            objRs.SetFields("Justification", CInt(m_eJustification))
            Dim bOK As Boolean = objRs.Update()
            objRs.Close()
            objRs.ReCache(m_eTextType)
            Return bOK
        End Function

    End Class

    ''' <summary>The lines of one printer text by line number.</summary>
    Public Class cPrinterTextDetCacheRec

        Private ReadOnly m_colLines As New SortedList

        Public Function GetCache() As SortedList
            Return m_colLines
        End Function

    End Class

    ' How a line is aligned; the names of one alignment share its value.
    Public Enum ePrintAlign
        Left = 0
        ePrintLeft = 0
        Centre = 1
        ePrintCenter = 1
        Right = 2
        ePrintRight = 2
    End Enum

    Private Shared ReadOnly m_objLock As New Object
    Private Shared m_colCache As Dictionary(Of Integer, cPrinterTextDetCacheRec)

    ''' <summary>Reads the lines of text type objType (all when Nothing) from the table into colCache.</summary>
    Private Shared Sub ReadLines(ByVal colCache As Dictionary(Of Integer, cPrinterTextDetCacheRec), ByVal objType As Object)
        Dim objRs As New cPrinterTextDetail
        objRs.OrderBy = "TextType, LineNum"
        If objRs.Find(String.Empty, True) Then
            Do While Not objRs.EOF
                Dim objRec As New cPrinterTextDetailRec
                objRec.InitFromDatabase(objRs)
                If objType Is Nothing OrElse CInt(objRec.m_eTextType) = CInt(objType) Then AddLine(colCache, objRec)
                objRs.MoveNext()
            Loop
        End If
        objRs.Close()
    End Sub

    Private Shared Sub AddLine(ByVal colCache As Dictionary(Of Integer, cPrinterTextDetCacheRec), ByVal objRec As cPrinterTextDetailRec)
        Dim objText As cPrinterTextDetCacheRec = Nothing
        If Not colCache.TryGetValue(CInt(objRec.m_eTextType), objText) Then
            objText = New cPrinterTextDetCacheRec
            colCache(CInt(objRec.m_eTextType)) = objText
        End If
        objText.GetCache()(objRec.m_iLineNum) = objRec
    End Sub

    ''' <summary>The cache, read when it is empty; call under m_objLock.</summary>
    Private Shared Function Lines() As Dictionary(Of Integer, cPrinterTextDetCacheRec)
        If m_colCache Is Nothing Then
            m_colCache = New Dictionary(Of Integer, cPrinterTextDetCacheRec)
            ReadLines(m_colCache, Nothing)
        End If
        Return m_colCache
    End Function

    Public Overrides Sub Cache()
        SyncLock m_objLock
            m_colCache = Nothing
            Lines()
        End SyncLock
    End Sub

    ''' <summary>Empties the lines of text type objKey (all texts when it is Nothing).</summary>
    Public Overrides Sub RemoveCacheRec(ByVal objKey As Object)
        SyncLock m_objLock
            If objKey Is Nothing Then m_colCache = Nothing Else Lines()(CInt(objKey)) = New cPrinterTextDetCacheRec
        End SyncLock
    End Sub

    ''' <summary>Reads the lines of text type lTextType from the table again.</summary>
    Public Sub ReCache(ByVal lTextType As Long)
        SyncLock m_objLock
            Lines().Remove(CInt(lTextType))
            ReadLines(Lines(), lTextType)
        End SyncLock
    End Sub

    ''' <summary>Puts a line into the cache of its text (the preview prints lines not yet saved).</summary>
    Public Sub UpdateCacheRec(ByVal objRec As cPrinterTextDetailRec)
        SyncLock m_objLock
            AddLine(Lines(), objRec)
        End SyncLock
    End Sub

    ''' <summary>The lines of a text type, or Nothing when it has none.</summary>
    Public Function FindCache(ByVal eType As cPrinterTextHead.eNumTextType) As cPrinterTextDetCacheRec
        Dim objText As cPrinterTextDetCacheRec = Nothing
        SyncLock m_objLock
            Lines().TryGetValue(CInt(eType), objText)
        End SyncLock
        Return objText
    End Function

End Class

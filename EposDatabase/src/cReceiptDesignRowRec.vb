''' <summary>One row of a receipt template: its fields, left to right, keyed by column.</summary>
Public Class cReceiptDesignRowRec

    Public ReadOnly m_lRow As Long
    Private ReadOnly m_colDetails As New cCollection

    Public Sub New(ByVal lRow As Long)
        m_lRow = lRow
    End Sub

    ''' <summary>The row's fields (cReceiptDesignRec), in the order added.</summary>
    Public ReadOnly Property Details As cCollection
        Get
            Return m_colDetails
        End Get
    End Property

    ''' <summary>
    ''' Adds a field (they come left to right); a second field at the same column takes its place, and a field to its left
    ''' that would run into it is cut where it starts, so each field prints at its column.
    ''' </summary>
    Public Sub AddCol(ByVal objRec As cReceiptDesignRec)
        For Each objLeft As cReceiptDesignRec In m_colDetails.Items
            If objLeft.m_lCol < objRec.m_lCol Then objLeft.m_lWidth = Math.Min(objLeft.m_lWidth, objRec.m_lCol - objLeft.m_lCol)
        Next
        m_colDetails.AddItem(CStr(objRec.m_lCol), objRec)
    End Sub

    ''' <summary>The zone of the row (its first field's), 0 when it is in none.</summary>
    Public ReadOnly Property Zone As Integer
        Get
            Dim objFirst As cReceiptDesignRec = TryCast(m_colDetails.Items.Cast(Of Object).FirstOrDefault, cReceiptDesignRec)
            Return If(objFirst Is Nothing, 0, objFirst.m_iZone)
        End Get
    End Property

End Class

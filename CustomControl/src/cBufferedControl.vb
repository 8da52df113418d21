''' <summary>
''' A control that draws itself into a bitmap it keeps: the drawing is made again only after the
''' control was invalidated or resized, and CleanMemory drops the bitmap. Also the controls'
''' shared redraw from any thread (InvalidateSafely).
''' </summary>
Public MustInherit Class cBufferedControl
    Inherits UserControl

    Private m_objBuffer As Bitmap
    Private m_bDirty As Boolean = True

    ''' <summary>Draws the whole control.</summary>
    Protected MustOverride Sub DrawControl(ByVal g As Graphics)

    ''' <summary>Redraws a control, whichever thread asks: another thread's request goes through the control's own.</summary>
    Public Shared Sub InvalidateSafely(ByVal objControl As Control)
        If objControl Is Nothing OrElse objControl.IsDisposed Then Exit Sub
        If objControl.InvokeRequired Then
            If objControl.IsHandleCreated Then objControl.BeginInvoke(New MethodInvoker(AddressOf objControl.Invalidate))
        Else
            objControl.Invalidate()
        End If
    End Sub

    ''' <summary>Drops the drawing the control keeps; it is drawn afresh when next shown.</summary>
    Public Sub CleanMemory()
        If m_objBuffer IsNot Nothing Then m_objBuffer.Dispose()
        m_objBuffer = Nothing
        m_bDirty = True
    End Sub

    Protected Overrides Sub OnInvalidated(ByVal e As InvalidateEventArgs)
        m_bDirty = True
        MyBase.OnInvalidated(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Me.ClientSize.Width < 1 OrElse Me.ClientSize.Height < 1 Then Exit Sub
        If m_objBuffer Is Nothing OrElse m_objBuffer.Size <> Me.ClientSize Then
            CleanMemory()
            m_objBuffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
        End If
        If m_bDirty Then
            Using g As Graphics = Graphics.FromImage(m_objBuffer)
                DrawControl(g)
            End Using
            m_bDirty = False
        End If
        e.Graphics.DrawImageUnscaled(m_objBuffer, 0, 0)
    End Sub
End Class

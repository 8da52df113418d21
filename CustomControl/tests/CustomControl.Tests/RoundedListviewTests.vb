Imports CustomControl

Public Class RoundedListviewTests
    ''' <summary>
    ''' The mouse handlers are protected, so a subclass is the only way to feed them events without
    ''' a window or a real mouse.
    ''' </summary>
    Private Class ClickableList
        Inherits RoundedListview
        Public Sub Click(ByVal objPoint As Point)
            ' One MouseEventArgs with a click count of 1 is shared by down, up and click, as a
            ' single tap at one point.
            Dim e As New MouseEventArgs(MouseButtons.Left, 1, objPoint.X, objPoint.Y, 0)
            OnMouseDown(e)
            OnMouseUp(e)
            OnMouseClick(e)
        End Sub
        Public Sub Drag(ByVal objFrom As Point, ByVal objTo As Point)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, objFrom.X, objFrom.Y, 0))
            ' The move has a click count of 0 and the left button held, so the list sees a drag
            ' from objFrom to objTo. Up and click then come at the end point, where a list that
            ' missed the drag would take a press on the row there.
            OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, objTo.X, objTo.Y, 0))
            Dim e As New MouseEventArgs(MouseButtons.Left, 1, objTo.X, objTo.Y, 0)
            OnMouseUp(e)
            OnMouseClick(e)
        End Sub
    End Class

    Private Shared Function NewList(ByVal iItems As Integer) As ClickableList
        ' The 400 by 300 size fixes the coordinates the tests press. BeepDisabled keeps the
        ' presses silent, and ShowOkCancelKeys puts in the OK key the first test presses.
        Dim objList As New ClickableList With {.Size = New Size(400, 300), .ShowOkCancelKeys = True, .BeepDisabled = True}
        objList.AddCol(1, 1, 100, StringAlignment.Near, "No")
        objList.AddCol(2, 1, 100, StringAlignment.Near, "Name")
        For iItem As Integer = 1 To iItems
            ' ItemData equals the row number, so SelectItemFromItemData(2) picks the second row
            ' and the OK event should carry 2 back.
            Dim objItem As New RoundedListview.RoundedListViewItem With {.ItemData = iItem}
            objItem.SetItem(1, 1, iItem)
            objItem.SetItem(2, 1, "Item " & iItem)
            objList.AddItem(objItem)
        Next
        Return objList
    End Function

    <Fact>
    Public Sub OKKeyRaisesOnOkPressedWithTheSelectedItem()
        Using objList As ClickableList = NewList(3)
            objList.SelectItemFromItemData(2)
            Dim objOK As RoundedListview.RoundedListViewItem = Nothing
            AddHandler objList.OnOkPressed, Sub(sender As Object, e As RoundedListview.RoundedListviewEventArgs) objOK = e.Item
            ' OK is the first of the two keys at the bottom right.
            objList.Click(New Point(250, 290))
            Assert.NotNull(objOK)
            Assert.Equal(2, objOK.ItemData)
        End Using
    End Sub

    ' ResizeColNo's column takes the width the view leaves: a press far right of the other columns lands in it.
    <Fact>
    Public Sub ResizeColumnTakesTheWidthLeft()
        Using objList As ClickableList = NewList(1)
            ' Without a resize column, the two columns span x 0 to 200 and x 350 hits neither.
            ' With column 2 set to take the width left, x 350 falls in it, and ColSelected counts
            ' from 0, giving 1.
            objList.ResizeColNo = 2
            Dim iCol As Integer = -1
            AddHandler objList.ItemClicked, Sub(sender As Object, e As RoundedListview.RoundedListviewEventArgs) iCol = e.ColSelected
            objList.Click(New Point(350, 10))
            Assert.Equal(1, iCol)
        End Using
    End Sub

    ' A drag that scrolls the rows is not a press on the row it ends on.
    <Fact>
    Public Sub KineticDragScrollsAndSelectsNothing()
        ' Forty rows give the list rows beyond its 300-pixel view, so the drag has somewhere to
        ' scroll.
        Using objList As ClickableList = NewList(40)
            objList.EnableKineticScroll = True
            Dim bClicked As Boolean = False
            AddHandler objList.ItemClicked, Sub(sender As Object, e As RoundedListview.RoundedListviewEventArgs) bClicked = True
            ' The drag moves 180 pixels upward, from y 200 to y 20, which pulls later rows into
            ' view and so should raise TopIndex.
            objList.Drag(New Point(50, 200), New Point(50, 20))
            Assert.True(objList.TopIndex > 0)
            Assert.False(bClicked)
        End Using
    End Sub

    ' A column added with the number and line of one already there takes its place (a screen's own columns over its defaults).
    <Fact>
    Public Sub ColumnAddedAgainTakesThePlaceOfTheOld()
        Using objList As ClickableList = NewList(1)
            objList.AddCol(1, 1, 100, StringAlignment.Near, "No")
            objList.AddCol(2, 1, 100, StringAlignment.Near, "Name")
            objList.AddCol(3, 1, 100, StringAlignment.Near, "Total")
            Dim iCol As Integer = -1
            AddHandler objList.ItemClicked, Sub(sender As Object, e As RoundedListview.RoundedListviewEventArgs) iCol = e.ColSelected
            ' ColSelected counts from 0, so the expected 2 names the third column. Three 100-pixel
            ' columns put x 250 in that third one.
            objList.Click(New Point(250, 10))
            Assert.Equal(2, iCol)
        End Using
    End Sub
End Class

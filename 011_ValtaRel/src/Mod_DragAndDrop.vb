' Lets users reorder a panel's children by dragging one onto a new position, and shows a separator
' where it will land. A mouse-down handler stores the start point. The mouse-move handler starts a
' drag once the pointer has moved far enough, passing the child under the "ReOrderData" format.
' During the drag, the drag-over handler moves a single separator to the insertion point. The drop
' handler then moves the child and removes the separator. Vertical StackPanels use a simpler
' top-to-bottom midpoint rule, and every other panel falls back to a nearest-centre search. The
' module-level list holds the separators so they can be hidden once the drag ends.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Module Mod_DragAndDrop
    ''' <summary>
    ''' Page-relative point recorded by Panel_ReorderDrag on mouse down; Panel_ReOrderMouseMove
    ''' measures drag distance from it, so the mouse-down handler must run first.
    ''' </summary>
    Private StartMousepos As Point
    ''' <summary>
    ''' Separators inserted during drag-over, kept so the mouse-move handler can collapse any that
    ''' remain once DoDragDrop returns.
    ''' </summary>
    Private ReadOnly lstSep As New List(Of Separator)
    ''' <summary>
    ''' sender is the child being dragged and is late bound, so its Parent is taken at runtime as
    ''' the drag source.
    ''' </summary>
    Public Sub Panel_ReOrderMouseMove(sender As Object, e As MouseEventArgs, ObjectPage As Page)
        If e.LeftButton = MouseButtonState.Pressed Then
            ' Pressing on a MetroThumb, a text box, its text view or a date picker's text box
            ' never starts a reorder, so those controls keep their own mouse handling.
            If IsNothing(e.MouseDevice.DirectlyOver) OrElse e.MouseDevice.DirectlyOver.GetType().Name = "MetroThumb" OrElse e.MouseDevice.DirectlyOver.GetType().Name = "TextBox" OrElse
                e.MouseDevice.DirectlyOver.GetType().Name = "TextBoxView" OrElse IsNothing(e.MouseDevice.DirectlyOver) OrElse InStr(e.OriginalSource.ToString, "System.Windows.Controls.Primitives.DatePickerTextBox") > 0 Then
                Exit Sub
            End If
            ' A drag starts when movement on either axis exceeds the system minimum; for example,
            ' a purely horizontal move past the horizontal minimum is enough.
            If (Math.Abs((StartMousepos - e.GetPosition(ObjectPage)).X) > SystemParameters.MinimumHorizontalDragDistance) Or
                (Math.Abs((StartMousepos - e.GetPosition(ObjectPage)).Y) > SystemParameters.MinimumVerticalDragDistance) Then
                ' DoDragDrop blocks until the drop or cancel finishes, so the loop below runs
                ' after the whole drag.
                DragDrop.DoDragDrop(sender.Parent, New DataObject("ReOrderData", sender), DragDropEffects.Move)
            End If
        End If
        ' This also runs on every plain mouse move, hiding any separator left behind by a
        ' cancelled drag.
        For i As Integer = 0 To lstSep.Count - 1
            lstSep(i).Visibility = Visibility.Collapsed
        Next
    End Sub
    Public Sub Panel_ReorderDrag(sender As Object, e As MouseButtonEventArgs, ObjectPage As Page)
        If e.LeftButton = MouseButtonState.Pressed Then
            StartMousepos = e.GetPosition(ObjectPage)
        End If
    End Sub
    Public Sub Panel_Drop(sender As Object, e As DragEventArgs, ObjectPage As Page)
        ' The list is cleared first because the drop ends the drag, and the separators are removed
        ' below.
        lstSep.Clear()
        If Panel_DropVerticalStackPanel(sender, e, ObjectPage) Then
            Exit Sub
        End If
        Dim startPos As Point = e.GetPosition(ObjectPage)
        Dim itemTDragged = e.Data.GetData("ReOrderData")
        ' Only a child that is already inside this same panel is reordered; data from other panels
        ' is ignored.
        If itemTDragged IsNot Nothing AndAlso itemTDragged.Parent Is sender Then
            Dim oldIndex As Integer = sender.Children.IndexOf(itemTDragged)
            Dim curIndex As Object = Nothing
            Dim closest As New Point(99999, 99999)
            Dim removeSep As Separator = Nothing
            For i = 0 To sender.Children.count - 1
                Dim item = sender.Children.item(i)
                ' Only exact Separator instances match; the last one found is remembered so it can
                ' be removed after the move.
                If item.GetType Is New Separator().GetType Then
                    removeSep = item
                    Continue For
                End If
                ' Negative coordinates are mirrored to positive before comparing, and X is then
                ' shifted to the child's horizontal centre.
                Dim itemLocation As Point = item.TransformToAncestor(ObjectPage).Transform(New Point(0, 0))
                If itemLocation.X < 0 Then
                    itemLocation.X = itemLocation.X * -1
                End If
                If itemLocation.Y < 0 Then
                    itemLocation.Y = itemLocation.Y * -1
                End If
                itemLocation.X = itemLocation.X + (item.ActualWidth / 2)
                ' Only children whose top is at or above the cursor's Y are candidates.
                If itemLocation.Y > startPos.Y Then Continue For 'If not on same row: next
                Dim width = startPos.X - itemLocation.X
                If width < 0 Then width = width * -1  'Only positive cursor location is good
                ' Ties go to the later child because of <=; with the cursor at X=300 and centres
                ' at 100, 250 and 350, the distances are 200, 50 and 50, so the child at 350 wins.
                If width <= closest.X Then closest = New Point(width, startPos.Y - itemLocation.Y) : curIndex = item
            Next
            ' On Page_FlexiSettings, a panel whose Tag is True refuses reordering, so only the
            ' separator is cleared.
            If ObjectPage.GetType().Name = "Page_FlexiSettings" AndAlso sender.tag = True Then curIndex = Nothing
            If IsNothing(curIndex) Then
                Try
                    sender.children.Remove(removeSep)
                Catch ex As Exception

                End Try
            Else
                ' When the nearest child is the dragged child itself, nothing moves.
                If oldIndex <> sender.Children.IndexOf(curIndex) Then
                    ' Different X positions for the first two children mean a side-by-side layout,
                    ' which is compared on X; equal X means a stacked layout, which is compared on
                    ' Y.
                    Dim locSender = sender.Children.Item(0).TransformToAncestor(ObjectPage).Transform(New Point(0, 0)).X       'Locatie sender t.o.v. admin
                    Dim locItem = sender.Children.Item(1).TransformToAncestor(ObjectPage)       'Locatie sender t.o.v. admin
                    If locSender <> locItem.Transform(New Point(0, 0)).X Then
                        Dim locComp = curIndex.TransformToAncestor(ObjectPage).Transform(New Point(0, 0))
                        locComp.X += (curIndex.ActualWidth / 2)
                        ' The dragged child is removed before IndexOf is called, so the insert
                        ' index is taken from the list without it.
                        sender.Children.Remove(itemTDragged)
                        ' A cursor at or right of the target's centre inserts after the target;
                        ' otherwise it inserts before.
                        If locComp.X <= startPos.X Then
                            If sender.Children.IndexOf(curIndex) = sender.Children.count Then
                                sender.Children.add(itemTDragged)
                            Else
                                sender.Children.Insert(sender.Children.IndexOf(curIndex) + 1, itemTDragged)
                            End If
                        Else
                            sender.Children.Insert(sender.Children.IndexOf(curIndex), itemTDragged)
                        End If
                    Else
                        Dim locComp = curIndex.TransformToAncestor(ObjectPage).Transform(New Point(0, 0))
                        locComp.Y += (curIndex.ActualHeight / 2)
                        sender.Children.Remove(itemTDragged)
                        ' Same before/after rule, using the target's vertical centre.
                        If locComp.Y <= startPos.Y Then
                            If sender.Children.IndexOf(curIndex) = sender.Children.count Then
                                sender.Children.add(itemTDragged)
                            Else
                                sender.Children.Insert(sender.Children.IndexOf(curIndex) + 1, itemTDragged)
                            End If
                        Else
                            sender.Children.Insert(sender.Children.IndexOf(curIndex), itemTDragged)
                        End If
                    End If
                End If
                ' The separator goes away whether or not anything moved; any error from the
                ' removal is swallowed.
                Try
                    sender.children.Remove(removeSep)
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when it handled the drop: sender must be a vertical StackPanel with more
    ''' than one child, including the dragged one.
    ''' </summary>
    Private Function Panel_DropVerticalStackPanel(sender As Object, e As DragEventArgs, ObjectPage As Page) As Boolean
        Dim Panel = TryCast(sender, StackPanel)
        If Panel Is Nothing OrElse Panel.Orientation <> Orientation.Vertical Then
            Return False
        End If

        Dim dragItem = TryCast(e.Data.GetData("ReOrderData"), FrameworkElement)
        If dragItem Is Nothing OrElse dragItem.Parent IsNot Panel OrElse Panel.Children.Count <= 1 Then
            Return False
        End If

        ' Separators are stripped first so that fromIndex and toIndex count only real children.
        RemoveDragDropSeparators(Panel)

        Dim fromIndex As Integer = Panel.Children.IndexOf(dragItem)
        If fromIndex < 0 Then
            Return False
        End If

        Dim mousePosition As Point = e.GetPosition(Panel)
        ' Defaults to the end when the cursor is below every visible child's centre.
        Dim toIndex As Integer = Panel.Children.Count
        For i As Integer = 0 To Panel.Children.Count - 1
            Dim item As UIElement = Panel.Children(i)
            ' The dragged child, separators and non-visible children never serve as a target.
            If item Is Nothing OrElse item Is dragItem OrElse TypeOf item Is Separator OrElse item.Visibility <> Visibility.Visible Then Continue For

            Dim itemCenter As Double = item.TransformToAncestor(Panel).Transform(New Point(0, 0)).Y + (item.RenderSize.Height / 2)
            If mousePosition.Y < itemCenter Then
                toIndex = i
                Exit For
            End If
        Next
        If ObjectPage.GetType().Name = "Page_FlexiSettings" Then
            Dim firstVisibleChildIndex As Integer = GetFirstVisibleChildIndex(Panel)
            If firstVisibleChildIndex >= 0 Then
                Dim startItem As FrameworkElement = TryCast(Panel.Children(firstVisibleChildIndex), FrameworkElement)
                ' On Page_FlexiSettings, nothing may be placed at or above a first visible child
                ' that is a primary field, so that field stays on top.
                If IsFlexiSettingsPrimaryField(startItem) AndAlso toIndex <= firstVisibleChildIndex Then
                    toIndex = firstVisibleChildIndex + 1
                End If
            End If
        End If
        ' Removing the child first shifts later indices down by one. Example: with A,B,C,D,
        ' dragging A to just above C's centre gives toIndex 2, which becomes 1; removal leaves
        ' B,C,D, and the insert gives B,A,C,D.
        If fromIndex < toIndex Then
            toIndex -= 1
        End If

        ' Clamped to Count-1 because the insert happens after a removal.
        toIndex = Math.Max(0, Math.Min(toIndex, Panel.Children.Count - 1))
        If fromIndex <> toIndex Then
            Panel.Children.RemoveAt(fromIndex)
            Panel.Children.Insert(toIndex, dragItem)
        End If

        ' Marking the event handled keeps outer handlers from processing the same drop.
        e.Handled = True
        Return True
    End Function

    ''' <summary>
    ''' Skips separators and non-visible children; returns -1 when none qualify.
    ''' </summary>
    Private Function GetFirstVisibleChildIndex(Panel As Panel) As Integer
        For i As Integer = 0 To Panel.Children.Count - 1
            Dim child As UIElement = Panel.Children(i)
            If child Is Nothing OrElse TypeOf child Is Separator OrElse child.Visibility <> Visibility.Visible Then Continue For
            Return i
        Next

        Return -1
    End Function

    ''' <summary>
    ''' A primary field is a Border whose child Grid has a CheckBox as its first element, with a Tag
    ''' that converts to True.
    ''' </summary>
    Private Function IsFlexiSettingsPrimaryField(Item As FrameworkElement) As Boolean
        If Item Is Nothing Then Return False

        Dim container As Border = TryCast(Item, Border)
        If container Is Nothing Then Return False

        Dim contentGrid As Grid = TryCast(container.Child, Grid)
        If contentGrid Is Nothing OrElse contentGrid.Children.Count = 0 Then Return False

        Dim firstChild As CheckBox = TryCast(contentGrid.Children(0), CheckBox)
        If firstChild Is Nothing OrElse firstChild.Tag Is Nothing Then Return False

        Return CBool(firstChild.Tag)
    End Function

    Private Sub RemoveDragDropSeparators(Panel As Panel)
        ' The loop walks backwards so RemoveAt does not shift the indices that have not been
        ' visited yet.
        For i As Integer = Panel.Children.Count - 1 To 0 Step -1
            If TypeOf Panel.Children(i) Is Separator Then Panel.Children.RemoveAt(i)
        Next
    End Sub

    ''' <summary>
    ''' Places a separator at the prospective drop point on each drag-over event.
    ''' </summary>
    Public Sub Panel_DragOver(sender As Object, e As DragEventArgs, ObjectPage As Page)
        If Panel_DragOverVerticalStackPanel(sender, e, ObjectPage) Then
            Exit Sub
        End If
        ' Panels with at most one child have no order to change.
        If sender.Children.count <= 1 Then Exit Sub
        Dim startPos As Point = e.GetPosition(ObjectPage)
        Dim hitSep = New Separator With {
            .BorderThickness = New Thickness(1),
            .Margin = New Thickness(0),
            .BorderBrush = Application.Current.FindResource("Default_Blue_Light"),
            .Name = "DragDropSep"
        }
        ' Index of the separator left from the previous drag-over, or -1 if none.
        Dim oldIndex As Integer = -1
        Dim curIndex As Object = Nothing
        Dim closest As New Point(99999, 99999)
        For i = 0 To sender.Children.count - 1
            Dim item = sender.Children.item(i)
            If item.GetType = hitSep.GetType Then
                oldIndex = i
                Continue For
            End If
            Dim itemLocation As Point = item.TransformToAncestor(ObjectPage).Transform(New Point(0, 0))
            If itemLocation.X < 0 Then
                itemLocation.X = itemLocation.X * -1
            End If
            If itemLocation.Y < 0 Then
                itemLocation.Y = itemLocation.Y * -1
            End If
            itemLocation.X = itemLocation.X + (item.ActualWidth / 2)
            ' The child right after the old separator is shifted left by half the new separator's
            ' width.
            If i = oldIndex + 1 Then
                itemLocation.X = itemLocation.X - (hitSep.ActualWidth / 2)
            End If
            If itemLocation.Y > startPos.Y Then Continue For
            Dim width = startPos.X - itemLocation.X
            If width < 0 Then width = width * -1
            If width <= closest.X Then closest = New Point(width, startPos.Y - itemLocation.Y) : curIndex = item
        Next
        ' Same Page_FlexiSettings lock as in Panel_Drop; the previous separator is removed and
        ' none is shown.
        If ObjectPage.GetType().Name = "Page_FlexiSettings" AndAlso sender.tag = True Then curIndex = Nothing

        If IsNothing(curIndex) Then
            Try
                If Not oldIndex = -1 Then sender.Children.RemoveAt(oldIndex)
                sender.children.remove(hitSep)
            Catch ex As Exception
            End Try
            Exit Sub
        End If
        If Not oldIndex = -1 Then
            ' The old separator is removed before the new one is placed, so this path leaves at
            ' most one separator in the panel.
            sender.Children.RemoveAt(oldIndex)
        End If
        Dim locSender = sender.Children.Item(0).TransformToAncestor(ObjectPage).Transform(New Point(0, 0)).X
        Dim locItem = sender.Children.Item(1).TransformToAncestor(ObjectPage)
        ' Same layout test as in Panel_Drop, deciding between X and Y comparison.
        If locSender <> locItem.Transform(New Point(0, 0)).X Then
            ' In a side-by-side layout the separator still takes its index slot but stays
            ' collapsed.
            hitSep.Visibility = Visibility.Collapsed
            Dim locCheck = curIndex.TransformToAncestor(ObjectPage).Transform(New Point(0, 0))      'Locatie sender t.o.v. admin
            locCheck.X = locCheck.X + (curIndex.ActualWidth / 2)
            If locCheck.X <= startPos.X Then
                If sender.Children.IndexOf(curIndex) = sender.Children.count Then
                    sender.Children.add(hitSep)
                Else
                    sender.Children.Insert(sender.Children.IndexOf(curIndex) + 1, hitSep)
                End If
            Else
                sender.Children.Insert(sender.Children.IndexOf(curIndex), hitSep)
            End If
        Else
            Dim locCheck = curIndex.TransformToAncestor(ObjectPage).Transform(New Point(0, 0))      'Locatie sender t.o.v. admin
            locCheck.Y = locCheck.Y + (curIndex.ActualHeight / 2)
            sender.Children.Remove(hitSep)
            If locCheck.Y <= startPos.Y Then
                If sender.Children.IndexOf(curIndex) = sender.Children.count Then
                    sender.Children.add(hitSep)
                    lstSep.Add(hitSep)
                Else
                    sender.Children.Insert(sender.Children.IndexOf(curIndex) + 1, hitSep)
                End If
            Else
                sender.Children.Insert(sender.Children.IndexOf(curIndex), hitSep)
            End If
        End If
        ' Drops list entries that are no longer in any panel, and this separator if it was already
        ' added above, so it appears once.
        lstSep.RemoveAll(Function(s) s.Parent Is Nothing OrElse s Is hitSep)
        lstSep.Add(hitSep)
    End Sub
    ''' <summary>
    ''' Vertical StackPanel counterpart of the drag-over logic, using the same midpoint and
    ''' primary-field rules as the drop path.
    ''' </summary>
    Private Function Panel_DragOverVerticalStackPanel(sender As Object, e As DragEventArgs, ObjectPage As Page) As Boolean
        Dim Panel = TryCast(sender, StackPanel)
        If Panel Is Nothing OrElse Panel.Orientation <> Orientation.Vertical OrElse Panel.Children.Count <= 1 Then
            Return False
        End If

        Dim dragItem = TryCast(e.Data.GetData("ReOrderData"), FrameworkElement)
        If dragItem Is Nothing OrElse dragItem.Parent IsNot Panel Then
            Return False
        End If

        ' Any separator from the previous event is removed, so exactly one separator is shown per
        ' event.
        RemoveDragDropSeparators(Panel)

        Dim mousePosition As Point = e.GetPosition(Panel)
        Dim insertIndex As Integer = Panel.Children.Count
        For i As Integer = 0 To Panel.Children.Count - 1
            Dim item As UIElement = Panel.Children(i)
            If item Is Nothing OrElse item Is dragItem OrElse TypeOf item Is Separator OrElse item.Visibility <> Visibility.Visible Then Continue For

            Dim itemCenter As Double = item.TransformToAncestor(Panel).Transform(New Point(0, 0)).Y + (item.RenderSize.Height / 2)
            If mousePosition.Y < itemCenter Then
                insertIndex = i
                Exit For
            End If
        Next
        If ObjectPage.GetType().Name = "Page_FlexiSettings" Then
            Dim firstVisibleChildIndex As Integer = GetFirstVisibleChildIndex(Panel)
            If firstVisibleChildIndex >= 0 Then
                Dim startItem As FrameworkElement = TryCast(Panel.Children(firstVisibleChildIndex), FrameworkElement)
                If IsFlexiSettingsPrimaryField(startItem) AndAlso insertIndex <= firstVisibleChildIndex Then
                    insertIndex = firstVisibleChildIndex + 1
                End If
            End If
        End If

        Dim hitSep = New Separator With {
            .BorderThickness = New Thickness(1),
            .Margin = New Thickness(0),
            .BorderBrush = Application.Current.FindResource("Default_Blue_Light"),
            .Name = "DragDropSep"
        }

        ' Clamped to Count rather than Count-1 because the dragged child stays in the panel, and
        ' inserting at Count appends.
        insertIndex = Math.Max(0, Math.Min(insertIndex, Panel.Children.Count))
        Panel.Children.Insert(insertIndex, hitSep)

        ' The list is reset to only the new separator, which matches the single separator now in
        ' the panel.
        lstSep.Clear()
        lstSep.Add(hitSep)

        e.Handled = True
        Return True
    End Function

End Module

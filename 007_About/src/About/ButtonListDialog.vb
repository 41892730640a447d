Namespace About
Friend Class ButtonListDialog

    Friend _newItemText As String = "gfffgfggfgfh"

    Friend _resetConfirmText As String = My.Resources.phrBlankConfirmMsg

    Sub New()
        InitializeComponent()

    End Sub

    Private Sub butMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoveUpButton.Click
        Dim selectedItem As ListViewItem, index As Integer
        'Get the item and index.
        selectedItem = Me.DisplayedListView.SelectedItems(0)
        index = Me.DisplayedListView.SelectedItems(0).Index
        If index > 0 Then

            'if index is 1 or higher there is an item above it
            Me.DisplayedListView.Items.RemoveAt(index)
            Me.DisplayedListView.Items.Insert(index - 1, selectedItem)

        End If
    End Sub

    Private Sub butMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveDownButton.Click
        Dim selectedItem As ListViewItem, index As Integer
        'Get the item and index.
        selectedItem = Me.DisplayedListView.SelectedItems(0)
        index = Me.DisplayedListView.SelectedItems(0).Index
        If index < Me.DisplayedListView.Items.Count - 1 Then
            'if it is less than the highest index (Items.Count - 1 is the bottom most item)
            'it means there is an item below this one.
            Me.DisplayedListView.Items.RemoveAt(index)
            Me.DisplayedListView.Items.Insert(index + 1, selectedItem)

        End If
    End Sub

    Private Sub butAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddButton.Click
        If Me.AvailableListView.SelectedItems.Count = 1 Then
            'the index to insert the item
            Dim selectedIndex As Integer = Me.AvailableListView.SelectedItems(0).Index
            'one more than the greatest index in this list, to add to the end
            Dim insertIndex As Integer = Me.DisplayedListView.Items.Count
            'if there are selected items we update the insert at place to just insert above selected item (insertIndex) will no longer
            'be the index value we want
            If Me.DisplayedListView.SelectedItems.Count > 0 Then
                insertIndex = Me.DisplayedListView.SelectedItems(0).Index
            End If
            'if it is a blank then we add one to allow multiple entries (a text entry thing)
            If Me.AvailableListView.SelectedItems(0).Name = "gfffgfggfgfh" Then
                Dim blankToBeAdded As New ListViewItem
                blankToBeAdded.Text = _newItemText
                blankToBeAdded.Selected = True
                blankToBeAdded.Name = "gfffgfggfgfh"
                blankToBeAdded.ImageKey = "gfffgfggfgfh"
                Me.DisplayedListView.Items.Insert(insertIndex, blankToBeAdded)
            Else
                Dim clonedItem As ListViewItem = Me.AvailableListView.SelectedItems(0).Clone
                clonedItem.Name = Me.AvailableListView.SelectedItems(0).Name
                clonedItem.Selected = True
                Me.DisplayedListView.Items.Insert(insertIndex, clonedItem)
                Me.AvailableListView.SelectedItems(0).Remove()
            End If

            If Me.AvailableListView.Items.Count > 0 Then
                'tried to change focus, so that pushing enter fires the loop again and just adds items over and over!
                If Me.AvailableListView.Items.Count > selectedIndex Then
                    Me.AvailableListView.Items(selectedIndex).Selected = True
                    Me.AvailableListView.Focus()
                Else
                    Me.AvailableListView.Items(Me.AvailableListView.Items.Count - 1).Selected = True
                    Me.AvailableListView.Focus()
                End If

            End If

        End If
    End Sub

    Private Sub butRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveButton.Click
        If Me.DisplayedListView.SelectedItems.Count = 1 Then

            Dim selectedItemIndex As Integer = Me.DisplayedListView.SelectedItems(0).Index
            If Me.DisplayedListView.SelectedItems(0).Name = "gfffgfggfgfh" Then
                Me.DisplayedListView.SelectedItems(0).Remove()
            Else


                Dim clonedItem As ListViewItem = Me.DisplayedListView.SelectedItems(0).Clone
                clonedItem.Name = Me.DisplayedListView.SelectedItems(0).Name
                Me.AvailableListView.Items.Add(clonedItem)
                Me.DisplayedListView.SelectedItems(0).Remove()
            End If
            If Me.DisplayedListView.Items.Count > 0 Then
                'tried to change focus, so that pushing enter fires the loop again and just adds items over and over!

                If Me.DisplayedListView.Items.Count > selectedItemIndex Then
                    Me.DisplayedListView.Items(selectedItemIndex).Selected = True
                    Me.DisplayedListView.Focus()
                Else
                    Me.DisplayedListView.Items(Me.DisplayedListView.Items.Count - 1).Selected = True
                    Me.DisplayedListView.Focus()
                End If

            End If

        End If

    End Sub

    Private Sub butApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ApplyButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lsvAvailable_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles AvailableListView.DoubleClick
        butAdd_Click(AvailableListView, EventArgs.Empty)
    End Sub

    Private Sub lsvDisplayed_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles DisplayedListView.DoubleClick
        butRemove_Click(DisplayedListView, EventArgs.Empty)
    End Sub

    Private Sub lsvAvailable_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) _
    Handles AvailableListView.ItemDrag, DisplayedListView.ItemDrag
        If (Object.ReferenceEquals((sender), AvailableListView) AndAlso (CType(e.Item, ListViewItem).Index) = 0) Then
            Me.DoDragDrop(e.Item, DragDropEffects.Copy)
        Else
            Me.DoDragDrop(e.Item, DragDropEffects.Move)
        End If
    End Sub

    Private Sub lsvAvailable_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
    Handles AvailableListView.DragEnter, DisplayedListView.DragEnter
        e.Effect = DragDropEffects.Move Or DragDropEffects.Copy
    End Sub

    Private Sub lsvAvailable_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) _
    Handles AvailableListView.DragDrop, DisplayedListView.DragDrop

        Dim dropX As Integer, dropY As Integer, itemDrop As ListViewItem
        Dim lvSender As ListView, itemDragged As ListViewItem
        lvSender = DirectCast(sender, ListView)
        dropX = lvSender.PointToClient(New System.Drawing.Point(e.X, e.Y)).X
        dropY = lvSender.PointToClient(New System.Drawing.Point(e.X, e.Y)).Y

        If e.Data.GetDataPresent(GetType(ListViewItem)) Then
            'get the dragged item first
            itemDragged = CType(e.Data.GetData(GetType(ListViewItem)), ListViewItem)

            If (itemDragged.Name = "gfffgfggfgfh") And Object.ReferenceEquals(lvSender, DisplayedListView) Then
                itemDrop = CType(sender, ListView).GetItemAt(dropX, dropY)
                If itemDrop Is Nothing Then

                    Dim itemToAdd As ListViewItem
                    'clone first, since it is actually not just the correct thing to clone,
                    ' we have problems a lot of the time in Visual Studio, but to do with removing and adding items
                    'We can't use .Add to add a new item with another objects properties

                    itemToAdd = CType(itemDragged.Clone(), ListViewItem)
                    itemToAdd.Name = itemDragged.Name
                    itemToAdd.Selected = True
                    lvSender.Items.Insert(lvSender.Items.Count, itemToAdd)

                Else


                    Dim itemToAdd As ListViewItem
                    'clone first, since it is actually not just the correct thing to clone,
                    ' we have problems a lot of the time in Visual Studio, but to do with removing and adding items
                    'We can't use .Add to add a new item with another objects properties

                    itemToAdd = CType(itemDragged.Clone(), ListViewItem)
                    itemToAdd.Name = itemDragged.Name
                    itemToAdd.Selected = True
                    lvSender.Items.Insert(itemDrop.Index, itemToAdd)

                End If

                If Me.DisplayedListView.Items.Contains(itemDragged) And Object.ReferenceEquals(lvSender, DisplayedListView) Then
                    itemDragged.Remove()
                ElseIf Me.AvailableListView.Items.Contains(itemDragged) And Object.ReferenceEquals(lvSender, AvailableListView) Then
                    itemDragged.Remove()
                End If
                If itemDrop IsNot Nothing AndAlso itemDrop.Index > 0 Then
                    lvSender.Items(itemDrop.Index - 1).Selected = True 'to select item dragged to!
                End If

            'keep move within moving of non blanks, and move within copying of blanks if sources are the displayed.

            ElseIf (itemDragged.Name = "gfffgfggfgfh") And Object.ReferenceEquals(lvSender, AvailableListView) Then


                If Not Me.AvailableListView.Items.Contains(itemDragged) Then
                    'a blank dropped back onto the available list is only taken out of the displayed list
                    itemDragged.Remove()
                End If

            Else
                itemDrop = CType(sender, ListView).GetItemAt(dropX, dropY)
                If itemDrop Is Nothing Then

                    Dim itemToAdd As ListViewItem
                    'clone first, since it is actually not just the correct thing to clone,
                    ' we have problems a lot of the time in Visual Studio, but to do with removing and adding items
                    'We can't use .Add to add a new item with another objects properties

                    itemToAdd = CType(itemDragged.Clone(), ListViewItem)
                    itemToAdd.Name = itemDragged.Name
                    'if it is not dropped onto an item it is added to the end

                    itemToAdd.Selected = True
                    lvSender.Items.Insert(lvSender.Items.Count, itemToAdd)
                    itemDragged.Remove()
                    Exit Sub

                Else
                    If Object.ReferenceEquals(sender, AvailableListView) Then

                        Dim itemToAdd As ListViewItem
                        'clone first, since it is actually not just the correct thing to clone,
                        ' we have problems a lot of the time in Visual Studio, but to do with removing and adding items
                        'We can't use .Add to add a new item with another objects properties

                        itemToAdd = CType(itemDragged.Clone(), ListViewItem)
                        itemToAdd.Name = itemDragged.Name
                        itemToAdd.Selected = True

                        lvSender.Items.Insert(lvSender.Items.Count, itemToAdd)
                        lvSender.Items(lvSender.Items.Count - 1).Selected = True

                    ElseIf Me.DisplayedListView.Items.Count = 0 Then

                        Dim itemToAdd As ListViewItem
                        'clone first, since it is actually not just the correct thing to clone,
                        ' we have problems a lot of the time in Visual Studio, but to do with removing and adding items
                        'We can't use .Add to add a new item with another objects properties

                        itemToAdd = CType(itemDragged.Clone(), ListViewItem)
                        itemToAdd.Name = itemDragged.Name

                        lvSender.Items.Insert(lvSender.Items.Count, itemToAdd)
                        lvSender.Items(lvSender.Items.Count - 1).Selected = True

                    Else
                        Dim itemToAdd As ListViewItem
                        'clone first, since it is actually not just the correct thing to clone,
                        ' we have problems a lot of the time in Visual Studio, but to do with removing and adding items
                        'We can't use .Add to add a new item with another objects properties

                        itemToAdd = CType(itemDragged.Clone(), ListViewItem)
                        itemToAdd.Name = itemDragged.Name

                        lvSender.Items.Insert(itemDrop.Index, itemToAdd)
                        lvSender.Items(itemDrop.Index - 1).Selected = True

                    End If
                    itemDragged.Remove()
                End If


            End If
            lvSender.Focus()

        End If
        lsvDisplayed_SelectedIndexChanged(sender, e)

    End Sub

    Private Sub lsvDisplayed_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles DisplayedListView.SelectedIndexChanged
        If Me.DisplayedListView.SelectedItems.Count = 0 Then
            'some angering things happen
            ' like removing an item from a list does not necessarily give the deselect event
            ' when the SelectedItems.Count becomes 0
            Me.MoveUpButton.Enabled = False
            Me.MoveDownButton.Enabled = False
            Me.RemoveButton.Enabled = False
            Exit Sub
        Else
            Me.RemoveButton.Enabled = True
        End If

        If Me.DisplayedListView.SelectedItems(0).Index = 0 Then
            Me.MoveUpButton.Enabled = False
        Else
            Me.MoveUpButton.Enabled = True
        End If
        If Me.DisplayedListView.SelectedItems(0).Index = Me.DisplayedListView.Items.Count - 1 Then
            Me.MoveDownButton.Enabled = False
        Else
            Me.MoveDownButton.Enabled = True
        End If

    End Sub

    Private Sub lsvAvailable_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles AvailableListView.SelectedIndexChanged
        If Me.AvailableListView.SelectedItems.Count = 0 Then
            Me.AddButton.Enabled = False
        Else
            Me.AddButton.Enabled = True
        End If
    End Sub

    Private Sub butReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ResetButton.Click
        Dim result As MsgBoxResult = MsgBox(_resetConfirmText, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, _
        Me.Text)
        If result = MsgBoxResult.Yes Then
            'this is used to indicate that the reset button has been clicked
            Me.DialogResult = Windows.Forms.DialogResult.Ignore
        End If
    End Sub

    Private Sub DisplayAndOrder_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        AvailableListView.Items(0).Name = "gfffgfggfgfh"
    End Sub

    Private Sub DisplayAndOrder_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Me.AvailableListView.Focus()
        If Me.AvailableListView.Items.Count > 0 Then
            Me.AvailableListView.Items(0).Selected = True
        End If

    End Sub

End Class
End Namespace

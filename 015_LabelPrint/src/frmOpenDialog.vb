''' <summary>
''' Lets the user browse label files under the ALP folder in My Documents as a tree and pick one;
''' its full disk path is handed back through getPath after the dialog closes with OK. New folders
''' and renames go to disk at once. Deleting only removes tree nodes and pushes their "FullPath|Tag"
''' strings onto undoMemory. Undo rebuilds nodes from the newest entry and moves it to redoMemory,
''' and Redo removes them again and moves it back. On closing, every path still held in undoMemory
''' is deleted from disk, so undone deletions never touch the file system.
''' </summary>
Public Class frmOpenDialog
    ''' <summary>
    ''' Each entry is one Delete action as "FullPath|Tag" strings, with descendants listed before
    ''' their parent and the deleted node itself last.
    ''' </summary>
    Dim undoMemory As List(Of List(Of String)) = New List(Of List(Of String))
    ''' <summary>
    ''' Each entry is the matching undo entry in reverse order, parent first; Redo walks it
    ''' backwards and rebuilds an undo entry in the original order.
    ''' </summary>
    Dim redoMemory As List(Of List(Of String)) = New List(Of List(Of String))

    Dim pathToDocuments As String
    ''' <summary>
    ''' Child indices from the root down to the deepest node that still exists, filled by
    ''' loopTroughNode; element 0 is the root's index in tvManager.Nodes.
    ''' </summary>
    Dim undoRoute As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Index into the split path of the segment being looked for; it starts at 1 because segment 0
    ''' is the root node itself.
    ''' </summary>
    Dim undoCounter As Integer = 1

    Dim oloc As Point = New Point(0, 0)
    Dim ocur As Point = New Point(Cursor.Position)
    Dim util As Utilities = New Utilities()

    ''' <summary>
    ''' Localized strings looked up by message key, shared with the frmFolderManager section.
    ''' </summary>
    Dim list As Hashtable = util.ReadLanguagesWithNames("frmFolderManager")

    ''' <summary>
    ''' Set only by fileSelected, so getPath returns Nothing when the dialog was cancelled.
    ''' </summary>
    Dim path As String = Nothing

    Private Sub refpositions()
        'Update global variables with the current form and cursor positions
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub
    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        'If mouse button is pressed start moveform timer
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        'Define where to move form to and update global variables
        Me.Location = (oloc - ocur) + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        'If mouse button is released stop moveform timer
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub frmOpenDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' frmSaveDialog_Load handles the same Load event and rebuilds the tree.
        tvManager.Nodes.Item(0).Expand()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.fileSelected()
    End Sub

    Private Sub node_doubleclick(sendr As Object, e As EventArgs)
        Me.fileSelected()
    End Sub

    Private Sub fileSelected()
        If tvManager.SelectedNode IsNot Nothing Then
            If tvManager.SelectedNode.Tag.Equals("file") Then
                ' A node with FullPath "labels\A\x.lp" gives "<MyDocuments>\ALP\labels\A\x.lp",
                ' because the tree root mirrors the ALP\labels folder.
                path = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\" & tvManager.SelectedNode.FullPath
                Me.DialogResult = DialogResult.OK
                Me.Close()
            Else
                frmMessagebox.showMessagebox("Please select a .lp file", "Invalid File", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If
    End Sub


    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmSaveDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        pathToDocuments = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        Call loadTvManagerNodes()

        Me.Text = (list.Item("title"))
        lblTitle.Text = (list.Item("title"))
    End Sub

    Private Sub frmSaveDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Each entry lists children before parents, so files and subfolders are gone before
        ' removeDirectory's non-recursive delete reaches their folder.
        For Each undoElement As List(Of String) In undoMemory
            For Each path As String In undoElement
                Call removeFile(path)
            Next
        Next
    End Sub

    Private Sub tvManager_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles tvManager.AfterCollapse
        With e
            ' Image 0 is the closed-folder icon and 1 the open one; file nodes use 2 and are never
            ' expanded.
            .Node.ImageIndex = 0
            .Node.SelectedImageIndex = 0
        End With
    End Sub

    Private Sub tvManager_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles tvManager.AfterExpand
        With e
            .Node.ImageIndex = 1
            .Node.SelectedImageIndex = 1
        End With
    End Sub

    Private Sub btnNewFolder_Click(sender As Object, e As EventArgs) Handles btnNewFolder.Click
        If Not IsNothing(tvManager.SelectedNode) Then
            ' Folders cannot be added under a file, so this is ignored without a message.
            If tvManager.SelectedNode.Tag.Equals("file") Then Exit Sub
            addNewFolder()
        Else
            frmMessagebox.showMessagebox("Please select a parent folder to add the new folder", "No paren folder selected", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub btnRename_Click(sender As Object, e As EventArgs) Handles btnRename.Click
        ' The root is excluded here, so rename can always use SelectedNode.Parent.
        If tvManager.SelectedNode Is Nothing OrElse tvManager.SelectedNode.Name.Equals("Labels") Then Exit Sub
        rename()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Delete(tvManager.SelectedNode, False)
    End Sub

    ''' <summary>
    ''' Recursively descends through children whose Text matches the current path segment, appending
    ''' each match's index to undoRoute and advancing undoCounter. The last segment carries "|tag"
    ''' and never equals a node's Text, so recursion stops before splitPath is indexed past its end.
    ''' </summary>
    Private Sub loopTroughNode(node As TreeNode, mm As String, splitPath As String())
        Dim i As Integer = 0

        For Each childNode As TreeNode In node.Nodes()
            If childNode.Text.Equals(mm) Then
                ' i counts only the non-matching siblings seen so far, so at the first match it
                ' equals that child's index.
                undoRoute.Add(i)
                undoCounter += 1
                Call loopTroughNode(childNode, splitPath(undoCounter), splitPath)
            Else
                i += 1
            End If
        Next
    End Sub

    Private Function ReturningNode(node As TreeNode, counter As Integer) As TreeNode
        ' undoRoute(counter) is the child index recorded for the given depth.
        Return node.Nodes(undoRoute(counter))
    End Function

    Private Sub btnUndo_Click(sender As Object, e As EventArgs) Handles btnUndo.Click

        If (Not undoMemory.Count = 0) Then

            Dim redoActions As List(Of String) = New List(Of String)

            ' Walking the entry backwards restores the deleted node before its descendants, so
            ' normally only the last segment of each path is missing.
            For i As Integer = undoMemory.Item(undoMemory.Count - 1).Count - 1 To 0 Step -1

                redoActions.Add(undoMemory.Item(undoMemory.Count - 1).Item(i))

                Dim splitPath As String() = undoMemory.Item(undoMemory.Count - 1).Item(i).Split("\")

                undoRoute.Clear()
                undoCounter = 1
                undoRoute.Add(0)
                ' undoRoute starts as [0] for the root; for "labels\A\x.lp|file" with A at child
                ' index 2, it becomes [0,2].
                Call loopTroughNode(tvManager.Nodes(0), splitPath(undoCounter), splitPath)

                Dim addToNode As TreeNode = tvManager.Nodes(0)

                For n As Integer = 1 To undoRoute.Count - 1
                    addToNode = ReturningNode(addToNode, n)
                Next

                ' j starts at the depth of the deepest existing node. In the example, A has depth
                ' 2 and splitPath has 3 items, so only j = 2, the file, is added.
                For j As Integer = addToNode.FullPath.Split("\").Count To (splitPath.Count() - 1)
                    If j = splitPath.Count() - 1 Then
                        ' The last segment is "name|tag"; the tag decides whether the node gets
                        ' the file icon.
                        Dim node As TreeNode = New TreeNode(splitPath(j).Split("|")(0))
                        node.Tag = splitPath(j).Split("|")(1)
                        node.Name = splitPath(j).Split("|")(0)

                        If node.Tag.Equals("file") Then
                            node.ImageIndex = 2
                            node.SelectedImageIndex = 2
                        End If
                        addToNode.Nodes.Add(node)
                    Else
                        Dim node As TreeNode = New TreeNode(splitPath(j))
                        node.Tag = "folder"
                        node.Name = splitPath(j)
                        addToNode.Nodes.Add(node)
                    End If
                Next
            Next

            redoMemory.Add(redoActions)

            Dim str As String = "In Redo" & vbNewLine


            For Each el As String In redoMemory(0)
                str &= el & vbNewLine
            Next

            str &= vbNewLine

            str &= "In Undo" & vbNewLine

            For Each el As String In undoMemory.Item(undoMemory.Count - 1)
                str &= el & vbNewLine
            Next

            ' Writes the oldest redo entry and the entry being undone to debug output.
            System.Diagnostics.Debug.WriteLine(str)

            undoMemory.RemoveAt(undoMemory.Count - 1)
        End If
    End Sub

    Private Sub btnRedo_Click(sender As Object, e As EventArgs) Handles btnRedo.Click
        If (Not redoMemory.Count = 0) Then
            Dim undoActions As List(Of String) = New List(Of String)

            ' Going backwards reverses the parent-first redo entry, so children are recorded and
            ' removed before their parent.
            For i As Integer = redoMemory(redoMemory.Count - 1).Count - 1 To 0 Step -1

                Dim splitPath As String() = redoMemory.Item(redoMemory.Count - 1).Item(i).Split("\")

                ' Find matches on node Name across the whole tree; of those, the node at the
                ' stored path is taken.
                Dim storedPath As String = redoMemory.Item(redoMemory.Count - 1).Item(i).Split("|")(0)
                ' Nodes.Find matches on Name anywhere in the tree. Comparing FullPath against the
                ' stored path without "|tag" picks the right one among nodes with the same name.
                Dim NodeToDelete As TreeNode = tvManager.Nodes.Find(splitPath(splitPath.Count() - 1).Split("|")(0), True).FirstOrDefault(Function(n) n.FullPath.Equals(storedPath))
                ' A path whose node no longer exists, for example because its parent was already
                ' removed, is skipped.
                If NodeToDelete Is Nothing Then Continue For

                undoActions.Add(NodeToDelete.FullPath & "|" & NodeToDelete.Tag)

                ' redo = True skips the confirmation and keeps Delete from pushing its own undo
                ' entry; this loop records the paths itself.
                Call Delete(NodeToDelete, True)
            Next

            undoMemory.Add(undoActions)
            redoMemory.RemoveAt(redoMemory.Count - 1)
        End If
    End Sub
    Private Sub loadTvManagerNodes()
        'Clean and Populate Treeview
        Call tvManager.Nodes.Clear()
        Call util.PopulateTree(pathToDocuments & "\ALP\labels\", Nothing, tvManager, undoMemory, pathToDocuments)
        tvManager.Nodes(0).Expand()
    End Sub

    Private Sub addNewFolder()

        Dim NewFolderName As String

        ' InputBox returns an empty string on Cancel, which the check below treats as no input.
        NewFolderName = InputBox(list.Item("msgNameFolder"), (list.Item("msgNameFolderTitle")))

        If NewFolderName.Trim.Equals("") Then Exit Sub

        If Not System.IO.Directory.Exists(pathToDocuments & "\ALP\" & tvManager.SelectedNode.FullPath & "\" & NewFolderName) Then
            ' The folder is created on disk at once and has no undo entry.
            System.IO.Directory.CreateDirectory((pathToDocuments & "\ALP\" & tvManager.SelectedNode.FullPath & "\" & NewFolderName))

            Dim newNode As TreeNode = New TreeNode(NewFolderName)
            newNode.Name = NewFolderName
            newNode.Tag = "folder"

            tvManager.SelectedNode.Nodes.Add(newNode)
        Else
            If (frmMessagebox.showMessagebox(list.Item("msgFolderExists"), "error", MessageBoxButtons.YesNoCancel) = DialogResult.Yes) Then
                ' Yes asks for a different name by starting over; No or Cancel abandons.
                Call addNewFolder()
            End If
        End If

    End Sub

    Private Sub rename()

        Dim newName As String

        newName = InputBox(list.Item("msgRenameFile"), (list.Item("msgRenameFileTitle")))

        If Not newName.Trim.Equals("") Then
            If tvManager.SelectedNode.Tag.Equals("file") Then

                ' The user types the name without extension, and ".lp" is appended here.
                newName = newName & ".lp"

                If Not System.IO.File.Exists(pathToDocuments & "\ALP\" & tvManager.SelectedNode.Parent.FullPath & "\" & newName) Then
                    FileIO.FileSystem.RenameFile(pathToDocuments & "\ALP\" & tvManager.SelectedNode.FullPath, newName)

                    Call editManager(newName)
                Else
                    Call renameErrorRetry()
                End If
            Else
                If Not System.IO.Directory.Exists(pathToDocuments & "\ALP\" & tvManager.SelectedNode.Parent.FullPath & "\" & newName) Then
                    Dim oldPath As String = tvManager.SelectedNode.FullPath
                    FileIO.FileSystem.RenameDirectory(pathToDocuments & "\ALP\" & tvManager.SelectedNode.FullPath, newName)

                    Call editManager(newName)
                    ' The trailing "\" on both prefixes keeps a rename of "A\B" from touching
                    ' stored paths under "A\BC".
                    Call util.updateUndoPaths(undoMemory.Concat(redoMemory), oldPath & "\", tvManager.SelectedNode.FullPath & "\")
                Else
                    Call renameErrorRetry()
                End If
            End If
        End If

    End Sub

    Private Sub editManager(newname As String)
        ' Name is kept equal to Text because Redo finds nodes by Name.
        tvManager.SelectedNode.Name = newname
        tvManager.SelectedNode.Text = newname
    End Sub

    Private Sub recordChildren(node As TreeNode, actions As List(Of String))
        ' Post-order: each child's subtree is recorded before the child, which is the order
        ' closing-time deletion and Undo depend on.
        For Each child As TreeNode In node.Nodes
            Call recordChildren(child, actions)
            actions.Add(child.FullPath & "|" & child.Tag)
        Next
    End Sub

    Private Sub renameErrorRetry()
        If (frmMessagebox.showMessagebox(list.Item("msgFileExists"), "error", MessageBoxButtons.YesNoCancel) = DialogResult.Yes) Then
            Call rename()
        End If
    End Sub

    Private Sub removeFile(path As String)

        ' Drops the "|tag" suffix; the tag plays no part in deciding between file and folder.
        path = path.Split("|")(0)

        Try
            System.IO.File.Delete(pathToDocuments & "\ALP\" & path)
        Catch ex As UnauthorizedAccessException
            Call removeDirectory(path)
        End Try

    End Sub

    Private Sub removeDirectory(path As String)

        path = path.Split("|")(0)

        Try
            ' Non-recursive, so it only succeeds on a folder that is already empty; any failure is
            ' shown to the user.
            System.IO.Directory.Delete(pathToDocuments & "\ALP\" & path)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub Delete(NodeToDelete As TreeNode, redo As Boolean)

        Dim DeleteSucceeded As Boolean = False
        Dim undoActions As List(Of String) = New List(Of String)
        Dim del As Boolean = False


        ' The root node and an empty tree can never be deleted.
        If tvManager.Nodes.Count = 0 OrElse NodeToDelete Is Nothing OrElse NodeToDelete.Name.Equals("Labels") Then Exit Sub

        If Not redo Then
            If (frmMessagebox.showMessagebox(list.Item("msgYouSure"), list.Item("msgDeleting"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning) = DialogResult.Yes) Then
                del = True
            End If
        End If

        If del Or redo Then

            If Not NodeToDelete.Nodes.Count = 0 Then
                ' Each pass records the current first child's subtree followed by the child, then
                ' removes that child so the next pass finds the next child at index 0.
                For Each whatever As TreeNode In NodeToDelete.Nodes
                    Call recordChildren(NodeToDelete.Nodes(0), undoActions)
                    undoActions.Add(NodeToDelete.Nodes(0).FullPath & "|" & NodeToDelete.Nodes(0).Tag)
                    NodeToDelete.Nodes(0).Remove()
                Next
            End If


            ' The node's own path goes last so the entry stays children-first; on redo the caller
            ' records the paths instead.
            If Not redo Then
                undoActions.Add(NodeToDelete.FullPath & "|" & NodeToDelete.Tag)

                undoMemory.Add(undoActions)
            End If

            ' Only the tree changes here; the disk is touched in FormClosing for paths still on
            ' the undo stack.
            NodeToDelete.Remove()

            DeleteSucceeded = True

        End If

        If DeleteSucceeded Then

            If tvManager.Nodes.Count = 0 Then Exit Sub

            If NodeToDelete.Tag.Equals("file") Then

                NodeToDelete.SelectedImageIndex = 2

            Else

                NodeToDelete.ImageIndex = 0
                NodeToDelete.SelectedImageIndex = 0

            End If
        End If

    End Sub

    Public Function getPath() As String
        ' Read by the caller after ShowDialog returns OK.
        Return path
    End Function

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub frmOpenDialog_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Draws a one-pixel black outline around the client area on every repaint.
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, ButtonBorderStyle.Solid)
    End Sub

    Private Sub tvManager_DoubleClick(sender As Object, e As EventArgs) Handles tvManager.DoubleClick
        Me.fileSelected()
    End Sub
End Class

''' <summary>
''' A modal save dialog for ".lp" label files, built on a tree of folders and files under
''' Documents\ALP that the user can browse, add folders to, rename and delete before choosing a
''' target. Deletes only take nodes out of the tree and push "relativePath|tag" strings as one group
''' onto undoMemory; redo moves groups back the other way. The actual files and folders still in
''' undoMemory are removed from disk only when the form closes. OK_Button_Click builds the chosen
''' full path, which the caller reads through getPath after the dialog returns.
''' </summary>
Public Class frmSaveDialog
    Private undoMemory As New List(Of List(Of String))
    Private redoMemory As New List(Of List(Of String))
    Private pathToDocuments As String
    Private undoRoute As New List(Of Integer)
    Private undoCounter As Integer = 1
    ''' <summary>
    ''' Form location and cursor position at the last timer tick; the drag moves the form by the
    ''' cursor's change since then.
    ''' </summary>
    Dim oloc As New Point(0, 0)
    Dim ocur As New Point(Cursor.Position)
    Dim util As New Utilities
    ''' <summary>
    ''' Localized strings keyed by names such as "title", "msgOverwrite" and "msgYouSure", read from
    ''' the folder manager's language table.
    ''' </summary>
    Dim list As Hashtable = util.ReadLanguagesWithNames("frmFolderManager")
    ''' <summary>
    ''' Result of OK_Button_Click; stays Nothing if OK was never pressed.
    ''' </summary>
    Dim path As String = Nothing
    Dim strOverwriteMsg As String
    Dim strOverwrite As String

    Dim initNodeName As String
#Region "Move screen"
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub pnlBar_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        'Start Move Timer
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As System.Object, e As System.EventArgs) Handles MoveTmr.Tick
        'New Position
        Me.Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        'Stop Move Timer
        MoveTmr.Stop()
        refpositions()
    End Sub
#End Region
    Sub New(nodeName As String)
        InitializeComponent()
        Me.initNodeName = nodeName
    End Sub
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        ' Any name without ".lp" gets it appended, e.g. "invoice" becomes "invoice.lp".
        If Not txtFileName.Text.Contains(".lp") Then
            txtFileName.Text += ".lp"
        End If
        ' When a file node is selected but a different name was typed, the new file goes beside it
        ' in the parent folder; otherwise the selected node's own path is the base.
        If tvManager.SelectedNode.Tag.Equals("file") And Not txtFileName.Text.Equals(tvManager.SelectedNode.Name) Then
            path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\" & tvManager.SelectedNode.Parent.FullPath
        Else
            path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\" & tvManager.SelectedNode.FullPath
        End If
        ' With a file node selected under the same name, its FullPath already ends in the file
        ' name, so nothing is appended; for folder "Labels\A" and "x.lp" the result is
        ' Documents\ALP\Labels\A\x.lp.
        If Not path.Contains(txtFileName.Text) Then
            path &= "\" & txtFileName.Text
        End If

        If IO.File.Exists(path) Then
            ' Only Yes deletes the existing file and accepts; No or Cancel still closes the form
            ' without setting DialogResult to OK.
            Dim answer As DialogResult = frmMessagebox.showMessagebox(strOverwriteMsg, strOverwrite, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Stop)
            If answer = DialogResult.Yes Then
                IO.File.Delete(path)
                Me.DialogResult = DialogResult.OK
            End If
        Else
            Me.DialogResult = DialogResult.OK
        End If
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmSaveDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        pathToDocuments = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        loadTvManagerNodes()
        Me.Text = list("title")
        lblTitle.Text = list("title")
        strOverwrite = list("msgOverwrite")
        strOverwriteMsg = list("msgOverwriteMsg")
        tvManager.Nodes(0).Expand()

        ' If the passed node name exists anywhere in the tree, that node is selected; otherwise
        ' the root is selected and the name is used as the proposed file name.
        If Not String.IsNullOrEmpty(Me.initNodeName) Then
            Dim nodeResults = Me.tvManager.Nodes.Find(Me.initNodeName, True)
            If nodeResults.Length > 0 Then
                Dim initNode = nodeResults(0)
                If Not IsNothing(initNode) Then
                    Me.tvManager.SelectedNode = initNode
                    txtFileName.Text = initNode.Name
                End If
            Else
                Me.tvManager.SelectedNode = tvManager.Nodes(0)
                txtFileName.Text = Me.initNodeName
            End If
        End If
    End Sub

    Private Sub frmSaveDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Everything still in undoMemory at close is a confirmed delete. Each group is stored
        ' children before parents, so files and subfolders are removed before the folder that
        ' holds them.
        For Each row As List(Of String) In undoMemory
            For Each fordeZ As String In row
                'is this a file?
                If fordeZ.Contains("|") Then
                    removeFile(fordeZ.Split("|")(0))
                Else
                    removeFile(fordeZ)
                End If

            Next
        Next

    End Sub

    Private Sub tvManager_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles tvManager.AfterCollapse
        With e
            ' Image 0 marks a collapsed folder, image 1 an expanded one and image 2 a file.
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

    Private Sub tvManager_NodeMouseClick(sender As System.Object, e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvManager.NodeMouseClick
        With e
            If .Node.Tag.Equals("file") Then
                txtFileName.Text = .Node.Name
            End If
        End With
    End Sub

    Private Sub btnNewFolder_Click(sender As Object, e As EventArgs) Handles btnNewFolder.Click
        '----
        'First check if selected Node isn't a file
        'if so you can't create a directory
        '----

        If Not tvManager.SelectedNode.Tag.Equals("file") Then
            addNewFolder()
        End If

    End Sub

    Private Sub btnRename_Click(sender As Object, e As EventArgs) Handles btnRename.Click

        ' The root node "Labels" cannot be renamed.
        If Not tvManager.SelectedNode.Name.Equals("Labels") Then
            rename()
        End If

    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Delete(tvManager.SelectedNode, False)
    End Sub

    ''' <summary>
    ''' Finds the child whose Text matches path component mm and appends its index to undoRoute,
    ''' then recurses one level deeper with the next component. incrementalCounter only counts
    ''' non-matching siblings, so it equals the match's position. The walk stops at the first level
    ''' where no child matches.
    ''' </summary>
    Private Sub loopTroughNode(node As TreeNode, mm As String, splitPath As String())
        Dim incrementalCounter As Integer = 0
        For Each currentCol As TreeNode In node.Nodes
            If currentCol.Text.Equals(mm) Then
                undoRoute.Add(incrementalCounter)
                undoCounter += 1
                loopTroughNode(currentCol, splitPath(undoCounter), splitPath)
            Else
                incrementalCounter += 1
            End If

        Next

    End Sub

    Private Function ReturningNode(node As TreeNode, counter As Integer) As TreeNode
        ' undoRoute(0) is a placeholder for the root, so callers start counter at 1.
        Return node.Nodes(undoRoute(counter))
    End Function

    Private Sub btnUndo_Click(sender As Object, e As EventArgs) Handles btnUndo.Click
        If undoMemory.Count <> 0 Then
            Dim newF As New List(Of String)

            ' Entries are replayed last-to-first. Delete stores the deleted node last, so the
            ' topmost node is recreated before the descendants that hang under it.
            For t As Integer = undoMemory(undoMemory.Count - 1).Count - 1 To 0 Step -1
                newF.Add(undoMemory(undoMemory.Count - 1)(t))
                Dim splitPath As String() = undoMemory(undoMemory.Count - 1)(t).Split("\")
                undoRoute.Clear()
                undoCounter = 1
                undoRoute.Add(0)
                ' Example: "Labels\A\b.lp|file" splits into Labels, A and b.lp|file. If "A" is
                ' child 2 of the root, undoRoute becomes [0, 2] and currentNode becomes A.
                loopTroughNode(tvManager.Nodes(0), splitPath(undoCounter), splitPath)
                Dim currentNode As TreeNode = tvManager.Nodes(0)
                For c As Integer = 1 To undoRoute.Count - 1
                    currentNode = ReturningNode(currentNode, c)
                Next
                'here we can get access to the node we need to add new node to. points to currentnode
                For z As Integer = currentNode.FullPath.Split("\").Count To splitPath.Count - 1
                    If z = splitPath.Count - 1 Then
                        ' The last component carries "name|tag"; the name becomes both Text and
                        ' Name so Nodes.Find can locate it later.
                        Dim tmp As New TreeNode(splitPath(z).Split("|")(0))
                        tmp.Tag = splitPath(z).Split("|")(1)
                        tmp.Name = splitPath(z).Split("|")(0)
                        If tmp.Tag.Equals("file") Then
                            tmp.ImageIndex = 2
                            tmp.SelectedImageIndex = 2
                        End If
                        currentNode.Nodes.Add(tmp)
                    Else
                        Dim tmp As New TreeNode(splitPath(z))
                        tmp.Tag = "folder"
                        tmp.Name = splitPath(z)
                        currentNode.Nodes.Add(tmp)
                    End If
                Next
            Next
            'this will add values to the redo
            redoMemory.Add(newF)
            'and this will reset de undomemory
            Dim history As String = ("In Redo" & vbCrLf)
            For Each s As String In redoMemory(0)
                history += s & vbCrLf
            Next
            history += vbCrLf
            history += ("In Undo" & vbCrLf)
            For Each s As String In undoMemory(undoMemory.Count - 1)
                history += s & vbCrLf
            Next
            System.Diagnostics.Debug.WriteLine(history)
            ' The group leaves undo only after being copied to redo, so its files are no longer
            ' deleted at close.
            undoMemory.RemoveAt(undoMemory.Count - 1)


        End If
    End Sub

    Private Sub btnRedo_Click(sender As Object, e As EventArgs) Handles btnRedo.Click
        If redoMemory.Count <> 0 Then
            Dim newF As New List(Of String)

            ' Walking the redo group backwards restores Delete's original order, children before
            ' parents, so each node is childless when removed.
            For t As Integer = redoMemory(redoMemory.Count - 1).Count - 1 To 0 Step -1
                Dim splitPath As String() = redoMemory(redoMemory.Count - 1)(t).Split("\")
                'finding TreeNode
                Dim storedPath As String = redoMemory(redoMemory.Count - 1)(t).Split("|")(0)
                ' Nodes.Find matches by Name anywhere in the tree; the FullPath filter picks the
                ' one at the stored location when names repeat.
                Dim theNode As TreeNode = tvManager.Nodes.Find(splitPath(splitPath.Count - 1).Split("|")(0), True).FirstOrDefault(Function(n) n.FullPath.Equals(storedPath))
                If theNode IsNot Nothing Then
                    newF.Add(theNode.FullPath & "|" & theNode.Tag)
                    ' redo = True skips the confirmation and the undo push inside Delete; the
                    ' group is pushed as a whole below.
                    Delete(theNode, True)
                End If
            Next
            undoMemory.Add(newF)
            redoMemory.RemoveAt(redoMemory.Count - 1)
        End If

    End Sub
#Region "Custom Subs"
    Private Sub loadTvManagerNodes()
        'loadTvManagerNodes loads the default nodes into the treeView
        tvManager.Nodes.Clear()
        util.PopulateTree(pathToDocuments & "\ALP\labels\", Nothing, tvManager, undoMemory, pathToDocuments)
        tvManager.ExpandAll()
    End Sub

    Private Sub addNewFolder()
        Dim name As String = InputBox(list("msgNameFolder"), list("msgNameFolderTitle"))
        ' InputBox returns an empty string on Cancel, so cancelling or entering only spaces
        ' creates nothing.
        If name.Trim.Equals("") Then
            Exit Sub
        End If
        If Not IO.Directory.Exists(pathToDocuments & "\ALP\" & tvManager.SelectedNode.FullPath & "\" & name) Then
            IO.Directory.CreateDirectory(pathToDocuments & "\ALP\" & tvManager.SelectedNode.FullPath & "\" & name)
            'after folder is created, add to tvmanager
            Dim newTvNode As New TreeNode(name)
            newTvNode.Name = name
            newTvNode.Tag = "folder"
            tvManager.SelectedNode.Nodes.Add(newTvNode)

        Else
            ' Yes asks again for another name; any other answer gives up.
            Dim ans As DialogResult = frmMessagebox.showMessagebox(list("msgFolderExists"), "error", MessageBoxButtons.YesNoCancel)

            If ans = DialogResult.Yes Then
                addNewFolder()
            End If
        End If
    End Sub

    Private Sub rename()
        Dim newName As String = InputBox(list("msgRenameFile"), list("msgRenameFileTitle"))
        If Not newName.Trim.Equals("") Then
            If tvManager.SelectedNode.Tag.Equals("file") Then
                ' Typed names get ".lp" added unconditionally for files, and existence is checked
                ' in the parent folder, where the renamed file will live.
                newName &= ".lp"
                If Not IO.File.Exists(pathToDocuments & "\ALP\" & tvManager.SelectedNode.Parent.FullPath & "\" & newName) Then
                    FileIO.FileSystem.RenameFile(pathToDocuments & "\ALP\" & tvManager.SelectedNode.FullPath, newName)
                    editManager(newName)
                Else
                    renameErrorRetry()
                End If
            Else
                If Not IO.Directory.Exists(pathToDocuments & "\ALP\" & tvManager.SelectedNode.Parent.FullPath & "\" & newName) Then
                    'here we rename the directory
                    Dim oldPath As String = tvManager.SelectedNode.FullPath
                    ' RenameDirectory takes only the new name, not a full path; the folder stays
                    ' in the same parent.
                    FileIO.FileSystem.RenameDirectory(pathToDocuments & "\ALP\" & tvManager.SelectedNode.FullPath, newName)
                    editManager(newName)
                    ' Pending undo and redo entries under the old folder are rewritten to the new
                    ' prefix. The new prefix is read after editManager, so FullPath already
                    ' carries the new name.
                    util.updateUndoPaths(undoMemory.Concat(redoMemory), oldPath & "\", tvManager.SelectedNode.FullPath & "\")
                Else
                    renameErrorRetry()

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps Name equal to Text, since Nodes.Find and the path building elsewhere rely on both.
    ''' </summary>
    Private Sub editManager(newname As String)
        'changes the name & text of treeview nodes
        With tvManager.SelectedNode
            .Name = newname
            .Text = newname
        End With
    End Sub

    Private Sub renameErrorRetry()
        Dim ans As DialogResult = frmMessagebox.showMessagebox(list("msgFileExists"), "error", MessageBoxButtons.YesNoCancel)
        If ans = DialogResult.Yes Then
            rename()
        End If
    End Sub

#End Region

#Region "Undo & Redo"
    'removes files when closing this form
    Private Sub removeFile(path As String)
        path = path.Split("|")(0)
        Try
            ' File.Delete throws UnauthorizedAccessException when the path is a directory, which
            ' sends folder entries to removeDirectory.
            IO.File.Delete(pathToDocuments & "\ALP\" & path)
        Catch ex As UnauthorizedAccessException 'must be a folder!
            removeDirectory(path)
        End Try
    End Sub

    Private Sub removeDirectory(path As String)
        path = path.Split("|")(0)

        Try
            ' Non-recursive delete, so the folder must already be empty; the child-first order in
            ' each undo group provides that.
            IO.Directory.Delete(pathToDocuments & "\ALP\" & path)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub Delete(NodeToDelete As TreeNode, redo As Boolean)
        Dim success As Boolean = False
        Dim deleteFile As New List(Of String)
        Dim result As Boolean = False
        ' The root "Labels" can never be deleted.
        If tvManager.Nodes.Count <> 0 And Not NodeToDelete.Name.Equals("Labels") Then
            If Not redo Then
                Dim ans As DialogResult = frmMessagebox.showMessagebox(list("msgYouSure"), list("msgDeleting"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                If ans = DialogResult.Yes Then
                    result = True
                End If
            End If
            ' A user delete needs a Yes; a redo delete goes ahead without asking.
            If result Or redo Then
                If NodeToDelete.Nodes.Count <> 0 Then
                    ' Each pass records the first remaining child's subtree, then that child, then
                    ' removes it, so the list is built bottom-up with descendants ahead of their
                    ' parents.
                    For Each tv As TreeNode In NodeToDelete.Nodes
                        recordChildren(NodeToDelete.Nodes(0), deleteFile)
                        deleteFile.Add(NodeToDelete.Nodes(0).FullPath & "|" & NodeToDelete.Nodes(0).Tag)
                        NodeToDelete.Nodes(0).Remove()

                    Next
                End If
                If Not redo Then
                    ' The deleted node itself is recorded last. Redo deletes record nothing here
                    ' because btnRedo_Click builds its own group.
                    deleteFile.Add(NodeToDelete.FullPath & "|" & NodeToDelete.Tag)
                    undoMemory.Add(deleteFile)
                End If
                NodeToDelete.Remove()
                success = True
            End If
        End If

        If success Then
            If tvManager.Nodes.Count <> 0 Then
                If NodeToDelete.Tag.Equals("file") Then
                    NodeToDelete.SelectedImageIndex = 2
                Else

                    NodeToDelete.ImageIndex = 0
                    NodeToDelete.SelectedImageIndex = 0
                End If

            End If
        End If
        ' Refreshes the file name box from whatever node the tree selected after the removal.
        txtFileName.Text = tvManager.SelectedNode.Name

    End Sub

    ''' <summary>
    ''' Post-order walk: each child's descendants are added before the child, so deeper paths always
    ''' come first.
    ''' </summary>
    Private Sub recordChildren(node As TreeNode, deleteFile As List(Of String))
        For Each tv As TreeNode In node.Nodes
            recordChildren(tv, deleteFile)
            deleteFile.Add(tv.FullPath & "|" & tv.Tag)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Valid only after OK; holds the full path under Documents\ALP including the ".lp" name.
    ''' </summary>
    Public Function getPath() As String
        Return path
    End Function

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub frmSaveDialog_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, Color.Black, ButtonBorderStyle.Solid)
    End Sub

End Class

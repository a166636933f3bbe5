' Arranges and groups the objects on the label panel pnlLabel. MoveObject sorts a list of objects
' by position, then packs them against one edge or around the centre. It records an undo entry for
' each move unless a label is being loaded. Groups live in groupObjects, which maps each object to
' a name built from "Group_" and the counter nrGroups. The grouping buttons change that map, and
' manageGroupingPanel and initList keep lstGroups showing only the names still in use, while
' choosing a name in lstGroups replaces the selection with that group's members.
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports BarcodeLib
Imports MySql.Data.MySqlClient
Imports System.Linq

Partial Public Class frmLabelEditor
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region "Control Manipulation"
    '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------

    Private Sub MoveObject(ByVal objectList As List(Of Object), ByVal direction As String)
        Dim minHeight As Integer = 0
        Dim minWidth As Integer = 0
        Dim tempWidth As Integer = pnlLabel.Width
        Dim tempHeight As Integer = pnlLabel.Height
        ' Sorting first lets the stacking below keep the objects' existing order; for Right and
        ' Bottom the farthest object is placed first, against the far edge.
        Select Case direction
            Case "Right"
                objectList = sortListOnX(objectList, "desc")
            Case "Left", "HorizontalCenter"
                objectList = sortListOnX(objectList, "asc")
            Case "Bottom"
                objectList = sortListOnY(objectList, "desc")
            Case "Top", "VerticalCenter"
                objectList = sortListOnY(objectList, "asc")
            Case Else
        End Select
        '----------------------------------------------------------------------------------
        Dim totalConstraint As Integer
        Dim maxConstraint As Integer
        ' For the centre cases the combined size of all objects is taken from the panel size and
        ' halved to give the start position. Example: panel height 100 and heights 20 and 30 give
        ' (100-50)/2 = 25, so the objects land at y 25 and 45.
        If direction.Equals("VerticalCenter") Or direction.Equals("HorizontalCenter") Then
            totalConstraint = 0
            For Each mObject As Object In objectList
                totalConstraint += IIf(direction.Equals("VerticalCenter"), mObject.Height, mObject.width)
            Next
            maxConstraint = (IIf(direction.Equals("VerticalCenter"), pnlLabel.Height, pnlLabel.Width) - totalConstraint) / 2
        End If
        For Each pbo As Object In objectList
            Dim x As Integer
            Dim y As Integer
            Select Case direction
                Case "Top"
                    x = pbo.Location.X
                    ' The first object sits 2 pixels below the top, and each later one starts
                    ' directly below the heights already placed.
                    y = minHeight + 2
                    minHeight += pbo.Height
                Case "Bottom"
                    ' Each object is packed directly above the previous one, with a 2 pixel margin
                    ' from the bottom edge. Example: panel height 100 and heights 20 then 30 give
                    ' y 78 then 48.
                    tempHeight -= pbo.Height
                    x = pbo.Location.X
                    y = tempHeight - 2
                Case "VerticalCenter"
                    x = pbo.Location.X
                    y = maxConstraint
                    maxConstraint += pbo.height
                Case "Left"
                    x = minWidth + 2
                    y = pbo.Location.Y
                    minWidth += pbo.width
                Case "Right"
                    tempWidth -= pbo.Width
                    x = tempWidth - 2
                    y = pbo.Location.Y
                Case "HorizontalCenter"
                    x = maxConstraint
                    y = pbo.Location.Y
                    maxConstraint += pbo.width
            End Select
            ' The undo entry is added before the new location is assigned, while the object still
            ' holds its old position; no entry is added while a label is loading.
            If Not loadingALabel Then
                undoController.AddItem(pbo, "moved")
            End If
            pbo.Location = New Point(x, y)
            AddDraggingPanels(pbo)
            drawSelectBorders(pbo)
        Next
    End Sub

    ''' <summary>
    ''' Does nothing when no object is selected.
    ''' </summary>
    Private Sub btnGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGroup.Click
        If selectedObjects.Count > 0 Then
            For Each object1 As Object In selectedObjects
                If groupObjects.Contains(object1) Then
                    Dim oldGroup As String = groupObjects.Item(object1).ToString
                    ' An object that is already in a group moves to the new group, and its old
                    ' group is removed from lstGroups if no other object still uses it.
                    groupObjects.Item(object1) = "Group_" & nrGroups
                    manageGroupingPanel(oldGroup)
                Else
                    groupObjects.Add(object1, "Group_" & nrGroups)
                End If
            Next
            initList()
            ' The counter is incremented only after every selected object has been assigned, so
            ' one click puts them all under the same name.
            nrGroups += 1
        End If
    End Sub

    Private Sub initList()
        lstGroups.Visible = True
        lstGroups.Items.Clear()
        ' Rebuilds the list from groupObjects.
        Dim myEnumerator As IEnumerator = groupObjects.GetEnumerator()
        While myEnumerator.MoveNext()
            Dim myDE As DictionaryEntry = CType(myEnumerator.Current, DictionaryEntry)
            ' Several objects can share one group name, so each name is added to the list only
            ' once.
            If Not lstGroups.Items.Contains(myDE.Value) Then
                lstGroups.Items.Add(myDE.Value)
            End If
        End While
    End Sub

    Private Sub btnUngroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUngroup.Click
        If selectedObjects.Count > 0 Then
            ' Only the first selected object leaves its group, and the selection is then reset to
            ' just that object.
            Dim tmpObject As Object = selectedObjects(0)
            If groupObjects.Contains(tmpObject) Then
                Dim oldGroup As String = groupObjects.Item(tmpObject).ToString
                groupObjects.Remove(tmpObject)
                manageGroupingPanel(oldGroup)
                selectedObjects.Clear()
                addOrRemoveObjectToSelection(tmpObject)
            End If
        End If
    End Sub

    Private Sub manageGroupingPanel(ByVal group As String)
        Try
            Dim grpFound As Boolean = False
            Dim fskip As Boolean = True
            Do While fskip
                ' The group counts as still in use if any remaining object carries its name.
                For Each xValue As Object In groupObjects.Values
                    If xValue.ToString.Equals(group) Then
                        grpFound = True
                        fskip = False
                    End If
                Next
                fskip = False
            Loop
            If Not grpFound Then
                lstGroups.SelectedItem = Nothing
                lstGroups.Items.Remove(group)
                If lstGroups.Items.Count = 0 Then
                    lstGroups.Visible = False
                End If
            End If
        Catch

        End Try
    End Sub

    Private Sub lstGroups_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstGroups.SelectedIndexChanged
        If Not lstGroups.SelectedItem = Nothing Then
            selectedObjects.Clear()
            Dim myEnumerator As IEnumerator = groupObjects.GetEnumerator()
            While myEnumerator.MoveNext()
                Dim myDE As DictionaryEntry = CType(myEnumerator.Current, DictionaryEntry)
                ' Every object whose group name matches the chosen item becomes selected and gets
                ' selection borders.
                If lstGroups.SelectedItem.Equals(myDE.Value.ToString) Then
                    selectedObjects.Add(myDE.Key)
                    drawSelectBorders(myDE.Key)
                End If
            End While
            '-----------------------------------------------------------------
            RemoveDraggingPanels()
            EnableOrDisableControls(True)
            '-----------------------------------------------------------------
        End If
    End Sub

    Private Sub btnShowGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowGrid.Click
        pnlMoveDataGrid.Visible = Not pnlMoveDataGrid.Visible
    End Sub

    Sub loadLabel()
        Dim openForm As New frmOpenDialog
        If openForm.ShowDialog = Windows.Forms.DialogResult.OK Then
            resetEditor()
            loadLabel(openForm.getPath)
        End If
        ' The dialog is disposed and the background refreshed whether or not a label was chosen.
        openForm.Dispose()
        refreshBackground()
    End Sub

#End Region

End Class

' Runs the first step of a label wizard. On load it lists the label files under
' Documents\ALP\labels in a tree, sets its text from a language table, and shifts two button
' labels to suit the language code in Settings.xml. Next or a double-click opens the selected
' label's XML and hands it on to one of two later wizard forms. Which form depends on whether the
' label's DataLink element has content. Dragging the title label moves the borderless window
' through a timer, and oloc and ocur keep the drag's baseline between timer ticks.
Imports System.Xml

Public Class frmWizard

    Dim util As Utilities = New Utilities()
    Dim path As String

    ''' <summary>
    ''' The form location and the cursor position at the last refresh, which each drag tick measures
    ''' against.
    ''' </summary>
    Dim oloc As Point = New Point(0, 0)
    Dim ocur As Point = New Point(Cursor.Position)

    ''' <summary>
    ''' Re-baselines after every move, so each tick applies only the cursor movement made since the
    ''' previous tick.
    ''' </summary>
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub
    Private Sub pnlBar_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub
    Private Sub MoveTmr_Tick(sender As Object, e As System.EventArgs) Handles MoveTmr.Tick
        ' Example: the form is at (100,100) and the cursor goes from (300,120) to (310,125), so
        ' the form moves to (110,105).
        Me.Location = oloc - CType(ocur, Drawing.Size) + CType(Cursor.Position, Drawing.Size)
        refpositions()
    End Sub

    Private Sub pnlBar_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub btnExit_Click(sender As System.Object, e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Next starts disabled and stays so until the tree's AfterSelect sees a file node selected.
    ''' </summary>
    Private Sub frmWizard_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.Size = New Size(718, 614)
        lblNext.Enabled = False

        Dim tempTable As Hashtable = util.ReadLanguagesWithNames("frmWizard")

        Dim Root As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\labels\"

        util.PopulateTree(Root, Nothing, Me.tvManager, Nothing, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments))

        ' Expanding Nodes(0) requires PopulateTree to have added at least one root node.
        Me.tvManager.Nodes(0).Expand()


        ' The language table is keyed by control names plus "title", and each key fills the
        ' matching caption.
        Me.Text = tempTable.Item("title")
        Me.lblTitle.Text = tempTable.Item("title")
        Me.lblNext.Text = tempTable.Item("lblNext")
        Me.lblCancel.Text = tempTable.Item("lblCancel")
        Me.lblChoose.Text = tempTable.Item("lblChoose")
        Me.lblChooseLabels.Text = tempTable.Item("lblChooseLabels")

        Dim LanguageCode As String = util.getXmlElement(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\settings\Settings.xml", "//settings/language").InnerText
        ' Each code from "1" to "4" shifts Next left by a few pixels and puts Cancel at a fixed X.
        ' Any other code leaves the designer layout as it is.
        Select Case LanguageCode
            Case "1"
                lblNext.Location = New Point(lblNext.Location.X - 5, lblNext.Location.Y)
                lblCancel.Location = New Point(5, lblCancel.Location.Y)
            Case "2"
                lblNext.Location = New Point(lblNext.Location.X - 7, lblNext.Location.Y)
                lblCancel.Location = New Point(10, lblCancel.Location.Y)
            Case "3"
                lblNext.Location = New Point(lblNext.Location.X - 5, lblNext.Location.Y)
                lblCancel.Location = New Point(12, lblCancel.Location.Y)
            Case "4"
                lblNext.Location = New Point(lblNext.Location.X - 6, lblNext.Location.Y)
                lblCancel.Location = New Point(9, lblCancel.Location.Y)
        End Select

    End Sub

    Private Sub Next_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles osNext.Click, lblNext.Click

        fileSelected()

    End Sub

    Private Sub fileSelected()
        ' Nothing happens if no node is selected or a folder node is selected. This matters
        ' because osNext is never disabled and always reaches this check.
        If tvManager.SelectedNode IsNot Nothing AndAlso Not tvManager.SelectedNode.Tag.Equals("folder") Then
            ' The node's FullPath is appended to Documents\ALP, so the tree's root node text must
            ' match the folder name under ALP.
            Dim path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\" & tvManager.SelectedNode.FullPath
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(path)
            Dim xmlNode As XmlElement = xmlDoc.GetElementsByTagName("DataLink")(0)

            ' A label with an empty DataLink goes straight to frmWizardSt4 with an empty DataSet.
            ' A label with DataLink content goes to frmWizardSt2 first.
            If Not xmlNode.HasChildNodes Then
                util.SwitchForms(New frmWizardSt4(path, New DataSet, "2"), Me)
            Else
                util.SwitchForms(New frmWizardSt2(path), Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancel only hides the form, while btnExit closes it.
    ''' </summary>
    Private Sub osCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles osCancel.Click, lblCancel.Click
        Me.Hide()
    End Sub

#Region "Properties of buttons"

    ''' <summary>
    ''' Gainsboro is the resting and pressed colour and Silver is the hover colour, and each handler
    ''' paints the shape and its label together.
    ''' </summary>
    Private Sub Next_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles osNext.MouseDown, lblNext.MouseDown
        osNext.FillColor = Color.Gainsboro
        lblNext.BackColor = Color.Gainsboro
    End Sub

    Private Sub Next_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles osNext.MouseEnter, lblNext.MouseEnter, osNext.MouseEnter
        osNext.FillColor = Color.Silver
        lblNext.BackColor = Color.Silver
    End Sub

    Private Sub Next_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles osNext.MouseLeave, lblNext.MouseLeave, osNext.MouseLeave
        osNext.FillColor = Color.Gainsboro
        lblNext.BackColor = Color.Gainsboro
    End Sub

    Private Sub lblCancel_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles lblCancel.MouseDown, osCancel.MouseDown
        lblCancel.BackColor = Color.Gainsboro
        osCancel.FillColor = Color.Gainsboro
    End Sub

    Private Sub lblCancel_MouseEnter(sender As Object, e As System.EventArgs) Handles lblCancel.MouseEnter, osCancel.MouseEnter
        lblCancel.BackColor = Color.Silver
        osCancel.FillColor = Color.Silver
    End Sub

    Private Sub lblCancel_MouseLeave(sender As Object, e As System.EventArgs) Handles lblCancel.MouseLeave, osCancel.MouseLeave
        lblCancel.BackColor = Color.Gainsboro
        osCancel.FillColor = Color.Gainsboro
    End Sub

#End Region

    Private Sub frmWizard_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Undoes any maximize, so the form keeps its fixed size.
        If Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    ''' <summary>
    ''' Next is enabled only while a non-folder node is selected.
    ''' </summary>
    Private Sub tvManager_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvManager.AfterSelect
        If tvManager.SelectedNode IsNot Nothing Then
            If Not tvManager.SelectedNode.Tag.Equals("folder") Then
                lblNext.Enabled = True
            Else
                lblNext.Enabled = False
            End If
        Else
            lblNext.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' A double-click takes the same path as Next, including the folder guard.
    ''' </summary>
    Private Sub tvManager_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvManager.DoubleClick
        fileSelected()
    End Sub
End Class

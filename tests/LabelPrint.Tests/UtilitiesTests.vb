''' <summary>
''' The rules of Utilities that the start and the forms rest on.
''' </summary>
Public Class UtilitiesTests
    Private ReadOnly util As New Utilities

    <Fact>
    Public Sub SettingsRoundTripThroughSettingsXml()
        Dim settings As String = Documents & "\settings\Settings.xml"
        Words("frmMain")
        util.EditXml("12", "xAsDelta")
        Assert.Equal("12", util.readXmlValue(settings, "//settings/xAsDelta"))
        Assert.Equal({"leftmargin", "rightmargin", "topmargin", "bottommargin", "orientation"},
                     util.getXmlElement(Application.StartupPath & "\Resources\labelProperties.xml", "//labels/category/label/pagetype").ChildNodes.Cast(Of Xml.XmlNode)().Select(Function(n) n.Name))
        Assert.Equal(2, util.getXmlElements(Application.StartupPath & "\Resources\PageSizes.xml", "//pages").Count)
        Assert.Empty(util.getXmlElements(settings, "//nothing"))
        util.EditXml("0", "xAsDelta")
    End Sub

    <Fact>
    Public Sub BelgianDoublesUseADecimalComma()
        Assert.Equal(12.5, util.parseBelgianDouble("12,5"))
        Assert.Equal(3.25, util.parseBelgianDouble("3.25"))
        Assert.Equal("12,5", util.stringifyBelgianDouble(12.5))
        Assert.Equal("70", util.stringifyBelgianDouble(70))
    End Sub

    <Fact>
    Public Sub ColourSetsAndColourNames()
        Words("frmMain")
        Assert.Equal("Blue", util.loadColors("Color Set 1")("blauw"))
        Assert.Equal("LightBrown", util.loadColors("Standard")("light brown"))
        Assert.Empty(util.loadColors("No such set"))
        Assert.Equal(Color.Red, util.getColor("Red"))
        Assert.Equal(ColorTranslator.FromHtml("#800020"), util.getColor("Burgundy"))
    End Sub

    <Fact>
    Public Sub TreeShowsFoldersAndLabelsButNotPendingDeletions()
        Words("frmMain")
        Dim folder As String = Documents & "/labels/TreeTest"
        Directory.CreateDirectory(folder & "/inner")
        File.WriteAllText(folder & "/a.lp", "<LabelFile/>")
        File.WriteAllText(folder & "/inner/b.lp", "<LabelFile/>")
        File.WriteAllText(folder & "/notes.txt", "")
        Try
            Dim tree As New TreeView
            util.PopulateTree(Documents & "\labels\", Nothing, tree, New List(Of List(Of String)) From {New List(Of String) From {"labels\TreeTest\inner\b.lp|file"}}, "")
            Dim root As TreeNode = tree.Nodes(0)
            Assert.Equal("labels", root.Text)
            Dim test As TreeNode = root.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "TreeTest")
            Assert.Equal("folder", test.Tag)
            Assert.Equal({"inner", "a.lp"}, test.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            Assert.Equal("file", test.Nodes(1).Tag)
            Assert.Equal("labels\TreeTest\a.lp", test.Nodes(1).FullPath)
            Assert.Empty(test.Nodes(0).Nodes)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub YesAndNoButtonsAnswerAYesNoQuestion()
        Dim click = Function(pick As Func(Of frmMessagebox, Button)) As DialogResult
                        Dim box As New frmMessagebox
                        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                        AddHandler timer.Tick, Sub()
                                                   timer.Stop()
                                                   pick(box).PerformClick()
                                                   If box.DialogResult = DialogResult.None Then box.DialogResult = DialogResult.Cancel
                                               End Sub
                        timer.Start()
                        Return box.showMessagebox("Save?", "Save", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    End Function
        Run(Sub()
                Assert.Equal(DialogResult.Yes, click(Function(b) b.btnButton2))
                Assert.Equal(DialogResult.No, click(Function(b) b.btnButton3))
            End Sub)
    End Sub

    <Fact>
    Public Sub RedoingTheDeletionOfANestedFolderDeletesItAtClose()
        Dim folder As String = Documents & "/labels/RedoTest"
        Directory.CreateDirectory(folder & "/inner")
        File.WriteAllText(folder & "/inner/b.lp", "<LabelFile/>")
        Try
            Run(Sub()
                    Dim dialog As New frmOpenDialog
                    dialog.Show()
                    dialog.tvManager.SelectedNode = dialog.tvManager.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "RedoTest")
                    Answering(DialogResult.Yes, Sub() dialog.btnDelete.PerformClick())
                    dialog.btnUndo.PerformClick()
                    dialog.btnRedo.PerformClick()
                    Assert.DoesNotContain("RedoTest", dialog.tvManager.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
                    Answering(DialogResult.OK, Sub() dialog.Close())
                End Sub)
            Assert.False(Directory.Exists(folder))
        Finally
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub
End Class

Imports System.Xml
Imports System.Linq
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.PowerPacks

Partial Public Class frmLabelEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Names of the handle panels around a selected object, as "position|object name".
    ''' </summary>
    Private ReadOnly handlePositions() As String = {"LeftAbove", "TopMiddle", "RightAbove", "LeftMiddle", "RightMiddle", "LeftBottom", "BottomMiddle", "RightBottom", "LineLeft", "LineRight"}
    Private dragInfos As New Dictionary(Of Object, DragInfo)
    Private dragStart As Point
    Private clipboard As New List(Of Object)

    Public Sub New(ByVal version As String)
        InitializeComponent()
        Me.version = version
        util = New Utilities
        selectedObjects = New List(Of Object)
        selectPanels = New List(Of Object)
        groupObjects = New Hashtable
        links = New Hashtable
        controlOrder = New List(Of String)
        memory = New List(Of Object)
        undoController = New UndoClass
        scaler = New Scaler
        dataLinkLogica = New DataLinkLogica
        langList = util.ReadLanguagesWithNames("frmLabelEditor")
        dpi = 96
        oldDpi = 96
        DefaultColor = Color.White
        solidColors = {"Solid"}
        smallLabels = {"SL", "SD"}
        wideLabels = {"LL", "LD"}
        yearLabels = {"DDN", "YS"}
        foldLineNames = {"horizontal1", "horizontal2", "vertical1", "vertical2"}
        For Each family As FontFamily In FontFamily.Families
            cboFontFamily.Items.Add(family.Name)
        Next
        For Each size As Integer In {6, 8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72}
            cboFontSize.Items.Add(size)
        Next
        AddHandler pnlMoveDataGrid.MouseMove, AddressOf pnlMoveDataGrid_MouseMove
        AddHandler pnlMoveDataGrid.MouseLeave, AddressOf pnlMoveDataGrid_MouseLeave
        AddHandler pnlMoveDataGrid.MouseDown, AddressOf pnlMoveDataGrid_MouseDown
        AddHandler pnlMoveDataGrid.MouseUp, AddressOf StopDrag
        AddHandler pnlMoveDataGrid.grdData.SelectionChanged, AddressOf grdData_SelectionChanged
        AddHandler txtLeft.LostFocus, AddressOf txtLeft_LostFocus
        AddHandler txtLeft.KeyUp, AddressOf txtLeft_KeyUp
        AddHandler txtTop.LostFocus, AddressOf txtTop_LostFocus
        AddHandler txtTop.KeyUp, AddressOf txtTop_KeyUp
        AddHandler txtWidth.LostFocus, AddressOf txtWidth_LostFocus
        AddHandler txtWidth.KeyUp, AddressOf txtWidth_KeyUp
        AddHandler txtHeigth.LostFocus, AddressOf txtHeigth_LostFocus
        AddHandler txtHeigth.KeyUp, AddressOf txtHeigth_KeyUp
        EnableOrDisableControls(False)
    End Sub

#Region "Label"
    ''' <summary>
    ''' Starts an empty label of the given category and type.
    ''' </summary>
    Public Sub newLabel(ByVal cat As String, ByVal type As String)
        resetEditor()
        labelCategory = cat
        labelType = type
        setLabelPanel()
        initScale()
        pnlLabel.BackColor = DefaultColor
        pnlLabel.Visible = True
        _path = Nothing
        setlblLabelNameText(type)
        changed = False
        refreshBackground()
    End Sub

    ''' <summary>
    ''' Sizes the panel in millimetres from labelProperties.xml, or from the custom page; initScale
    ''' turns them into pixels.
    ''' </summary>
    Private Sub setLabelPanel()
        Dim path As String = Application.StartupPath & "\Resources\labelProperties.xml"
        Dim xpath As String = "//labels/category[@name='" & labelCategory & "']/label[@name='" & labelType & "']/format/"
        If labelCategory.Equals("Custom Pages") Then
            path = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\pages\" & labelType & ".xml"
            xpath = "//page/labeltype/"
        End If
        Dim width As Integer = util.parseBelgianDouble(util.readXmlValue(path, xpath & "width"))
        Dim heigth As Integer = util.parseBelgianDouble(util.readXmlValue(path, xpath & "heigth"))
        If util.readXmlValue(path, xpath & "orientation").Equals("Normal") Then
            pnlLabel.Size = New Size(width, heigth)
        Else
            pnlLabel.Size = New Size(heigth, width)
        End If
    End Sub

    ''' <summary>
    ''' Converts the panel and every control from millimetres to pixels at dpi, as LabelGenerator
    ''' does after a load.
    ''' </summary>
    Private Sub initScale()
        pnlLabel.Width = scaler.MilimetersToPixels(pnlLabel.Width, dpi)
        pnlLabel.Height = scaler.MilimetersToPixels(pnlLabel.Height, dpi)
        For Each controle As Control In pnlLabel.Controls
            If TypeOf (controle) Is ShapeContainer Then
                Dim myline As LineShape = CType(CType(controle, ShapeContainer).Shapes(0), LineShape)
                myline.StartPoint = New Point(scaler.MilimetersToPixels(myline.StartPoint.X, dpi), scaler.MilimetersToPixels(myline.StartPoint.Y, dpi))
                myline.EndPoint = New Point(scaler.MilimetersToPixels(myline.EndPoint.X, dpi), scaler.MilimetersToPixels(myline.EndPoint.Y, dpi))
            Else
                Dim width As Double = controle.Width
                Dim height As Double = controle.Height
                controle.Width = scaler.MilimetersToPixels(width, dpi)
                controle.Height = scaler.MilimetersToPixels(height, dpi)
                If TypeOf (controle) Is PictureBox Then
                    resizeImage(controle, scaler.MilimetersToPixels(width, dpi), scaler.MilimetersToPixels(height, dpi))
                End If
                If controle.Location.X > 0 Or controle.Location.Y > 0 Then
                    controle.Location = New Point(scaler.MilimetersToPixels(controle.Location.X, dpi), scaler.MilimetersToPixels(controle.Location.Y, dpi))
                End If
            End If
        Next
        redrawFoldLines()
    End Sub

    ''' <summary>
    ''' Empties the editor: no objects, links, groups, selection, data or undo steps.
    ''' </summary>
    Private Sub resetEditor()
        RemoveDraggingPanels()
        removeAllSelectBorders()
        selectedObjects.Clear()
        pnlLabel.Controls.Clear()
        links.Clear()
        groupObjects.Clear()
        controlOrder.Clear()
        lstGroups.Items.Clear()
        lstGroups.Visible = False
        undoController = New UndoClass
        HoriztontalfoldLines = False
        VerticalfoldLines = False
        datalinked = False
        connectionType = Constants.Connections.None
        connectionString = ""
        tot = 0
        nrGroups = 0
        EnableOrDisableControls(False)
    End Sub

    Private Sub setlblLabelNameText(ByVal text As String)
        lblLabelName.Text = text
        lblTitle.Text = "Label Editor - " & text
    End Sub

    Private Sub refreshBackground()
        pnlLabel.Invalidate()
        pnlWorkPanel.Invalidate()
    End Sub

    ''' <summary>
    ''' Writes the label as an .lp file: sizes and places in millimetres, as loadLabel and
    ''' LabelGenerator read them. An empty name saves to the opened file, or asks for one.
    ''' </summary>
    Private Sub save(ByVal name As String)
        Dim path As String = name
        If path.Equals("") Then path = _path
        If IsNothing(path) Then
            Dim dialog As New frmSaveDialog(lblLabelName.Text)
            If dialog.ShowDialog() <> DialogResult.OK Then Return
            path = dialog.getPath()
        End If
        RemoveDraggingPanels()
        removeAllSelectBorders()
        Dim mm = Function(pixels As Double) CInt(scaler.PixelsToMilimeters(pixels, dpi))
        Dim connection As String = connectionString
        If connectionType = Constants.Connections.Excell Then connection = IO.Path.GetFileName(connectionString)
        Dim items As New List(Of XElement)
        ' Back to front, so that a load, which puts each object in front, keeps the order.
        For Each c As Control In pnlLabel.Controls.Cast(Of Control)().Reverse()
            If TypeOf c Is ShapeContainer And Not foldLineNames.Contains(c.Name) Then
                Dim line As LineShape = CType(CType(c, ShapeContainer).Shapes(0), LineShape)
                items.Add(<Control Type="Line"><Name><%= c.Name %></Name>
                              <Startpoint><X><%= mm(line.StartPoint.X) %></X><Y><%= mm(line.StartPoint.Y) %></Y></Startpoint>
                              <EndPoint><X><%= mm(line.EndPoint.X) %></X><Y><%= mm(line.EndPoint.Y) %></Y></EndPoint>
                              <thickness><mm><%= scaler.PixelsToMilimeters(line.BorderWidth, dpi) %></mm></thickness>
                              <color><argb><%= line.BorderColor.ToArgb() %></argb></color></Control>)
            ElseIf TypeOf c Is TurnableLabel Then
                Dim l As TurnableLabel = CType(c, TurnableLabel)
                items.Add(<Control Type="Label"><Name><%= c.Name %></Name><Text><%= c.Text %></Text>
                              <Font><Serialized><%= util.SerializeFontObject(c.Font) %></Serialized></Font>
                              <Color><%= c.ForeColor.ToArgb() %></Color><BackColor><%= c.BackColor.ToArgb() %></BackColor>
                              <Location><X><%= mm(c.Left) %></X><Y><%= mm(c.Top) %></Y></Location>
                              <Rotation><Angle><%= CInt(l.rotationAngle) %></Angle></Rotation>
                              <size><Width><%= mm(c.Width) %></Width><Height><%= mm(c.Height) %></Height></size></Control>)
            ElseIf TypeOf c Is PictureBox Then
                items.Add(<Control Type="Picturebox" Content=<%= CStr(c.Tag).Split("|")(2) %>><Name><%= c.Name %></Name><Tag><%= c.Tag %></Tag>
                              <Location><X><%= mm(c.Left) %></X><Y><%= mm(c.Top) %></Y></Location>
                              <size><Width><%= util.stringifyBelgianDouble(scaler.PixelsToMilimeters(c.Width, dpi)) %></Width>
                                  <Height><%= util.stringifyBelgianDouble(scaler.PixelsToMilimeters(c.Height, dpi)) %></Height></size></Control>)
            End If
        Next
        Dim file = <LabelFile>
                       <Label category=<%= labelCategory %> type=<%= labelType %> color=<%= pnlLabel.BackColor.ToArgb() %>
                           HorizontalFoldLines=<%= CStr(HoriztontalfoldLines) %> VerticalFoldLines=<%= CStr(VerticalfoldLines) %>/>
                       <DefaultCharacters><%= defaultCharacters %></DefaultCharacters>
                       <DataLinkInfo type=<%= CInt(connectionType) %>><Connection><%= connection %></Connection></DataLinkInfo>
                       <DataLink><%= From entry In links.Cast(Of DictionaryEntry)() Select <Link><Key><%= entry.Key %></Key><%= linkValue(entry.Value) %></Link> %></DataLink>
                       <Controls count=<%= tot %>><%= items %></Controls>
                       <GroupInfo><GroupCount><%= nrGroups %></GroupCount>
                           <GroupCollection><%= From entry In groupObjects.Cast(Of DictionaryEntry)() Select <Item><Name><%= entry.Key.Name %></Name><Group><%= entry.Value %></Group></Item> %></GroupCollection>
                       </GroupInfo>
                   </LabelFile>
        file.Save(path)
        _path = path
        changed = False
        setlblLabelNameText(IO.Path.GetFileNameWithoutExtension(path.Replace("\", "/")))
        reDrawBorders()
    End Sub

    ''' <summary>
    ''' A link as the Value element that the loaders read by position and step 3 by name.
    ''' </summary>
    Private Function linkValue(ByVal link As Object) As XElement
        Dim pairs = Function(table As Hashtable) From entry In table.Cast(Of DictionaryEntry)() Select <Color><Key><%= entry.Key %></Key><Value><%= entry.Value %></Value></Color>
        If TypeOf link Is ImageLink Then
            Dim l As ImageLink = link
            Return <Value Type="ImageLink"><StartPosition><%= l.startPosition %></StartPosition><NrCharacters><%= l.nrCharacters %></NrCharacters>
                       <StartAtBegin><%= l.startAtBegin %></StartAtBegin><ColumnName><%= l.columnName %></ColumnName></Value>
        ElseIf TypeOf link Is Colorlink Then
            Dim l As Colorlink = link
            Return <Value Type="ColorLink"><ColumnName><%= l.columnName %></ColumnName><ColorSetName><%= l.colorSetName %></ColorSetName>
                       <ColorSet><%= pairs(l.getColorset()) %></ColorSet></Value>
        ElseIf TypeOf link Is LabelLink Then
            Dim l As LabelLink = link
            Return <Value Type="LabelLink"><TextValue><%= l.text %></TextValue><BackgroundSetName><%= l.backgroundSetName %></BackgroundSetName>
                       <TextColorSetName><%= l.textColorSetName %></TextColorSetName>
                       <BackgroundColorSet><%= pairs(If(l.getBackgroundSet(), New Hashtable)) %></BackgroundColorSet>
                       <ForegroundColorSet><%= pairs(If(l.getForegroundSet(), New Hashtable)) %></ForegroundColorSet></Value>
        End If
        Return <Value Type="String"><%= link %></Value>
    End Function
#End Region

#Region "Adding"
    Private Sub addImage(ByVal b As Bitmap, ByVal tag As String, ByVal p As Point, ByVal name As String, ByVal width As Integer, ByVal heigth As Integer, ByVal undo As Boolean)
        Dim picbox As New PictureBox
        With picbox
            .Image = util.resize(b, width, heigth)
            .Name = name
            .Tag = tag
            .Location = p
            .SizeMode = PictureBoxSizeMode.AutoSize
            .ContextMenuStrip = cmsLabel
            AddHandler .MouseClick, AddressOf Shape_Click
            AddHandler .MouseDown, AddressOf Shape_MouseDown
            AddHandler .MouseUp, AddressOf Shape_MouseUp
            AddHandler .MouseMove, AddressOf Shape_MouseMove
        End With
        pnlLabel.Controls.Add(picbox)
        addToOrder(name)
        picbox.BringToFront()
        bringFoldLinesToFront()
        If Not loadingALabel And Not undo Then undoController.AddItem(picbox, "added")
    End Sub

    Private Sub addImage(ByVal b As Bitmap, ByVal tag As String, ByVal p As Point, ByVal width As Integer, ByVal heigth As Integer, ByVal undo As Boolean)
        addImage(b, tag, p, "Image" & tot, width, heigth, undo)
        tot += 1
    End Sub

    ''' <summary>
    ''' A barcode or logo at its own size, named after its kind.
    ''' </summary>
    Private Sub addImage(ByVal kind As String, ByVal b As Bitmap, ByVal tag As String, ByVal p As Point, ByVal undo As Boolean)
        addImage(b, tag, p, kind & tot, b.Width, b.Height, undo)
        tot += 1
    End Sub

    Private Sub addBarcode(ByVal img As Image, ByVal tag As String, ByVal p As Point, ByVal name As String, ByVal width As Integer, ByVal heigth As Integer, ByVal undo As Boolean)
        addImage(img, tag, p, name, width, heigth, undo)
    End Sub

    Private Sub addPicBox(ByVal img As Bitmap, ByVal p As Point, ByVal name As String, ByVal tag As String, ByVal undo As Boolean)
        addImage(img, tag, p, name, img.Width, img.Height, undo)
    End Sub

    Private Sub addTurnableLabel(ByVal lines As Integer, ByVal text As String, ByVal font As Font, ByVal forecolor As Color, ByVal backColor As Color, ByVal location As Point, ByVal name As String, ByVal width As Integer, ByVal heigth As Integer, ByVal rotation As String, ByVal undo As Boolean)
        Dim label As New TurnableLabel
        With label
            .rotationAngle = If(rotation, "0")
            .AccessibleDescription = .rotationAngle & "|" & name & "|" & lines
            .TextDirection = TurnableLabel.Direction.Clockwise
            .TextOrientation = TurnableLabel.Orientation.Rotate
            .Font = font
            .DPI = dpi
            If width <> 0 And heigth <> 0 Then
                .Width = width
                .Height = heigth
            Else
                .AutoSize = True
            End If
            If .rotationAngle <> 0 And .rotationAngle <> 180 Then
                Dim tmp As Integer = .Width
                .Width = .Height
                .Height = tmp
            End If
            .ForeColor = forecolor
            .BackColor = backColor
            .Location = location
            .Text = text
            .Name = name
            .ContextMenuStrip = cmsLabel
            AddHandler .MouseClick, AddressOf Shape_Click
            AddHandler .MouseDown, AddressOf Shape_MouseDown
            AddHandler .MouseUp, AddressOf Shape_MouseUp
            AddHandler .MouseMove, AddressOf Shape_MouseMove
            AddHandler .DoubleClick, AddressOf label_DoubleClick
        End With
        pnlLabel.Controls.Add(label)
        label.AutoSize = False
        addToOrder(name)
        label.BringToFront()
        bringFoldLinesToFront()
        If Not loadingALabel And Not undo Then undoController.AddItem(label, "added")
    End Sub

    ''' <summary>
    ''' Puts back a removed text: the box carries its name (as "name|undo"), place, text,
    ''' description, font and colour.
    ''' </summary>
    Private Sub addTurnableLabel(ByVal box As PictureBox)
        Dim description() As String = box.AccessibleDescription.Split("|")
        addTurnableLabel(0, box.Text, box.Font, box.ForeColor, Color.Transparent, box.Location, box.Name.Split("|")(0), 0, 0, description(0), True)
    End Sub

    Private Sub label_DoubleClick(sender As Object, e As EventArgs)
        Dim text As String = InputBox(langList("msgText"), langList("msgTextTitle"), sender.Text)
        If Not text.Equals("") And Not text.Equals(sender.Text) Then
            undoController.AddItem(sender, "textChanged")
            sender.Text = text
            changed = True
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds an image from its tag at a new size.
    ''' </summary>
    Private Sub resizeImage(ByVal sender As Object, ByVal newWidth As Integer, ByVal newHeigth As Integer)
        sender.Width = newWidth
        sender.Height = newHeigth
        If TypeOf sender Is PictureBox Then
            Dim parts() As String = sender.Tag.Split("|")
            If parts(2).Equals("barcode") Then
                sender.Image = util.sizeBarCode(sender.Tag, newWidth, newHeigth)
            ElseIf parts(2).Equals("QR") Then
                sender.Image = util.resize(util.makeQR(parts(3), parts(0).Split(",")(0), parts(0).Split(",")(1), parts(0).Split(",")(2), parts(1)), newWidth, newHeigth)
            ElseIf parts(2).Equals("logo") Or parts(2).Equals("Custom") Then
                sender.Image = util.resize(sender.Image, newWidth, newHeigth)
            Else
                sender.Image = util.sizeBmpTo(sender.Tag, newWidth, newHeigth)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns an object a quarter: text by its angle, images by rebuilding them turned.
    ''' </summary>
    Private Sub turnOneObject(ByVal o As Object, ByVal direction As String)
        Dim quarter As Integer = If(direction.Equals("Right"), 90, 270)
        If TypeOf o Is TurnableLabel Then
            Dim l As TurnableLabel = o
            l.rotationAngle = (l.rotationAngle + quarter) Mod 360
            l.AccessibleDescription = CInt(l.rotationAngle) & l.AccessibleDescription.Substring(l.AccessibleDescription.IndexOf("|"))
            Dim tmp As Integer = l.Width
            l.Width = l.Height
            l.Height = tmp
            l.Invalidate()
        ElseIf TypeOf o Is PictureBox Then
            Dim parts() As String = CStr(o.Tag).Split("|")
            parts(1) = CStr((Val(parts(1)) + quarter) Mod 360)
            o.Tag = String.Join("|", parts)
            o.Image = util.turnBitmap(o.Image, direction)
        End If
    End Sub
#End Region

#Region "Selection"
    ''' <summary>
    ''' A click with Ctrl adds the object to the selection or takes it out.
    ''' </summary>
    Private Sub Shape_Click(sender As Object, e As MouseEventArgs)
        If Control.ModifierKeys = Keys.Control Then addOrRemoveObjectToSelection(sender)
    End Sub

    ''' <summary>
    ''' A press selects the object (with its group) and starts dragging the selection.
    ''' </summary>
    Private Sub Shape_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            rightClickPoint = e.Location
            If Not selectedObjects.Contains(sender) Then selectOnly(sender)
            Return
        End If
        If Control.ModifierKeys = Keys.Control Then Return
        If Not selectedObjects.Contains(sender) Then selectOnly(sender)
        dragging = True
        tmrDragging.Start()
        firstdrag = True
        dragStart = Cursor.Position
        dragInfos.Clear()
        For Each o As Object In selectedObjects
            If TypeOf o Is ShapeContainer Then
                dragInfos(o) = New DragInfo(Cursor.Position, CType(o.Shapes(0), LineShape).StartPoint)
            Else
                dragInfos(o) = New DragInfo(Cursor.Position, o.Location)
            End If
        Next
    End Sub

    Private Sub Shape_MouseMove(sender As Object, e As MouseEventArgs)
        If Not dragging Or e.Button <> MouseButtons.Left Or Cursor.Position = dragStart Then Return
        If firstdrag Then
            RemoveDraggingPanels()
            removeAllSelectBorders()
        End If
        For Each entry In dragInfos
            If TypeOf entry.Key Is ShapeContainer Then
                Dim line As LineShape = CType(entry.Key.Shapes(0), LineShape)
                If firstdrag Then undoController.AddItem(entry.Key, "lineChanged")
                Dim start As Point = entry.Value.NewLocation(Cursor.Position)
                line.EndPoint = line.EndPoint + New Size(start.X - line.StartPoint.X, start.Y - line.StartPoint.Y)
                line.StartPoint = start
            Else
                If firstdrag Then undoController.AddItem(entry.Key, "moved")
                entry.Key.Location = entry.Value.NewLocation(Cursor.Position)
            End If
        Next
        firstdrag = False
        changed = True
    End Sub

    Private Sub Shape_MouseUp(sender As Object, e As MouseEventArgs)
        dragging = False
        If Not firstdrag Then
            reDrawBorders()
            selectedObjects.ForEach(AddressOf AddDraggingPanels)
        End If
        showPosition()
    End Sub

    Private Sub selectOnly(ByVal o As Object)
        RemoveDraggingPanels()
        removeAllSelectBorders()
        selectedObjects.Clear()
        addOrRemoveObjectToSelection(o)
    End Sub

    ''' <summary>
    ''' Adds an object, with the rest of its group, to the selection, or takes it out again.
    ''' </summary>
    Private Sub addOrRemoveObjectToSelection(ByVal o As Object)
        Dim members As New List(Of Object) From {o}
        If groupObjects.Contains(o) Then
            members = groupObjects.Cast(Of DictionaryEntry)().Where(Function(entry) entry.Value.Equals(groupObjects(o))).Select(Function(entry) entry.Key).ToList()
        End If
        Dim remove As Boolean = selectedObjects.Contains(o)
        For Each member As Object In members
            If remove Then
                selectedObjects.Remove(member)
            ElseIf Not selectedObjects.Contains(member) Then
                selectedObjects.Add(member)
            End If
        Next
        RemoveDraggingPanels()
        reDrawBorders()
        selectedObjects.ForEach(AddressOf AddDraggingPanels)
        EnableOrDisableControls(selectedObjects.Count > 0)
        showPosition()
    End Sub

    ''' <summary>
    ''' Shows the first selected object's place and size in millimetres.
    ''' </summary>
    Private Sub showPosition()
        If selectedObjects.Count = 0 Then Return
        Dim r As Rectangle = objectBounds(selectedObjects(0))
        txtLeft.Text = Math.Round(scaler.PixelsToMilimeters(r.X, dpi), 1)
        txtTop.Text = Math.Round(scaler.PixelsToMilimeters(r.Y, dpi), 1)
        txtWidth.Text = Math.Round(scaler.PixelsToMilimeters(r.Width, dpi), 1)
        txtHeigth.Text = Math.Round(scaler.PixelsToMilimeters(r.Height, dpi), 1)
    End Sub

    Private Function objectBounds(ByVal o As Object) As Rectangle
        If TypeOf o Is ShapeContainer Then
            Dim line As LineShape = CType(o.Shapes(0), LineShape)
            Return Rectangle.FromLTRB(Math.Min(line.X1, line.X2), Math.Min(line.Y1, line.Y2), Math.Max(line.X1, line.X2), Math.Max(line.Y1, line.Y2))
        End If
        Return o.Bounds
    End Function

    Private Sub EnableOrDisableControls(ByVal enable As Boolean)
        For Each c As Control In {grpEditing, grpPositioning, btnDelete, btnGroup, btnUngroup, btnToFront, btnToBack, btnTurnLeft, btnTurnRight, btnForeColor}
            c.Enabled = enable
        Next
    End Sub

    ''' <summary>
    ''' The objects of the label, without fold lines, handles and selection lines.
    ''' </summary>
    Private Function labelObjects() As List(Of Object)
        Return pnlLabel.Controls.Cast(Of Control)().Where(Function(c) controlOrder.Contains(c.Name)).Cast(Of Object)().ToList()
    End Function

    Private Sub selectAll()
        RemoveDraggingPanels()
        selectedObjects = labelObjects()
        reDrawBorders()
        selectedObjects.ForEach(AddressOf AddDraggingPanels)
        EnableOrDisableControls(selectedObjects.Count > 0)
    End Sub

    Private Sub deleteSelectedObjects()
        RemoveDraggingPanels()
        removeAllSelectBorders()
        For Each o As Object In selectedObjects
            undoController.AddItem(o, "removed")
            pnlLabel.Controls.Remove(o)
            links.Remove(o.Name)
            groupObjects.Remove(o)
            removeFromOrder(o.Name)
        Next
        selectedObjects.Clear()
        initList()
        lstGroups.Visible = lstGroups.Items.Count > 0
        EnableOrDisableControls(False)
    End Sub

    ''' <summary>
    ''' Four thin lines around the object, named after it.
    ''' </summary>
    Private Sub drawSelectBorders(ByVal o As Object)
        Dim r As Rectangle = objectBounds(o)
        r.Inflate(1, 1)
        Dim sides() As String = {"upperSelectLine", "lowerSelectLine", "leftSelectLine", "rightSelectLine"}
        Dim places() As Rectangle = {New Rectangle(r.Left, r.Top, r.Width, 1), New Rectangle(r.Left, r.Bottom, r.Width + 1, 1),
                                     New Rectangle(r.Left, r.Top, 1, r.Height), New Rectangle(r.Right, r.Top, 1, r.Height)}
        For i As Integer = 0 To 3
            Dim line As New Panel With {.Name = o.Name & sides(i), .Bounds = places(i), .BackColor = Color.DodgerBlue}
            pnlLabel.Controls.Add(line)
            line.BringToFront()
            selectPanels.Add(line)
        Next
    End Sub

    Private Sub removeAllSelectBorders()
        For Each line As Control In selectPanels
            pnlLabel.Controls.Remove(line)
        Next
        selectPanels.Clear()
    End Sub

    Private Sub reDrawBorders()
        removeAllSelectBorders()
        For Each o As Object In selectedObjects
            drawSelectBorders(o)
        Next
    End Sub

    ''' <summary>
    ''' Eight handles around the object; dragging one resizes it from that side.
    ''' </summary>
    Private Sub AddDraggingPanels(ByVal o As Object)
        If TypeOf o Is ShapeContainer Then
            Dim line As LineShape = CType(o.Shapes(0), LineShape)
            AddShapeDraggingPanel("LineLeft", line, New Point(line.StartPoint.X - 5, line.StartPoint.Y - 2))
            AddShapeDraggingPanel("LineRight", line, New Point(line.EndPoint.X, line.EndPoint.Y - 2))
            Return
        End If
        Dim r As Rectangle = o.Bounds
        Dim xs() As Integer = {r.Left - 5, r.Left + r.Width \ 2 - 2, r.Right}
        Dim ys() As Integer = {r.Top - 5, r.Top + r.Height \ 2 - 2, r.Bottom}
        Dim places() As Point = {New Point(xs(0), ys(0)), New Point(xs(1), ys(0)), New Point(xs(2), ys(0)), New Point(xs(0), ys(1)),
                                 New Point(xs(2), ys(1)), New Point(xs(0), ys(2)), New Point(xs(1), ys(2)), New Point(xs(2), ys(2))}
        For i As Integer = 0 To 7
            addHandle(handlePositions(i) & "|" & o.Name, places(i))
        Next
    End Sub

    Private Sub AddShapeDraggingPanel(ByVal position As String, ByVal line As LineShape, ByVal p As Point)
        Dim old() As Control = pnlLabel.Controls.Find(position & "|" & line.Parent.Name, False)
        If old.Length > 0 Then pnlLabel.Controls.Remove(old(0))
        addHandle(position & "|" & line.Parent.Name, p)
    End Sub

    Private Sub addHandle(ByVal name As String, ByVal p As Point)
        Dim handle As New Panel With {.Name = name, .Location = p, .Size = New Size(5, 5), .BackColor = Color.DodgerBlue, .Cursor = Cursors.SizeAll}
        AddHandler handle.MouseDown, AddressOf handle_MouseDown
        AddHandler handle.MouseMove, AddressOf handle_MouseMove
        AddHandler handle.MouseUp, AddressOf handle_MouseUp
        pnlLabel.Controls.Add(handle)
        handle.BringToFront()
    End Sub

    Private Sub RemoveDraggingPanels()
        For Each c As Control In pnlLabel.Controls.Cast(Of Control)().Where(Function(h) handlePositions.Contains(h.Name.Split("|")(0))).ToList()
            pnlLabel.Controls.Remove(c)
        Next
    End Sub

    Private Sub handle_MouseDown(sender As Object, e As MouseEventArgs)
        Dim target As Control = pnlLabel.Controls.Find(sender.Name.Split("|")(1), False)(0)
        undoController.AddItem(target, If(TypeOf target Is ShapeContainer, "lineChanged", "resized"))
        oldLocation = target.Location
        startResize = Cursor.Position
        enlarging = True
        removeAllSelectBorders()
    End Sub

    Private Sub handle_MouseMove(sender As Object, e As MouseEventArgs)
        If Not enlarging Then Return
        Dim position As String = sender.Name.Split("|")(0)
        Dim target As Object = pnlLabel.Controls.Find(sender.Name.Split("|")(1), False)(0)
        Dim delta As Size = Cursor.Position - startResize
        startResize = Cursor.Position
        If TypeOf target Is ShapeContainer Then
            Dim line As LineShape = CType(target.Shapes(0), LineShape)
            If position.Equals("LineLeft") Then line.StartPoint += delta Else line.EndPoint += delta
        Else
            Dim r As Rectangle = target.Bounds
            If position.StartsWith("Left") Then r = Rectangle.FromLTRB(r.Left + delta.Width, r.Top, r.Right, r.Bottom)
            If position.StartsWith("Right") Then r.Width += delta.Width
            If position.EndsWith("Above") Or position.StartsWith("Top") Then r = Rectangle.FromLTRB(r.Left, r.Top + delta.Height, r.Right, r.Bottom)
            If position.EndsWith("Bottom") Or position.StartsWith("Bottom") Then r.Height += delta.Height
            If r.Width < 5 Or r.Height < 5 Then Return
            target.Location = r.Location
            resizeImage(target, r.Width, r.Height)
        End If
        sender.Location += delta
        changed = True
    End Sub

    Private Sub handle_MouseUp(sender As Object, e As MouseEventArgs)
        enlarging = False
        Dim target As Object = pnlLabel.Controls.Find(sender.Name.Split("|")(1), False)(0)
        RemoveDraggingPanels()
        AddDraggingPanels(target)
        reDrawBorders()
        showPosition()
    End Sub
#End Region

#Region "Arranging"
    ''' <summary>
    ''' Lines the selected objects up on the first one's side or centre; a single object goes to
    ''' that side of the label.
    ''' </summary>
    Private Sub AlignObjectsTo(ByVal direction As String, ByVal axis As String)
        If selectedObjects.Count = 0 Then Return
        If selectedObjects.Count = 1 Then
            RemoveDraggingPanels()
            removeAllSelectBorders()
            MoveObject(selectedObjects, direction)
            Return
        End If
        RemoveDraggingPanels()
        removeAllSelectBorders()
        Dim first As Rectangle = objectBounds(selectedObjects(0))
        For Each o As Object In selectedObjects.Skip(1)
            Dim r As Rectangle = objectBounds(o)
            Dim target As Point = r.Location
            Select Case direction
                Case "Top" : target.Y = first.Top
                Case "Bottom" : target.Y = first.Bottom - r.Height
                Case "VerticalCenter" : target.Y = first.Top + (first.Height - r.Height) \ 2
                Case "Left" : target.X = first.Left
                Case "Right" : target.X = first.Right - r.Width
                Case "HorizontalCenter" : target.X = first.Left + (first.Width - r.Width) \ 2
            End Select
            moveTo(o, target)
        Next
        reDrawBorders()
    End Sub

    ''' <summary>
    ''' Moves an object so its bounds start at p, recording the undo step.
    ''' </summary>
    Private Sub moveTo(ByVal o As Object, ByVal p As Point)
        If TypeOf o Is ShapeContainer Then
            undoController.AddItem(o, "lineChanged")
            Dim line As LineShape = CType(o.Shapes(0), LineShape)
            Dim delta As New Size(p.X - objectBounds(o).X, p.Y - objectBounds(o).Y)
            line.StartPoint += delta
            line.EndPoint += delta
        Else
            undoController.AddItem(o, "moved")
            o.Location = p
        End If
        changed = True
    End Sub

    ''' <summary>
    ''' Moves each selected object against the closest object on its left or right.
    ''' </summary>
    Private Sub moveObjectToObjectHorizontal(ByVal direction As String)
        For Each o As Object In selectedObjects
            Dim r As Rectangle = objectBounds(o)
            Dim others = labelObjects().Where(Function(other) Not selectedObjects.Contains(other)).Select(Function(other) objectBounds(other))
            If direction.Equals("Left") Then
                Dim x As Integer = others.Where(Function(b) b.Right <= r.Left).Select(Function(b) b.Right).DefaultIfEmpty(0).Max()
                moveTo(o, New Point(x, r.Y))
            Else
                Dim x As Integer = others.Where(Function(b) b.Left >= r.Right).Select(Function(b) b.Left).DefaultIfEmpty(pnlLabel.Width).Min()
                moveTo(o, New Point(x - r.Width, r.Y))
            End If
        Next
        reDrawBorders()
    End Sub

    Private Sub moveObjectToObjectVertical(ByVal direction As String)
        For Each o As Object In selectedObjects
            Dim r As Rectangle = objectBounds(o)
            Dim others = labelObjects().Where(Function(other) Not selectedObjects.Contains(other)).Select(Function(other) objectBounds(other))
            If direction.Equals("Top") Then
                Dim y As Integer = others.Where(Function(b) b.Bottom <= r.Top).Select(Function(b) b.Bottom).DefaultIfEmpty(0).Max()
                moveTo(o, New Point(r.X, y))
            Else
                Dim y As Integer = others.Where(Function(b) b.Top >= r.Bottom).Select(Function(b) b.Top).DefaultIfEmpty(pnlLabel.Height).Min()
                moveTo(o, New Point(r.X, y - r.Height))
            End If
        Next
        reDrawBorders()
    End Sub

    Private Function sortListOnX(ByVal objectList As List(Of Object), ByVal order As String) As List(Of Object)
        Dim sorted = objectList.OrderBy(Function(o) objectBounds(o).X).ToList()
        If order.Equals("desc") Then sorted.Reverse()
        Return sorted
    End Function

    Private Function sortListOnY(ByVal objectList As List(Of Object), ByVal order As String) As List(Of Object)
        Dim sorted = objectList.OrderBy(Function(o) objectBounds(o).Y).ToList()
        If order.Equals("desc") Then sorted.Reverse()
        Return sorted
    End Function

    ''' <summary>
    ''' Moves the selection a millimetre at a time with the arrow buttons.
    ''' </summary>
    Private Sub nudge(ByVal dx As Integer, ByVal dy As Integer)
        Dim stepSize As Integer = scaler.MilimetersToPixels(1, dpi)
        RemoveDraggingPanels()
        For Each o As Object In selectedObjects
            Dim r As Rectangle = objectBounds(o)
            moveTo(o, New Point(r.X + dx * stepSize, r.Y + dy * stepSize))
        Next
        reDrawBorders()
        selectedObjects.ForEach(AddressOf AddDraggingPanels)
        showPosition()
    End Sub
#End Region

#Region "Fold lines"
    Private Sub drawFoldLines(ByVal fold As String)
        Dim borderwidth As Integer = Math.Max(1, Math.Round(scaler.MilimetersToPixels(1, dpi)) / 4)
        If fold.Equals("Horizontal") Then
            Dim lineWidth As Integer = scaler.MilimetersToPixels(15, dpi)
            drawNonEditableLine("horizontal1", New Point(0, pnlLabel.Height / 2), New Point(lineWidth, pnlLabel.Height / 2), borderwidth)
            drawNonEditableLine("horizontal2", New Point(pnlLabel.Width - lineWidth, pnlLabel.Height / 2), New Point(pnlLabel.Width, pnlLabel.Height / 2), borderwidth)
        Else
            Dim lineWidth As Integer = scaler.MilimetersToPixels(10, dpi)
            drawNonEditableLine("vertical1", New Point(pnlLabel.Width / 2, 0), New Point(pnlLabel.Width / 2, lineWidth), borderwidth)
            drawNonEditableLine("vertical2", New Point(pnlLabel.Width / 2, pnlLabel.Height - lineWidth), New Point(pnlLabel.Width / 2, pnlLabel.Height), borderwidth)
        End If
    End Sub

    Private Sub drawNonEditableLine(ByVal name As String, ByVal startPoint As Point, ByVal endpoint As Point, ByVal borderWidth As Integer)
        Dim shapeContainer As New ShapeContainer With {.Name = name}
        Dim line As New LineShape With {.StartPoint = startPoint, .EndPoint = endpoint, .BorderStyle = DashStyle.Dash, .BorderWidth = borderWidth,
                                        .BorderColor = If(pnlLabel.BackColor.ToArgb = Color.White.ToArgb, Color.Gray, Color.White), .SelectionColor = Color.Transparent}
        line.Parent = shapeContainer
        pnlLabel.Controls.Add(shapeContainer)
        shapeContainer.BringToFront()
    End Sub

    Private Sub RemoveFoldLines(ByVal direction As String)
        For Each name As String In If(direction.Equals("Horizontal"), {"horizontal1", "horizontal2"}, {"vertical1", "vertical2"})
            For Each c As Control In pnlLabel.Controls.Find(name, False)
                pnlLabel.Controls.Remove(c)
            Next
        Next
    End Sub

    Private Sub bringFoldLinesToFront()
        For Each name As String In foldLineNames
            For Each c As Control In pnlLabel.Controls.Find(name, False)
                c.BringToFront()
            Next
        Next
    End Sub
#End Region

#Region "Data"
    ''' <summary>
    ''' Fills the quick link menu with the data columns.
    ''' </summary>
    Private Sub generateMenus()
        tsmiQuickLinkSelector.DropDownItems.Clear()
        tsmiQuickLinkSelector.DropDownItems.Add(NotLinkedToolStripMenuItem)
        If IsNothing(dtsData) OrElse dtsData.Tables.Count = 0 Then Return
        For Each column As DataColumn In dtsData.Tables(0).Columns
            tsmiQuickLinkSelector.DropDownItems.Add(column.ColumnName, Nothing, AddressOf quickLink_Click)
        Next
        datalinked = True
        lblDatabase.Text = connectionType.ToString()
    End Sub

    ''' <summary>
    ''' Links the selected objects to a column: a text shows it, a library image takes the
    ''' character of it, and "not linked" drops the link.
    ''' </summary>
    Private Sub quickLink_Click(sender As Object, e As EventArgs) Handles NotLinkedToolStripMenuItem.Click
        For Each o As Object In selectedObjects
            links.Remove(o.Name)
            If sender Is NotLinkedToolStripMenuItem Then Continue For
            If TypeOf o Is TurnableLabel Then
                dataLinkLogica.addLink(o.Name, New LabelLink With {.text = "{" & sender.Text & "}", .backgroundSetName = "No Set", .textColorSetName = "No Set"}, links)
            ElseIf TypeOf o Is PictureBox AndAlso CStr(o.Tag).Split("|")(2).Equals("Label") Then
                dataLinkLogica.addLink(o.Name, New ImageLink With {.columnName = sender.Text, .startPosition = 0, .nrCharacters = 1, .startAtBegin = True}, links)
            ElseIf TypeOf o Is PictureBox Then
                dataLinkLogica.addLink(o.Name, "{" & sender.Text & "}", links)
            End If
        Next
        tslblLink.Text = sender.Text
        changed = True
        grdData_SelectionChanged(Nothing, Nothing)
    End Sub

    Private Sub grdData_SelectionChanged(sender As Object, e As EventArgs)
        Dim grid As DataGridView = pnlMoveDataGrid.grdData
        If links.Count > 0 And grid.SelectedCells.Count > 0 Then
            dataLinkLogica.doLink(grid, links, pnlLabel, grid.SelectedCells(0).RowIndex, groupObjects, defaultCharacters)
        End If
    End Sub

    Private Sub btnAdvancedLink_Click(sender As Object, e As EventArgs) Handles btnAdvancedLink.Click
        If Not datalinked Or selectedObjects.Count = 0 Then Return
        Dim dialog As New frmAdvancedLinkForColors(dataLinkLogica.getDataColumnNames(pnlMoveDataGrid.grdData))
        If dialog.ShowDialog() = DialogResult.OK Then
            ' A colour link picks the library image of the colour, so it is for pictures only.
            For Each o As PictureBox In selectedObjects.OfType(Of PictureBox)()
                dataLinkLogica.addLink(o.Name, dialog.getLink(), links)
            Next
            changed = True
            grdData_SelectionChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub pnlMoveDataGrid_MouseDown(sender As Object, e As MouseEventArgs)
        sizeRight = e.X > sender.Width - 5
        sizeBottom = e.Y > sender.Height - 5
        gridResise = sizeRight Or sizeBottom
        controlDragging = Not gridResise And e.Y < 20
        oloc = sender.Location
        ocur = Cursor.Position
        appSize = New Point(sender.Width, sender.Height)
        tmrControlDragging.Start()
    End Sub

    Private Sub tmrControlDragging_Tick(sender As Object, e As EventArgs) Handles tmrControlDragging.Tick
        If controlDragging Then
            pnlMoveDataGrid.Location = oloc - ocur + Cursor.Position
        ElseIf gridResise Then
            Dim delta As Size = Cursor.Position - ocur
            pnlMoveDataGrid.Size = New Size(If(sizeRight, appSize.X + delta.Width, appSize.X), If(sizeBottom, appSize.Y + delta.Height, appSize.Y))
        Else
            tmrControlDragging.Stop()
        End If
    End Sub
#End Region

#Region "Buttons"
    Private Sub btnNew_Click(sender As Object, e As EventArgs) Handles btnNew.Click
        If changed AndAlso frmMessagebox.showMessagebox(langList("msgSave"), langList("msgSaveTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then save("")
        Dim dialog As New frmLabelChooserDialog(version)
        If dialog.ShowDialog() = DialogResult.OK Then
            setDefaultCharacter(dialog.getDefaulCharactersOption)
            newLabel(dialog.getLabelCategory, dialog.getLabelSort)
        End If
    End Sub

    Private Sub btnLoad_Click(sender As Object, e As EventArgs) Handles btnLoad.Click
        loadLabel()
    End Sub

    Private Sub btnUndo_Click(sender As Object, e As EventArgs) Handles btnUndo.Click
        If Not undoController.hasItems() Then Return
        RemoveDraggingPanels()
        removeAllSelectBorders()
        selectedObjects.Clear()
        undo()
        undoController.removeCurrent()
        EnableOrDisableControls(False)
        changed = True
    End Sub

    ''' <summary>
    ''' Saves a changed label first, then hands it to the wizard's last step.
    ''' </summary>
    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        If changed Or IsNothing(_path) Then save("")
        If IsNothing(_path) Then Return
        Dim frm As New frmWizardSt4(_path, If(datalinked, dtsData, New DataSet), "2")
        frm.MdiParent = MdiParent
        frm.Tag = "Wizard"
        frm.Show()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Close()
    End Sub

    Private Sub frmLabelEditor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Not changed Or Not Visible Then Return
        Select Case frmMessagebox.showMessagebox(langList("msgSave"), langList("msgSaveTitle"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case DialogResult.Yes : save("")
            Case DialogResult.Cancel : e.Cancel = True
        End Select
    End Sub

    Private Sub btnTurn_Click(sender As Object, e As EventArgs) Handles btnTurnLeft.Click, btnTurnRight.Click, tsmiRotateLeft.Click, tsmiRotateRight.Click
        Dim direction As String = If(sender Is btnTurnLeft Or sender Is tsmiRotateLeft, "Left", "Right")
        RemoveDraggingPanels()
        For Each o As Object In selectedObjects.Where(Function(s) Not TypeOf s Is ShapeContainer)
            undoController.AddItem(o, "turned" & direction)
            turnOneObject(o, direction)
        Next
        reDrawBorders()
        changed = True
    End Sub

    ''' <summary>
    ''' Bold, italic, underline and strike-out switch that style on the selected texts.
    ''' </summary>
    Private Sub btnStyle_Click(sender As Object, e As EventArgs) Handles btnBold.Click, btnItalic.Click, btnUnderline.Click, btnStrikeOut.Click
        Dim style As FontStyle = FontStyle.Bold
        If sender Is btnItalic Then style = FontStyle.Italic
        If sender Is btnUnderline Then style = FontStyle.Underline
        If sender Is btnStrikeOut Then style = FontStyle.Strikeout
        For Each o As TurnableLabel In selectedObjects.OfType(Of TurnableLabel)()
            undoController.AddItem(o, "styleChanged")
            o.Font = New Font(o.Font, o.Font.Style Xor style)
        Next
        changed = True
    End Sub

    Private Sub cboFontFamily_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboFontFamily.SelectedIndexChanged
        For Each o As TurnableLabel In selectedObjects.OfType(Of TurnableLabel)()
            undoController.AddItem(o, "fontChanged")
            o.Font = New Font(cboFontFamily.Text, o.Font.Size, o.Font.Style)
        Next
        changed = True
    End Sub

    Private Sub cboFontSize_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboFontSize.SelectedIndexChanged
        For Each o As TurnableLabel In selectedObjects.OfType(Of TurnableLabel)()
            undoController.AddItem(o, "fontSizeChanged")
            o.Font = New Font(o.Font.FontFamily, CSng(cboFontSize.Text), o.Font.Style)
        Next
        changed = True
    End Sub

    Private Sub btnForeColor_Click(sender As Object, e As EventArgs) Handles btnForeColor.Click
        If dlgForeColor.ShowDialog() <> DialogResult.OK Then Return
        For Each o As TurnableLabel In selectedObjects.OfType(Of TurnableLabel)()
            undoController.AddItem(o, "foreColorChanged")
            o.ForeColor = dlgForeColor.Color
        Next
        changed = True
    End Sub

    Private Sub btnArrow_Click(sender As Object, e As EventArgs) Handles btnLeft.Click, btnRight.Click, btnUp.Click, btnDown.Click
        If sender Is btnLeft Then nudge(-1, 0)
        If sender Is btnRight Then nudge(1, 0)
        If sender Is btnUp Then nudge(0, -1)
        If sender Is btnDown Then nudge(0, 1)
    End Sub

    Private Sub tsmiPosition_Click(sender As Object, e As EventArgs) Handles tsmiTop.Click, tsmiLeft.Click, tsmiRight.Click, tsmiBottom.Click
        RemoveDraggingPanels()
        removeAllSelectBorders()
        MoveObject(selectedObjects, sender.Name.Substring(4))
        changed = True
    End Sub

    Private Sub tsmiCopy_Click(sender As Object, e As EventArgs) Handles tsmiCopy.Click, tsmiCut.Click
        clipboard = selectedObjects.ToList()
        If sender Is tsmiCut Then deleteSelectedObjects()
    End Sub

    ''' <summary>
    ''' Adds copies of the copied objects at the place of the right click.
    ''' </summary>
    Private Sub tsmiPaste_Click(sender As Object, e As EventArgs) Handles tsmiPaste.Click
        If clipboard.Count = 0 Then Return
        Dim origin As Rectangle = objectBounds(clipboard(0))
        For Each o As Object In clipboard
            Dim r As Rectangle = objectBounds(o)
            Dim p As New Point(rightClickPoint.X + r.X - origin.X, rightClickPoint.Y + r.Y - origin.Y)
            If TypeOf o Is TurnableLabel Then
                addTurnableLabel(0, o.Text, o.Font, o.ForeColor, o.BackColor, p, "Label" & tot, o.Width, o.Height, CStr(CInt(o.rotationAngle)), False)
                If o.rotationAngle <> 0 And o.rotationAngle <> 180 Then pnlLabel.Controls("Label" & tot).Size = o.Size
            ElseIf TypeOf o Is PictureBox Then
                addImage(New Bitmap(CType(o.Image, Image)), o.Tag, p, "Image" & tot, o.Width, o.Height, False)
            Else
                Dim line As LineShape = CType(o.Shapes(0), LineShape)
                addLine(line.StartPoint + New Size(p.X - r.X, p.Y - r.Y), line.EndPoint + New Size(p.X - r.X, p.Y - r.Y), "Line" & tot, False, line.BorderWidth, line.BorderColor)
            End If
            tot += 1
        Next
        changed = True
    End Sub

    Private Sub tsmiDelete_Click(sender As Object, e As EventArgs) Handles tsmiDelete.Click
        deleteSelectedObjects()
        changed = True
    End Sub

    ''' <summary>
    ''' In text mode a click puts a text there in the chosen font; otherwise it clears the
    ''' selection.
    ''' </summary>
    Private Sub pnlLabel_MouseDown(sender As Object, e As MouseEventArgs) Handles pnlLabel.MouseDown
        rightClickPoint = e.Location
        If e.Button <> MouseButtons.Left Then Return
        If textInsert Then
            addTurnableLabel(0, "Text", dlgFontChooser.Font, dlgFontChooser.Color, Color.Transparent, e.Location, "Label" & tot, 0, 0, "0", False)
            tot += 1
            textInsert = False
            pnlLabel.Cursor = Cursors.Default
            changed = True
        Else
            RemoveDraggingPanels()
            removeAllSelectBorders()
            selectedObjects.Clear()
            EnableOrDisableControls(False)
        End If
    End Sub

    Private Sub pnlWorkPanel_Click(sender As Object, e As EventArgs) Handles pnlWorkPanel.Click, pnlLabel.Click
        pnlWorkPanel.Focus()
    End Sub

    Private Sub pnlWorkPanel_Paint(sender As Object, e As PaintEventArgs) Handles pnlWorkPanel.Paint
        Dim shadow As Rectangle = pnlLabel.Bounds
        shadow.Offset(4, 4)
        e.Graphics.FillRectangle(Brushes.Gray, shadow)
    End Sub

    Private Sub btn_MouseEnter(sender As Object, e As EventArgs) Handles btnAddBarcode.MouseEnter, btnAddImage.MouseEnter, btnAddLogo.MouseEnter, btnAdvancedLink.MouseEnter, btnAlignHorizontalCenter.MouseEnter, btnAlignLeft.MouseEnter, btnAlignRight.MouseEnter, btnBackColor.MouseEnter, btnBold.MouseEnter, btnDelete.MouseEnter, btnDown.MouseEnter, btnDrawLine.MouseEnter, btnForeColor.MouseEnter, btnGroup.MouseEnter, btnHorizontalFoldLines.MouseEnter, btnImport.MouseEnter, btnItalic.MouseEnter, btnLeft.MouseEnter, btnLoad.MouseEnter, btnNew.MouseEnter, btnRight.MouseEnter, btnSave.MouseEnter, btnSelectAll.MouseEnter, btnShowGrid.MouseEnter, btnStrikeOut.MouseEnter, btnText.MouseEnter, btnToBack.MouseEnter, btnToBottom.MouseEnter, btnToFront.MouseEnter, btnToTop.MouseEnter, btnToVerticalCenter.MouseEnter, btnTurnLeft.MouseEnter, btnTurnRight.MouseEnter, btnUnderline.MouseEnter, btnUndo.MouseEnter, btnUngroup.MouseEnter, btnUp.MouseEnter, btnVerticalFolding.MouseEnter
        sender.ForeColor = Color.White
        tslblStatus.Text = sender.AccessibleDescription
    End Sub

    Private Sub btn_MouseLeave(sender As Object, e As EventArgs) Handles btnAddBarcode.MouseLeave, btnAddImage.MouseLeave, btnAddLogo.MouseLeave, btnAdvancedLink.MouseLeave, btnAlignHorizontalCenter.MouseLeave, btnAlignLeft.MouseLeave, btnAlignRight.MouseLeave, btnBackColor.MouseLeave, btnBold.MouseLeave, btnDelete.MouseLeave, btnDown.MouseLeave, btnDrawLine.MouseLeave, btnForeColor.MouseLeave, btnGroup.MouseLeave, btnHorizontalFoldLines.MouseLeave, btnImport.MouseLeave, btnItalic.MouseLeave, btnLeft.MouseLeave, btnLoad.MouseLeave, btnNew.MouseLeave, btnRight.MouseLeave, btnSave.MouseLeave, btnSelectAll.MouseLeave, btnShowGrid.MouseLeave, btnStrikeOut.MouseLeave, btnText.MouseLeave, btnToBack.MouseLeave, btnToBottom.MouseLeave, btnToFront.MouseLeave, btnToTop.MouseLeave, btnToVerticalCenter.MouseLeave, btnTurnLeft.MouseLeave, btnTurnRight.MouseLeave, btnUnderline.MouseLeave, btnUndo.MouseLeave, btnUngroup.MouseLeave, btnVerticalFolding.MouseLeave
        sender.ForeColor = Color.SteelBlue
        tslblStatus.Text = ""
    End Sub
#End Region

#Region "Move/Resize"
    Private Sub refpositions()
        oloc = Me.Location
        ocur = Cursor.Position
        Me.Refresh()
    End Sub

    Private Sub lblTitle_MouseDown(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseDown
        MoveTmr.Start()
        refpositions()
    End Sub

    Private Sub MoveTmr_Tick(sender As Object, e As EventArgs) Handles MoveTmr.Tick
        Me.Location = oloc - ocur + Cursor.Position
        refpositions()
    End Sub

    Private Sub lblTitle_MouseUp(sender As Object, e As MouseEventArgs) Handles lblTitle.MouseUp
        MoveTmr.Stop()
        refpositions()
    End Sub

    Private Sub pnlResize_MouseDown(sender As Object, e As MouseEventArgs) Handles pnlResize.MouseDown
        RszTmr.Start()
        curPos = Cursor.Position
        appSize = Me.Size
    End Sub

    Private Sub pnlResize_MouseUp(sender As Object, e As MouseEventArgs) Handles pnlResize.MouseUp
        RszTmr.Stop()
        curPos = Cursor.Position
        appSize = Me.Size
    End Sub

    Private Sub RszTmr_Tick(sender As Object, e As EventArgs) Handles RszTmr.Tick
        Me.Size = appSize - curPos + Cursor.Position
        refpositions()
    End Sub

    Private Sub tmrDragging_Tick(sender As Object, e As EventArgs) Handles tmrDragging.Tick
        If Control.MouseButtons = MouseButtons.None Then
            tmrDragging.Stop()
            dragging = False
        End If
    End Sub
#End Region

End Class

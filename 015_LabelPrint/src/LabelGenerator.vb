Imports System.IO
Imports System.Drawing.Printing
Imports System.Xml
Imports System.Linq
Imports System.Drawing.Drawing2D
Imports Microsoft.VisualBasic.PowerPacks


''' <summary>
''' Builds a label from a saved design file on a PictureBox and renders it to a Bitmap, one data row
''' per call of getLabel(index).
''' </summary>
Public Class LabelGenerator

    '#######
    '#Properties
    '#######
    Private connectionType As Constants.Connections
    Private connectionString As String

    Private dtsData As New DataSet
    ''' <summary>
    ''' Maps a link key to a String, ImageLink, Colorlink or LabelLink, as read in loadLabel.
    ''' </summary>
    Private links As New Hashtable
    Private pnlLabel As New PictureBox
    Private util As New Utilities
    Private pnlSize As String
    Private dataLinkLogica As New DataLinkLogica

    '   holds all grouped objects
    Private groupObjects As New Hashtable
    Private nrGroups As Integer = 0

    ''' <summary>
    ''' Resolution the current pixel sizes were made at; Scale converts from it.
    ''' </summary>
    Private oldDpi As Integer
    Private dpi As Integer
    Private VerticalfoldLines As Boolean
    Private HorizontalfoldLines As Boolean
    ''' <summary>
    ''' These names mark the fold lines. drawFoldLines, RemoveFoldLines, loadLabel and
    ''' drawLabelImage all rely on them.
    ''' </summary>
    Private foldLineNames() As String = {"horizontal1", "horizontal2", "vertical1", "vertical2"}

    'gets set when opening label subsequently
    Private defaultCharacters As Boolean = False

    ' subsequently a scaler class is initiated and will be used to scale all controls
    Private scaler As New Scaler

#Region "Public API"
    ''' <summary>
    '''     At instatiation, an xml file is always provided
    ''' </summary>
    ''' <param name="path">The path to the xml that identifies the label to print</param>
    ''' <param name="dtsData">The datasource for the label</param>
    Sub New(ByVal path As String, ByVal dtsData As DataSet)
        ' 96 dpi is used both as the design and the target resolution.
        Me.New(path, dtsData, 96)

    End Sub


    Sub New(ByVal path As String, ByVal dtsdata As DataSet, ByVal dpi As Integer)
        ' dpi is set before loadLabel because loadLabel uses it for line thickness and for the
        ' final conversion.
        setDpi(dpi, dpi)
        loadLabel(path, dtsdata)
    End Sub


    ''' <summary>
    '''     Set the dpi's.
    '''     It is possible to override the read dpi from the label.
    '''     This is usefull for scaling the label to different dpi.
    ''' </summary>
    ''' <param name="dpi">The given dpi with which to multiply the label size</param>
    Public Sub setDpi(ByVal oldDpi As Integer, ByVal dpi As Integer)
        Me.oldDpi = oldDpi
        Me.dpi = dpi
    End Sub

    ''' <summary>
    '''     Since the dtsdata can have more than 1 row, and we render 1 label pre row
    '''     This sub is used to switch labels given a row index
    ''' </summary>
    ''' <param name="index">The row of the dtsdata we want to render in a label</param>
    ''' <returns>
    '''     A bitmap of the label
    ''' </returns>
    Public Function getLabel(ByVal index As Integer) As Bitmap

        ' Without a data set the label is drawn as designed. The index picks the data row for this
        ' label.
        If Not dtsData Is Nothing Then
            dataLinkLogica.generateImage(links, pnlLabel, index, groupObjects, dtsData, defaultCharacters) 'to make label with data first 
        End If

        Return drawLabelImage()

    End Function

    ''' <summary>
    '''     Returns the label, but first the full label is re-scaled to the given dimentions
    ''' </summary>
    ''' <param name="width">Given width in mm</param>
    ''' <param name="height">Given height in mm</param>
    ''' <returns>
    '''     Bitmap of the label
    ''' </returns>
    ''' <remarks>
    '''     To scale the label, the label has to be given datavalues.
    '''     unintialized the label is scaled, but the text will have no height when the label gets resized later.
    '''     if will also distort, since the linkedLabels get not resized
    ''' </remarks>
    Function getLabelOfSize(ByVal width As Integer, ByVal height As Integer) As Bitmap
        ' Rescales pnlLabel in place by one factor, so that it fits width x height mm at dpi and
        ' keeps its proportions.
        Scale(pnlLabel, oldDpi * Math.Min(scaler.MilimetersToPixels(width, dpi) / pnlLabel.Width, scaler.MilimetersToPixels(height, dpi) / pnlLabel.Height))
        Return drawLabelImage()
    End Function

    ''' <summary>
    '''     Returns the label as it is currently drawn, without binding new data
    ''' </summary>
    ''' <returns>
    '''     A bitmap of the label
    ''' </returns>
    Public Function getLabel() As Bitmap
        Return drawLabelImage()
    End Function

    ''' <summary>
    '''     Here the data gets bound with the label
    '''         Sets the data to the linkers
    '''         Actives the label for further use
    '''         Draws the label
    ''' </summary>
    ''' <remarks>
    '''     At the loadLabel the image is loaded with the dpi at which the label is designed with
    '''     In this function the content-data is bound to the label
    '''     in this sub the scaling is done, according to the dpi
    '''     This is not done at the construction of the label, but every time a new label is procured
    ''' </remarks>
    Public Function loadLabel(ByVal path As String, ByVal dtsDAta As DataSet) As PictureBox
        'first we load the labeldesign
        Dim dsg As DataSetGenerator = New DataSetGenerator
        Dim ds As New XmlDocument
        ds.Load(path)

        ' The colour attribute holds an ARGB integer.
        pnlLabel.BackColor = Drawing.Color.FromArgb(ds.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("color").Value)

        If pnlLabel.Controls.Count > 0 Then 'there are things added allready
            pnlLabel.Controls.Clear()
        End If
        links.Clear()
        groupObjects.Clear()
        pnlLabel.BorderStyle = BorderStyle.FixedSingle

        'We read the type of paper the label is designded for
        'this can be either an existing type (labelType.xml from program files)
        'or a custom page(a label designed for a custom page stored in personal\ALP\Pages]
        Dim category As String = ds.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("category").Value
        Dim type As String = ds.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("type").Value

        '1is to check if there is a default characterset, older versions didnt save them
        Try
            ' A missing DefaultCharacters element gives a Nothing node and a
            ' NullReferenceException. Text that is not a Boolean gives a FormatException. Both end
            ' up as False.
            defaultCharacters = Boolean.Parse(ds.GetElementsByTagName("DefaultCharacters")(0).InnerText)
        Catch ex As Exception
            defaultCharacters = False
        End Try

        Dim labelWidth As Integer
        Dim labelHeigth As Integer
        Dim orientation As String

        '2We read the size and orientation of the page
        If category.Equals("Custom Pages") Then
            ' Custom pages are read from the user's Documents folder, one xml per page type. The
            ' element name "heigth" has to match the stored files.
            labelWidth = util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\pages\" & type & ".xml", "//page/labeltype/width")
            labelHeigth = util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\pages\" & type & ".xml", "//page/labeltype/heigth")
            orientation = util.readXmlValue(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP\pages\" & type & ".xml", "//page/labeltype/orientation")
        Else
            labelWidth = util.readXmlValue(Application.StartupPath & "\Resources\labelProperties.xml", "//labels/category[@name = '" & category & "']/label[@name = '" & type & "']/format/width")
            labelHeigth = util.readXmlValue(Application.StartupPath & "\Resources\labelProperties.xml", "//labels/category[@name = '" & category & "']/label[@name = '" & type & "']/format/heigth")
            orientation = util.readXmlValue(Application.StartupPath & "\Resources\labelProperties.xml", "//labels/category[@name = '" & category & "']//label[@name='" & type & "']/format/orientation")
        End If

        'the sizes are in mm, they get multiplied with the dpi in initScale
        If orientation.Equals("Normal") Then 'we set landscape or Portret
            pnlLabel.Width = labelWidth
            pnlLabel.Height = labelHeigth
        Else
            pnlLabel.Width = labelHeigth
            pnlLabel.Height = labelWidth
        End If

        '3We link the data
        Me.dtsData = dtsDAta
        Dim dataLinks As XmlElement = CType(ds.GetElementsByTagName("DataLink")(0), XmlElement)
        For Each linkNode As XmlElement In dataLinks.ChildNodes

            Dim key As String = linkNode.GetElementsByTagName("Key")(0).InnerText
            Dim value As XmlElement = CType(linkNode.GetElementsByTagName("Value")(0), XmlElement)
            ' The link type is taken from the first attribute of the Value node, whatever its
            ' name. An unknown type adds no link and is passed over without error.
            Select Case value.Attributes(0).Value
                Case "String"
                    links.Add(key, value.InnerText)

                Case "ImageLink"
                    Dim imageLink As New ImageLink
                    ' The child nodes are read by position. The file must keep the order start
                    ' position, character count, start-at-begin flag, column name.
                    imageLink.startPosition = Integer.Parse(value.ChildNodes(0).InnerText)
                    imageLink.nrCharacters = Integer.Parse(value.ChildNodes(1).InnerText)
                    imageLink.startAtBegin = Boolean.Parse(value.ChildNodes(2).InnerText)
                    imageLink.columnName = value.ChildNodes(3).InnerText
                    links.Add(key, imageLink)

                Case "ColorLink"
                    Dim colorLink As New Colorlink
                    colorLink.columnName = value.ChildNodes(0).InnerText
                    colorLink.colorSetName = value.ChildNodes(1).InnerText

                    ' "Custom" reads the colours stored inline and "No Set" leaves the link
                    ' without a set. Any other name is loaded through util.loadColors.
                    If colorLink.colorSetName.Equals("Custom") Then
                        ' if it is a custom colorSet then we have to read the node
                        Dim colors As New Hashtable
                        For Each node As XmlElement In value.GetElementsByTagName("ColorSet")(0).ChildNodes
                            ' A colour key listed twice makes Hashtable.Add throw.
                            colors.Add(node.ChildNodes(0).InnerText, node.ChildNodes(1).InnerText)
                        Next
                        colorLink.setColorset(colors)
                    Else
                        If Not colorLink.colorSetName.Equals("No Set") Then
                            colorLink.setColorset(util.loadColors(colorLink.colorSetName))
                        End If
                    End If

                    links.Add(key, colorLink)

                Case "LabelLink"
                    Dim labelLink As LabelLink = New LabelLink
                    labelLink.text = value.ChildNodes(0).InnerText 'the text from the label
                    labelLink.backgroundSetName = value.ChildNodes(1).InnerText
                    labelLink.textColorSetName = value.ChildNodes(2).InnerText

                    'we have to parse the custom backgroundset
                    If labelLink.backgroundSetName.Equals("Custom") Then
                        Dim colors As New Hashtable
                        For Each node As XmlElement In value.GetElementsByTagName("BackgroundColorSet")(0).ChildNodes
                            colors.Add(node.ChildNodes(0).InnerText, node.ChildNodes(1).InnerText)
                        Next
                        labelLink.replaceBackgroundset(colors)
                    Else
                        If Not labelLink.backgroundSetName.Equals("No Set") Then
                            labelLink.replaceBackgroundset(util.loadColors(labelLink.backgroundSetName))
                        End If
                    End If

                    If labelLink.textColorSetName.Equals("Custom") Then
                        Dim colors As New Hashtable
                        For Each node As XmlElement In value.GetElementsByTagName("ForegroundColorSet")(0).ChildNodes
                            colors.Add(node.ChildNodes(0).InnerText, node.ChildNodes(1).InnerText)
                        Next
                        labelLink.replaceForegroundset(colors)
                    Else
                        If Not labelLink.textColorSetName.Equals("No Set") Then
                            labelLink.replaceForegroundset(util.loadColors(labelLink.textColorSetName))
                        End If
                    End If
                    links.Add(key, labelLink)
            End Select
        Next

        '4We set the items on the label
        Dim itemList As XmlElement = CType(ds.GetElementsByTagName("Controls")(0), XmlElement)

        For Each item As XmlElement In itemList.ChildNodes

            ' Items without child nodes carry no data and are skipped.
            If item.HasChildNodes Then
                Select Case item.Attributes.GetNamedItem("Type").Value
                    Case "Label"

                        Dim text As String = item.GetElementsByTagName("Text")(0).InnerText
                        Dim font As Font = DeserializeFontObject(item.GetElementsByTagName("Font")(0).FirstChild.InnerText)
                        Dim forecolor As Drawing.Color = Drawing.Color.FromArgb(item.GetElementsByTagName("Color")(0).InnerText)
                        Dim backColor As Drawing.Color = Drawing.Color.FromArgb(item.GetElementsByTagName("BackColor")(0).InnerText)
                        ' The coordinate strings are converted to Integer implicitly, so text that
                        ' is not numeric throws an InvalidCastException.
                        Dim location As Point = New Point(item.GetElementsByTagName("Location")(0).ChildNodes(0).InnerText, item.GetElementsByTagName("Location")(0).ChildNodes(1).InnerText)
                        Dim name As String = item.GetElementsByTagName("Name")(0).InnerText
                        Dim rotation As Integer = item.GetElementsByTagName("Rotation")(0).ChildNodes(0).InnerText
                        Dim width As Integer
                        Dim heigth As Integer
                        ' For 90 and 270 degrees width and height are read crossed.
                        ' addTurnableLabel swaps them back for any angle other than 0 and 180, so
                        ' for these two angles the control ends with size child 0 as width and
                        ' child 1 as height.
                        If rotation = 90 Or rotation = 270 Then
                            width = item.GetElementsByTagName("size")(0).ChildNodes(1).InnerText 'is swiched to have correct links, the width and heigth point to the etire page
                            heigth = item.GetElementsByTagName("size")(0).ChildNodes(0).InnerText
                        Else
                            width = item.GetElementsByTagName("size")(0).ChildNodes(0).InnerText
                            heigth = item.GetElementsByTagName("size")(0).ChildNodes(1).InnerText
                        End If

                        'We sent rotation as Integer to the addTurnableLabel because they chose to handle it
                        '   0 : direct width and Heigth
                        '   0| is for the rotation of the webLabel
                        addTurnableLabel(0, text, font, forecolor, backColor, location, name, width, heigth, rotation) 'lines are not supported anymore(v2.3) so send 0

                    Case "Picturebox"
                        'We retreive the data for the image
                        Dim name As String = item.GetElementsByTagName("Name")(0).InnerText
                        Dim tag As String = item.GetElementsByTagName("Tag")(0).InnerText
                        Dim location As Point = New Point(item.GetElementsByTagName("Location")(0).ChildNodes(0).InnerText, item.GetElementsByTagName("Location")(0).ChildNodes(1).InnerText)
                        Dim img As Bitmap = Nothing
                        Dim width As Double
                        Dim heigth As Double

                        'We distinguis the type image using the content attribute, the tag can be also of type barcode when it's tag doenst represent a barcode just yet
                        Select Case item.Attributes.GetNamedItem("Content").Value
                            Case "barcode"
                                ' The tag is a "|"-separated string whose field 2 names the kind:
                                ' "barcode", "QR" or anything else for a picture. addImage and
                                ' resizeImage rebuild the image from it, so every picture tag
                                ' needs at least three fields, and barcode and QR tags need four.
                                img = util.makeBarcode(tag.Split("|")(3), tag.Split("|")(0), tag.Split("|")(1))

                            Case "QR"
                                Dim tmp As String = tag.Split("|")(0)
                                ' For QR codes field 0 holds three comma-separated values.
                                img = util.makeQR(tag.Split("|")(3), tmp.Split(",")(0), tmp.Split(",")(1), tmp.Split(",")(2), tag.Split("|")(1))

                            Case Else
                                img = util.generateBitmapFromLocation(tag.Split("|")(0), tag.Split("|")(1))

                        End Select

                        ' The sizes are Doubles but addImage takes Integers, so they are rounded
                        ' on the call, e.g. 12.5 becomes 12 and 13.5 becomes 14.
                        width = util.parseBelgianDouble(item.GetElementsByTagName("size")(0).ChildNodes(0).InnerText)
                        heigth = util.parseBelgianDouble(item.GetElementsByTagName("size")(0).ChildNodes(1).InnerText)

                        'We create a picturebox
                        addImage(img, tag, location, name, width, heigth)

                        'remember we draw the lines seperately from the lineshape object
                    Case "Line"
                        Dim name As String = item.GetElementsByTagName("Name")(0).InnerText
                        ' The four fold line names are skipped here because fold lines are rebuilt
                        ' from the Label attributes further down.
                        If Not (name.Equals("horizontal1") Or name.Equals("horizontal2") Or name.Equals("vertical1") Or name.Equals("vertical2")) Then
                            Dim startPoint As New Point(item.GetElementsByTagName("Startpoint")(0).ChildNodes(0).InnerText, item.GetElementsByTagName("Startpoint")(0).ChildNodes(1).InnerText)
                            Dim endPoint As New Point(item.GetElementsByTagName("EndPoint")(0).ChildNodes(0).InnerText, item.GetElementsByTagName("EndPoint")(0).ChildNodes(1).InnerText)
                            ' Thickness is converted to pixels here because initScale moves the
                            ' line end points but leaves BorderWidth untouched.
                            Dim thickness As Integer = Math.Round(scaler.MilimetersToPixels(item.GetElementsByTagName("thickness")(0).ChildNodes(0).InnerText, dpi))
                            Dim lineColor As Color = Color.FromArgb(item.GetElementsByTagName("color")(0).ChildNodes(0).InnerText)
                            addLine(startPoint, endPoint, name, False, thickness, lineColor)
                        End If

                        'The reason why this is done seperately is because all the other controls have an absolute value for location.
                        '   This value is independent from the dpi. The values for the location are always written in mm.
                        ' BUT!, the linebegins and ends are paths and are given in absolute pixel-values, so they have to be converted again.

                End Select
            End If
        Next

        '5We add the adding of the controls obj in a group
        Dim groupInfo As XmlElement = CType(ds.GetElementsByTagName("GroupInfo")(0), XmlElement)
        nrGroups = Integer.Parse(groupInfo.GetElementsByTagName("GroupCount")(0).InnerText)

        ' fill the group dictionary
        For Each groupItem As XmlElement In groupInfo.GetElementsByTagName("GroupCollection")(0).ChildNodes

            ' The named control must exist on the panel, otherwise indexing the empty result
            ' throws. The control itself is the key, so a control listed twice makes Add throw.
            Dim control As Object = pnlLabel.Controls.Find(groupItem.GetElementsByTagName("Name")(0).InnerText, True)(0) ' name of control


            Dim groupNr As String = groupItem.GetElementsByTagName("Group")(0).InnerText ' name of group
            groupObjects.Add(control, groupNr)
        Next


        ' this is to kill all four fold lines
        HorizontalfoldLines = False
        VerticalfoldLines = False

        If ds.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("HorizontalFoldLines").Value.Equals("True") Then
            enableFoldLines("Horizontal")
        End If

        If ds.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("VerticalFoldLines").Value.Equals("True") Then
            enableFoldLines("Vertical")
        End If

        'At instatiation of this class, the label is scaled to the given dpi when provided
        'Since we work with the average paper sizes in mm we can easilly provide dpi
        initScale()

        Return pnlLabel
    End Function

    ''' <summary>
    '''     FoldLines, or VoudtPrinten, or foutafdruk, are lines that help in situtations where the paper has to be folded after printing
    ''' </summary>
    ''' <param name="direction"></param>
    ''' <remarks></remarks>
    Public Sub enableFoldLines(ByVal direction As String)
        ' Each call toggles the lines for that direction. Any direction other than "Vertical" is
        ' treated as horizontal.
        If direction.Equals("Vertical") Then
            If Not VerticalfoldLines Then
                VerticalfoldLines = True
                drawFoldLines("Vertical")
            Else
                VerticalfoldLines = False
                RemoveFoldLines("Vertical")
            End If
        Else
            If Not HorizontalfoldLines Then
                HorizontalfoldLines = True
                drawFoldLines("Horizontal")

            Else
                HorizontalfoldLines = False
                RemoveFoldLines("Horizontal")
            End If
        End If

    End Sub

    ''' <summary>
    '''     This sub is usefulll when the labelcontent gets changed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub redrawFoldLines()
        If HorizontalfoldLines Then
            RemoveFoldLines("Horizontal")
            drawFoldLines("Horizontal")
        End If

        If VerticalfoldLines Then
            RemoveFoldLines("Vertical")
            drawFoldLines("Vertical")
        End If
    End Sub

#End Region


#Region "Private Design API"
    ''' <summary>
    '''     Removes the fold lines
    ''' </summary>
    Private Sub RemoveFoldLines(ByVal direction As String)
        ' Find(...)(0) throws when the lines are absent, so this is only called when the matching
        ' flag says they were drawn.
        Select Case direction
            Case "Horizontal"
                pnlLabel.Controls.Remove(pnlLabel.Controls.Find("horizontal1", True)(0))
                pnlLabel.Controls.Remove(pnlLabel.Controls.Find("horizontal2", True)(0))
            Case "Vertical"
                pnlLabel.Controls.Remove(pnlLabel.Controls.Find("vertical1", True)(0))
                pnlLabel.Controls.Remove(pnlLabel.Controls.Find("vertical2", True)(0))
        End Select

    End Sub
    ''' <summary>
    '''     Draws the Fold lines
    ''' </summary>
    Private Sub drawFoldLines(ByVal fold As String)

        ' This local Scaler shadows the field of the same name.
        Dim scaler As New Scaler

        ' The pixel width of 1 mm is rounded first and then divided by 4. For example, 11.8 px
        ' rounds to 12 and gives a dash width of 3.
        Dim borderwidth As Integer = Math.Round(scaler.MilimetersToPixels(1, dpi)) / 4

        Select Case fold
            Case "Horizontal"
                ' Horizontal marks are 15 mm long, one from each side edge at half height.
                ' Vertical marks are 10 mm long, from the top and bottom edges at half width.
                Dim lineWidth As Double = scaler.MilimetersToPixels(15, dpi)
                drawNonEditableLine("horizontal1", New Point(0, pnlLabel.Height / 2), New Point(lineWidth, pnlLabel.Height / 2), borderwidth)
                drawNonEditableLine("horizontal2", New Point(pnlLabel.Width - lineWidth, pnlLabel.Height / 2), New Point(pnlLabel.Width, pnlLabel.Height / 2), borderwidth)

            Case "Vertical"
                Dim lineWidth As Double = scaler.MilimetersToPixels(10, dpi)
                drawNonEditableLine("vertical1", New Point(pnlLabel.Width / 2, 0), New Point(pnlLabel.Width / 2, lineWidth), borderwidth)
                drawNonEditableLine("vertical2", New Point(pnlLabel.Width / 2, pnlLabel.Height - lineWidth), New Point(pnlLabel.Width / 2, pnlLabel.Height), borderwidth)
        End Select

    End Sub

    ''' <summary>
    '''     Draw a non editable line
    ''' </summary>
    ''' <param name="name">The name to identify the line and show the user</param>
    ''' <param name="startPoint">The starting point on the screen</param>
    ''' <param name="endpoint">The ending point on the screen</param>
    ''' <param name="BorderWidth">The border width with which it will be drawn</param>
    Private Sub drawNonEditableLine(ByVal name As String, ByVal startPoint As Point, ByVal endpoint As Point, ByVal BorderWidth As Integer)

        Dim shapeContainer As New ShapeContainer
        Dim myLineectangle1 As New LineShape
        myLineectangle1.StartPoint = startPoint
        myLineectangle1.EndPoint = endpoint
        myLineectangle1.Parent = shapeContainer
        myLineectangle1.BorderStyle = System.Drawing.Drawing2D.DashStyle.Dash
        myLineectangle1.BorderWidth = BorderWidth
        ' Dashes are gray on a white background and white on any other colour.
        Select Case pnlLabel.BackColor.ToArgb
            Case Color.White.ToArgb
                myLineectangle1.BorderColor = Color.Gray
            Case Else
                myLineectangle1.BorderColor = Color.White
        End Select

        myLineectangle1.SelectionColor = Color.Transparent
        myLineectangle1.SendToBack()
        pnlLabel.Controls.Add(shapeContainer)

        With shapeContainer
            ' The container size is taken from the point difference, so a horizontal line gives a
            ' height of 0 and a vertical line a width of 0.
            .Width = myLineectangle1.EndPoint.X - myLineectangle1.StartPoint.X
            .Height = myLineectangle1.EndPoint.Y - myLineectangle1.StartPoint.Y
            .Name = name
        End With

    End Sub

    ''' <summary>
    '''     Adds a turnableLabel control to the labelcontainer
    ''' </summary>
    ''' <param name="lines">The amount of lines the textbox will span</param>
    ''' <param name="text">The text to write on the label</param>
    ''' <param name="font">The font for the label</param>
    ''' <param name="forecolor">The foreground color</param>
    ''' <param name="backColor">The color of the background</param>
    ''' <param name="location">The top-left point at which the label starts</param>
    ''' <param name="name">The name for the component, this will be needed for the linking</param>
    ''' <param name="heigth">Optional parameter to set the size of the textBox</param>
    ''' <param name="width">Optional parameter to set the size of the textBox</param>
    ''' <remarks>
    '''     Width and heigth will be used to resize a textLabel that represents an absolute textValue
    ''' </remarks>
    Private Sub addTurnableLabel(ByVal lines As Integer, ByVal text As String, ByVal font As Drawing.Font, ByVal forecolor As Drawing.Color, ByVal backColor As Drawing.Color, ByVal location As Drawing.Point, ByVal name As String, ByVal width As Integer, ByVal heigth As Integer, ByVal rotation As String)
        Dim label As New TurnableLabel

        With label
            ' rotation string is like [rotation angle as string]|[name]|[lines]|
            '   string since they didnt force to use integers
            '   we need name to link the webcontrol with the textcontroll
            ' 0 is for the rotation of the webLabel
            If rotation = Nothing Then
                .rotationAngle = 0
                ' AccessibleDescription is kept as "angle|name|lines". drawLabelImage and Scale
                ' read the angle back from field 0.
                .AccessibleDescription = "0|" & name & "|" & lines
            Else
                .rotationAngle = rotation
                .AccessibleDescription = rotation & "|" & name & "|" & lines
            End If

            .TextDirection = TurnableLabel.Direction.Clockwise
            .TextOrientation = TurnableLabel.Orientation.Rotate
            .Font = font
            ' Height is multiplied by the line count first, but the width and heigth below replace
            ' it whenever both are non-zero.
            If lines <> 0 Then .Height *= lines

            If width <> 0 And heigth <> 0 Then
                .Width = width
                .Height = heigth
            End If
            If Not rotation = Nothing Then
                ' Every angle other than "0" and "180" swaps width and height, not only 90 and
                ' 270.
                If Not rotation.Equals("0") And Not rotation.Equals("180") Then
                    Dim tmp As Integer = .Width
                    Dim tmp2 As Integer = .Height
                    .Height = tmp
                    .Width = tmp2
                End If
            End If

            .ForeColor = forecolor
            .BackColor = backColor
            .Location = location
            .Text = text
            .Name = name
            ' DPI is copied when the label is created, so a later setDpi does not reach labels
            ' already on the panel.
            .DPI = dpi
        End With

        pnlLabel.Controls.Add(label)

    End Sub

    ''' <summary>
    '''     Adds a picturebox to the label control
    ''' </summary>
    ''' <param name="b">The image to be added</param>
    ''' <param name="tag">The tag that identifies the image and provides info on WHAT (barcode(with type))</param>
    ''' <param name="p">The location</param>
    ''' <param name="name">The name of the image</param>
    ''' <param name="width">The desired width of the image</param>
    ''' <param name="heigth">The desired heigth of the image</param>
    Private Sub addImage(ByVal b As Bitmap, ByVal tag As String, ByVal p As Drawing.Point, ByVal name As String, ByVal width As Integer, ByVal heigth As Integer)

        Dim parts() As String = tag.Split("|")

        ' we sets the picturebox
        Dim picbox As New PictureBox

        Dim image As Bitmap

        ' The tag is stored on the picture box too, because resizeImage rebuilds the image from it
        ' at every new size.
        If parts(2).Equals("barcode") Then
            image = util.sizeBarCode(tag, width, heigth)
        ElseIf parts(2).Equals("QR") Then
            image = util.resize(util.makeQR(parts(3), parts(0).Split(",")(0), parts(0).Split(",")(1), parts(0).Split(",")(2), parts(1)), width, heigth)
        Else
            image = util.sizeBmpTo(tag, width, heigth)
        End If

        ' we set the parameters
        With picbox
            .Image = image
            .Name = name
            .Tag = tag
            .Location = p
            ' With AutoSize the box is sized to its image, so changing its size means replacing
            ' the image, as resizeImage does.
            .SizeMode = PictureBoxSizeMode.AutoSize
        End With
        pnlLabel.Controls.Add(picbox)

    End Sub

    ''' <summary>
    '''     Deserializes the given string
    '''     This string is a serialization from a font
    ''' </summary>
    ''' <param name="fnt">The given string to deserialize</param>
    ''' <returns>The deserialized font</returns>
    Private Function DeserializeFontObject(ByVal fnt As String) As System.Drawing.Font
        Dim ser As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ser.Binder = New FontOnlyBinder
        Using strm As New IO.MemoryStream(Convert.FromBase64String(fnt))
            ' The binder limits deserialization to the five type names a Font is built from. Any
            ' other type name in the stream makes Deserialize throw a SerializationException
            ' instead of creating an object.
            Return ser.Deserialize(strm)
        End Using
    End Function

    ''' <summary>
    '''     Only lets through the types a serialized font is made of
    ''' </summary>
    Friend Class FontOnlyBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Only the type name is matched. assemblyName is not consulted, so the listed types bind
        ''' whatever assembly the stream names.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As System.Type
            Select Case typeName
                Case "System.Drawing.Font"
                    Return GetType(System.Drawing.Font)
                Case "System.Drawing.FontStyle"
                    Return GetType(System.Drawing.FontStyle)
                Case "System.Drawing.GraphicsUnit"
                    Return GetType(System.Drawing.GraphicsUnit)
                Case "System.String"
                    Return GetType(String)
                Case "System.Single"
                    Return GetType(Single)
            End Select
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in font data: " & typeName)
        End Function
    End Class


    ''' <summary>
    '''     Draws a line control
    '''     It is invisible on the screen, but will be drawn while editing and printing
    '''     It is not connectable to the data
    ''' </summary>
    ''' <param name="name">Name used to identify the control</param>
    ''' <param name="startPoint">The location where to put the startPoint of the line</param>
    ''' <param name="endPoint">The location where to put the endPoint of the line</param>
    ''' <param name="name"></param>
    ''' <param name="undo"></param>
    Private Sub addLine(ByVal startPoint As Point, ByVal endPoint As Point, ByVal name As String, ByVal undo As Boolean, ByVal thickness As Integer, ByVal lineColor As Color)

        Dim shapeContainer As New ShapeContainer
        Dim myLine As New LineShape
        myLine.StartPoint = startPoint
        myLine.EndPoint = endPoint
        myLine.Parent = shapeContainer
        myLine.SelectionColor = Color.Transparent
        myLine.BorderWidth = thickness
        myLine.BorderColor = lineColor

        With shapeContainer
            .Width = myLine.EndPoint.X - myLine.StartPoint.X
            .Height = myLine.EndPoint.Y - myLine.StartPoint.Y
            .Name = name
        End With
        pnlLabel.Controls.Add(shapeContainer)

    End Sub

    ''' <summary>
    '''     Draw the label on a designated bitmap and returns it
    ''' </summary>
    Private Function drawLabelImage() As Bitmap
        ' The bitmap takes the panel's pixel size, which initScale has already converted to dpi.
        Dim bmp As New System.Drawing.Bitmap(CInt(pnlLabel.Width), CInt(pnlLabel.Height))
        Dim g As Graphics = Graphics.FromImage(bmp)
        g.Clear(pnlLabel.BackColor)

        ' Fold lines are painted first so every other control is drawn over them. The
        ' ShapeContainer branch below skips these names so they are not drawn twice.
        For foldlinecount As Integer = 0 To 3
            Dim controls As Control() = pnlLabel.Controls.Find(foldLineNames(foldlinecount), True)
            If controls.Count > 0 Then
                Dim shapeContainer As ShapeContainer = controls(0)
                ' Each ShapeContainer is expected to hold one LineShape, and the first shape is
                ' taken as the line.
                Dim myline As LineShape = CType(shapeContainer.Shapes.Cast(Of Object)().ElementAtOrDefault(0), LineShape)
                Dim mypen As New Pen(myline.BorderColor, myline.BorderWidth)
                mypen.DashStyle = myline.BorderStyle
                g.DrawLine(mypen, myline.StartPoint, myline.EndPoint)
                mypen.Dispose()
            End If
        Next

        ' Controls are painted in collection order, so a later control covers an earlier one where
        ' they overlap.
        For Each c As Object In pnlLabel.Controls
            If TypeOf (c) Is PictureBox Then 'image control
                Dim labelImage As PictureBox = CType(c, PictureBox)
                'we draw the image
                If Not labelImage.Image Is Nothing Then
                    g.DrawImage(labelImage.Image, New Point(labelImage.Location.X, labelImage.Location.Y))
                End If

            ElseIf TypeOf (c) Is TurnableLabel Then 'string control
                Dim l As TurnableLabel = CType(c, TurnableLabel)

                'we make our font instance to avoid getting a bitmap extremly small!
                Dim oldFont As System.Drawing.Font = l.Font
                l.Font = New System.Drawing.Font(l.Font.FontFamily.Name, l.Font.Size, l.Font.Style)
                oldFont.Dispose()
                ' The first field of AccessibleDescription holds the rotation angle written by
                ' addTurnableLabel. An empty field counts as 0.
                Dim s As String = l.AccessibleDescription.Split("|")(0)
                If s = Nothing Then
                    l.rotationAngle = 0
                Else
                    l.rotationAngle = s
                End If


                l.TextDirection = TurnableLabel.Direction.Clockwise
                l.TextOrientation = TurnableLabel.Orientation.Rotate
                Dim img As Bitmap = l.DrawAsImage
                g.DrawImage(img, l.Location)
                img.Dispose()

            ElseIf TypeOf (c) Is ShapeContainer Then
                Dim shapeContainer As ShapeContainer = c
                If Not foldLineNames.Contains(c.Name) Then
                    Dim myline As LineShape = CType(shapeContainer.Shapes.Cast(Of Object)().ElementAtOrDefault(0), LineShape)
                    Dim mypen As New Pen(myline.BorderColor, myline.BorderWidth)
                    mypen.DashStyle = myline.BorderStyle
                    g.DrawLine(mypen, myline.StartPoint, myline.EndPoint)
                    mypen.Dispose()
                End If
            End If
        Next

        ' Stamping the resolution lets a printer map the pixels back to the label's physical size.
        bmp.SetResolution(dpi, dpi)
        g.Dispose()
        Return bmp


    End Function

#End Region

#Region "ScalingStuff"
    Private Sub scaleLabel(ByVal label As PictureBox)
        label = Scale(label, dpi)
    End Sub

    ''' <summary>
    '''     Scales the label to fit exactly the given dpi
    ''' </summary>
    ''' <param name="label">label</param>
    ''' <param name="dpi">The dpi</param>
    ''' <returns></returns>
    Public Function Scale(ByVal label As PictureBox, ByVal dpi As Double) As Object
        Dim scaler As New Scaler

        'First we transform the dimentions in pixels to mm
        Dim width As Double = scaler.PixelsToMilimeters(label.Width, oldDpi)
        Dim heigth As Double = scaler.PixelsToMilimeters(label.Height, oldDpi)

        'Then we transform the dimentions to pixels to the given dpi
        label.Width = scaler.MilimetersToPixels(width, dpi)
        label.Height = scaler.MilimetersToPixels(heigth, dpi)

        ' retrieve and convert all the control data
        For Each controle As Control In label.Controls
            If TypeOf (controle) Is ShapeContainer Then
                Dim sc As ShapeContainer = CType(controle, ShapeContainer)
                Dim myline As LineShape = CType(sc.Shapes.Cast(Of Object)().ElementAtOrDefault(0), LineShape)

                ' then we get all locations to mm
                Dim startX As Double = scaler.PixelsToMilimeters(myline.StartPoint.X, oldDpi)
                Dim startY As Double = scaler.PixelsToMilimeters(myline.StartPoint.Y, oldDpi)
                Dim endX As Double = scaler.PixelsToMilimeters(myline.EndPoint.X, oldDpi)
                Dim endY As Double = scaler.PixelsToMilimeters(myline.EndPoint.Y, oldDpi)

                ' size line
                Dim thickness As Double = scaler.PixelsToMilimeters(myline.BorderWidth, oldDpi)
                myline.BorderWidth = Math.Round(scaler.MilimetersToPixels(thickness, dpi))

                ' reset location of line
                myline.StartPoint = New Point(scaler.MilimetersToPixels(startX, dpi), scaler.MilimetersToPixels(startY, dpi))
                myline.EndPoint = New Point(scaler.MilimetersToPixels(endX, dpi), scaler.MilimetersToPixels(endY, dpi))

            Else
                ' then we get the height and width
                width = scaler.PixelsToMilimeters(controle.Width, oldDpi)
                heigth = scaler.PixelsToMilimeters(controle.Height, oldDpi)
                controle.Location = New Point(scaler.MilimetersToPixels(scaler.PixelsToMilimeters(controle.Location.X, oldDpi), dpi), scaler.MilimetersToPixels(scaler.PixelsToMilimeters(controle.Location.Y, oldDpi), dpi))

                ' if image, resize image
                If TypeOf (controle) Is PictureBox Then
                    resizeImage(controle, scaler.MilimetersToPixels(width, dpi), scaler.MilimetersToPixels(heigth, dpi))
                ElseIf TypeOf (controle) Is TurnableLabel Then
                    Dim l As TurnableLabel = CType(controle, TurnableLabel)
                    Dim s As String = l.AccessibleDescription.Split("|")(0)
                    If s = Nothing Then
                        l.rotationAngle = 0
                    Else
                        l.rotationAngle = s
                    End If
                    l.TextDirection = TurnableLabel.Direction.Clockwise
                    l.TextOrientation = TurnableLabel.Orientation.Rotate
                    l.Width = scaler.MilimetersToPixels(width, dpi)
                    l.Height = scaler.MilimetersToPixels(heigth, dpi)
                Else
                    ' else we just resize
                    controle.Width = scaler.MilimetersToPixels(width, dpi)
                    controle.Height = scaler.MilimetersToPixels(heigth, dpi)
                End If


            End If


        Next

        ' because we resized the label, must redraw the lines
        redrawFoldLines()
        Return label
    End Function

    ''' <summary>
    ''' Converts the panel and every control from millimetres to pixels at dpi, in place. It assumes
    ''' every value is still in millimetres, so a second call would convert the pixel values again.
    ''' It is only run at the end of loadLabel.
    ''' </summary>
    Private Sub initScale()
        ' first we the retrieve the height/width in mm
        Dim width As Double = pnlLabel.Width
        Dim height As Double = pnlLabel.Height
        pnlLabel.Width = scaler.MilimetersToPixels(width, dpi)
        pnlLabel.Height = scaler.MilimetersToPixels(height, dpi)

        ' retrieve and convert all the control data
        For Each controle As Control In pnlLabel.Controls
            If TypeOf (controle) Is ShapeContainer Then
                Dim sc As ShapeContainer = CType(controle, ShapeContainer)
                Dim myline As LineShape = CType(sc.Shapes.Cast(Of Object)().ElementAtOrDefault(0), LineShape)

                Dim startX As Integer = myline.StartPoint.X
                Dim startY As Integer = myline.StartPoint.Y
                Dim endX As Integer = myline.EndPoint.X
                Dim endY As Integer = myline.EndPoint.Y

                myline.StartPoint = New Point(scaler.MilimetersToPixels(startX, dpi), scaler.MilimetersToPixels(startY, dpi))
                myline.EndPoint = New Point(scaler.MilimetersToPixels(endX, dpi), scaler.MilimetersToPixels(endY, dpi))

            Else

                'height and width
                width = controle.Width
                height = controle.Height
                controle.Width = scaler.MilimetersToPixels(width, dpi)
                controle.Height = scaler.MilimetersToPixels(height, dpi)

                ' !!! resize image, an image scales without changes to the dpi, that is wrong
                ' they should be stored internally as well with their dpi.
                If TypeOf (controle) Is PictureBox Then
                    resizeImage(controle, scaler.MilimetersToPixels(width, dpi), scaler.MilimetersToPixels(height, dpi))
                End If

                ' location
                width = controle.Location.X
                height = controle.Location.Y

                'first we scale the location if it's not positioned
                If height > 0 Or width > 0 Then
                    controle.Location = New Point(scaler.MilimetersToPixels(width, dpi), scaler.MilimetersToPixels(height, dpi))
                End If

            End If
        Next

        ' because we resized the label, must redraw the lines
        redrawFoldLines()

    End Sub

    ''' <summary>
    ''' sender is late bound, so width, Height, tag and image are resolved at run time. In the shown
    ''' code it is always a PictureBox.
    ''' </summary>
    Private Sub resizeImage(ByVal sender As Object, ByVal newWidth As Integer, ByVal newHeigth As Integer)
        sender.width = newWidth
        sender.Height = newHeigth

        'Only in 1 situation, when an image is resized to the ACTUAL dpi we dont want to load the image out of the db again.
        '   The size of the image has to be changed though.
        '   This code will be used to undo the extra scale from the bitmapimages from the labelprinter
        '   A bit like a reset of the picture/barcodes
        If Not sender.GetType().ToString().Equals("LabelPrint.TurnableLabel") Then ' the turnablelabel doenst have a tag
            ' TurnableLabel has no tag to rebuild from, so for it only the size changes.
            Dim parts() As String = sender.tag.split("|")
            If parts(2).Equals("barcode") Then
                'We can alway just use an original image and resize it so to use a sharp bitmap
                sender.image = util.sizeBarCode(sender.tag, newWidth, newHeigth)
            ElseIf parts(2).Equals("QR") Then
                sender.image = util.resize(util.makeQR(parts(3), parts(0).Split(",")(0), parts(0).Split(",")(1), parts(0).Split(",")(2), parts(1)), newWidth, newHeigth)
            Else ' we have to resize the picture to the parts the Picturebox dimentions
                sender.image = util.sizeBmpTo(sender.tag, newWidth, newHeigth)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Example: going from a height of 100 to 300, the width is 25 and the result 12. A new height
    ''' that is not larger always gives 4. A current height of 0 to 2 rounds the width to 0, and the
    ''' Infinity quotient overflows the Integer conversion.
    ''' </summary>
    Private Function calculateQRScale(ByVal currentHeigth As Integer, ByVal newHeigth As Integer) As Integer

        If newHeigth > currentHeigth Then
            Dim width As Integer = currentHeigth / 4
            Return newHeigth / width
        Else
            Return 4
        End If
    End Function

#End Region

End Class

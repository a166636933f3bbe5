' Rebuilds a saved label in the editor form from its XML file. The steps run in order: the label's
' attributes, then the data connection and its dataset, then the table of property links, then one
' control per saved element, and last the group membership. Results go into fields the form
' shares, such as links, groupObjects, dtsData and pnlLabel. The groups step looks up controls by
' name, so it must run after the controls exist. Parse errors are not caught here; they reach the
' caller once the Finally block has reset the loading and changed flags.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Partial Public Class frmLabelEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the label file at path into the current form. loadingALabel stays True for the whole
    ''' load. Only a complete load sets _path; a blocked or failed load leaves it unchanged.
    ''' </summary>
    Public Sub loadLabel(path As String)
        loadingALabel = True
        Try
        Dim dsg As DataSetGenerator = New DataSetGenerator()
        Dim document As XmlDocument
        document = New XmlDocument()
        document.Load(path)
        ' The last backslash-separated part is the file name, used for the label name further
        ' down; for example "C:\labels\shop.xml" becomes "shop".
        Dim arr() As String = path.Split("\")
        Dim category As String
        ' GetNamedItem returns Nothing when the attribute is absent, so a label without a category
        ' attribute fails here with a NullReferenceException.
        category = document.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("category").Value
        ' When both conditions match, only the error box is shown and nothing else is loaded, but
        ' the Finally block still clears changed.
        If category.Equals("Aries Strip Labels") And version.Equals("256160813") Then
            frmMessagebox.showMessagebox("You can't edit Aries Strip Labels with ALP 3.0 Pro, please upgrade to a Pro+ edition", "Licentie not applicable", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            labelCategory = category
            labelType = document.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("type").Value
            ' Runs only after labelCategory and labelType hold the new file's values.
            setLabelPanel()
            pnlLabel.Visible = True
            ' The attribute holds a signed ARGB integer that is converted implicitly from its
            ' string; for example "-1" gives opaque white.
            DefaultColor = Color.FromArgb(document.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("color").Value)
            Try
                ' A missing DefaultCharacters element or text that is not a Boolean throws, and
                ' the catch below then treats it as False.
                defaultCharacters = Boolean.Parse(document.GetElementsByTagName("DefaultCharacters")(0).InnerText)
            Catch ex As Exception
                defaultCharacters = False
            End Try
            pnlLabel.BackColor = DefaultColor
            ' Get Datalink Info
            Dim DatalinkInfo As XmlElement
            DatalinkInfo = document.GetElementsByTagName("DataLinkInfo")(0)
            ' The connection type is read from the first attribute by position, so the attribute
            ' order in the file matters.
            connectionType = Integer.Parse(DatalinkInfo.Attributes(0).Value)

            If connectionType = Constants.Connections.None Then
                datalinked = False
            Else
                If connectionType = Constants.Connections.Excell Then
                    ' For Excel, the saved text is relative to a data folder under the user's
                    ' Documents folder; the path is put in front of the whole comma-separated
                    ' text.
                    connectionString = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\ALP\data\" & DatalinkInfo.FirstChild.InnerText
                Else
                    connectionString = DatalinkInfo.FirstChild.InnerText
                End If
                datalinked = True
                ' Each case passes the comma-separated fields by position: two for Excel, four for
                ' Oracle and five for MySQL. Any other type leaves dtsData as it was, but
                ' datalinked is still True.
                Select Case connectionType
                    Case Constants.Connections.Excell
                        dtsData = dsg.ExcelToDataset(connectionString.Split(",")(0), connectionString.Split(",")(1))
                    Case Constants.Connections.Oracle
                        dtsData = dsg.CreateDataSetOracle(connectionString.Split(",")(0), connectionString.Split(",")(1), connectionString.Split(",")(2), connectionString.Split(",")(3))
                    Case Constants.Connections.MySQL
                        dtsData = dsg.CreateDataSetMySQL(connectionString.Split(",")(0), connectionString.Split(",")(1), connectionString.Split(",")(2), connectionString.Split(",")(3), connectionString.Split(",")(4))
                End Select
                ' The grid gets the new dataset before generateMenus runs.
                pnlMoveDataGrid.dataSet = dtsData
                generateMenus()
            End If
            setlblLabelNameText(System.IO.Path.GetFileNameWithoutExtension(arr(arr.Length - 1)))

            ' Read datalink
            Dim datalink As XmlElement
            datalink = document.GetElementsByTagName("DataLink")(0)
            ' Each child is one key/value entry. The first attribute of Value names its kind:
            ' "String" keeps the raw text, and the three link kinds are built from child nodes
            ' read by position.
            For Each m As XmlElement In datalink.ChildNodes
                Dim key As String
                key = m.GetElementsByTagName("Key")(0).InnerText
                Dim value As XmlElement
                value = m.GetElementsByTagName("Value")(0)
                Dim propertyType As String
                propertyType = value.Attributes(0).Value
                If Not propertyType = "String" Then
                    If propertyType = "ImageLink" Then
                        Dim link As ImageLink = New ImageLink()
                        link.startPosition = Integer.Parse(value.ChildNodes(0).InnerText)
                        link.nrCharacters = Integer.Parse(value.ChildNodes(1).InnerText)
                        link.startAtBegin = Boolean.Parse(value.ChildNodes(2).InnerText)
                        link.columnName = value.ChildNodes(3).InnerText
                        links.Add(key, link)
                    ElseIf propertyType = "ColorLink" Then
                        Dim link As Colorlink = New Colorlink()
                        link.columnName = value.ChildNodes(0).InnerText
                        link.colorSetName = value.ChildNodes(1).InnerText
                        If link.colorSetName.Equals("Custom") Then
                            Dim table As Hashtable = New Hashtable()
                            ' In a custom set, each entry's first child is the key and its second
                            ' child is the colour. Hashtable.Add throws if a key appears twice.
                            For Each colorElement As XmlElement In value.GetElementsByTagName("ColorSet")(0).ChildNodes
                                table.Add(colorElement.ChildNodes(0).InnerText, colorElement.ChildNodes(1).InnerText)
                            Next
                            link.setColorset(table)
                        ElseIf Not link.colorSetName.Equals("No Set") Then
                            ' "No Set" leaves the link without a colour set; any other name is
                            ' loaded through util.loadColors.
                            link.setColorset(util.loadColors(link.colorSetName))
                        End If
                        links.Add(key, link)
                    ElseIf propertyType = "LabelLink" Then
                        Dim link As LabelLink = New LabelLink()
                        link.text = value.ChildNodes(0).InnerText
                        link.backgroundSetName = value.ChildNodes(1).InnerText
                        link.textColorSetName = value.ChildNodes(2).InnerText
                        ' Background and text colours are resolved separately, each with the same
                        ' Custom / No Set / named-set rule as ColorLink.
                        If link.backgroundSetName.Equals("Custom") Then
                            Dim table As Hashtable = New Hashtable()
                            For Each colorElement As XmlElement In value.GetElementsByTagName("BackgroundColorSet")(0).ChildNodes
                                table.Add(colorElement.ChildNodes(0).InnerText, colorElement.ChildNodes(1).InnerText)
                            Next
                            link.replaceBackgroundset(table)
                        ElseIf Not link.backgroundSetName.Equals("No Set") Then
                            link.replaceBackgroundset(util.loadColors(link.backgroundSetName))
                        End If
                        If link.textColorSetName.Equals("Custom") Then
                            Dim table As Hashtable = New Hashtable()
                            For Each colorElement As XmlElement In value.GetElementsByTagName("ForegroundColorSet")(0).ChildNodes
                                table.Add(colorElement.ChildNodes(0).InnerText, colorElement.ChildNodes(1).InnerText)
                            Next
                            link.replaceForegroundset(table)
                        ElseIf Not link.textColorSetName.Equals("No Set") Then
                            link.replaceForegroundset(util.loadColors(link.textColorSetName))
                        End If
                        links.Add(key, link)
                    End If
                Else
                    links.Add(key, value.InnerText)
                End If
            Next

            Dim Controls As XmlElement
            Controls = document.GetElementsByTagName("Controls")(0)
            ' The first attribute of Controls is read as a count into tot; the loop below walks
            ' the child elements themselves and does not use this count.
            tot = Integer.Parse(Controls.Attributes(0).Value)
            For Each controlelement As XmlElement In Controls.ChildNodes
                ' Empty elements are skipped, and a Type that matches no case is ignored.
                If (controlelement.HasChildNodes) Then
                    Select Case controlelement.Attributes.GetNamedItem("Type").Value
                        Case "Label"
                            Dim text As String = controlelement.GetElementsByTagName("Text")(0).InnerText
                            Dim font As Font = util.DeserializeFontObject(controlelement.GetElementsByTagName("Font")(0).FirstChild.InnerText)
                            Dim color As Color = Color.FromArgb(controlelement.GetElementsByTagName("Color")(0).InnerText)
                            Dim bcolor As Color = Color.FromArgb(controlelement.GetElementsByTagName("BackColor")(0).InnerText)
                            Dim location As Point = New Point(controlelement.GetElementsByTagName("Location")(0).ChildNodes(0).InnerText, controlelement.GetElementsByTagName("Location")(0).ChildNodes(1).InnerText)
                            Dim name As String = controlelement.GetElementsByTagName("Name")(0).InnerText
                            Dim rotation As Integer = controlelement.GetElementsByTagName("Rotation")(0).ChildNodes(0).InnerText
                            Dim width As Integer
                            Dim height As Integer
                            ' For 90 and 270 degrees the stored width and height are swapped. For
                            ' example, a stored size of 40 by 10 with rotation 90 is passed on as
                            ' width 10 and height 40.
                            If rotation = 90 Or rotation = 270 Then
                                width = controlelement.GetElementsByTagName("size")(0).ChildNodes(1).InnerText
                                height = controlelement.GetElementsByTagName("size")(0).ChildNodes(0).InnerText
                            Else
                                width = controlelement.GetElementsByTagName("size")(0).ChildNodes(0).InnerText
                                height = controlelement.GetElementsByTagName("size")(0).ChildNodes(1).InnerText

                            End If
                            addTurnableLabel(0, text, font, color, bcolor, location, name, width, height, rotation, False)
                            'draaibaar
                        Case "Picturebox"
                            Dim name As String = controlelement.GetElementsByTagName("Name")(0).InnerText
                            Dim tag As String = controlelement.GetElementsByTagName("Tag")(0).InnerText
                            Dim location As Point = New Point(controlelement.GetElementsByTagName("Location")(0).ChildNodes(0).InnerText, controlelement.GetElementsByTagName("Location")(0).ChildNodes(1).InnerText)
                            Dim bitmap As Bitmap = Nothing
                            ' The Tag is pipe-separated and passed unchanged to addImage. Which
                            ' fields are used depends on Content: a barcode uses fields 3, 0 and
                            ' 1; a QR code splits field 0 on commas into three values and also
                            ' uses fields 3 and 1; anything else builds the image from fields 0
                            ' and 1.
                            Dim datatype As String = controlelement.Attributes.GetNamedItem("Content").Value
                            Select Case datatype
                                Case "barcode"
                                    bitmap = util.makeBarcode(tag.Split("|")(3), tag.Split("|")(0), tag.Split("|")(1))
                                Case "QR"
                                    Dim data = tag.Split("|")(0)
                                    bitmap = util.makeQR(tag.Split("|")(3), data.Split(",")(0), data.Split(",")(1), data.Split(",")(2), tag.Split("|")(1))
                                Case Else
                                    bitmap = util.generateBitmapFromLocation(tag.Split("|")(0), tag.Split("|")(1))
                            End Select

                            Dim width As Double
                            Dim height As Double

                            ' Picture sizes are parsed with util.parseBelgianDouble, while label
                            ' sizes above rely on implicit conversion.
                            width = util.parseBelgianDouble(controlelement.GetElementsByTagName("size")(0).ChildNodes(0).InnerText)
                            height = util.parseBelgianDouble(controlelement.GetElementsByTagName("size")(0).ChildNodes(1).InnerText)
                            addImage(bitmap, tag, location, name, width, height, False)

                        Case "Line"
                            Dim name As String = controlelement.GetElementsByTagName("Name")(0).InnerText
                            ' Lines with these four names are not rebuilt from their saved points.
                            If (Not (name.Equals("horizontal1")) And Not (name.Equals("horizontal2")) And Not (name.Equals("vertical1")) And Not (name.Equals("vertical2"))) Then
                                Dim start As Point = New Point(controlelement.GetElementsByTagName("Startpoint")(0).ChildNodes(0).InnerText, controlelement.GetElementsByTagName("Startpoint")(0).ChildNodes(1).InnerText)
                                Dim endpoint As Point = New Point(controlelement.GetElementsByTagName("EndPoint")(0).ChildNodes(0).InnerText, controlelement.GetElementsByTagName("EndPoint")(0).ChildNodes(1).InnerText)

                                ' Thickness is saved in millimetres and converted to pixels at the
                                ' current dpi. Math.Round rounds halves to even, so 2.5 pixels
                                ' becomes 2 and 3.5 becomes 4.
                                Dim thickness As Integer = Convert.ToInt32(Math.Round(scaler.MilimetersToPixels(controlelement.GetElementsByTagName("thickness")(0).ChildNodes(0).InnerText, dpi)))
                                Dim color As Color = Color.FromArgb(controlelement.GetElementsByTagName("color")(0).ChildNodes(0).InnerText)


                                addLine(start, endpoint, name, False, thickness, color)
                            End If
                    End Select
                End If
            Next

            ' GROUPS
            Dim gr As XmlElement
            gr = document.GetElementsByTagName("GroupInfo")(0)
            ' nrGroups comes from the stored GroupCount, not from the number of entries read
            ' below.
            nrGroups = Integer.Parse(gr.GetElementsByTagName("GroupCount")(0).InnerText)
            For Each cc As XmlElement In gr.GetElementsByTagName("GroupCollection")(0).ChildNodes
                Dim contr As Object
                ' Searches all nested controls by saved name. If no control matches, indexing the
                ' empty result throws, so every grouped control must have been recreated above.
                contr = pnlLabel.Controls.Find(cc.GetElementsByTagName("Name")(0).InnerText, True)(0)
                Dim group As String
                group = cc.GetElementsByTagName("Group")(0).InnerText
                groupObjects.Add(contr, group)
            Next
            ' initList runs only when the file declares at least one group.
            If nrGroups > 0 Then
                initList()
            End If
            ' initScale runs after every control has been added.
            initScale()
            ' cleanup
            RemoveDraggingPanels()
            removeAllSelectBorders()
            selectedObjects.Clear()

            ' The comparison is case-sensitive, so only the exact text "True" turns the fold lines
            ' on; "true" leaves them off.
            If (document.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("HorizontalFoldLines").Value.Equals("True")) Then
                enableFoldLines("Horizontal")
            End If

            If (document.GetElementsByTagName("Label")(0).Attributes.GetNamedItem("VerticalFoldLines").Value.Equals("True")) Then
                enableFoldLines("Vertical")
            End If
            _path = path
        End If

        Finally
        ' Runs on every exit, whether blocked, failed or complete, so a freshly loaded label
        ' counts as unchanged and loading handlers are switched off again.
        changed = False
        loadingALabel = False
        End Try
    End Sub


End Class

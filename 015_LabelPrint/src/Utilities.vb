Imports System.IO
Imports System.Xml
Imports System.Linq
Imports System.Globalization
Imports BarcodeLib

''' <summary>
''' Shared helpers of the forms: the xml settings and language files, colour sets, the label tree,
''' form switching, and the images, barcodes and QR codes of a label.
''' </summary>
Public Class Utilities
    Private ReadOnly documents As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\ALP"

#Region "Xml"
    ''' <summary>
    ''' The texts of one form in the language that Settings.xml names, keyed by element name.
    ''' </summary>
    Public Function ReadLanguagesWithNames(ByVal section As String) As Hashtable
        Dim words As New Hashtable
        Dim language As String = readXmlValue(documents & "\settings\Settings.xml", "//settings/language")
        For Each word As XmlElement In getXmlElements(Application.StartupPath & "\Resources\Languages.xml", "//languages/language[@id='" & language & "']/" & section)
            words(word.Name) = word.InnerText
        Next
        Return words
    End Function

    Public Function readXmlValue(ByVal path As String, ByVal xpath As String) As String
        Return getXmlElement(path, xpath).InnerText
    End Function

    Public Function getXmlElement(ByVal path As String, ByVal xpath As String) As XmlElement
        Dim doc As New XmlDocument
        doc.Load(path)
        Return CType(doc.SelectSingleNode(xpath), XmlElement)
    End Function

    ''' <summary>
    ''' The child elements of the first match; an empty list when nothing matches.
    ''' </summary>
    Public Function getXmlElements(ByVal path As String, ByVal xpath As String) As List(Of XmlElement)
        Dim match As XmlElement = getXmlElement(path, xpath)
        If match Is Nothing Then Return New List(Of XmlElement)
        Return match.ChildNodes.OfType(Of XmlElement).ToList()
    End Function

    ''' <summary>
    ''' Writes value into the first element of that name in Settings.xml.
    ''' </summary>
    Public Sub EditXml(ByVal value As String, ByVal elementName As String)
        Dim path As String = documents & "\settings\Settings.xml"
        Dim doc As New XmlDocument
        doc.Load(path)
        doc.GetElementsByTagName(elementName)(0).InnerText = value
        doc.Save(path)
    End Sub

    Public Sub createDefaultSettings()
        Dim settings = <settings>
                           <language>1</language>
                           <threading>True</threading>
                           <xAsDelta>0</xAsDelta>
                           <yAsDelta>0</yAsDelta>
                           <defaultCategory>Sheet Labels</defaultCategory>
                           <defaultLabel>
                               <default>False</default>
                               <name>70x37</name>
                           </defaultLabel>
                           <License>
                               <Companyname></Companyname>
                               <Email></Email>
                           </License>
                       </settings>
        settings.Save(documents & "\settings\Settings.xml")
    End Sub
#End Region

#Region "Colours"
    ''' <summary>
    ''' Colors.xml holds the colour sets of ColorSetFixture under the names the link dialog offers,
    ''' and the colours of the standard names that .NET does not know.
    ''' </summary>
    Public Sub createDefaultColorsets()
        Dim sets() As Hashtable = {ColorSetFixture.getColorSetDefault(), ColorSetFixture.getColorSetDutch(), ColorSetFixture.getColorSetFrench(),
                                   ColorSetFixture.getColorSetDefault(), ColorSetFixture.getColorSetDefault(), ColorSetFixture.getColorSetDefault()}
        Dim names() As String = {"Standard", "Color Set 1", "Color Set 2", "Color Set 3", "Color Set 4", "Color Set 5"}
        Dim colors = <colors>
                         <palette>
                             <Burgundy>#800020</Burgundy>
                             <LightBrown>#C4A484</LightBrown>
                             <LightOrange>#FFD580</LightOrange>
                             <Mustard>#FFDB58</Mustard>
                         </palette>
                         <%= From i In Enumerable.Range(0, names.Length) Select
                             <colorset name=<%= names(i) %>>
                                 <%= From entry In sets(i).Cast(Of DictionaryEntry)() Select <color key=<%= entry.Key %>><%= entry.Value %></color> %>
                             </colorset> %>
                     </colors>
        colors.Save(documents & "\settings\Colors.xml")
    End Sub

    ''' <summary>
    ''' The set of that name from Colors.xml, as lower-case name to standard colour name.
    ''' </summary>
    Public Function loadColors(ByVal setName As String) As Hashtable
        Dim colorSet As New Hashtable
        For Each color As XmlElement In getXmlElements(documents & "\settings\Colors.xml", "//colors/colorset[@name='" & setName & "']")
            colorSet(color.GetAttribute("key")) = color.InnerText
        Next
        Return colorSet
    End Function

    ''' <summary>
    ''' A standard colour name as a Color: a .NET name directly, the others from the palette.
    ''' </summary>
    Public Function getColor(ByVal name As String) As Color
        Dim known As Color = Color.FromName(name)
        If known.IsKnownColor Then Return known
        Return ColorTranslator.FromHtml(readXmlValue(documents & "\settings\Colors.xml", "//colors/palette/" & name))
    End Function
#End Region

#Region "Numbers"
    ''' <summary>
    ''' Sizes are stored with a decimal comma; a point is read the same way.
    ''' </summary>
    Public Function parseBelgianDouble(ByVal text As String) As Double
        Return Double.Parse(text.Replace(",", "."), CultureInfo.InvariantCulture)
    End Function

    Public Function stringifyBelgianDouble(ByVal value As Double) As String
        Return value.ToString(CultureInfo.InvariantCulture).Replace(".", ",")
    End Function
#End Region

#Region "Forms"
    ''' <summary>
    ''' Opens the named window inside the main window, or brings it forward when it is open.
    ''' </summary>
    Public Sub openForm(ByVal name As String)
        If checkIfOpenInMain(name) Then Return
        Dim frm As Form
        Select Case name
            Case "Register" : frm = New frmRegister
            Case "Wizard" : frm = New frmWizard
            Case "AlignPrinter" : frm = New frmAlignPrinter
            Case "PageLayout" : frm = New frmMasterEditor
            Case "CheckLicense" : frm = New frmLicense
            Case "Settings" : frm = New frmSettings
            Case "FolderManager"
                ' The open dialog manages the label folders; it is modal like everywhere else.
                Call New frmOpenDialog().ShowDialog()
                Return
            Case "About"
                Dim words As Hashtable = ReadLanguagesWithNames("frmAbout")
                frmMessagebox.showMessagebox(words("text"), words("title"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            Case Else : Return
        End Select
        frm.Tag = name
        frm.MdiParent = My.Forms.frmMain
        frm.Show()
    End Sub

    Public Function checkIfOpenInMain(ByVal tag As String) As Boolean
        For Each child As Form In My.Forms.frmMain.MdiChildren
            If tag.Equals(child.Tag) Then
                child.Activate()
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Shows newForm where oldForm was, in the same parent, and closes oldForm.
    ''' </summary>
    Public Sub SwitchForms(ByVal newForm As Form, ByVal oldForm As Form)
        newForm.MdiParent = oldForm.MdiParent
        newForm.Tag = oldForm.Tag
        newForm.StartPosition = FormStartPosition.Manual
        newForm.Location = oldForm.Location
        newForm.Show()
        oldForm.Close()
    End Sub

    ''' <summary>
    ''' Adds the folder dir under parent, or as the root node "labels", with its sub folders and its
    ''' .lp files. Entries deleted but still undoable (undoMemory) are left out.
    ''' </summary>
    Public Sub PopulateTree(ByVal dir As String, ByVal parent As TreeNode, ByVal tv As TreeView, ByVal undoMemory As List(Of List(Of String)), ByVal documents As String)
        Dim node As New TreeNode(If(parent Is Nothing, "labels", Path.GetFileName(dir.TrimEnd("\"c, "/"c))))
        node.Tag = "folder"
        node.Name = node.Text
        If parent Is Nothing Then tv.Nodes.Add(node) Else parent.Nodes.Add(node)
        Dim deleted As New List(Of String)
        If undoMemory IsNot Nothing Then deleted = undoMemory.SelectMany(Function(actions) actions).Select(Function(action) action.Split("|")(0)).ToList()
        For Each folder As String In Directory.GetDirectories(dir)
            If Not deleted.Contains(node.FullPath & "\" & Path.GetFileName(folder)) Then PopulateTree(dir.TrimEnd("\"c) & "\" & Path.GetFileName(folder), node, tv, undoMemory, documents)
        Next
        For Each file As String In Directory.GetFiles(dir, "*.lp")
            If Not deleted.Contains(node.FullPath & "\" & Path.GetFileName(file)) Then node.Nodes.Add(New TreeNode(Path.GetFileName(file)) With {.Tag = "file", .Name = Path.GetFileName(file)})
        Next
    End Sub

    ''' <summary>
    ''' Points the undo and redo entries under a renamed folder (oldPrefix) at its new path.
    ''' </summary>
    Public Sub updateUndoPaths(ByVal memories As IEnumerable(Of List(Of String)), ByVal oldPrefix As String, ByVal newPrefix As String)
        For Each undoElement As List(Of String) In memories
            For k As Integer = 0 To undoElement.Count - 1
                If undoElement(k).StartsWith(oldPrefix, StringComparison.Ordinal) Then
                    undoElement(k) = newPrefix & undoElement(k).Substring(oldPrefix.Length)
                End If
            Next
        Next
    End Sub
#End Region

#Region "Images"
    ''' <summary>
    ''' A barcode of content, turned by rot degrees.
    ''' </summary>
    Public Function makeBarcode(ByVal content As String, ByVal type As TYPE, ByVal rot As String) As Bitmap
        Return turnBitmap(New Barcode().Encode(type, content, 300, 100), rot)
    End Function

    ''' <summary>
    ''' A barcode from its tag "type|rot|barcode|content", drawn at width and heigth (turned a
    ''' quarter: at heigth and width), so no bar is lost to scaling.
    ''' </summary>
    Public Function sizeBarCode(ByVal tag As String, ByVal width As Integer, ByVal heigth As Integer) As Bitmap
        Dim parts() As String = tag.Split("|")
        Dim quarter As Boolean = {"90", "270", "Right", "Left"}.Contains(parts(1))
        Return resize(turnBitmap(New Barcode().Encode(CType(parts(0), TYPE), parts(3), If(quarter, heigth, width), If(quarter, width, heigth)), parts(1)), width, heigth)
    End Function

    ''' <summary>
    ''' A QR code of content with scale pixels a module, error correction level L, M, Q or H and a
    ''' margin of margin modules, turned by rot degrees.
    ''' </summary>
    Public Function makeQR(ByVal content As String, ByVal scale As String, ByVal level As String, ByVal margin As String, ByVal rot As String) As Bitmap
        Dim writer As New ZXing.BarcodeWriter With {.Format = ZXing.BarcodeFormat.QR_CODE}
        writer.Options = New ZXing.QrCode.QrCodeEncodingOptions With {.Margin = CInt(margin), .ErrorCorrection = ZXing.QrCode.Internal.ErrorCorrectionLevel.forBits(Array.IndexOf({"M", "L", "H", "Q"}, level))}
        Dim code As Bitmap = writer.Write(content)
        Return turnBitmap(resize(code, code.Width * CInt(scale), code.Height * CInt(scale)), rot)
    End Function

    Public Function resize(ByVal img As Image, ByVal width As Integer, ByVal heigth As Integer) As Bitmap
        Dim result As New Bitmap(Math.Max(width, 1), Math.Max(heigth, 1))
        Using g As Graphics = Graphics.FromImage(result)
            g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
            g.PixelOffsetMode = Drawing2D.PixelOffsetMode.Half
            g.DrawImage(img, 0, 0, result.Width, result.Height)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' The library image of a tag "path|rot|...", sized to width and heigth.
    ''' </summary>
    Public Function sizeBmpTo(ByVal tag As String, ByVal width As Integer, ByVal heigth As Integer) As Bitmap
        Dim parts() As String = tag.Split("|")
        Return resize(generateBitmapFromLocation(parts(0), parts(1)), width, heigth)
    End Function

    ''' <summary>
    ''' The image at path, turned by rot degrees; the file is not kept open.
    ''' </summary>
    Public Function generateBitmapFromLocation(ByVal path As String, ByVal rot As String) As Bitmap
        Using stream As New FileStream(checkImagePath(path), FileMode.Open, FileAccess.Read)
            Using img As Image = Image.FromStream(stream)
                Return turnBitmap(New Bitmap(img), rot)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A library image path saved by another installation is moved to this program's Images
    ''' folder.
    ''' </summary>
    Public Function checkImagePath(ByVal path As String) As String
        Dim index As Integer = path.LastIndexOf("\Images\", StringComparison.OrdinalIgnoreCase)
        If File.Exists(path) Or index < 0 Then Return path
        Return Application.StartupPath & path.Substring(index)
    End Function

    ''' <summary>
    ''' Turns img a quarter to the "Left" or "Right", or by a number of degrees clockwise.
    ''' </summary>
    Public Function turnBitmap(ByVal img As Image, ByVal rot As String) As Bitmap
        Dim bmp As New Bitmap(img)
        Select Case rot
            Case "Right", "90" : bmp.RotateFlip(RotateFlipType.Rotate90FlipNone)
            Case "180" : bmp.RotateFlip(RotateFlipType.Rotate180FlipNone)
            Case "Left", "270" : bmp.RotateFlip(RotateFlipType.Rotate270FlipNone)
        End Select
        Return bmp
    End Function
#End Region

#Region "Fonts"
    ''' <summary>
    ''' A font as the base64 text that DeserializeFontObject reads back.
    ''' </summary>
    Public Function SerializeFontObject(ByVal fnt As Font) As String
        Dim ser As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Using strm As New MemoryStream()
            ser.Serialize(strm, fnt)
            Return Convert.ToBase64String(strm.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' A font back from its base64 text; like LabelGenerator, only the types of a font are read.
    ''' </summary>
    Public Function DeserializeFontObject(ByVal fnt As String) As Font
        Dim ser As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ser.Binder = New LabelGenerator.FontOnlyBinder
        Using strm As New MemoryStream(Convert.FromBase64String(fnt))
            Return ser.Deserialize(strm)
        End Using
    End Function
#End Region

End Class

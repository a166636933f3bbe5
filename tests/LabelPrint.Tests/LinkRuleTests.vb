''' <summary>
''' The rules DataLinkLogica applies to a label's library images and texts for one data row.
''' </summary>
Public Class LinkRuleTests
    Private ReadOnly library As String = Application.StartupPath & "\Images\"

    ''' <summary>
    ''' The image path a picture of folder/first shows for value, through link.
    ''' </summary>
    Private Function Picture(ByVal first As String, ByVal link As Object, ByVal value As String, Optional ByVal defaultCharacters As Boolean = False) As String
        Words("frmMain")
        Dim label As New PictureBox
        Dim box As New PictureBox With {.Name = "Image0", .Tag = library & first & "|0|Label", .Size = New Size(20, 26)}
        label.Controls.Add(box)
        Dim data As New DataSet
        data.Tables.Add().Columns.Add("Value")
        data.Tables(0).Rows.Add(value)
        Call New DataLinkLogica().generateImage(New Hashtable From {{"Image0", link}}, label, 0, New Hashtable, data, defaultCharacters)
        Return CStr(box.Tag).Split("|")(0).Substring(library.Length)
    End Function

    Private Function Characters(ByVal start As Integer, ByVal count As Integer, Optional ByVal fromBegin As Boolean = True) As ImageLink
        Return New ImageLink With {.columnName = "Value", .startPosition = start, .nrCharacters = count, .startAtBegin = fromBegin}
    End Function

    <Fact>
    Public Sub CharactersPickTheImageOfTheirKind()
        Assert.Equal("SL\B.gif", Picture("SL\A.gif", Characters(1, 1), "AB12"))
        Assert.Equal("SD\2.gif", Picture("SL\A.gif", Characters(0, 1, False), "AB12"))
        Assert.Equal("LL\C.gif", Picture("LD\1.gif", Characters(0, 1), "C7"))
    End Sub

    <Fact>
    Public Sub AnIndexImageTakesACharacterOfTheOtherKind()
        Assert.Equal("SD\7.gif", Picture("SL\Index.gif", Characters(0, 1), "7"))
        Assert.Equal("SL\C.gif", Picture("SD\Index.gif", Characters(0, 1), "C"))
    End Sub

    <Fact>
    Public Sub MissingCharactersGiveIndexOrTheDefaultCharacter()
        Assert.Equal("SL\Index.gif", Picture("SL\A.gif", Characters(5, 1), "AB"))
        Assert.Equal("SL\A.gif", Picture("SL\A.gif", Characters(5, 1), "AB", True))
        Assert.Equal("SD\0.gif", Picture("SD\1.gif", Characters(5, 1), "12", True))
    End Sub

    <Fact>
    Public Sub MonthsComeFromDatesNumbersAndTexts()
        Assert.Equal("MT\MAR.gif", Picture("MT\JAN.gif", Characters(0, 1), "2020-03-05"))
        Assert.Equal("MT\NOV.gif", Picture("MT\JAN.gif", Characters(0, 1), "11"))
        Assert.Equal("MT\Index.gif", Picture("MT\JAN.gif", Characters(0, 1), "13"))
        Assert.Equal("MT\AUG.gif", Picture("MT\JAN.gif", Characters(0, 3), "aou"))
    End Sub

    <Fact>
    Public Sub ColourLinksPickTheColourOfTheValue()
        Dim link As New Colorlink With {.columnName = "Value"}
        link.setColorset(New Utilities().loadColors("Color Set 1"))
        Assert.Equal("SL\Blue.gif", Picture("SL\A.gif", link, " blauw "))
        Assert.Equal("SL\Index.gif", Picture("SL\A.gif", link, "purple"))
    End Sub

    <Fact>
    Public Sub ATextTakesTheSetColoursOnlyForTheValuesInTheSet()
        Words("frmMain")
        Dim label As New PictureBox
        Dim text As New TurnableLabel With {.Name = "Label0"}
        label.Controls.Add(text)
        Dim link As New LabelLink With {.text = "{Value}"}
        link.addBackgroundColor("urgent", "Yellow")
        link.addForeColor("urgent", "Red")
        Dim data As New DataSet
        data.Tables.Add().Columns.Add("Value")
        data.Tables(0).Rows.Add("urgent")
        data.Tables(0).Rows.Add("normal")
        Dim logic As New DataLinkLogica
        logic.generateImage(New Hashtable From {{"Label0", link}}, label, 0, New Hashtable, data, False)
        Assert.Equal({Color.Yellow, Color.Red}, {text.BackColor, text.ForeColor})
        logic.generateImage(New Hashtable From {{"Label0", link}}, label, 1, New Hashtable, data, False)
        Assert.Equal({Color.Transparent, Color.Black}, {text.BackColor, text.ForeColor})
    End Sub
End Class

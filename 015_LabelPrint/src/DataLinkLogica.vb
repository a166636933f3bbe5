' Fills a label layout with the values of one data record. Each entry of a links table names a
' control inside the label picture box and says how that control gets its value. The record is
' either the selected row of a DataGridView (doLink) or a row index in the first table of a
' DataSet (generateImage). Both routes call updatePanel, where a null grid or a null dataset picks
' the source. Picture controls get an image file chosen by getPicture, or a QR code or barcode
' drawn from a text template that getText fills in, while turnable labels get text and colours.
Imports System.Collections.Generic
Imports System.IO
Imports BarcodeLib


Public Class DataLinkLogica

    ''' <summary>
    ''' Created once in the constructor and shared by every update for path checks, bitmap sizing,
    ''' QR and barcode drawing and colour parsing.
    ''' </summary>
    Private util As Utilities

    ''' <summary>
    ''' Folder names whose images show month names; getPicture compares an image's parent folder
    ''' against this list to turn a number or date into a month image.
    ''' </summary>
    Private monthLabels() As String = {"MT"}
    Private yearLabels() As String = {"DDN", "YS"}

    Sub New()
        util = New Utilities()
    End Sub

    ''' <summary>
    ''' Collects HeaderText in column collection order; getColumnIndex matches the column Name
    ''' instead, so the two agree only where a column's header equals its name.
    ''' </summary>
    Public Function getDataColumnNames(ByVal grdData As DataGridView) As ArrayList
        Dim listHeader As ArrayList = New ArrayList()
        For Each column As DataGridViewColumn In grdData.Columns
            listHeader.Add(column.HeaderText)
        Next
        Return listHeader
    End Function

    ''' <summary>
    ''' Returns the position of the first column whose Name matches; with no match it returns 0, so
    ''' an unknown name quietly reads the first column instead of failing.
    ''' </summary>
    Private Function getColumnIndex(ByVal name As String, ByVal grdData As DataGridView) As Integer
        For Each column As DataGridViewColumn In grdData.Columns
            If column.Name = name Then
                Return grdData.Columns.IndexOf(column)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Same lookup on the ColumnName of the DataSet's first table, with the same fallback to column
    ''' 0.
    ''' </summary>
    Private Function getColumnIndex(ByVal name As String, ByVal dtsData As DataSet) As Integer
        For Each column As DataColumn In dtsData.Tables(0).Columns
            If column.ColumnName = name Then
                Return dtsData.Tables(0).Columns.IndexOf(column)
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Renders from row index of dtsData; passing a null grid sends updatePanel and its helpers to
    ''' the DataSet.
    ''' </summary>
    Public Sub generateImage(ByVal links As Hashtable, ByVal pnlLabel As PictureBox, ByVal index As Integer, ByVal groupObjects As Hashtable, ByVal dtsData As DataSet, ByVal defaultCharacters As Boolean)
        updatePanel(Nothing, links, pnlLabel, index, groupObjects, dtsData, defaultCharacters)
    End Sub

    ''' <summary>
    ''' Renders from the grid's selected row; with nothing selected it does nothing, so
    ''' SelectedCells(0) is never read on an empty selection.
    ''' </summary>
    Public Sub doLink(ByVal grdData As DataGridView, ByVal links As Hashtable, ByVal pnlLabel As PictureBox, ByVal index As Integer, ByVal groupObjects As Hashtable, ByVal defaultCharacters As Boolean)
        If grdData.SelectedCells.Count > 0 Then
            updatePanel(grdData, links, pnlLabel, index, groupObjects, Nothing, defaultCharacters)
        End If
    End Sub

    ''' <summary>
    ''' Only one source is used: a non-null grdData takes priority, otherwise index and dtsData are
    ''' read.
    ''' </summary>
    Public Sub updatePanel(ByVal grdData As DataGridView, ByVal links As Hashtable, ByVal pnlLabel As PictureBox, ByVal index As Integer, ByVal groupObjects As Hashtable, ByVal dtsData As DataSet, ByVal defaultCharacters As Boolean)
        ' Serialises updates of the same panel, so two threads can't rewrite its controls' images
        ' and tags at once.
        SyncLock pnlLabel
            ' One Try covers the whole loop: an exception on any link is logged and skips every
            ' link after it, while controls already handled keep their new values.
            Try
                For Each objectLink As DictionaryEntry In links
                    ' Find searches nested controls; a key with no control makes (0) throw, which
                    ' ends the loop through the catch.
                    Dim control As Control = pnlLabel.Controls.Find(objectLink.Key, True)(0)
                    ' Comparing the full type name matches PictureBox exactly, so a subclass would
                    ' not enter this branch.
                    If control.GetType().ToString().Equals("System.Windows.Forms.PictureBox") Then
                        Dim picturebox As PictureBox = CType(control, PictureBox)
                        ' Tag fields are separated by "|"; field 2 names the kind of picture, and
                        ' fields 0 and 1 mean different things for each kind.
                        Dim type As String = picturebox.Tag.Split("|")(2)
                        ' This blank bitmap is what gets shown when the kind matches no branch or
                        ' a label image file is missing.
                        Dim result As Bitmap = New Bitmap(picturebox.Width, picturebox.Height)
                        Dim turnLabelsCount As Integer = 0

                        ' groupObjects maps a control to a group id; the count covers every
                        ' control sharing this id, the control itself included, so three controls
                        ' with id "2" give 3.
                        If groupObjects.Contains(control) Then
                            Dim turnableID As String = groupObjects.Item(control).ToString()
                            For Each entry In groupObjects
                                If groupObjects.Item(entry.Key).ToString().Equals(turnableID) Then
                                    turnLabelsCount = turnLabelsCount + 1
                                End If
                            Next
                        End If

                        ' For a Label, tag field 0 is the current image path and field 1 is passed
                        ' as the turn in degrees.
                        If type.Equals("Label") Then
                            Dim originPath As String
                            If grdData Is Nothing Then
                                originPath = getPicture(objectLink.Value, picturebox.Tag.ToString().Split("|")(1), picturebox.Tag.ToString().Split("|")(0), Nothing, index, turnLabelsCount, dtsData, defaultCharacters)
                            Else
                                originPath = getPicture(objectLink.Value, picturebox.Tag.ToString().Split("|")(1), picturebox.Tag.ToString().Split("|")(0), grdData, index, turnLabelsCount, Nothing, defaultCharacters)
                            End If

                            ' On success the new path replaces tag field 0 so the next update
                            ' starts from the image chosen now; the rebuild writes a "|" after
                            ' every part, the last one too.
                            If File.Exists(originPath) Then
                                Dim splittedContent() As String = picturebox.Tag.Split("|")
                                splittedContent(0) = originPath
                                Dim newContent As String = ""
                                For Each part As String In splittedContent
                                    newContent = newContent & part & "|"
                                Next
                                picturebox.Tag = newContent
                                ' sizeBmpTo receives the whole rebuilt tag, not just the path.
                                result = util.sizeBmpTo(newContent, picturebox.Width, picturebox.Height)
                            Else : Logger.log("Couldn't find the file with path: " & originPath, "ERROR")
                            End If

                        ElseIf type.Equals("QR") Then
                            ' Field 0 of a QR tag holds three comma-separated settings passed to
                            ' makeQR in order, with tag field 1 after them; the encoded text is
                            ' the link template filled from the current record.
                            Dim part As String = picturebox.Tag.Split("|")(0)
                            If Not grdData Is Nothing Then
                                result = util.makeQR(getText(objectLink.Value, grdData), part.Split(",")(0), part.Split(",")(1), part.Split(",")(2), picturebox.Tag.Split("|")(1))
                            Else
                                result = util.makeQR(getText(objectLink.Value, index, dtsData), part.Split(",")(0), part.Split(",")(1), part.Split(",")(2), picturebox.Tag.Split("|")(1))
                            End If
                            ' The generated bitmap is resized to the box so it fills the control.
                            result = util.resize(result, picturebox.Width, picturebox.Height)
                        ElseIf type.Equals("barcode") Then
                            If Not grdData Is Nothing Then
                                ' For a barcode, tag field 0 is converted to the BarcodeLib TYPE
                                ' and field 1 is passed as the last argument.
                                result = util.makeBarcode(getText(objectLink.Value, grdData), CType(picturebox.Tag.split("|")(0), TYPE), picturebox.Tag.Split("|")(1))
                            Else
                                result = util.makeBarcode(getText(objectLink.Value, index, dtsData), CType(picturebox.Tag.split("|")(0), TYPE), picturebox.Tag.Split("|")(1))
                            End If
                            result = util.resize(result, picturebox.Width, picturebox.Height)
                        End If

                        picturebox.Image = result
                    ElseIf control.GetType().ToString().Equals("LabelPrint.TurnableLabel") Then
                        ' Turnable labels expect a LabelLink; its text is a template with {column}
                        ' placeholders.
                        Dim controlLink As LabelLink = objectLink.Value
                        If grdData Is Nothing Then
                            control.Text = getText(controlLink.text, index, dtsData)
                        Else : control.Text = getText(controlLink.text, grdData)
                        End If
                        ' With a colour set holding colours, values in the set take their colour and
                        ' other values transparent and black. An empty set keeps the control's colour.
                        If Not IsNothing(controlLink.getBackgroundSet()) Then
                            If controlLink.backContains(control.Text) Then
                                control.BackColor = util.getColor(controlLink.getBackgroundColor(control.Text))
                            ElseIf controlLink.getBackgroundSet().Count > 0 Then
                                control.BackColor = Color.Transparent
                            End If
                        Else : control.BackColor = Color.Transparent
                        End If
                        If Not IsNothing(controlLink.getForegroundSet()) Then
                            If controlLink.foreContains(control.Text) Then
                                control.ForeColor = util.getColor(controlLink.getForeColor(control.Text))
                            ElseIf controlLink.getForegroundSet().Count > 0 Then
                                control.ForeColor = Color.Black
                            End If
                        Else : control.ForeColor = Color.Black
                        End If
                    End If
                Next
            Catch ex As Exception
                Logger.log(ex, "error")
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Picks the image file for one picture control. The parent folder of oldPath decides how the
    ''' value is read, and the file name's base shows whether the current image is numeric (e.g.
    ''' 1.gif) or alphabetic (A.gif). Any failure returns Index.gif in the same folder.
    ''' </summary>
    Private Function getPicture(ByVal objectLink As Object, ByVal degreesTurned As String, ByVal oldPath As String, ByVal grdData As DataGridView, ByVal index As Integer, ByVal objectGroupSize As Integer, ByVal dtsData As DataSet, ByVal defaultCharacters As Boolean) As String
        oldPath = util.checkImagePath(oldPath)
        Dim result As String
        Dim selectedRow As String
        ' selectedRow is only used for the grid; the DataSet route reads row index directly.
        If grdData Is Nothing Then
            selectedRow = CStr(index)
        Else
            selectedRow = grdData.SelectedCells(0).RowIndex
        End If

        Dim pad() As String = oldPath.Split("\") 'strips settings of the imagePath
        Dim pic As String = pad(pad.Length - 1) 'e.g. A.png
        Try
            If TypeOf objectLink Is ImageLink Then
                Dim imageLink As ImageLink = CType(objectLink, ImageLink)
                Dim content As String
                If Not grdData Is Nothing Then
                    content = grdData.Rows(selectedRow).Cells(getColumnIndex(imageLink.columnName, grdData)).Value
                Else : content = dtsData.Tables(0).Rows(index).Item(getColumnIndex(imageLink.columnName, dtsData))
                End If
                Dim strg As String

                ' In a month folder, a number or date becomes a month name: content "3" gives
                ' "MAR", a date uses its Month, and "13" gives Nothing and so "Index".
                If monthLabels.Contains(pad(pad.Length - 2)) And (IsNumeric(content) Or IsDate(content)) Then
                    Try
                        Dim month As String = Nothing
                        If IsDate(content) Then
                            month = CDate(content).Month
                        Else : month = content
                        End If
                        Dim parsedMonth As String = parseNumMonths(month)
                        If String.IsNullOrEmpty(parsedMonth) Then
                            strg = "Index"
                        Else : strg = parsedMonth
                        End If
                    Catch ex As Exception
                        strg = "Index"
                        Logger.log(ex.StackTrace(), "ERROR")
                    End Try
                Else
                    Try
                        ' From the start, startPosition is the first character taken; from the end
                        ' the start is Length - startPosition - 1, so position 0 means the last
                        ' character. Example: "12345", position 1, one character from the end
                        ' gives "4".
                        Dim nrCharacters As Integer = imageLink.startPosition
                        ' One or two characters are taken as they stand, three are read as a month
                        ' abbreviation, and any wider setting goes straight to Index.gif.
                        If imageLink.nrCharacters < 3 Then
                            If imageLink.startAtBegin Then
                                strg = content.Substring(nrCharacters, imageLink.nrCharacters)
                            Else : strg = content.Substring(content.Length() - nrCharacters - 1, imageLink.nrCharacters)
                            End If
                        ElseIf imageLink.nrCharacters = 3 Then
                            'print months
                            strg = translateMonthText(content.Substring(nrCharacters, imageLink.nrCharacters))
                        Else
                            result = oldPath.Replace(pic, "Index.gif")
                            Return result
                        End If
                    Catch e As Exception
                        ' Substring throws when the value is too short or missing; with
                        ' defaultCharacters the fallback is "0" or "A", matching the kind of the
                        ' current image, otherwise Index.gif.
                        If defaultCharacters Then ' Default if not found values
                            If IsNumeric(pic.Split(".")(0)) Then
                                strg = "0"
                            Else : strg = "A"
                            End If
                        Else
                            result = oldPath.Replace(pic, "Index.gif")
                            Return result
                        End If
                    End Try

                End If

                'Correct value and correct link corresponds
                If IsNumeric(strg) Then
                    Select Case pad(pad.Length - 2)
                        Case "SL" : oldPath = oldPath.Replace("SL", "SD") : oldPath = oldPath.Replace(pic, "1.gif") : pic = "1.gif"
                        Case "LL" : oldPath = oldPath.Replace("LL", "LD") : oldPath = oldPath.Replace(pic, "1.gif") : pic = "1.gif"
                    End Select
                Else
                    Select Case pad(pad.Length - 2)
                        Case "SD" : oldPath = oldPath.Replace("SD", "SL") : oldPath = oldPath.Replace(pic, "A.gif") : pic = "A.gif"
                        Case "LD" : oldPath = oldPath.Replace("LD", "LL") : oldPath = oldPath.Replace(pic, "A.gif") : pic = "A.gif"
                    End Select
                End If

                ' Worked example: "...\SL\A.gif" with strg "5" becomes "...\SD\1.gif", then
                ' "...\SD\5.gif". Index.gif accepts either kind. A number against an alphabetic
                ' image in any other folder throws, and the outer catch returns Index.gif.
                If (IsNumeric(pic.Split(".")(0)) Or pic.Split(".")(0).Equals("Index")) And IsNumeric(strg) Then
                    Dim newPic As String = strg & ".gif"
                    result = oldPath.Replace(pic, newPic)
                    Return result
                ElseIf (Not IsNumeric(pic.Split(".")(0)) Or pic.Split(".")(0).Equals("Index")) And Not IsNumeric(strg) Then
                    Dim newPic As String = strg & ".gif"
                    result = oldPath.Replace(pic, newPic)
                    Return result
                Else : Throw New Exception("No image found for the according data")
                End If
            Else
                ' Any link that is not an ImageLink is taken as a Colorlink: the trimmed cell
                ' value is looked up, and the image is named after the colour it maps to.
                Dim colorlink As Colorlink = CType(objectLink, Colorlink)
                Dim content As String
                If Not grdData Is Nothing Then
                    content = grdData.Rows(selectedRow).Cells(getColumnIndex(colorlink.columnName, grdData)).Value
                Else : content = dtsData.Tables(0).Rows(index).Item(getColumnIndex(colorlink.columnName, dtsData))
                End If
                content = content.Trim()
                If colorlink.contains(content) Then
                    result = oldPath.Replace(pic, colorlink.getColor(content) & ".gif")
                    Return result
                Else
                    result = oldPath.Replace(pic, "Index.gif")
                    Return result
                End If
            End If
        Catch ex As Exception
            ' Reached on any exception in the lookups above, including the cast and the "no image"
            ' throw.
            result = oldPath.Replace(pic, "Index.gif")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Case-insensitive: several spellings of each month map to one upper-case three-letter name;
    ''' anything else leaves the result Nothing.
    ''' </summary>
    Private Function translateMonthText(ByVal month As String) As String
        Dim result As String
        Select Case month.ToLower()
            Case "jan" : result = "JAN"
            Case "feb", "fev" : result = "FEB"
            Case "mar", "maa" : result = "MAR"
            Case "apr", "avr" : result = "APR"
            Case "may", "mei", "mai" : result = "MAY"
            Case "jun" : result = "JUN"
            Case "jul" : result = "JUL"
            Case "aug", "aou" : result = "AUG"
            Case "sep" : result = "SEP"
            Case "oct", "okt" : result = "OCT"
            Case "nov" : result = "NOV"
            Case "dec" : result = "DEC"
            Case Else : 'do nothing
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Numbers 1 to 12 give month names; any other value gives Nothing, which getPicture turns into
    ''' "Index".
    ''' </summary>
    Private Function parseNumMonths(ByVal month As Integer) As String
        Select Case month
            Case 1 : Return "JAN"
            Case 2 : Return "FEB"
            Case 3 : Return "MAR"
            Case 4 : Return "APR"
            Case 5 : Return "MAY"
            Case 6 : Return "JUN"
            Case 7 : Return "JUL"
            Case 8 : Return "AUG"
            Case 9 : Return "SEP"
            Case 10 : Return "OCT"
            Case 11 : Return "NOV"
            Case 12 : Return "DEC"
            Case Else : Return Nothing
        End Select
    End Function


    ''' <summary>
    ''' Replaces each {column} placeholder with that column's value in the selected grid row: "Lot
    ''' {LOT}-{NR}" with LOT "A1" and NR 7 gives "Lot A1-7".
    ''' </summary>
    Private Function getText(ByVal link As String, ByVal grdData As DataGridView) As String
        Dim selectedRow As String
        selectedRow = grdData.SelectedCells(0).RowIndex

        Dim text As String = link
        Dim labels As ArrayList = New ArrayList()
        Dim result As String = text

        ' The inner While moves i onto the closing brace and Next steps past it; every "{" needs a
        ' matching "}", or Chars reads past the end and throws.
        For i As Integer = 0 To text.Length - 1
            If text.Chars(i) = "{" Then
                i = i + 1
                Dim label As String = ""
                While text.Chars(i) <> "}"
                    label = label & text.Chars(i)
                    i = i + 1
                End While
                labels.Add(label)
            End If
        Next


        For Each labl As String In labels
            Dim laelback As String = ""
            ' A DBNull cell becomes an empty string; an unknown placeholder name reads column 0
            ' through getColumnIndex.
            If Not IsDBNull(grdData.Rows(selectedRow).Cells(getColumnIndex(labl, grdData)).Value) Then
                laelback = grdData.Rows(selectedRow).Cells(getColumnIndex(labl, grdData)).Value
            End If
            result = result.Replace("{" & labl & "}", laelback)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Same placeholder filling, reading row index of the DataSet's first table.
    ''' </summary>
    Private Function getText(ByVal link As String, ByVal index As Integer, ByVal dtsData As DataSet) As String

        Dim text As String = link
        Dim labels As ArrayList = New ArrayList()
        Dim result As String = text

        For i As Integer = 0 To text.Length - 1
            If text.Chars(i) = "{" Then
                i = i + 1
                Dim label As String = ""
                While text.Chars(i) <> "}"
                    label = label & text.Chars(i)
                    i = i + 1
                End While
                labels.Add(label)
            End If
        Next


        For Each labl As String In labels
            Dim laelback As String = ""
            ' As in the grid overload, DBNull gives an empty string and an unknown name falls back
            ' to column 0.
            If Not IsDBNull(dtsData.Tables(0).Rows(index).Item(getColumnIndex(labl, dtsData))) Then
                laelback = dtsData.Tables(0).Rows(index).Item(getColumnIndex(labl, dtsData))
            End If
            result = result.Replace("{" & labl & "}", laelback)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Hashtable.Add throws on a duplicate key, so an existing entry is removed first; linking the
    ''' same control again replaces its link.
    ''' </summary>
    Public Sub addLink(ByVal key As String, ByVal value As Object, ByVal links As Hashtable)
        If links.ContainsKey(key) Then
            links.Remove(key)
        End If
        links.Add(key, value)
    End Sub

End Class

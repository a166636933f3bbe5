''' <summary>
''' Edits a custom colour set: each value of the linked column with the standard colour name it
''' gets, starting from the standard set.
''' </summary>
Public Class frmEditColorSets
    Inherits Form

    Friend WithEvents grdColors As New DataGridView With {.Location = New Point(10, 10), .Size = New Size(300, 250), .ColumnCount = 2}
    Friend WithEvents btnOk As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(10, 270)}

    Public Sub New()
        Text = "Colour set"
        ClientSize = New Size(320, 305)
        grdColors.Columns(0).HeaderText = "Value"
        grdColors.Columns(1).HeaderText = "Colour"
        For Each entry As DictionaryEntry In New Utilities().loadColors("Standard")
            grdColors.Rows.Add(entry.Key, entry.Value)
        Next
        Controls.AddRange({grdColors, btnOk})
    End Sub

    Public Function getColors() As Hashtable
        Dim colors As New Hashtable
        For Each row As DataGridViewRow In grdColors.Rows
            If Not row.IsNewRow AndAlso Not IsNothing(row.Cells(0).Value) Then colors(CStr(row.Cells(0).Value).ToLower()) = row.Cells(1).Value
        Next
        Return colors
    End Function
End Class

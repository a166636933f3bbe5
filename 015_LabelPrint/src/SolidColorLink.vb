''' <summary>
''' Pairs a column name with a color table that setColorset supplies as is. getColor returns the
''' stored string for a key, or Nothing when the key is absent.
''' </summary>
Public Class SolidColorLink
    Private columnNameValue As String
    Private colorSet As Hashtable
    Public Property columnName As String
        Get
            Return columnNameValue

        End Get
        Set(value As String)
            columnNameValue = value
        End Set
    End Property
    Public Function getColor(ByVal key As String) As String
        If colorSet.Contains(key) Then
            Return colorSet.Item(key)

        Else
            Return Nothing
        End If

    End Function
    Public Sub setColorset(ByVal colorSet As Hashtable)

        Me.colorSet = colorSet
    End Sub
End Class

''' <summary>
''' Holds one color table, such as those built by ColorSetFixture, along with a column name and a
''' set name. It resolves keys to color identifiers through that table. Until setColorset is called,
''' the table is empty and getColor returns Nothing.
''' </summary>
Public Class Colorlink

    Private colorSetValue As Hashtable = New Hashtable()
    Private columnNameValue As String = ""
    Private colorSetNameValue As String = ""

    Sub setColorset(ByVal colorSet As Hashtable)
        ' Stores the reference itself, so later changes to the passed Hashtable show through
        ' getColor.
        colorSetValue = colorSet
    End Sub

    Function getColorset() As Hashtable
        Return colorSetValue
    End Function

    'Es wird immer anhand des Keys ausgelesen, Value sind Farbnamen, die ungültig sein können
    Function getColor(ByVal key As String) As String
        Dim tmp = key.ToLower
        If colorSetValue.Contains(tmp) Then
            Return CStr(colorSetValue(tmp))
        Else
            Return Nothing
        End If
    End Function
    Function contains(ByVal key As String) As Boolean
        ' Unlike getColor, this does not lowercase the key. With the default set, contains("Blue")
        ' is False while getColor("Blue") returns "Blue".
        Return colorSetValue.Contains(key)
    End Function
    Public Property columnName() As String
        Get
            Return columnNameValue
        End Get
        Set(ByVal val As String)
            columnNameValue = val
        End Set
    End Property
    Public Property colorSetName() As String
        Get
            Return colorSetNameValue
        End Get
        Set(ByVal val As String)
            colorSetNameValue = val
        End Set
    End Property

End Class

''' <summary>
''' Holds a label's text plus two string-to-string color tables, one for background and one for
''' foreground, each with its own set name. Colors are stored as strings under a key. The add
''' methods remove an existing key first, because Hashtable.Add throws on a duplicate. The replace
''' methods adopt the caller's Hashtable as is, and the getSet methods hand back the live table, so
''' a change made through either side is seen by both. The reset methods swap in a new empty table
''' instead of clearing the shared one.
''' </summary>
Public Class LabelLink
    Private textValue As String = ""

    Private backGroundColors As New Hashtable()
    Private backgroundSetNameValue As String = ""
    Private textColors As New Hashtable()
    Private textColorsSetNameValue As String = ""
    Public Property text As String
        Get
            Return textValue
        End Get
        Set(value As String)
            textValue = value
        End Set
    End Property
    Public Property backgroundSetName As String
        Get
            Return backgroundSetNameValue
        End Get
        Set(value As String)
            backgroundSetNameValue = value
        End Set
    End Property
    Public Property textColorSetName As String
        Get
            Return textColorsSetNameValue
        End Get
        Set(value As String)
            textColorsSetNameValue = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Object, since no type is declared. Hashtable.Item gives Nothing for a missing key
    ''' instead of throwing, so callers can test foreContains first or check the result for Nothing.
    ''' </summary>
    Public Function getForeColor(ByVal key As String)
        Return textColors.Item(key)
    End Function
    Public Function getBackgroundColor(ByVal key As String)
        Return backGroundColors.Item(key)
    End Function
    Public Sub addForeColor(ByVal key As String, ByVal color As String)
        If textColors.Contains(key) Then textColors.Remove(key)
        textColors.Add(key, color)
    End Sub
    Public Sub addBackgroundColor(ByVal key As String, ByVal color As String)
        If backGroundColors.Contains(key) Then backGroundColors.Remove(key)
        backGroundColors.Add(key, color)
    End Sub
    Public Sub replaceBackgroundset(ByVal table As Hashtable)
        backGroundColors = table
    End Sub
    Public Sub replaceForegroundset(ByVal table As Hashtable)
        textColors = table
    End Sub
    Public Sub resetForeground()
        textColors = New Hashtable()
    End Sub
    Public Sub resetBakcground()
        backGroundColors = New Hashtable()
    End Sub
    Public Function getBackgroundSet() As Hashtable
        Return backGroundColors
    End Function
    Public Function getForegroundSet() As Hashtable
        Return textColors
    End Function
    Public Function backContains(ByVal key As String) As Boolean
        Return backGroundColors.Contains(key)
    End Function
    Public Function foreContains(ByVal key As String) As Boolean
        Return textColors.Contains(key)
    End Function
End Class

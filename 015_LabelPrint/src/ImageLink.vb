''' <summary>
''' Holds four independent settings through plain get/set properties with no checks: a column name,
''' a start position, a character count and a start-at-beginning flag. Nothing here reads them
''' together or applies them. A new instance starts with both numbers at 0, the flag False and the
''' column name Nothing.
''' </summary>
Public Class ImageLink

    Private startPositionValue As Integer
    Private nrCharactersValue As Integer
    Private startAtBeginValue As Boolean
    Private columnNameValue As String

    Public Sub New()

    End Sub

    Public Property startPosition As Integer
        Get
            Return startPositionValue
        End Get
        Set(value As Integer)
            startPositionValue = value
        End Set
    End Property

    Public Property nrCharacters As Integer
        Get
            Return nrCharactersValue
        End Get
        Set(value As Integer)
            nrCharactersValue = value
        End Set
    End Property

    Public Property startAtBegin As Boolean
        Get
            Return startAtBeginValue
        End Get
        Set(value As Boolean)
            startAtBeginValue = value
        End Set
    End Property

    Public Property columnName As String
        Get
            Return columnNameValue
        End Get
        Set(value As String)
            columnNameValue = value
        End Set
    End Property
End Class

' Reads an RSS document from a stream or an HTTP URL into an XmlDocument and copies its
' channel-level elements and its items into hashtables. Each constructor loads the document first
' and then calls read, because read queries the loaded document. Channel children other than item
' go into two shared tables, one for text and one for attributes. Each item becomes an RssItem
' holding its own pair of tables, and those items are kept in _itemArray rather than in the base
' collection's list.
Imports System.IO
Imports System.Net

Public Class RssChannel
    Inherits CollectionBase
    Public Structure RssItem
        Public value As Hashtable
        Public attribute As Hashtable
        Public Sub New(ByVal valueHash As Hashtable, ByVal attributeHash As Hashtable)
            value = valueHash
            attribute = attributeHash
        End Sub

    End Structure

    'turns out xmlTextReader didnt work with certain types of RSS.  i guess every RSS feed is formatted slightly different.
    'tested all of these RSS feeds with this class

    'http://slashdot.org/favicon.ico?http://slashdot.org/slashdot.rss
    'http://wwwimages.adobe.com/www.adobe.com/pdf/news2/news.xml


    'private stuff
    Private _xmltxt As String
    Private _xml As XmlDocument
    Private _itemArray As New ArrayList
    Private _channelValues As New Hashtable
    Private _channelAtrValues As New Hashtable

    'populating values.  ive tried to assume all proper data before you start searching for it.
    Public Sub New(ByVal file As StreamReader)
        _xml = New XmlDocument
        ' With no resolver, Load does not fetch external DTDs or entities named in the feed.
        _xml.XmlResolver = Nothing
        _xml.Load(file)
        Me.read()
    End Sub

    Public Sub New(ByVal url As String)
        Dim wr As HttpWebRequest
        Dim ws As HttpWebResponse = Nothing
        Dim rd As StreamReader

        Try
            Dim url1 As Uri = New Uri(url)
            wr = HttpWebRequest.Create(url1)
            ws = wr.GetResponse
            rd = New StreamReader(ws.GetResponseStream())
            _xml = New XmlDocument
            _xml.XmlResolver = Nothing
            _xml.Load(rd)

            Me.read()
        Finally
            ' The response is closed even when Load or read throws.
            If ws IsNot Nothing Then ws.Close()
        End Try
    End Sub 'New

    Public Function getChannelValue(ByVal name As String) As String
        ' A name is present only if some channel child carried it, so optional elements can make
        ' this throw.
        If _channelValues.ContainsKey(name) Then
            Return _channelValues.Item(name)
        Else
            Throw New Exception("ChannelVar: " & name & " Doesnt Exist")
        End If
    End Function

    Public Function getChannelAttribute(ByVal name As String) As Hashtable
        If _channelAtrValues.ContainsKey(name) Then
            Return _channelAtrValues.Item(name)
        Else
            Throw New Exception("ChannelAtrVar: " & name & " Doesnt Exist")
        End If
    End Function
    Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As RssItem
        Get
            ' Valid indexes run from 0 to Count-1, so with 3 items only 0, 1 and 2 pass.
            If index < 0 Or index > _itemArray.Count - 1 Then Throw New Exception("Index is out of range.")
            Dim value As RssItem
            Dim entry As Object
            entry = _itemArray.Item(index)
            ' A Nothing entry yields a default RssItem whose two tables are Nothing.
            If entry Is Nothing Then
                Return value
            Else
                Return entry
            End If
        End Get
    End Property

    Public Function count() As Integer
        Return _itemArray.Count
    End Function

    Private Sub read()
        Try
            Me.loadChannelVars()
            Me.loadItemArray()
        Catch ex As Exception
            ' Callers get a plain Exception with only the inner message; the original type and
            ' stack trace are not kept.
            Throw New Exception(ex.Message)
        End Try
    End Sub 'Read

    Private Sub loadChannelVars()
        Dim Channel As XmlNode
        Dim hash As Hashtable
        Dim x As XmlNode
        Dim i As Integer
        For Each Channel In _xml.SelectNodes("/rss/channel")
            For Each x In Channel.ChildNodes
                hash = New Hashtable
                If x.Name <> "item" AndAlso Not _channelValues.ContainsKey(x.Name) Then
                    ' a channel child name that appears twice keeps only its first value
                    ' and attributes.
                    _channelValues.Add(x.Name, x.InnerText)
                    ' The If gives 0 for nodes without an attribute collection, such as text
                    ' nodes, so the loop runs from 0 to -1 and does nothing.
                    For i = 0 To If(x.Attributes Is Nothing, 0, x.Attributes.Count) - 1
                        hash.Add(x.Attributes(i).Name, x.Attributes(i).InnerText)
                    Next
                    _channelAtrValues.Add(x.Name, hash)
                End If
            Next
        Next
    End Sub

    Private Sub loadItemArray()
        Dim c As Hashtable
        Dim d As Hashtable
        Dim item As XmlNode
        Dim y As XmlNode
        Dim p As Hashtable
        Dim a As Integer
        For Each item In _xml.SelectNodes("/rss/channel/item")
            c = New Hashtable
            d = New Hashtable
            For Each y In item.ChildNodes
                p = New Hashtable
                ' The first occurrence of a child name stores its text and attributes. Later
                ' occurrences change only the text entry, so the first attributes are kept.
                If Not c.ContainsKey(y.Name) Then
                    c.Add(y.Name, y.InnerText)
                    For a = 0 To If(y.Attributes Is Nothing, 0, y.Attributes.Count) - 1
                        p.Add(y.Attributes(a).Name, y.Attributes(a).InnerText)
                    Next
                    d.Add(y.Name, p)
                Else
                    Try
                        ' These late-bound calls work only once the entry is an ArrayList. On a
                        ' String, count fails, and the catch turns the entry into a list. For
                        ' three category elements "a", "b" and "c": "b" makes the list {a, b},
                        ' then "c" is added to give {a, b, c}.
                        c.Item(y.Name).count()
                        c.Item(y.Name).add(y.InnerText)
                    Catch ex As Exception
                        Dim temArray As New ArrayList
                        temArray.Add(c.Item(y.Name))
                        temArray.Add(y.InnerText)
                        c.Item(y.Name) = temArray
                    End Try
                End If
            Next
            ' Each item gets the fresh tables created for it, so no item shares tables with
            ' another.
            _itemArray.Add(New RssItem(c, d))
        Next 'For Each item In "/rss/channel/item"
    End Sub

End Class

Imports System.Net
Imports System.Text
Imports System.Threading

Public Class RssChannelTests

    Private Const Feed As String =
        "<rss version=""2.0""><channel><title>News</title><image url=""logo.png"" width=""88"">Logo</image>" &
        "<item><title>One</title><category>a</category><category>b</category><category>c</category>" &
        "<enclosure url=""one.mp3"" length=""12""/></item>" &
        "<item><title>Two</title></item></channel></rss>"

    Private Shared Function Load(ByVal xml As String) As RssChannel
        Return New RssChannel(New StreamReader(New MemoryStream(Encoding.UTF8.GetBytes(xml))))
    End Function

    <Fact>
    Public Sub ReadsChannelValuesAttributesAndItems()
        Dim channel = Load(Feed)
        Assert.Equal("News", channel.getChannelValue("title"))
        Assert.Equal("88", channel.getChannelAttribute("image")("width"))
        Assert.Equal(2, channel.count())
        Assert.Equal("Two", channel(1).value("title"))
        Dim categories = Assert.IsType(Of ArrayList)(channel(0).value("category"))
        Assert.Equal(New Object() {"a", "b", "c"}, categories.ToArray())
        Dim enclosure = Assert.IsType(Of Hashtable)(channel(0).attribute("enclosure"))
        Assert.Equal("one.mp3", enclosure("url"))
    End Sub

    <Fact>
    Public Sub UnknownChannelValueRaisesItsError()
        Dim channel = Load(Feed)
        Dim ex = Assert.Throws(Of Exception)(Function() channel.getChannelValue("missing"))
        Assert.Equal("ChannelVar: missing Doesnt Exist", ex.Message)
        Assert.Throws(Of Exception)(Function() channel(2))
    End Sub

    <Fact>
    Public Sub ReadsAChannelWithRepeatedChildrenAndComments()
        Dim channel = Load("<rss version=""2.0""><channel><!-- news --><title>News</title><category>a</category><category>b</category>" &
                           "<item><!-- first --><title>One</title></item></channel></rss>")
        Assert.Equal("News", channel.getChannelValue("title"))
        Assert.Equal("a", channel.getChannelValue("category"))
        Assert.Equal("One", channel(0).value("title"))
    End Sub

    <Fact>
    Public Sub ReadsAFeedServedOverHttp()
        Dim port = New Random().Next(20000, 40000)
        Dim prefix = "http://127.0.0.1:" & port & "/"
        Using listener As New HttpListener()
            listener.Prefixes.Add(prefix)
            listener.Start()
            Dim server As New Thread(
                Sub()
                    Dim context = listener.GetContext()
                    Dim body = Encoding.UTF8.GetBytes(Feed)
                    context.Response.ContentType = "application/rss+xml"
                    context.Response.OutputStream.Write(body, 0, body.Length)
                    context.Response.Close()
                End Sub)
            server.Start()
            Dim channel As New RssChannel(prefix & "feed.xml")
            server.Join()
            Assert.Equal("News", channel.getChannelValue("title"))
            Assert.Equal("One", channel(0).value("title"))
        End Using
    End Sub

End Class

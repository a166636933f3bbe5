Module RssExample

    'usage: RssExample.exe <feed file or url>
    Sub Main(ByVal args As String())
        Dim channel As RssChannel
        If File.Exists(args(0)) Then
            channel = New RssChannel(New StreamReader(args(0)))
        Else
            channel = New RssChannel(args(0))
        End If
        Console.WriteLine(channel.getChannelValue("title"))
        For i As Integer = 0 To channel.count() - 1
            Console.WriteLine("  " & channel(i).value("title"))
        Next
    End Sub

End Module

Imports Xunit

Public Class WhoisTests
    Private ReadOnly said As New List(Of String)
    Private ReadOnly plugin As New Whois.Plugin

    Public Sub New()
        SetUrl("Whois.My.MySettings, Whois", "Whois_net_webservicex_www_whois", Services & "whois.asmx")
        ' This plugin's event passes sender and event args, so the command text is taken from
        ' e.Command.
        AddHandler plugin.ExecuteCommand, Sub(sender, e) said.Add(e.Command)
    End Sub

    <Fact>
    Public Sub WhoisAnswersTheFlattenedRecord()
        plugin.Load()
        plugin.OnPrivateMessage("alice", "!whois example.com", "#net", 1, "localhost")
        plugin.OnPrivateMessage("alice", "!Whois", "#net", 1, "localhost")
        plugin.Dispose()
        ' The doubled space after "#net" is part of the flattened record as the stub returns it.
        Assert.Equal(New String() {
            "bind_add !Whois bot_noop 1 ""hostname"" ""Get domain name registration record by Host/Domain Name.""",
            "bot_say #net  Domain Name: EXAMPLE.COM Registrar: RESERVED-INTERNET ASSIGNED NUMBERS AUTHORITY Name Server: A.IANA-SERVERS.NET Name Server: B.IANA-SERVERS.NET Status: clientDeleteProhibited",
            "bot_say #net The syntax of the command is incorrect.",
            "bind_del !Whois"}, said)
    End Sub

    <Fact>
    Public Sub FailedCallAnswersItsErrorToTheNickAndLevelZeroGetsNothing()
        ' Nothing listens on localhost port 9, so the call fails with a refused connection.
        SetUrl("Whois.My.MySettings, Whois", "Whois_net_webservicex_www_whois", "http://localhost:9/whois.asmx")
        plugin.OnPrivateMessage("alice", "!whois example.com", "#net", 0, "localhost")
        ' With an empty channel, the error goes to the nick, as the expected "bot_say alice"
        ' shows.
        plugin.OnPrivateMessage("alice", "!whois example.com", "", 1, "localhost")
        ' Assert.Single also proves that the level-0 message produced no command at all.
        Assert.Equal("bot_say alice Error: ConnectFailure (Connection refused)", Assert.Single(said))
    End Sub

    <Fact>
    Public Sub CarriageReturnsInTheRecordAreFlattenedToo()
        ' A service that writes each CR of its CRLF lines as &#xD; gets it past the XML reader.
        Dim listener As New Net.HttpListener
        ' This port must be free; the listener serves a single request, since BeginGetContext is
        ' called only once.
        listener.Prefixes.Add("http://localhost:8098/")
        listener.Start()
        listener.BeginGetContext(
            Sub(result)
                Dim response = listener.EndGetContext(result).Response
                ' The &#xD; entity survives XML parsing as a real carriage return, so the record
                ' contains CRLF pairs rather than bare line feeds.
                Dim reply = Text.Encoding.UTF8.GetBytes("<Envelope xmlns='http://schemas.xmlsoap.org/soap/envelope/'><Body>" &
                    "<GetWhoISResponse xmlns='http://www.webservicex.net'><GetWhoISResult>Domain Name: EXAMPLE.NET&#xD;" & vbLf &
                    "Status: active&#xD;" & vbLf & "</GetWhoISResult></GetWhoISResponse></Body></Envelope>")
                response.ContentType = "text/xml; charset=utf-8"
                response.OutputStream.Write(reply, 0, reply.Length)
                response.Close()
            End Sub, Nothing)
        SetUrl("Whois.My.MySettings, Whois", "Whois_net_webservicex_www_whois", "http://localhost:8098/whois.asmx")
        plugin.OnPrivateMessage("alice", "!whois example.net", "#net", 1, "localhost")
        ' Stopping here is only sound because OnPrivateMessage has already finished its request
        ' and emitted its command.
        listener.Stop()
        ' Each CRLF pair becomes one space, including the trailing one: "EXAMPLE.NET\r\nStatus:
        ' active\r\n" yields "EXAMPLE.NET Status: active ".
        Assert.Equal("bot_say #net Domain Name: EXAMPLE.NET Status: active ", Assert.Single(said))
    End Sub
End Class

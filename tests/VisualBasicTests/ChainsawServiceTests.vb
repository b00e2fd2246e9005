Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' These tests need a web service listening on localhost:8087 and start the bot themselves under
''' mono.
''' </summary>
Public Class ChainsawServiceTests
    Private Const ServiceNamespace As String = "http://tempuri.org/chainsaw/Service"

    ''' <summary>Calls a web method of the hosted Chainsaw web service and returns its result.</summary>
    Private Shared Function CallService(ByVal method As String, ByVal parameters As String) As String
        Using client As New WebClient()
            client.Headers("Content-Type") = "text/xml; charset=utf-8"
            client.Headers("SOAPAction") = """" & ServiceNamespace & "/" & method & """"
            ' Parameters are spliced into the envelope unescaped, so callers pass ready-made XML
            ' child elements, or an empty string for none.
            Dim reply As String = client.UploadString("http://localhost:8087/chainsaw/service.asmx",
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><" & method &
                " xmlns=""" & ServiceNamespace & """>" & parameters & "</" & method & "></soap:Body></soap:Envelope>")
            ' Single throws unless the reply has exactly one element named method plus "Result" in
            ' the service namespace; Value is its concatenated text.
            Return XDocument.Parse(reply).Descendants(XName.Get(method & "Result", ServiceNamespace)).Single().Value
        End Using
    End Function

    <Fact>
    Public Sub WebMethodsPassToTheBotsRemoteLayer()
        ' With no bot running, the version call must fault; WebClient turns the HTTP error status
        ' into a WebException whose Response still carries the SOAP fault body.
        Dim fault = Assert.Throws(Of WebException)(Function() CallService("version", ""))
        Assert.Contains("soap:Fault", New StreamReader(fault.Response.GetResponseStream()).ReadToEnd())

        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        ' The bot executable and the Whois.dll path are each wrapped in quotes, so a base
        ' directory containing spaces stays a single argument.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(folder, "ChainsawBot.exe") & """ """ & Path.Combine(folder, "Whois.dll") & """")
        start.UseShellExecute = False
        start.RedirectStandardInput = True
        start.RedirectStandardOutput = True
        Using bot As Process = Process.Start(start)
            Try
                ' Whois answers each line with its syntax message once the bot has seen the nick.
                bot.StandardInput.WriteLine("alice #games !whois")
                bot.StandardInput.WriteLine("bob #games !whois")
                Dim answers As Integer = 0
                ' Waiting for both syntax replies ensures the bot has processed both nicks before
                ' listUsers is asked; a Nothing line means the bot's output ended early.
                Do While answers < 2
                    Dim line As String = bot.StandardOutput.ReadLine()
                    Assert.NotNull(line)
                    If line = "[#games] The syntax of the command is incorrect." Then answers += 1
                Loop
                ' The expected order is alice before bob, matching the order the two lines were
                ' written.
                Assert.Equal("alice,bob", CallService("listUsers", "<channel>#games</channel>"))
                Assert.Equal("[#games] hello from the web", CallService("speak", "<message>bot_say #games hello from the web</message>"))
                Assert.StartsWith("Chainsaw stand-in ", CallService("version", ""))
            Finally
                ' WaitForExit blocks until the bot ends, which relies on it stopping once its
                ' standard input is closed.
                bot.StandardInput.Close()
                bot.WaitForExit()
            End Try
        End Using
    End Sub
End Class

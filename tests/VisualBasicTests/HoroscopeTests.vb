Imports Xunit

Public Class HoroscopeTests
    Private Const Signs As String = "Aries, Taurus, Gemini, Cancer, Leo, Virgo, Libra, Scorpio, Sagittarius, Capricorn, Aquarius, Pisces"
    Private ReadOnly said As New List(Of String)
    Private ReadOnly plugin As New Horoscope.CPlugin

    Public Sub New()
        ' Field initializers have already created the plugin, so the URL is set before Load, and
        ' xUnit's new instance per test repeats this for every test.
        SetUrl("Horoscope.My.MySettings, Horoscope", "Horoscope_com_swanandmokashi_www_Horoscope", Services & "horoscope.asmx")
        AddHandler plugin.ExecuteCommand, Sub(command) said.Add(command)
    End Sub

    <Fact>
    Public Sub HoroscopeAnswersTheSignsForecast()
        plugin.Load()
        plugin.HandlePrivateMessage("bob", "!horoscope LEO", "#stars", 1)
        plugin.HandlePrivateMessage("bob", "!Horoscope dragon", "", 1)
        plugin.HandlePrivateMessage("bob", "!horoscope", "#stars", 1)
        plugin.HandlePrivateMessage("bob", "!horoscope leo", "#stars", 0)
        plugin.Dispose()
        ' Load produces the bind and both unbracketed "Supported signs" lines; "LEO" is answered
        ' as "Leo" wrapped in IRC bold (Chr(2)); the unknown sign with an empty channel is
        ' answered to bob; a missing sign gives the syntax message; level 0 adds nothing.
        Assert.Equal(New String() {
            "bind_add !Horoscope bot_noop 1 ""sign"" ""Shows the daily forecast for the zodiac sign.""",
            "bot_say ""Supported signs:""",
            "bot_say """ & Signs & """",
            "bot_say #stars " & Chr(2) & "Leo" & Chr(2) & ": Others follow your lead in a group project.",
            "bot_say bob Supported signs: " & Signs,
            "bot_say #stars The syntax of the command is incorrect.",
            "bind_del !Horoscope"}, said)
    End Sub
End Class

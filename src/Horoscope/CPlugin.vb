' Replies to a chat command with the daily forecast for a zodiac sign, fetched from a web service.
' Load binds the command and announces the sign list, and Dispose removes that binding, so the two
' bracket the plugin's life. HandlePrivateMessage parses the text with the shared Library helper
' and queries the service on every request. Replies go back by raising ExecuteCommand with bot_say
' lines for the host to run.
Imports Nornedor

Public Class CPlugin
    Implements Chainsaw.Interfaces.IChainsaw
    Public Event ExecuteCommand(ByVal strText As String) Implements Chainsaw.Interfaces.IChainsaw.ExecuteCommand
    Private _Library As New Library
    Public Sub AddNick(ByVal channel As String, ByVal nick As String, ByVal host As String) Implements Chainsaw.Interfaces.IChainsaw.AddNick
    End Sub
    Public Sub ChangeNick(ByVal oldNick As String, ByVal newNick As String) Implements Chainsaw.Interfaces.IChainsaw.ChangeNick
    End Sub
    Public Sub Dispose() Implements Chainsaw.Interfaces.IChainsaw.Dispose
        RaiseEvent ExecuteCommand("bind_del !Horoscope")
    End Sub
    Public Sub HandlePrivateMessage(ByVal nick As String, ByVal text As String, ByVal channel As String, ByVal userLevel As Integer) Implements Chainsaw.Interfaces.IChainsaw.HandlePrivateMessage
        ' Users below level 1 get no reply at all, not even the syntax message.
        If userLevel < 1 Then Exit Sub
        Select Case _Library.ExtractArgument(text, 1).ToLower
            Case "!horoscope"
                Select Case _Library.ExtractArgument(text, 2)
                    Case ""
                        ' Replies go to the channel, or to the sender's nick when the channel is
                        ' empty.
                        RaiseEvent ExecuteCommand("bot_say " & IIf(channel = "", nick, channel) & " The syntax of the command is incorrect.")
                    Case Else
                        Dim colSigns As Horoscope.com.swanandmokashi.www.ZodiacSigns(), strTemp As String
                        Dim objService As New Horoscope.com.swanandmokashi.www.Horoscope
                        ' The service is queried fresh on each request and disposed once the array
                        ' is read.
                        objService.Proxy = _Library.GetDummyProxy(objService)
                        colSigns = objService.GetHoroscope
                        objService.Dispose()
                        For i As Integer = 0 To colSigns.GetUpperBound(0)
                            ' Matching ignores case, and the first match replies and exits, so any
                            ' later entry with the same name is never reached.
                            If colSigns(i).ZodiacSign.ToLower = _Library.ExtractArgument(text, 2).ToLower Then
                                strTemp = Chr(2) & colSigns(i).ZodiacSign & Chr(2) & ": " & _Library.RightOf(colSigns(i).DailyForecast, "Yahoo!", True, False)
                                strTemp = Replace(strTemp, vbTab, "")
                                strTemp = Replace(strTemp, vbLf, "")
                                strTemp = Replace(strTemp, vbCr, "")
                                ' Doubled spaces are collapsed until none remain, so four spaces
                                ' become two and then one.
                                While InStr(strTemp, "  ") > 0
                                    strTemp = Replace(strTemp, "  ", " ")
                                End While
                                RaiseEvent ExecuteCommand("bot_say " & IIf(channel = "", nick, channel) & " " & strTemp)
                                Exit Sub
                            End If
                        Next
                        ' Reached only when no sign matched. strTemp is still Nothing, which
                        ' equals "" in VB, so the first sign gets the prefix: Aries and Taurus
                        ' give "Supported signs: Aries, Taurus".
                        For i As Integer = 0 To colSigns.GetUpperBound(0)
                            strTemp += IIf(strTemp = "", "Supported signs: ", ", ") + colSigns(i).ZodiacSign
                        Next
                        RaiseEvent ExecuteCommand("bot_say " & IIf(channel = "", nick, channel) & " " & strTemp)
                End Select
        End Select
    End Sub
    Public Sub Load() Implements Chainsaw.Interfaces.IChainsaw.Load
        RaiseEvent ExecuteCommand("bind_add !Horoscope bot_noop 1 ""sign"" ""Shows the daily forecast for the zodiac sign.""")
        RaiseEvent ExecuteCommand("bot_say ""Supported signs:""")
        Dim colSigns As Horoscope.com.swanandmokashi.www.ZodiacSigns(), strTemp As String
        Dim objService As New Horoscope.com.swanandmokashi.www.Horoscope
        objService.Proxy = _Library.GetDummyProxy(objService)
        colSigns = objService.GetHoroscope
        objService.Dispose()
        For i As Integer = 0 To colSigns.GetUpperBound(0)
            strTemp += IIf(strTemp = "", "", ", ") + colSigns(i).ZodiacSign
        Next
        ' The list is quoted as one argument. An empty array leaves strTemp as Nothing and sends
        ' empty quotes.
        RaiseEvent ExecuteCommand("bot_say """ & strTemp & """")
    End Sub
    ''' <summary>
    ''' Raw messages, internal messages and nick changes are ignored.
    ''' </summary>
    Public Sub HandleRawMessage(ByVal strData As String) Implements Chainsaw.Interfaces.IChainsaw.HandleRawMessage
    End Sub
    Public Sub RemoveNick(ByVal strChannel As String, ByVal strNick As String) Implements Chainsaw.Interfaces.IChainsaw.RemoveNick
    End Sub
    Public Sub HandleInternalMessage(ByVal text As String) Implements Chainsaw.Interfaces.IChainsaw.HandleInternalMessage
    End Sub
End Class

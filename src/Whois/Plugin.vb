''' <summary>
''' Registers a "!Whois" command with the host when loaded and removes it when disposed. Both steps,
''' like every reply, are sent by raising ExecuteCommand with a command string. OnPrivateMessage
''' answers messages from users at level 1 or higher whose first token is "!whois". It splits the
''' message into tokens with ExtractArgument and ExtractArg, which understand quoted tokens, and
''' sends the second token to the SOAP proxy's GetWhoIS. LeftOf trims the reply, the whitespace is
''' flattened, and the result goes out as a bot_say to the channel, or to the nick for a private
''' query. The other callbacks are empty.
''' </summary>
Public Class Plugin
    Implements Chainsaw.Interfaces.IPlugin

    ''' <summary>
    ''' One args object is shared by every raise, so each caller sets Command just before RaiseEvent
    ''' and overwrites the previous command.
    ''' </summary>
    Private _eventArgs As New Chainsaw.Interfaces.ExecuteCommandEventArgs

    Public Event ExecuteCommand(ByVal sender As Object, ByVal e As Chainsaw.Interfaces.ExecuteCommandEventArgs) _
        Implements Chainsaw.Interfaces.IPlugin.ExecuteCommand

    Public Sub OnNickAdd(ByVal channel As String, ByVal nick As String, ByVal host As String, ByVal server As String) _
        Implements Chainsaw.Interfaces.IPlugin.OnNickAdd

    End Sub

  Public Sub OnNickChange(ByVal oldNick As String, ByVal newNick As String, ByVal server As String) _
        Implements Chainsaw.Interfaces.IPlugin.OnNickChange

    End Sub

    Public Sub Dispose() Implements Chainsaw.Interfaces.IPlugin.Dispose
        ' Removes the binding added in Load.
        _eventArgs.Command = "bind_del !Whois"
        RaiseEvent ExecuteCommand(Me, _eventArgs)
    End Sub

    ''' <summary>
    ''' Returns the first length characters, the whole text when length reaches its length, or empty
    ''' for null or empty text; Left("whois", 3) gives "who".
    ''' </summary>
    Public Shared Function Left(ByVal text As String, ByVal length As Integer) As String
        If String.IsNullOrEmpty(text) Then
            Return String.Empty
        End If
        If length >= text.Length Then
            Return text
        End If
        Return text.Substring(0, length)
    End Function

    ''' <summary>
    ''' Returns the 1-based argument-th token by calling ExtractArg once per position; each call
    ''' strips one token from the local copy. For "!whois example.com" and argument 2, the first
    ''' pass yields "!whois" and the second "example.com". Past the last token ExtractArg yields
    ''' empty, so the result is "".
    ''' </summary>
    Private Shared Function ExtractArgument(ByVal text As String, ByVal argument As Integer) As String
        If String.IsNullOrEmpty(text) Then
            Return ""
        End If
        Dim pos As Integer = 0
        Dim result As String = String.Empty
        ' Spaces are collapsed only when there are no quotes, so spacing inside a quoted token is
        ' kept.
        If text.IndexOf("""") = -1 Then
            ' Remove double spaces if there are no quotes
            Do While text.IndexOf("  ") <> -1
                text = Replace(text, "  ", " ")
            Loop
        End If
        Do While pos <> argument
            pos += 1
            result = ExtractArg(text)
            text = text.Trim()
        Loop

        If result Is Nothing Then result = ""

        Return result
    End Function

    ''' <summary>
    ''' Removes the leading token from Text (ByRef) and returns it. A quoted token yields the text
    ''' between its quotes, and an unquoted token ends at the first space or quote. With an unclosed
    ''' quote it returns empty and leaves Text merely trimmed.
    ''' </summary>
    Private Shared Function ExtractArg(ByRef Text As String) As String
        Dim pos As Integer
        Dim posquote As Integer
        Dim posspace As Integer
        Dim poseot As Integer
        Dim result As String

        Text = Text.Trim()
        If Left(Text, 1) = """" Then
            ' The argument starts with a double quotes
            pos = Text.IndexOf("""", 1) + 1
            If pos > 0 Then
                ' ending double quotes found.  Return the arg enclosed
                ' in quotes
                result = Text.Substring(1, pos - 2)
                Text = Right(Text, Text.Length - pos)
            Else
                ' no closing quotes... return string.empty
                Return String.Empty
            End If
        Else
            ' Return the string up to the first space or double quote
            posspace = Text.IndexOf(" ") + 1
            posquote = Text.IndexOf("""") + 1
            ' For "!whois example.com" (length 18), posspace is 7 and posquote becomes 19. pos is
            ' 7, so the result is "!whois" and Text keeps its last 12 characters, " example.com".
            If posspace = 0 Then posspace = Text.Length + 1
            poseot = Text.Length + 1
            If posquote = 0 Then posquote = Text.Length + 1
            pos = posspace

            If poseot < pos Then pos = poseot
            If posquote < pos Then pos = posquote

            result = Left(Text, pos - 1)

            ' The token ran to the end of the text, so nothing remains.
            If pos > Text.Length Then
                Text = String.Empty
            Else
                ' The delimiter stays at the front of Text. A space is trimmed away later, and a
                ' quote opens the next quoted token.
                Text = Right(Text, Text.Length - pos + 1)
            End If
        End If

        ' Clean result
        result = result.Trim()
        ' A token of only spaces returns empty before Text is trimmed; the next call trims it
        ' anyway.
        If String.IsNullOrEmpty(result) Then
            Return String.Empty
        End If

        Text = Text.Trim()
        Return result
    End Function

    Public Sub OnPrivateMessage(ByVal nick As String, ByVal text As String, ByVal channel As String, ByVal userLevel As Integer, ByVal server As String) Implements Chainsaw.Interfaces.IPlugin.OnPrivateMessage
        'What triggers the command: !whois or !whois hostname.com and users level is 1 or higher 
        'Output: Syntax requires a Host/Domain Name to be followed after !whois.  Different registers have diffirent fields and collected information is only whats available. 

        If userLevel < 1 Then Exit Sub
        ' The first token is compared case-insensitively, so "!WHOIS" also triggers.
        If String.Compare(ExtractArgument(text, 1), "!whois", True) = 0 Then

            'Check if its just a query
            If String.IsNullOrEmpty(ExtractArgument(text, 2)) Then
                ' send help
                _eventArgs.Command = "bot_say " & IIf(channel = "", nick, channel) & " The syntax of the command is incorrect."
                RaiseEvent ExecuteCommand(Me, _eventArgs)
            Else
                ' A new proxy is made for each request and disposed after the call, whether it
                ' succeeded or threw.
                Dim myService As New net.webservicex.www.whois
                Dim strReply As String
                Try
                    ' The call is synchronous, so this handler blocks until the service replies or
                    ' fails.
                    strReply = myService.GetWhoIS(ExtractArgument(text, 2))
                    ' Drops everything from the first "NOTICE:" on, ignoring case.
                    strReply = Plugin.LeftOf(strReply, "NOTICE:")
                    ' Tabs, carriage returns, line feeds and runs of spaces are flattened so the record is
                    ' sent as one chat line.
                    strReply = Replace(strReply, vbTab, " ")
                    strReply = Replace(strReply, vbLf, " ")
                    strReply = Replace(strReply, vbCr, " ")
                    Do While InStr(strReply, "  ") > 0
                        strReply = Replace(strReply, "  ", " ")
                    Loop
                    ' This cut runs after flattening, so the marker is matched against
                    ' single-spaced text.
                    strReply = Plugin.LeftOf(strReply, " >>> ") '  Last update of whois database: Sat, 14 Oct 2006 01:10:15 UTC  <<< 
                Catch ex As Exception
                    ' Any failure during the call or the trimming is sent to the chat as the
                    ' exception message instead of propagating.
                    strReply = ex.Message
                End Try
                myService.Dispose()
                ' An empty channel means a private query, so the reply goes to the nick.
                _eventArgs.Command = "bot_say " & IIf(channel = "", nick, channel) & " " & strReply
                RaiseEvent ExecuteCommand(Me, _eventArgs)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the text before the first case-insensitive match of delim. It returns the whole text
    ''' when delim is absent or empty, and empty for null or empty text. LeftOf("abc NOTICE: x",
    ''' "notice:") finds index 4 and returns "abc ".
    ''' </summary>
    Public Shared Function LeftOf(ByVal text As String, ByVal delim As String) As String
        If String.IsNullOrEmpty(text) Then
            Return String.Empty
        End If
        Dim pos As Integer = text.IndexOf(delim, StringComparison.OrdinalIgnoreCase) + 1
        ' An empty delim matches at index 0, giving pos 1, so the length check is what returns the
        ' whole text.
        If pos = 0 OrElse delim.Length = 0 Then
            Return text
        End If
        Return Left(text, pos - 1)
    End Function

    Public Sub Load() Implements Chainsaw.Interfaces.IPlugin.Load
        ' Registers the trigger at level 1, matching the userLevel check in OnPrivateMessage.
        _eventArgs.Command = "bind_add !Whois bot_noop 1 ""hostname"" ""Get domain name registration record by Host/Domain Name."""
        RaiseEvent ExecuteCommand(Me, _eventArgs)
    End Sub

    Public Sub OnRawMessage(ByVal data As String, ByVal server As String) Implements Chainsaw.Interfaces.IPlugin.OnRawMessage

    End Sub

    Public Sub OnNickRemove(ByVal channel As String, ByVal nick As String, ByVal reason As String, ByVal server As String) _
        Implements Chainsaw.Interfaces.IPlugin.OnNickRemove

    End Sub
    Public Sub OnInternalMessage(ByVal text As String) Implements Chainsaw.Interfaces.IPlugin.OnInternalMessage

    End Sub
End Class

/*
 * Lets chat users list the players on a game server. Load registers six commands with the host and
 * announces the supported game types. HandlePrivateMessage maps each command to a game-type name
 * and passes the message to QueryGame, which parses it, queries the server, and replies line by
 * line. All output and binding goes through the ExecuteCommand event, which the host must
 * subscribe to before Load or Dispose is called; otherwise raising the null event throws.
 */
using System;
using System.Threading;
using Chainsaw.Interfaces;
using GameServerInfo;
using Pmcc;

namespace QueryGameServer
{
    public class CPlugin : IChainsaw
    {
        public CPlugin()
        {
        }

        #region IChainsaw Members
        public void AddNick(string channel, string nick, string host)
        {
        }

        public void ChangeNick(string oldNick, string newNick)
        {
        }

        public void Dispose()
        {
            // Removes the same six binds that Load adds.
            ExecuteCommand("bind_del !Query");
            ExecuteCommand("bind_del !CS");
            ExecuteCommand("bind_del !CSCZ");
            ExecuteCommand("bind_del !CSS");
            ExecuteCommand("bind_del !Q3");
            ExecuteCommand("bind_del !D3");
        }

        /// <summary>
        /// Replies to channelOrNick. Any parse or query exception gives the same offline message as
        /// a server that does not answer.
        /// </summary>
        private void QueryGame(string text, string channelOrNick)
        {
            try
            {
                // The game name is read after a space and must match a GameType member exactly,
                // because Enum.Parse here is case-sensitive. For "!CS host:27015", the shortcut
                // first makes "!CS host:27015 CounterStrike", so the server is read as "host", the
                // port as 27015 and the type as CounterStrike.
                string gameType = library.RightOf(text, " ", false, true);
                string serverName = library.LeftOf(library.RightOf(text, " ", false, false), ":", false, false);
                int serverPort = int.Parse(library.LeftOf(library.RightOf(text, ":", false, false), " ", false, false));
                GameType type = (GameType)Enum.Parse(typeof(GameType), gameType);
                GameServer g = new GameServer(serverName, serverPort, type);
                g.DebugMode = false;
                g.QueryServer();
                if (g.IsOnline == false)
                {
                    ExecuteCommand("bot_say " + channelOrNick + " Error: server is offline or not responding.");
                    return;
                }
                foreach (Player p in g.Players)
                {
                    ExecuteCommand("bot_say " + channelOrNick +
                        " Name: " + GameServer.CleanName(p.Name) +
                        ", Score: " + p.Score +
                        ", Ping: " + p.Ping +
                        ", Time: " + p.Time);
                    // Waits two seconds after each player line, so the calling thread is blocked
                    // for about 20 seconds on a 10-player server.
                    Thread.Sleep(2000);
                }
                ExecuteCommand("bot_say " + channelOrNick + " " + g.Players.Count + " players.");
            }
            catch (Exception)
            {
                ExecuteCommand("bot_say " + channelOrNick + " Error: server is offline or not responding.");
                return;
            }
        }

        public void HandlePrivateMessage(string nick, string text, string channel, int userLevel)
        {
            // Users below level 1 are ignored, which matches the level 1 given in each bind_add.
            if (userLevel < 1)
                return;

            // Upper-casing the first word makes matching case-insensitive, so "!cs" and "!CS" both
            // match.
            string upper_first_token = library.ExtractArgument(text, 1).ToUpper();

            switch (upper_first_token)
            {
                case "!QUERY":
                    // An empty channel marks a private message, so the reply goes back to the
                    // sender's nick.
                    QueryGame(text, channel == "" ? nick : channel);
                    break;

                case "!CS":
                    // Shortcuts append the enum member name so QueryGame can parse them like a
                    // full !Query command.
                    QueryGame(text + " CounterStrike", channel == "" ? nick : channel);
                    break;

                case "!CSCZ":
                    QueryGame(text + " CounterStrikeConditionZero", channel == "" ? nick : channel);
                    break;

                case "!CSS":
                    QueryGame(text + " CounterStrikeSource", channel == "" ? nick : channel);
                    break;

                case "!Q3":
                    QueryGame(text + " Quake3", channel == "" ? nick : channel);
                    break;

                case "!D3":
                    QueryGame(text + " Doom3", channel == "" ? nick : channel);
                    break;

                default:
                    break;
            }
        }

        public void Load()
        {
            ExecuteCommand("bind_add !Query bot_noop 1 \"server:port game\" \"Shows the players present in the specified server.\"");
            ExecuteCommand("bind_add !CS bot_noop 1 \"server:port\" \"Shows the players present in the specified server.\"");
            ExecuteCommand("bind_add !CSCZ bot_noop 1 \"server:port\" \"Shows the players present in the specified server.\"");
            ExecuteCommand("bind_add !CSS bot_noop 1 \"server:port\" \"Shows the players present in the specified server.\"");
            ExecuteCommand("bind_add !D3 bot_noop 1 \"server:port\" \"Shows the players present in the specified server.\"");
            ExecuteCommand("bind_add !Q3 bot_noop 1 \"server:port\" \"Shows the players present in the specified server.\"");
            ExecuteCommand("bot_say \"Supported games:\"");
            // Joins the sorted enum names with ", " and adds no separator before the first, so
            // ["Doom3","Quake3"] becomes "Doom3, Quake3".
            string s = "";
            string[] names = Enum.GetNames(typeof(GameType));
            Array.Sort(names);
            foreach (string name in names)
            {
                s += (s == "" ? "" : ", ") + name;
            }
            ExecuteCommand("bot_say \"" + s + "\"");
            ExecuteCommand("bot_say \"" + names.Length + " games.\"");
        }


        /// <summary>
        /// Carries every bot command this plugin issues to the host.
        /// </summary>
        public event IChainsaw.ExecuteCommandEventHandler ExecuteCommand;
        public void RemoveNick(string strChannel, string strNick)
        {
        }

        public void HandleRawMessage(string strData)
        {

        }

        #endregion
        Library library = new Library();

        public void HandleInternalMessage(string text)
        {
        }
    }
}

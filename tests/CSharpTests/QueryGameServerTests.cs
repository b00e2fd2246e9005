using System.Collections.Generic;
using System.Threading;
using QueryGameServer;
using Xunit;

namespace CSharpTests
{
    public class QueryGameServerTests
    {
        static QueryGameServerTests()
        {
            // Each player is name:score:ping:seconds, and the colour codes in ^1Red^7Baron are
            // expected to be cleaned to RedBaron.
            Thread server = new Thread(() => GameServerStandIn.Program.Main(new[] { "27961", "^1Red^7Baron:12:48:300", "Wedge:5:60:90" }));
            server.IsBackground = true;
            server.Start();
            // Gives the stand-in time to bind its port before the first query.
            Thread.Sleep(1000);
        }

        readonly List<string> said = new List<string>();
        readonly CPlugin plugin = new CPlugin();

        /// <summary>
        /// xUnit builds a new instance for each test, so every test starts with a fresh plugin and
        /// an empty said list.
        /// </summary>
        public QueryGameServerTests()
        {
            plugin.ExecuteCommand += command => said.Add(command);
        }

        [Fact]
        public void LoadListsGamesAndCommandsListPlayers()
        {
            plugin.Load();
            Assert.Contains("bind_add !Q3 bot_noop 1 \"server:port\" \"Shows the players present in the specified server.\"", said);
            Assert.Equal(new[] { "bot_say \"CounterStrike, CounterStrikeConditionZero, CounterStrikeSource, Doom3, Quake3\"", "bot_say \"5 games.\"" },
                said.GetRange(said.Count - 2, 2));
            said.Clear();

            plugin.HandlePrivateMessage("alice", "!q3 localhost:27961", "#games", 1);
            plugin.HandlePrivateMessage("alice", "!cs localhost:27961", "", 1);
            // A channel message is answered in the channel and a private one to the nick. The
            // Quake 3 reply carries pings but no time, so Time is zero; the Valve reply carries
            // seconds but no ping, so 300 becomes 00:05:00 and Ping is 0.
            Assert.Equal(new[]
            {
                "bot_say #games Name: RedBaron, Score: 12, Ping: 48, Time: 00:00:00",
                "bot_say #games Name: Wedge, Score: 5, Ping: 60, Time: 00:00:00",
                "bot_say #games 2 players.",
                "bot_say alice Name: RedBaron, Score: 12, Ping: 0, Time: 00:05:00",
                "bot_say alice Name: Wedge, Score: 5, Ping: 0, Time: 00:01:30",
                "bot_say alice 2 players.",
            }, said);
        }

        [Fact]
        public void SilentServerBadPortAndUnknownGameAnswerTheErrorLineAndLevelZeroGetsNothing()
        {
            // Port 27999 has no server, "port" is not a number and Pong is no game, so each gives
            // the same error line; level 0 gets no answer, which leaves three lines.
            plugin.HandlePrivateMessage("alice", "!d3 localhost:27999", "#games", 1);
            plugin.HandlePrivateMessage("alice", "!query localhost:port Quake3", "#games", 1);
            plugin.HandlePrivateMessage("alice", "!query localhost:27961 Pong", "#games", 1);
            plugin.HandlePrivateMessage("alice", "!q3 localhost:27961", "#games", 0);
            Assert.Equal(3, said.Count);
            Assert.All(said, line => Assert.Equal("bot_say #games Error: server is offline or not responding.", line));
        }

        [Fact]
        public void DisposeUnbindsAllSixCommands()
        {
            plugin.Dispose();
            Assert.Equal(new[] { "bind_del !Query", "bind_del !CS", "bind_del !CSCZ", "bind_del !CSS", "bind_del !Q3", "bind_del !D3" }, said);
        }
    }
}

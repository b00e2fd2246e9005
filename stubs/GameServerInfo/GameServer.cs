// Stand-in for the GameServerInfo library, which no registry serves: only the members that
// QueryGameServer calls. QueryServer asks the server over UDP in its game's own query protocol.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace GameServerInfo
{
    public enum GameType
    {
        CounterStrike,
        CounterStrikeConditionZero,
        CounterStrikeSource,
        Quake3,
        Doom3
    }

    public class Player
    {
        public string Name;
        public int Score;
        public int Ping;
        public TimeSpan Time;
    }

    public class GameServer
    {
        readonly string host;
        readonly int port;
        readonly GameType type;

        public GameServer(string host, int port, GameType type)
        {
            this.host = host;
            this.port = port;
            this.type = type;
        }

        /// <summary>Writes each reply received to standard error.</summary>
        public bool DebugMode { get; set; }

        public bool IsOnline { get; private set; }

        public List<Player> Players { get; } = new List<Player>();

        /// <summary>Drops Quake-style colour codes: a caret and the character after it.</summary>
        public static string CleanName(string name)
        {
            StringBuilder clean = new StringBuilder();
            for (int i = 0; i < name.Length; i++)
            {
                if (name[i] == '^' && i + 1 < name.Length)
                    i++;
                else
                    clean.Append(name[i]);
            }
            return clean.ToString();
        }

        /// <summary>
        /// Asks the server for its players. IsOnline stays false when nothing answers within two
        /// seconds; a reply that can't be read throws.
        /// </summary>
        public void QueryServer()
        {
            IsOnline = false;
            Players.Clear();
            try
            {
                using (UdpClient udp = new UdpClient(host, port))
                {
                    udp.Client.ReceiveTimeout = 2000;
                    switch (type)
                    {
                        case GameType.Quake3:
                            ReadQuake3(Ask(udp, Packet(4, "getstatus\n")));
                            break;
                        case GameType.Doom3:
                            ReadDoom3(Ask(udp, Packet(2, "getInfo\0\0\0\0\0")));
                            break;
                        default:
                            ReadValve(udp);
                            break;
                    }
                }
                IsOnline = true;
            }
            catch (SocketException)
            {
                // Nothing answered: IsOnline stays false.
            }
        }

        static byte[] Packet(int marks, string text)
        {
            byte[] packet = new byte[marks + text.Length];
            for (int i = 0; i < marks; i++)
                packet[i] = 0xFF;
            Encoding.ASCII.GetBytes(text, 0, text.Length, packet, marks);
            return packet;
        }

        byte[] Ask(UdpClient udp, byte[] request)
        {
            udp.Send(request, request.Length);
            System.Net.IPEndPoint from = null;
            byte[] reply = udp.Receive(ref from);
            if (DebugMode)
                Console.Error.WriteLine(Encoding.UTF8.GetString(reply));
            return reply;
        }

        static string ReadString(BinaryReader reader)
        {
            List<byte> bytes = new List<byte>();
            for (byte b = reader.ReadByte(); b != 0; b = reader.ReadByte())
                bytes.Add(b);
            return Encoding.UTF8.GetString(bytes.ToArray());
        }

        static void Expect(bool condition)
        {
            if (!condition)
                throw new FormatException("Unexpected reply from the game server.");
        }

        // Valve's player query: FF FF FF FF 'U' and a challenge, which the server may first answer
        // with 'A' and the challenge to send back.
        void ReadValve(UdpClient udp)
        {
            byte[] challenge = { 0xFF, 0xFF, 0xFF, 0xFF };
            for (int attempt = 0; attempt < 2; attempt++)
            {
                byte[] request = new byte[9];
                Packet(4, "U").CopyTo(request, 0);
                challenge.CopyTo(request, 5);
                BinaryReader reader = new BinaryReader(new MemoryStream(Ask(udp, request)));
                Expect(reader.ReadInt32() == -1);
                byte kind = reader.ReadByte();
                if (kind == (byte)'A')
                {
                    challenge = reader.ReadBytes(4);
                    continue;
                }
                Expect(kind == (byte)'D');
                int count = reader.ReadByte();
                for (int i = 0; i < count; i++)
                {
                    reader.ReadByte();
                    Player player = new Player();
                    player.Name = ReadString(reader);
                    player.Score = reader.ReadInt32();
                    player.Time = TimeSpan.FromSeconds((int)reader.ReadSingle());
                    Players.Add(player);
                }
                return;
            }
            Expect(false);
        }

        // Quake 3's status: a line of server settings, then one line a player: score ping "name".
        void ReadQuake3(byte[] reply)
        {
            string[] lines = Encoding.UTF8.GetString(reply).Split('\n');
            Expect(lines[0].EndsWith("statusResponse"));
            for (int i = 2; i < lines.Length; i++)
            {
                if (lines[i].Length == 0)
                    continue;
                string[] fields = lines[i].Split(new[] { ' ' }, 3);
                Player player = new Player();
                player.Score = int.Parse(fields[0]);
                player.Ping = int.Parse(fields[1]);
                player.Name = fields[2].Trim('"');
                Players.Add(player);
            }
        }

        // Doom 3's info: the challenge and protocol, settings as pairs of strings ending with two
        // empty ones, then each player's number, ping, rate and name until the number 32.
        void ReadDoom3(byte[] reply)
        {
            BinaryReader reader = new BinaryReader(new MemoryStream(reply));
            Expect(reader.ReadUInt16() == 0xFFFF && ReadString(reader) == "infoResponse");
            reader.ReadInt32();
            reader.ReadInt32();
            for (string key = ReadString(reader), value = ReadString(reader); key.Length + value.Length > 0;
                key = ReadString(reader), value = ReadString(reader))
            {
            }
            for (int number = reader.ReadByte(); number != 32; number = reader.ReadByte())
            {
                Player player = new Player();
                player.Ping = reader.ReadInt16();
                reader.ReadInt32();
                player.Name = ReadString(reader);
                Players.Add(player);
            }
        }
    }
}

// Stand-in game server, not a real game's: it answers Valve's player query, Quake 3's getstatus and
// Doom 3's getInfo on one UDP port on localhost, with the players given on its command line.
// Usage: GameServer.exe <port> [name:score:ping:seconds ...]
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;

namespace GameServerStandIn
{
    /// <summary>
    /// Answers each datagram on a loopback UDP port, choosing the protocol from the query's leading
    /// 0xFF bytes and word, and sends nothing back for other queries. The loop never returns, so
    /// callers run it on their own thread, and one challenge serves every Valve query of a run.
    /// </summary>
    public static class Program
    {
        public static void Main(string[] args)
        {
            int port = int.Parse(args[0]);
            string[][] players = args.Skip(1).Select(arg => arg.Split(':')).ToArray();
            byte[] challenge = BitConverter.GetBytes(new Random().Next());
            using (UdpClient udp = new UdpClient(new IPEndPoint(IPAddress.Loopback, port)))
            {
                Console.WriteLine("Game server stand-in on UDP port " + port + " with " + players.Length + " players.");
                while (true)
                {
                    IPEndPoint from = null;
                    byte[] reply = Answer(udp.Receive(ref from), players, challenge);
                    if (reply != null)
                        udp.Send(reply, reply.Length, from);
                }
            }
        }

        static byte[] Answer(byte[] query, string[][] players, byte[] challenge)
        {
            MemoryStream stream = new MemoryStream();
            BinaryWriter writer = new BinaryWriter(stream, Encoding.UTF8);
            if (Starts(query, 4, "U"))
            {
                writer.Write(-1);
                if (!query.Skip(5).SequenceEqual(challenge))
                {
                    writer.Write((byte)'A');
                    writer.Write(challenge);
                }
                else
                {
                    writer.Write((byte)'D');
                    writer.Write((byte)players.Length);
                    for (int i = 0; i < players.Length; i++)
                    {
                        writer.Write((byte)i);
                        WriteString(writer, players[i][0]);
                        writer.Write(int.Parse(players[i][1]));
                        writer.Write(float.Parse(players[i][3]));
                    }
                }
            }
            else if (Starts(query, 4, "getstatus"))
            {
                writer.Write(-1);
                writer.Write(Encoding.UTF8.GetBytes("statusResponse\n\\sv_hostname\\stand-in\n"));
                foreach (string[] player in players)
                    writer.Write(Encoding.UTF8.GetBytes(player[1] + " " + player[2] + " \"" + player[0] + "\"\n"));
            }
            else if (Starts(query, 2, "getInfo\0"))
            {
                writer.Write((short)-1);
                WriteString(writer, "infoResponse");
                writer.Write(query, 10, 4);
                writer.Write(0x10029);
                WriteString(writer, "si_name");
                WriteString(writer, "stand-in");
                WriteString(writer, "");
                WriteString(writer, "");
                for (int i = 0; i < players.Length; i++)
                {
                    writer.Write((byte)i);
                    writer.Write(short.Parse(players[i][2]));
                    writer.Write(0);
                    WriteString(writer, players[i][0]);
                }
                writer.Write((byte)32);
                writer.Write(0);
            }
            else
                return null;
            return stream.ToArray();
        }

        // Whether the query is the given number of 0xFF bytes followed by the word.
        static bool Starts(byte[] query, int marks, string word)
        {
            return query.Length >= marks + word.Length && query.Take(marks).All(b => b == 0xFF)
                && Encoding.ASCII.GetString(query, marks, word.Length) == word;
        }

        static void WriteString(BinaryWriter writer, string text)
        {
            writer.Write(Encoding.UTF8.GetBytes(text + "\0"));
        }
    }
}

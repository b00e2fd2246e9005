// Stand-in for the Chainsaw bot, which is not part of this project. It loads the plugin assemblies
// named on its command line, runs the commands they raise (bot_say prints, bind_add and bind_del keep
// the bound commands), hands them the chat lines typed on standard input at user level 1, and serves
// its remote layer at tcp://localhost:8088/Chainsaw. A chat line is "nick #channel text", or
// "nick text" for a private message. At the end of input it disposes of the plugins and stops.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using Chainsaw.Interfaces;

namespace ChainsawBot
{
    public class Bot : RemoteBase
    {
        readonly Dictionary<string, string> binds = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        readonly Dictionary<string, List<string>> users = new Dictionary<string, List<string>>();

        public static void Main(string[] args)
        {
            Bot bot = new Bot();
            ChannelServices.RegisterChannel(new TcpChannel(8088), false);
            RemotingServices.Marshal(bot, "Chainsaw");
            List<object> plugins = new List<object>();
            foreach (string path in args)
            {
                foreach (Type type in Assembly.LoadFrom(path).GetExportedTypes())
                {
                    if (type.IsAbstract || !(typeof(IChainsaw).IsAssignableFrom(type) || typeof(IPlugin).IsAssignableFrom(type)))
                        continue;
                    object plugin = Activator.CreateInstance(type);
                    if (plugin is IChainsaw chainsaw)
                        chainsaw.ExecuteCommand += command => bot.Execute(command);
                    if (plugin is IPlugin iplugin)
                        iplugin.ExecuteCommand += (sender, e) => bot.Execute(e.Command);
                    plugins.Add(plugin);
                }
            }
            foreach (object plugin in plugins)
            {
                (plugin as IChainsaw)?.Load();
                (plugin as IPlugin)?.Load();
            }
            Console.WriteLine("Chainsaw stand-in: " + plugins.Count + " plugins loaded, remote layer at tcp://localhost:8088/Chainsaw.");

            for (string line = Console.ReadLine(); line != null; line = Console.ReadLine())
            {
                string[] words = line.Trim().Split(new[] { ' ' }, 2);
                if (words.Length < 2)
                    continue;
                string nick = words[0], channel = "", text = words[1];
                if (text.StartsWith("#"))
                {
                    string[] rest = text.Split(new[] { ' ' }, 2);
                    channel = rest[0];
                    text = rest.Length > 1 ? rest[1] : "";
                }
                bot.Seen(channel, nick);
                foreach (object plugin in plugins)
                {
                    (plugin as IChainsaw)?.HandlePrivateMessage(nick, text, channel, 1);
                    (plugin as IPlugin)?.OnPrivateMessage(nick, text, channel, 1, "localhost");
                }
            }
            foreach (object plugin in plugins)
            {
                (plugin as IChainsaw)?.Dispose();
                (plugin as IPlugin)?.Dispose();
            }
        }

        void Seen(string channel, string nick)
        {
            lock (this)
            {
                if (!users.ContainsKey(channel))
                    users[channel] = new List<string>();
                if (!users[channel].Contains(nick))
                    users[channel].Add(nick);
            }
        }

        /// <summary>
        /// Runs one command as the bot would and returns what it did: "bot_say target text" or
        /// "bot_say "text"" for everyone, "bind_add !command ...", "bind_del !command".
        /// </summary>
        public string Execute(string command)
        {
            lock (this)
            {
                string[] words = command.Split(new[] { ' ' }, 3);
                string done;
                switch (words[0])
                {
                    case "bot_say":
                        done = command.Substring(8).StartsWith("\"")
                            ? "[*] " + command.Substring(8).Trim('"')
                            : "[" + words[1] + "] " + (words.Length > 2 ? words[2] : "");
                        break;
                    case "bind_add":
                        binds[words[1]] = words.Length > 2 ? words[2] : "";
                        done = "bound " + words[1];
                        break;
                    case "bind_del":
                        done = binds.Remove(words[1]) ? "unbound " + words[1] : "not bound: " + words[1];
                        break;
                    default:
                        done = "unknown command: " + words[0];
                        break;
                }
                Console.WriteLine(done);
                return done;
            }
        }

        public override string ListUsers(string channel)
        {
            lock (this)
                return users.ContainsKey(channel) ? string.Join(",", users[channel]) : "";
        }

        public override string Speak(string text)
        {
            return Execute(text);
        }

        public override string Version()
        {
            return "Chainsaw stand-in " + typeof(Bot).Assembly.GetName().Version;
        }
    }
}

using System;
namespace Chainsaw.Interfaces
{
    /// <summary>
    /// Provides information about a command that has been sent.
    /// </summary>
    public class ExecuteCommandEventArgs : EventArgs
    {
        /// <summary>
        /// This starts as null and this class never sets it. Handlers see null unless the raiser
        /// assigns Command before firing ExecuteCommand.
        /// </summary>
        string command;
        /// <summary>
        /// Assignment does no checks. Null, empty or unparsed text passes through as given, so each
        /// subscriber must validate and split the command itself. Deriving from EventArgs lets this
        /// type serve as the argument of EventHandler&lt;ExecuteCommandEventArgs&gt; on IPlugin.
        /// Because the setter is public, a handler can change the text that later subscribers read
        /// from the same instance.
        /// </summary>
        public string Command { get { return command; } set { command = value; } }
    }

    /// <summary>
    /// Represents a plugin.
    /// </summary>
    public interface IPlugin
    {
        /// <summary>
        /// Occurs when an IRC user enters a command.
        /// </summary>
        event EventHandler<ExecuteCommandEventArgs> ExecuteCommand;
        /// <summary>
        /// Notifies the plugin of a new IRC user.
        /// </summary>
        /// <param name="channel">The channel the user has joined. If this event happens without a channel param, it's after the initial MOTD message the server sends.</param>
        /// <param name="nick">The nickname the user has joined with.</param>
        /// <param name="host">The host of the user joining.</param>
        /// <param name="server">The server the user has joined on.</param>
        void OnNickAdd(string channel, string nick, string host, string server);
        /// <summary>
        /// Notifies the plugin of an IRC nickname change.
        /// </summary>
        /// <param name="oldNick">Nickname the user had.</param>
        /// <param name="newNick">Nickname the user has now.</param>
        /// <param name="server">The server the user is on.</param>
        void OnNickChange(string oldNick, string newNick, string server);
        /// <summary>
        /// Notifies the plugin of an IRC nickname parting.
        /// </summary>
        /// <param name="channel">The channel the user parted from.</param>
        /// <param name="nick">The nick of the user parting.</param>
        /// <param name="reason">The reason for parting.</param>
        /// <param name="server">The server the user parted on.</param>
        void OnNickRemove(string channel, string nick, string reason, string server);
        /// <summary>
        /// Notifies the plugin of an internal message from the chainsaw bot.
        /// </summary>
        /// <param name="text">Text in the message.</param>
        void OnInternalMessage(string text);
        /// <summary>
        /// Notifies the plugin of a private message as direct chat from a user.
        /// </summary>
        /// <param name="nick">Nick the message was sent from.</param>
        /// <param name="text">Text in the received message.</param>
        /// <param name="channel">Channel the message came from.</param>
        /// <param name="userLevel">The user level of the sender.</param>
        /// <param name="server">Server the message was sent from.</param>
        void OnPrivateMessage(string nick, string text, string channel, int userLevel, string server);
        /// <summary>
        /// Notifies the plugin of a raw IRC message.
        /// </summary>
        /// <param name="data">The raw IRC message.</param>
        /// <param name="server">The server the message was received from.</param>
        void OnRawMessage(string data, string server);
        /// <summary>
        /// Notifies the plugin that it has been loaded.
        /// </summary>
        void Load();
        /// <summary>
        /// Notifies the plugin that it is being disposed of.
        /// </summary>
        void Dispose();
    }
}

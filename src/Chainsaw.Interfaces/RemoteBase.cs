using System;
namespace Chainsaw.Interfaces
{
    /// <summary>
    /// Provides a way to communicate with the main chainsaw bot over IPC for plugin data server calls.
    /// </summary>
    public abstract class RemoteBase : MarshalByRefObject
    {
        /// <summary>
        /// Controls the remoting lease for instances handed out to plugins.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            // A null lease never expires, so this object stays reachable however long plugins
            // leave it idle. With the default lease it could be dropped, and later plugin calls
            // would fail.
            return null;
        }
        /// <summary>
        /// Gets a list of users in a specified channel.
        /// </summary>
        /// <param name="channel">The channel to use.</param>
        /// <returns>A list of users, separated by a comma.</returns>
        public abstract string ListUsers(string channel);
        /// <summary>
        /// Sends a message to the internal message handler.
        /// </summary>
        /// <param name="text">Text to send.</param>
        /// <returns>Any response given from chainsaw's message handler.</returns>
        public abstract string Speak(string text);
        /// <summary>
        /// Gets the version of chainsaw that is being used.
        /// </summary>
        /// <returns>Version of chainsaw.</returns>
        public abstract string Version();
    }
}

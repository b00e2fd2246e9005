/*
 * Declares a contract where callers pass in nick changes, channel membership changes and raw,
 * private and internal messages, while implementers send command strings back out through the
 * ExecuteCommand event.
 */
namespace Chainsaw.Interfaces
{
    public interface IChainsaw
    {
        public delegate void ExecuteCommandEventHandler(string command);
        event ExecuteCommandEventHandler ExecuteCommand;
        void ChangeNick(string oldNick, string newNick);
        void AddNick(string channel, string nick, string host);
        void RemoveNick(string strChannel, string strNick);
        void HandleRawMessage(string data);
        void HandlePrivateMessage(string nick, string text, string channel, int userLevel);
        void HandleInternalMessage(string text);
        void Dispose();
        void Load();
    }
}

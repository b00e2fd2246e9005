using System;

namespace Chainsaw.Remoting {
    /// <summary>
    /// This class is used as a mix-in for any .NET Remoting capabale class.
    /// </summary>
    public abstract class RemoteBase : MarshalByRefObject
    {
        /// <summary>
        /// Override to force the object to live forever.
        /// </summary>
        public override object InitializeLifetimeService() {
            // Returning null gives no lease, so the remoting runtime never collects this object
            // while the host process runs.
            return null;
        }

        public RemoteBase() {
        }
    }
}

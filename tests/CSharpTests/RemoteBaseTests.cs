/*
 * Marshals an empty subclass of RemoteBase and checks that remoting holds no lease for it.
 */
using System.Runtime.Remoting;
using Xunit;

namespace CSharpTests
{
    public class RemoteBaseTests
    {
        class Served : Chainsaw.Remoting.RemoteBase
        {
        }

        [Fact]
        public void ObjectServedOverRemotingHasNoLease()
        {
            Served served = new Served();
            RemotingServices.Marshal(served, "served");
            Assert.Null(RemotingServices.GetLifetimeService(served));
        }
    }
}

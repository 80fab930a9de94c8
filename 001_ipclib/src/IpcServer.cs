using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Security.Principal;

namespace ipclib
{
    public class IpcServer
    {
        private IpcServerChannel _channel;

        public IpcSharedObject SharedObject { get; set; }

        public IpcServer()
        {
            var properties = new Hashtable();
            properties["portName"] = "sd_srv";
            // Only the account running the server may connect, so the client must run as the same
            // user.
            properties["authorizedGroup"] = WindowsIdentity.GetCurrent().Name;
            _channel = new IpcServerChannel(properties, null);
            // Registering a second channel with the same name in one process throws, so only one
            // server may be built per process. Security is asked for where the channel can be
            // secured (on .NET); Mono's Ipc channels are not ISecurableChannel.
            ChannelServices.RegisterChannel(_channel, (object)_channel is ISecurableChannel);

            SharedObject = new IpcSharedObject();
            // Publishes this single instance under the URI "sd_cli"; every client shares it, and
            // any events raised run in the server process.
            RemotingServices.Marshal(SharedObject, "sd_cli", typeof(IpcSharedObject));
        }
    }
}

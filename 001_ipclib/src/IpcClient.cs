using System;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;

namespace ipclib
{
    /// <summary>
    /// Connects to the object the server publishes; the port name and object URI must match the
    /// ones used in IpcServer.
    /// </summary>
    public class IpcClient
    {
        private IpcClientChannel _channel;

        public IpcSharedObject SharedObject { get; set; }

        public IpcClient()
        {
            _channel = new IpcClientChannel();
            // Registration asks for a secured channel where the channel can be secured (on .NET), so
            // it has to match the server's setting; Mono's Ipc channels are not ISecurableChannel
            // and register only without it.
            ChannelServices.RegisterChannel(_channel, (object)_channel is ISecurableChannel);

            // GetObject only builds a proxy; nothing contacts the server until the first call, so
            // a missing server shows up then, not here.
            SharedObject = Activator.GetObject(typeof(IpcSharedObject), string.Format("ipc://{0}/{1}", "sd_srv", "sd_cli")) as IpcSharedObject;
        }
    }
}

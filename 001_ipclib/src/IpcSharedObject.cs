using System;

namespace ipclib
{
    /// <summary>
    /// A proxy crosses the channel, not a copy, because the type derives from MarshalByRefObject,
    /// so calls from the client run on the server's instance.
    /// </summary>
    [Serializable]
    public class IpcSharedObject : MarshalByRefObject
    {
        public delegate void ReceivedMessageEventHandler(string message);

        public event ReceivedMessageEventHandler ReceivedMessage;

        public delegate void ReceivedURLEventHandler(string url, string path);

        public event ReceivedURLEventHandler ReceivedURL;

        public delegate void navigationStopEventHandler();

        public event navigationStopEventHandler navigationStop;

        public void SendMessage(string message)
        {
            // ?. reads the handler once, so a handler removed on another thread between the null
            // check and the call cannot cause a null call.
            ReceivedMessage?.Invoke(message);
        }

        /// <summary>
        /// With no handler attached, the call returns quietly and the URL is dropped.
        /// </summary>
        public void SendURL(string url, string path)
        {
            ReceivedURL?.Invoke(url, path);
        }

        public void NaviStop()
        {
            navigationStop?.Invoke();
        }

        /// <summary>
        /// Returning null gives the object an unlimited lease, so the remoting runtime never
        /// disconnects it while the server runs, even if no calls arrive for a long time.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}

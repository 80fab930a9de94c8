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
        public delegate void ReceivedMessageEventHandler(string messsage);

        private ReceivedMessageEventHandler ReceivedMessageEvent;

        public delegate void ReceivedURLEventHandler(string url, string path);

        private ReceivedURLEventHandler ReceivedURLEvent;

        public delegate void navigationStopEventHandler();

        private navigationStopEventHandler navigationStopEvent;

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public IpcSharedObject()
        {
        }

        public void SendMessage(string message)
        {
            // Copying the field first means a handler removed on another thread between the null
            // check and the call cannot cause a null call.
            var ReceivedMessageEventHandler_local = ReceivedMessageEvent;
            if (ReceivedMessageEventHandler_local != null)
                ReceivedMessageEventHandler_local(message);
        }

        public event ReceivedMessageEventHandler ReceivedMessage
        {
            // Synchronized locks on the instance, so adds and removes from different threads
            // cannot lose a handler when they combine at the same time.
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                ReceivedMessageEvent = (ReceivedMessageEventHandler)global::System.Delegate.Combine(ReceivedMessageEvent, value);
            }
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                ReceivedMessageEvent = (ReceivedMessageEventHandler)global::System.Delegate.Remove(ReceivedMessageEvent, value);
            }
        }

        public event ReceivedURLEventHandler ReceivedURL
        {
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                ReceivedURLEvent = (ReceivedURLEventHandler)global::System.Delegate.Combine(ReceivedURLEvent, value);
            }
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                ReceivedURLEvent = (ReceivedURLEventHandler)global::System.Delegate.Remove(ReceivedURLEvent, value);
            }
        }

        /// <summary>
        /// With no handler attached, the call returns quietly and the URL is dropped.
        /// </summary>
        public void SendURL(string url, string path)
        {
            var ReceivedURLEventHandler_local = ReceivedURLEvent;
            if (ReceivedURLEventHandler_local != null)
                ReceivedURLEventHandler_local(url, path);
        }

        public event navigationStopEventHandler navigationStop
        {
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                navigationStopEvent = (navigationStopEventHandler)global::System.Delegate.Combine(navigationStopEvent, value);
            }
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                navigationStopEvent = (navigationStopEventHandler)global::System.Delegate.Remove(navigationStopEvent, value);
            }
        }

        public void NaviStop()
        {
            var navigationStopEventHandler_local = navigationStopEvent;
            if (navigationStopEventHandler_local != null)
                navigationStopEventHandler_local();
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

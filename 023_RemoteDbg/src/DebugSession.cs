using System;
using System.Runtime.Remoting.Channels.Ipc;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting;
using System.Windows.Forms;

namespace RemoteDbg
{
    public class DebugSession : IDisposable
    {
        protected Listener service;
        protected string m_session;

        private static IpcClientChannel clientChannel = null;
        private static bool registered = false;
        private static int sessionCount = 0;
        private bool disposed = false;

        /// <summary>
        /// The client channel is shared by all open sessions, and the well-known type is
        /// registered only once per process.
        /// </summary>
        public DebugSession()
        {
            // The first session creates and registers the shared channel; each session is counted
            // so Dispose unregisters it only when the last one is released.
            if (clientChannel == null)
            {
                clientChannel = new IpcClientChannel();
                ChannelServices.RegisterChannel(clientChannel, false);
            }
            sessionCount++;


            if (!registered)
            {

                WellKnownClientTypeEntry serviceEntry =
                    new WellKnownClientTypeEntry(typeof(Listener),
                    "ipc://FENLEVELDebug/ListenerObject.rem");
                RemotingConfiguration.RegisterWellKnownClientType(serviceEntry);
                registered = true;
            }

            // With the client type registered, this new creates a proxy to the viewer's object
            // rather than a local instance.
            service = new Listener();
        }
        public bool Open(string DocumentName)
        {
            // Keeps the session id returned by the viewer, and every later call passes it back.
            // The method always returns true.
            m_session = service.StartSession(Application.ProductName, DocumentName);
            return true;
        }
        public void EndSession()
        {
            service.EndSession(m_session);
        }

        void IDisposable.Dispose()
        {
            // Disposing releases this session; the shared static channel is unregistered when the
            // last open session is disposed.
            if (disposed) return;
            disposed = true;
            sessionCount--;
            if (sessionCount <= 0 && clientChannel != null)
            {
                ChannelServices.UnregisterChannel(clientChannel);
                clientChannel = null;
                sessionCount = 0;
            }
        }

        public bool CreateTable(string name, string[] headers)
        {
            return service.CreateTable(m_session, name, headers);
            
        }
        public bool CreateText(string name)
        {
            return service.CreateText(m_session, name);
        }
        public void WriteText(string textname, string content)
        {
            service.WriteText(m_session, textname, content);
        }
        public void WriteTableRow(string tablename, string[] content)
        {
            service.WriteTableRow(m_session, tablename, content);
        }
        public string[] GetConfigJA()
        {
            return service.GetConfigJA();
        }
    public string GetParameter(string key)
    {
        return service.GetParameter(key);
    }
    }
}

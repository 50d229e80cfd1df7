using System;
using System.Globalization;
using System.IO;
using System.Linq;

namespace Evdavik.Sim
{
    /// <summary>
    /// The debugger the program installs (Debugger.MyDebugger, SimBase.debugger): a run opens a
    /// session in the debug viewer (023 RemoteDbg over IPC). Without a listening viewer no session
    /// opens and the run is not debugged.
    /// </summary>
    public class RemoteDebugger : IDebugger
    {
        private IDebugSession m_session;

        public bool IsDebugging => m_session != null;

        public IDebugSession Session => m_session;

        public string ProtocolMessage { get; private set; } = string.Empty;

        public void OpenSession(string documentname)
        {
            var session = new RemoteDebugSession();
            try
            {
                session.OpenSession(documentname);
            }
            catch (Exception)
            {
                // no viewer listens
                return;
            }
            m_session = session;
            ProtocolMessage = "Debug viewer: " + documentname;
        }

        public void CloseSession()
        {
            var session = m_session;
            m_session = null;
            session?.CloseSession();
        }
    }

    /// <summary>
    /// A session of the debug viewer: its parameters, its watch list (GetConfigJA) and its tables.
    /// </summary>
    public class RemoteDebugSession : IDebugSession
    {
        private RemoteDbg.DebugSession m_session;

        public void OpenSession(string SessionName)
        {
            m_session = new RemoteDbg.DebugSession();
            try
            {
                m_session.Open(SessionName);
            }
            catch (Exception)
            {
                // the client channel is given back, so the next session can register its own
                ((IDisposable)m_session).Dispose();
                throw;
            }
        }

        public void CloseSession()
        {
            try
            {
                m_session.EndSession();
            }
            finally
            {
                ((IDisposable)m_session).Dispose();
            }
        }

        public ITableWriter CreateTable(string TableName) => new RemoteTableWriter(m_session, TableName);

        public string GetParameter(string parameter) => m_session.GetParameter(parameter);

        public string[] GetWatch() => m_session.GetConfigJA();
    }

    /// <summary>
    /// A table in the debug viewer: the header creates it, every row is sent at once. The rows carry
    /// their loop, so a new loop needs nothing; the table ends with its session.
    /// </summary>
    public class RemoteTableWriter : ITableWriter
    {
        private readonly RemoteDbg.DebugSession m_session;
        private readonly string m_name;
        private RemoteDbg.DebugTable m_table;

        public RemoteTableWriter(RemoteDbg.DebugSession session, string name)
        {
            m_session = session;
            m_name = name;
        }

        private static string[] Strings(object[] items) => items.Select(x => Convert.ToString(x, CultureInfo.InvariantCulture)).ToArray();

        public void WriteHeader(object[] items) => m_table = new RemoteDbg.DebugTable(m_session, m_name, Strings(items));

        public void WriteContent(object[] items) => m_table.WriteTableRow(Strings(items));

        public void NextLoop() { }

        public void Close() { }

        public void Open() { }

        public void Open(Stream stream) => throw new NotSupportedException();
    }
}

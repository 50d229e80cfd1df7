/*
 * Wraps one named table in a DebugSession, creating it once on construction and then forwarding
 * each row under that stored name.
 */
namespace RemoteDbg
{
    public class DebugTable
    {
        protected string m_tablename;
        protected DebugSession m_session;
        public DebugTable(DebugSession session, string name, string[] headers)
        {
            m_session = session;
            m_tablename = name;
            m_session.CreateTable(name, headers);

        }
        public void WriteTableRow(string[] content)
        {
            m_session.WriteTableRow(m_tablename, content);
        }

    }
}

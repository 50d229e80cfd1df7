/*
 * Wraps one named text block in a DebugSession, creating it at construction and appending later
 * writes under the stored name.
 */
namespace RemoteDbg
{
    public class DebugText
    {
        protected string m_textname;
        protected DebugSession m_session;
        public DebugText(DebugSession session,  string name)
        {
            m_session = session;
            m_textname = name;
            m_session.CreateText(m_textname);
        }
        public void WriteText(string content)
        {
            m_session.WriteText(m_textname, content);
        }
    }
}

/*
 * Declares the operations a debug host implements, and a static slot through which Listener
 * reaches that host's implementation.
 */
namespace RemoteDbg
{
    public interface IMain
    {
        string[] GetConfigJA();
        string GetParameter(string key);
        string StartSession(string applicationname, string documentname);
        void EndSession(string id);

        bool CreateTable(string sessonid, string name, string[] headers);
        bool CreateText(string sessonid, string name);
        void WriteText(string sessonid,  string textname, string content);
        void WriteTableRow(string sessonid, string tablename, string[] content);

    }
    public static class Root
    {
        /// <summary>
        /// Stays null until host code sets it, and Listener checks it before each call.
        /// </summary>
        public static IMain main = null;
    }
}

/*
 * Remoting endpoint that forwards each debug call to Root.main in the process hosting it. A
 * DebugSession client constructs it through the registered well-known IPC type, so its calls cross
 * the channel.
 */
using System;
using System.Runtime.Remoting;

namespace RemoteDbg
{
    /// <summary>
    /// Deriving from MarshalByRefObject lets remoting hand callers a proxy, so calls run in the
    /// hosting process.
    /// </summary>
    public class Listener: MarshalByRefObject
    {
        public Listener()
        {
        }
 
        /// <summary>
        /// When Root.main is null, each method falls back instead of throwing: null for the two
        /// config queries, an empty id from StartSession, false from the Create methods, and
        /// nothing for the void calls.
        /// </summary>
        public string[] GetConfigJA()
        {
            if (Root.main != null) return Root.main.GetConfigJA();
            else return null;
        }

        public string GetParameter(string key)
        {
            if (Root.main != null) return Root.main.GetParameter(key);
            else return null;
        }

        public string StartSession(string applicationname, string documentname)
        {
            if (Root.main != null) return Root.main.StartSession(applicationname, documentname);
            else return string.Empty;
        }
        public void EndSession(string id)
        {
            if (Root.main != null) Root.main.EndSession(id);
        }

        public bool CreateTable(string sessonid, string name, string[] headers)
        {
            if (Root.main != null) return Root.main.CreateTable(sessonid, name, headers);
            else return false;
        }
        public bool CreateText(string sessonid, string name)
        {
            if (Root.main != null) return Root.main.CreateText(sessonid,name);
            else return false;
        }
        public void WriteText(string sessonid,  string textname, string content)
        {
            if (Root.main != null) Root.main.WriteText(sessonid, textname, content);
        }
        public void WriteTableRow(string sessonid, string tablename, string[] content)
        {
            if (Root.main != null) Root.main.WriteTableRow(sessonid, tablename, content);
        }
    }
}

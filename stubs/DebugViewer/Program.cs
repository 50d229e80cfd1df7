// Stand-in for the debug viewer, a separate program that 023_RemoteDbg's DebugSession calls over the
// IPC channel ipc://FENLEVELDebug/ListenerObject.rem. It only records what it is sent: one line a
// call, to the file named as its first argument (or to the console), until its standard input closes.
// The further arguments are its watch list (GetConfigJA: the items whose values a simulation run writes).
using System;
using System.IO;
using System.Linq;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using RemoteDbg;

namespace DebugViewer
{
    class Recorder : IMain
    {
        readonly TextWriter log;
        readonly string[] watch;
        int sessions;
        public Recorder(TextWriter log, string[] watch) { this.log = log; this.watch = watch; }
        void Write(params string[] parts) { lock (log) { log.WriteLine(string.Join("|", parts)); log.Flush(); } }
        public string[] GetConfigJA() { Write("GetConfigJA"); return watch; }
        public string GetParameter(string key) { Write("GetParameter", key); return null; }
        public string StartSession(string applicationname, string documentname)
        {
            string id = "S" + (++sessions);
            Write("StartSession", id, applicationname, documentname);
            return id;
        }
        public void EndSession(string id) { Write("EndSession", id); }
        public bool CreateTable(string sessonid, string name, string[] headers) { Write("CreateTable", sessonid, name, string.Join(";", headers)); return true; }
        public bool CreateText(string sessonid, string name) { Write("CreateText", sessonid, name); return true; }
        public void WriteText(string sessonid, string textname, string content) { Write("WriteText", sessonid, textname, content); }
        public void WriteTableRow(string sessonid, string tablename, string[] content) { Write("WriteTableRow", sessonid, tablename, string.Join(";", content)); }
    }

    static class Program
    {
        static void Main(string[] args)
        {
            TextWriter log = args.Length > 0 ? new StreamWriter(args[0], true) : Console.Out;
            Root.main = new Recorder(log, args.Skip(1).ToArray());
            // Under Mono the IPC channel is a Unix socket in the temp folder that outlives its program.
            string socket = Path.Combine(Path.GetTempPath(), "FENLEVELDebug");
            if (File.Exists(socket)) File.Delete(socket);
            ChannelServices.RegisterChannel(new IpcServerChannel("FENLEVELDebug"), false);
            RemotingConfiguration.RegisterWellKnownServiceType(typeof(Listener), "ListenerObject.rem", WellKnownObjectMode.Singleton);
            Console.WriteLine("ready");
            Console.In.ReadToEnd();
            log.Flush();
        }
    }
}

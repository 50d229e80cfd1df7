/*
 * Turns typed command lines into calls on a RemoteListener reached through .NET Remoting over IPC,
 * and reports each reply as a Line to the AddNewLine subscriber. NextCommand cuts off the command
 * word with NextBreak, registers the client type, then hands off to a Cmd method. Most Cmd methods
 * time the remote call with RemoteListener's shared stopwatch. CmdStart launches a program with a
 * "-r" port argument, so client and program agree on the port name kept in the static RemotePort.
 * Any exception during a command becomes a "Failed" line.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Runtime.Remoting;

using RemoteControl;

namespace RemoteControlClient
{
    public class Line
    {
        /// <summary>
        /// Icon is 0 for an empty message or exactly "OK", 1 for messages beginning with "OK" such
        /// as "OK 3 nodes", and 2 for anything else.
        /// </summary>
        public int Icon => string.IsNullOrEmpty(Message) || Message == "OK" ? 0 : Message.StartsWith("OK") ? 1 : 2;

        public string Site;
        public string Message;
        public long Milliseconds;
    }

    public class Sender
    {
        #region Remoting
        private RemoteListener m_listener;

        /// <summary>
        /// Prefix für den Port, der für Remoting benutzt wird.
        /// </summary>
        private const string RemotePrefix = "RIKO";

        /// <summary>
        /// der für das Remoting z.Zt verwendete Port.
        /// </summary>
        private static string RemotePort = "RIKO1";

        /// <summary>
        /// Generiert eine neue Port-Nummer
        /// </summary>
        /// <returns>Name des neue Remoting-Ports</returns>
        public string NewPort()
        {
            // Stores and returns the new name, e.g. "RIKO" + 12345 gives "RIKO12345"; RemotePort
            // is static, so every Sender builds its URL from it.
            return RemotePort = RemotePrefix + rnd.Next();
        }
        #endregion

        public delegate void AddNewLineDelegate(Line line);
        public AddNewLineDelegate AddNewLine;

        public delegate void GotSimResultHandler(SimErgebnis ergebnis);
        public event GotSimResultHandler GotSimResult;

        /// <summary>
        /// Static, so the last opened file is shared by all Sender instances.
        /// </summary>
        private static string _lof;
        public string LastOpenedFile
        {
            get
            {
                return _lof;
            }
            private set
            {
                // Collapses doubled backslashes, so "C:\\a.txt" with two backslashes is stored as
                // "C:\a.txt"; null stays null.
                _lof = value?.Replace(@"\\", @"\");
            }
        }

        private Random rnd = new Random();

        /// <summary>
        /// Interpretiert die Eingabe der Kommandozeile
        /// </summary>
        /// <param name="line">NICHT-LEERE Zeile</param>
        public void NextCommand(string line)
        {
            try
            {
                // The command word is the text before the first whitespace outside quotes,
                // lowercased; an unknown word matches no case and nothing happens.
                int idx = NextBreak(line);
                var command =
                    // direkt Teilstueck bis leerzeichen auswerten
                    idx < 0 ? line.Trim().ToLower() :
                    // bis leerzeichen ausschneiden
                    line.Substring(0, idx).Trim().ToLower();


                switch (command)
                {
                    case "simulate":
                        Register();
                        CmdSimulate();
                        break;
                    case "open":
                        Register();
                        CmdOpen(line);
                        break;
                    case "iteratenodes":
                        Register();
                        CmdListNodes();
                        break;
                    case "start":
                        Register();
                        // "start" with no argument only registers and returns.
                        if (idx < 0) break;
                        CmdStart(line.Substring(idx, line.Length - idx).Trim());
                        break;
                    case "stop":
                        Register();
                        CmdStop();
                        break;
                    case "gotonode":
                        Register();
                        if (idx < 0) break;
                        CmdGotoNode(line.Substring(idx, line.Length - idx).Trim());
                        break;
                }
            }
            catch (Exception ex) { AddNewLine?.Invoke(new Line { Message = "Failed " + ex.Message }); }
        }

        /// <summary>
        /// geeignetes Zeichen zum Trennen des Command
        /// nicht zwischen doppelte Anfuehrungszeichen
        /// </summary>
        /// <param name="commandline">ein nicht-leerer String</param>
        /// <returns>Trennstelle vom Command und den Argumenten</returns>
        protected static int NextBreak(string commandline)
        {
            bool inquote = false;
            for (int i = 0; i < commandline.Length; i++)
            {
                // A quote toggles quoted mode, so blanks inside "C:\My App\x.exe" do not count as
                // a break.
                if (commandline[i] == '"') inquote = !inquote;
                if (!inquote && char.IsWhiteSpace(commandline[i])) return i;
            }
            return -1;
        }

        /// <summary>
        /// entfernt umliegende doppelte Anfuehrungszeichen
        /// </summary>
        /// <param name="command">erhaltene Parameter</param>
        /// <returns></returns>
        protected static string Unquote(string command)
        {
            command = command.Trim();
            if (command.StartsWith("\"") && command.EndsWith("\""))
                command = command.Substring(1, command.Length-2);

            return command;
        }

        protected void CmdStart(string commandline)
        {
            int idx = NextBreak(commandline);
            if (idx < 0)
            {
                // With no arguments, a fresh random port is chosen and passed as the program's
                // only argument, e.g. "-rRIKO12345".
                OpenPort(NewPort());
                Process.Start(Unquote(commandline), "-r" + RemotePort);
            }
            else
            {
                // Only the arguments after the program path are split, on single spaces; the
                // program path itself is cut off at the break found by NextBreak.
                var parameters = commandline.Substring(idx).Trim().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

                var port = parameters.FirstOrDefault(x => x.StartsWith("-r"));
                if (!string.IsNullOrEmpty(port))
                {
                    // Strips the "-r" prefix, so "-rRIKO7" makes this client connect to "RIKO7";
                    // the argument is passed on to the program unchanged.
                    OpenPort(port.Substring(2));
                }
                else
                {
                    OpenPort(NewPort());
                    // Appends the new port to the arguments so the launched program uses the same
                    // port name as this client.
                    commandline = commandline + " -r" + RemotePort;
                }

                // Takes the first argument not starting with "-" as the
                // file the application will open, so LastOpenedFile is known without a separate
                // "open".
                var firstFile = parameters.FirstOrDefault(x => !x.StartsWith("-"))?.Trim();
                if (!string.IsNullOrEmpty(firstFile))
                {
                    LastOpenedFile = Unquote(firstFile);
                }

                // The text before the break is the program path, the rest its arguments.
                Process.Start(Unquote(commandline.Substring(0, idx)), commandline.Substring(idx).Trim());
            }
            // Blocks the calling thread for eight seconds, so the next command runs only after
            // this delay.
            Thread.Sleep(8000);
        }

        private void OpenPort(string PortName)
        {
            RemotePort = PortName;
            // Dropping the cached proxy makes Listener create a new one for the new port name.
            m_listener = null;
            Register();
        }
        private void Register()
        {
            // m_client is static, so registration happens only while it is null, once across all
            // instances until Unregister clears it.
            if (m_client == null)
            {
                m_client = new WellKnownClientTypeEntry(typeof(RemoteListener), ClientPortName);
                RemotingConfiguration.RegisterWellKnownClientType(m_client);
            }
        }

        private void Unregister()
        {
            m_client = null;
        }

        static WellKnownClientTypeEntry m_client;
        private string ClientPortName => "ipc://" + RemotePort + "/" + RemotePort + "RemoteListener.rem";

        /// <summary>
        /// Creates the proxy on first use and caches it in m_listener until OpenPort clears it.
        /// </summary>
        private RemoteListener Listener => m_listener ?? (m_listener = (RemoteListener)Activator.GetObject(typeof(RemoteListener), ClientPortName));

        protected void CmdOpen(string commandline)
        {
            // The stopwatch is a static on RemoteListener, so only the remote call itself is
            // timed.
            RemoteListener.sw.Restart();
            var result = Listener.SendText(commandline);
            RemoteListener.sw.Stop();

            AddNewLine?.Invoke(new Line { Site = commandline, Message = result, Milliseconds = RemoteListener.sw.ElapsedMilliseconds });

            // The whole line, including "open", goes to the listener; for the file name, the five
            // characters of "open " are cut off and the quotes removed.
            LastOpenedFile = Unquote(commandline.Substring("open".Length + 1).Trim());
        }

        protected void CmdSimulate()
        {
            RemoteListener.sw.Restart();
            var ergebnis = Listener.Simulate();
            RemoteListener.sw.Stop();

            // Subscribers get the full result before the summary line is added.
            GotSimResult?.Invoke(ergebnis);
            AddNewLine?.Invoke(new Line { Site = "Simulation", Message = ergebnis.Message, Milliseconds = RemoteListener.sw.ElapsedMilliseconds });
        }

        protected void CmdListNodes()
        {
            // A successful reply is "OK" on the first line, then one node name per line; each name
            // is visited with gotonode. A reply with only one line or without a leading "OK"
            // visits nothing.
            var result = Listener.SendText("listnodes").Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries).ToList();
            if (result.Count > 1 && result[0] == "OK")
            {
                result.RemoveAt(0);
                foreach (var item in result)
                {
                    CmdGotoNode(item);
                }
            }
        }

        protected void CmdGotoNode(string item)
        {
            RemoteListener.sw.Restart();
            var result = Listener.SendText("gotonode " + item.Trim());
            RemoteListener.sw.Stop();

            AddNewLine?.Invoke(new Line { Site = item.Trim(), Message = result, Milliseconds = RemoteListener.sw.ElapsedMilliseconds });
        }

        protected void CmdStop()
        {
            // Not timed, so the reported Milliseconds stays 0.
            var result = Listener.SendText("stop");

            AddNewLine?.Invoke(new Line { Site = "stop", Message = result });
        }
    }
}

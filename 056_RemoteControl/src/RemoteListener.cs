using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows.Forms;

using Evdavik;
using Evdavik.Services;

namespace RemoteControl
{
    [Serializable]
    public class SimErgebnis
    {
        public Evdavik.Sim.Findings Findings { get; set; }
        public string Message { get; set; }
    }

    /// <summary>
    /// Class that implements remote calls.
    /// </summary>
    public class RemoteListener : MarshalByRefObject, IConsole
    {
        // Measuring factor
        [NonSerialized]
        public static readonly Stopwatch sw = new Stopwatch();

        private static Action<string> fnOpen;
        
        /// <summary>
        /// Actual instance of MainFrame
        /// </summary>
        private static Evdavik.BasicApp.PagedFrameWindow m_mainwindow;

        private readonly List<string> m_missingkeys = new List<string>();
        private readonly List<string> m_messages = new List<string>();
        // Set when the command throws or reports an error, so it does not answer "OK".
        private bool m_failed;

        /// <summary>
        /// Initialize RemoteListener (Singleton in this process)
        /// </summary>
        /// <param name="mw"></param>
        public static void Setup(Evdavik.BasicApp.PagedFrameWindow mw, Action<string> fnOpenCommand)
        {
            m_mainwindow = mw ?? throw new ArgumentNullException();

            fnOpen = fnOpenCommand ?? throw new ArgumentNullException();

            // The remote-control client starts the program with -r<port>; open the channel under that name.
            var remoteOpt = Environment.GetCommandLineArgs().Skip(1).FirstOrDefault(a => a.StartsWith("-r"));
            if (remoteOpt != null) RemoteServer.Initialize(remoteOpt.Substring(2));
        }

        /// <summary>
        /// Hilfsfunktion, die eine Instanz eines Internen objekts liefert, daß die Knoten abbildet.
        /// </summary>
        private HistNav.INodeResolver Resolver => m_nodes ??
            (m_nodes = new Evdavik.Nodes.NodeResolver((TreeView)m_mainwindow.TreeView1, NavBase.Program.CurrentDocumentInformation.Document as Evdavik.Documents.IDocument));

        private HistNav.INodeResolver m_nodes = null;

        /// <summary>
        /// Function that is called externally to send command and to execute it in the main window context.
        /// </summary>
        /// <param name="text">Text of the command. 
        /// Valid values are:
        /// <list type="bullet">
        /// <item>
        ///     <term>
        ///     open + path of file that ends in rmx. Opens the file, e.g. simulate open c:/projekt/myrisk.rmx
        ///     </term>
        /// </item>
        /// <item>
        ///     <term>
        ///     close
        ///     </term>
        ///     <description>Closes the application. No further nuzzling possible.</description>
        /// </item>
        /// <item>
        ///     <term>
        ///     listnodes
        ///     </term>
        ///     <description>Gets all nodes of the open document, one per line, on success; text of exception otherwise. 
        ///     <br/>
        ///     Use the result in command gotonode.
        ///     <br/>
        ///     e.g. listnodes</description>
        /// item>
        /// <item>
        ///     <term>
        ///     gotonode node
        ///     </term>
        ///     <description>Marks node as current node, throws exception when node can not be found.
        ///     <br/>
        ///     e.g. gotonode LgdA.Sz.EinWechsel.Verknuepfung.2
        /// </description>
        /// </item>
        /// <item>
        ///     <term>
        ///     simulate
        ///     </term>
        ///     <description>
        ///     Simulates the current open document ("Open") and returns the result.
        ///     <em>This method is blocking and will wait as long it needs to finish.</em>
        /// </description>
        /// </item>
        /// </list>
        /// </param>
        /// <returns></returns>
        public string SendText(string text)
        {
            // Save current operation state    
            var tr = Central.Instance.Translator();
            var x = (Evdavik.GlobalRes.LocalizedStrings)tr;
            var m = x.MissingKey;
            var c = Central.Instance.Console();
            var e = Central.Instance.ErrorHandler();

            // Set to ignore mode to report which keys are missing
            x.MissingKeyAction = this.MissingKeyAction;            
            x.MissingKey = Evdavik.GlobalRes.LocalizedStrings.MissingKeyMode.Custom;
            
            // Lock the console and set the error handler
            Central.Instance.Set(Sole.Console, this);
            Central.Instance.Set(Sole.ErrorHandler, new UserMessageOnlyErrorHandler());

            m_missingkeys.Clear();
            m_messages.Clear();
            m_failed = false;

            try
            {
                // Parse the text of the command: First word before the space is the command.
                string command, argument;
                var longerversionindex = text.IndexOf(' ');
                if (longerversionindex >= 0)
                {
                    command = text.Substring(0, longerversionindex).ToLower().Trim();
                    argument = text.Substring(longerversionindex + 1).Trim();
                }
                else
                {
                    command = text.ToLower().Trim();
                    argument = string.Empty;
                }

                // Select command
                switch (command)
                {
                    case "open":
                        m_nodes = null;
                        m_messages.Add("trying to open file '" + argument + "'");
                        if (m_mainwindow.InvokeRequired)
                        {
                            m_mainwindow.Invoke(fnOpen, new object[] { argument });
                        }
                        else
                        {
                            fnOpen(argument);
                        }
                        break;

                    case "close":
                        m_nodes = null;
                        break;

                    case "listnodes":
                        return "OK\n" + string.Join("\n", Resolver.EnumerateNodes().Select(n => n.NavigationID));

                    case "gotonode":
                        var node = Resolver.ResolveNode(argument);
                        if (node == null)
                            return "NodeNotFound";

                        if (m_mainwindow.InvokeRequired)
                        {
                            m_mainwindow.Invoke(new EmptyProc(() =>
                            {
                               m_mainwindow.Navigator.NavigateTo(this, node);
                            }));
                        }           
                        else
                        {
                            m_mainwindow.Navigator.NavigateTo(this, node);
                        }
                        break;

                    case "simulate":
                        m_messages.Add("trying to start simulaton ");
                        // Start simulation via SimulationForm
                        var sf = new Evdavik.Aggr.SimulationForm(m_mainwindow, null, null, new Evdavik.Aggr.DefaultObserver());
                        sf.StartIt(Evdavik.Aggr.SimulationForm.sim, NavBase.Program.CurrentDocumentInformation.Document as Evdavik.Documents.IDocument);
                        
                        // Wait till finished, then assume that it is OK.
                        sf.FinishedEvent?.WaitOne(TimeSpan.FromSeconds(120)); // can not find way to check this.
                        // Blockierende Wartezeit.
                        break;

                    case "stop":
                        RemoteServer.Close();
                        Application.Exit();
                        break;

                    default:
                        return "InvalidCommand";

                }
            }
            catch (Exception e1)
            {
                m_failed = true;
                m_messages.Add("Error: " + e1.Message + " at " + e1.StackTrace);
            }
            finally
            {
                // Restore previous error handling modes.
                x.MissingKey = m;
                Central.Instance.Set(Sole.Console, c);
                Central.Instance.Set(Sole.ErrorHandler, e);          
            }

            return string.Join("\n", new[] { m_failed ? "Error" : "OK" }
                .Concat(m_missingkeys.Select(k => "Missing Key " + k))
                .Concat(m_messages.Select(msg => "Messsage " + msg)));
        }

        /// <summary>
        /// Simple Stupid Test, if comunications alive
        /// </summary>
        /// <returns>"Test OK"</returns>
        public string Test()
        {
            return "Test OK";
        }

        public SimErgebnis Simulate()
        {   
            Central.Instance.Get(Evdavik.Destiny.Randomizer.Key).ResetSeed();

            // Save current operation state    
            var tr = Central.Instance.Translator();
            var x = (Evdavik.GlobalRes.LocalizedStrings)tr;
            var m = x.MissingKey;
            var c = Central.Instance.Console();
            var e = Central.Instance.ErrorHandler();

            // Set to ignore mode to report which keys are missing
            x.MissingKeyAction = this.MissingKeyAction;
            x.MissingKey = Evdavik.GlobalRes.LocalizedStrings.MissingKeyMode.Custom;

            // Lock the console and set the error handler
            Central.Instance.Set(Sole.Console, this);
            Central.Instance.Set(Sole.ErrorHandler, new UserMessageOnlyErrorHandler());

            m_missingkeys.Clear();
            m_messages.Clear();
            var findingsnew = new SimErgebnis();
            try
            {
                // Hold the previous findings to compare.
                var swfindings = new Evdavik.Documents.SafeWrap<Evdavik.Sim.Findings>(NavBase.Program.CurrentDocumentInformation.Document as Evdavik.Documents.IDocument, "TELDAREL.SIM");
                var oldfindings = swfindings.Content;

                // Start simulation via SimulationForm
                var sf = new Evdavik.Aggr.SimulationForm(m_mainwindow, null, null, new Evdavik.Aggr.DefaultObserver());
                sf.StartIt(Evdavik.Aggr.SimulationForm.sim, NavBase.Program.CurrentDocumentInformation.Document as Evdavik.Documents.IDocument);

                // Wait till finished, then assume that it is OK.
                sf.FinishedEvent?.WaitOne(TimeSpan.FromSeconds(120)); // can not find way to check this.
                // Blockierende Wartezeit.
                // check if sim finished

                // This method assumes Safewrap<Sim.Findings>#Content is a lazy proxy object that gets only loaded when it is accessed.
                // Because the simulation modifies it, it will then return the new value and it is visibly different (at leat referentially different).

                // When the simulation fails, find the ErrorMessage in the log.

                if (!object.ReferenceEquals(oldfindings, swfindings.Content))
                {
                    // Compare old and new
                    findingsnew.Findings = swfindings.Content;
                }
            }
            catch (Exception e1)
            {
                findingsnew.Message = e1.Message;
                return findingsnew;
            }
            finally
            {
                // Restore previous error handling modes.
                x.MissingKey = m;
                Central.Instance.Set(Sole.Console, c);
                Central.Instance.Set(Sole.ErrorHandler, e);
            }

            findingsnew.Message = string.Join("\n", new[] { "OK" }
                .Concat(m_missingkeys.Select(k => "Missing Key " + k))
                .Concat(m_messages.Select(msg => "Messsage " + msg)));

            return findingsnew;
        }

        private string MissingKeyAction(string key)
        {
            m_missingkeys.Add(key);
            return key;
        }

        private DialogResult Show(string text, MessageBoxButtons buttons, MessageBoxDefaultButton defaultButton)
        {
            m_messages.Add(text);
            if (defaultButton == MessageBoxDefaultButton.Button1)
            {
                switch (buttons)
                {
                    case MessageBoxButtons.AbortRetryIgnore: return DialogResult.Abort;
                    case MessageBoxButtons.RetryCancel: return DialogResult.Retry;
                    case MessageBoxButtons.YesNoCancel:
                    case MessageBoxButtons.YesNo: return DialogResult.Yes;
                    default: return DialogResult.OK;
                }
            }
            else if (defaultButton == MessageBoxDefaultButton.Button2)
            {
                switch (buttons)
                {
                    case MessageBoxButtons.AbortRetryIgnore: return DialogResult.Retry;
                    case MessageBoxButtons.RetryCancel: return DialogResult.Cancel;
                    case MessageBoxButtons.YesNoCancel:
                    case MessageBoxButtons.YesNo: return DialogResult.No;
                    default: return DialogResult.OK;
                }
            }
            else if (defaultButton == MessageBoxDefaultButton.Button3)
            {
                switch (buttons)
                {
                    case MessageBoxButtons.AbortRetryIgnore: return DialogResult.Ignore;                 
                    case MessageBoxButtons.YesNoCancel: return DialogResult.Cancel;
                }
            }           
            return DialogResult.OK;
        }

        /// <summary>
        /// Prompt means nearly Question, but no need for answer. Do not ask the use, log.
        /// </summary>
        /// <param name="message"></param>
        /// <param name="category"></param>
        public void Prompt(string message, ConsoleCategory category)
        {
            // The error handler of SendText reports errors as prompts of category Error.
            m_failed |= category == ConsoleCategory.Error;
            m_messages.Add(message);
        }

        /// <summary>
        /// Write a message to log.
        /// </summary>
        /// <param name="message"></param>
        /// <param name="category"></param>
        public void Log(string message, ConsoleCategory category)
        {
            m_messages.Add(message);
        }

        /// <summary>
        /// Ask user for acknowledge. In web context: redirect error into log.
        /// </summary>
        /// <param name="message"></param>
        /// <param name="possibleResults"></param>
        /// <param name="category"></param>
        /// <returns></returns>
        public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category)
        {
            m_messages.Add(message);
            switch (possibleResults)
            {
                case ConsoleResult.Yes | ConsoleResult.No:
                case ConsoleResult.Yes | ConsoleResult.No | ConsoleResult.Cancel: 
                    return ConsoleResult.No;

                case ConsoleResult.Retry | ConsoleResult.Cancel: 
                    return ConsoleResult.Cancel;

                default: 
                    return ConsoleResult.Ok;
            }
        }

        /// <summary>
        /// Write a status message to log.
        /// </summary>
        /// <param name="message"></param>
        public void Status(StatusMessage message)
        {
            // no-op, ignore.        
        }

        private delegate void EmptyProc();
    }
}

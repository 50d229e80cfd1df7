using System;
using System.IO;
using System.Windows.Forms;
using RemoteControlClient.SimResult;

namespace RemoteControlClient
{
    /// <summary>
    /// Window of the remote-control client: a command line (or a script of commands) goes to the
    /// Sender, each answer becomes a row; a simulation result is compared with a saved one.
    /// </summary>
    public class ClientForm : Form
    {
        public readonly Sender sender = new Sender();
        public readonly TextBox command = new TextBox { Dock = DockStyle.Top };
        public readonly ListView lines = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
        public readonly SimulationControl compare = new SimulationControl { Dock = DockStyle.Bottom, Height = 200 };

        /// <summary>Saved result the simulation is compared with.</summary>
        public Evdavik.Sim.Findings Reference { get; set; }

        public ClientForm()
        {
            Text = "Remote Control";
            ClientSize = new System.Drawing.Size(700, 500);
            lines.Columns.Add("", 30);
            lines.Columns.Add("Site", 200);
            lines.Columns.Add("Message", 360);
            lines.Columns.Add("ms", 70);
            Controls.AddRange(new Control[] { lines, compare, command });
            sender.AddNewLine = AddLine;
            sender.GotSimResult += e => BeginInvokeIfNeeded(() => compare.Show(Reference, e.Findings));
            command.KeyDown += (s, e) =>
            {
                if (e.KeyCode != Keys.Enter || string.IsNullOrWhiteSpace(command.Text)) return;
                Execute(command.Text);
                command.Clear();
            };
        }

        /// <summary>One command; "compare &lt;file&gt;" loads the reference result.</summary>
        public void Execute(string line)
        {
            if (line.Trim().StartsWith("compare ", StringComparison.OrdinalIgnoreCase))
                Reference = new ResultSerializer().LoadFindings(line.Trim().Substring(8).Trim().Trim('"'));
            else
                sender.NextCommand(line);
        }

        public void RunScript(string file)
        {
            foreach (var l in File.ReadAllLines(file))
                if (!string.IsNullOrWhiteSpace(l)) Execute(l);
        }

        private void AddLine(Line line) => BeginInvokeIfNeeded(() =>
            lines.Items.Add(new ListViewItem(new[] { line.Icon == 0 ? "" : line.Icon == 1 ? "!" : "X", line.Site, line.Message?.Replace("\n", " | "), line.Milliseconds.ToString() }) { Tag = line }));

        private void BeginInvokeIfNeeded(Action a)
        {
            if (IsHandleCreated && InvokeRequired) BeginInvoke(a); else a();
        }
    }

    static class Program
    {
        /// <summary>Optional argument: a script with one command a line.</summary>
        [STAThread]
        static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            var form = new ClientForm();
            if (args.Length > 0) form.Shown += (s, e) => form.RunScript(args[0]);
            Application.Run(form);
        }
    }
}

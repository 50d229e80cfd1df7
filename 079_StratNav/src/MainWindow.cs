/*
 * Main frame window of the program. Built with the command-line arguments, it registers itself
 * with the program object and, once loaded, opens a file named there. When closing, it stores the
 * window and tree layout in the central settings. It also adds two Ctrl+Alt shortcuts for option
 * pages and reacts when the Advanced option is switched off.
 */
using System.ComponentModel;
using Evdavik.Nodes;
using Evdavik.Aggr;
using Evdavik.BasicApp;
using System.Windows.Forms;
using Evdavik;

using Evdavik.Properties;
using Evdavik.Documents;
using Evdavik.Services;

namespace StratNav
{
	public class MainWindow : PagedFrameWindow
	{
		private System.ComponentModel.IContainer components;

		public MainWindow()
		{
			InitializeComponent();
		}

		private readonly string[] m_args;

		/// <summary>
		/// The program's window (Main): it becomes the program's MainWindow, and a file named in the
		/// remaining arguments is opened when the window loads.
		/// </summary>
		public MainWindow(string[] args) : this()
		{
			// A null argument array becomes empty, so the file filter in OnLoad always has a
			// sequence to work on.
			m_args = args ?? new string[0];
			Central.Instance.Get(NavBase.Program.ProgramKey).MW = this;
		}

		protected override void OnLoad(System.EventArgs e)
		{
			base.OnLoad(e);
			// the file named on the command line, else the startup choice (last file, template or a new document)
			Central.Instance.Get(NavBase.Program.DocumentHandlerKey).ProcessCommandline(System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Where(m_args, System.IO.File.Exists)));
		}

		protected virtual bool navigationright => GeneralOptions.CurrentInstance.navigationright;

		private int CountNodes(TreeNodeCollection nodes)
		{
			var result = 1;
			foreach (TreeNode node in nodes)
				result += CountNodes(node.Nodes);
			return result;
		}

		/// <summary>
		/// Handles only the Advanced property. When it was turned off, the current document is
		/// processed by Risikoinventar and the user may answer OK to turn Advanced back on; if that
		/// raises this event again, the setting is already true and nothing happens.
		/// </summary>
		public void OnAdvancedChanged(object sender, PropertyChangedEventArgs args)
		{
			if (args.PropertyName == "Advanced")
			{
				var central = Central.Instance;
				var settings = central.Settings().Get<GeneralOptions>(GeneralOptions.DefaultSettingsName);
				if (!settings.Advanced)
				{
					_RIServicesExtension.Risikoinventar(NavBase.Program.CurrentDocument);
					if (_CentralServices.LocaleConsole(central).Question("AdvancedDisabled", ConsoleResult.OK | ConsoleResult.Cancel, ConsoleCategory.Warning) == ConsoleResult.OK)
						settings.Advanced = true;
				}
			}
		}

		override protected void OnClosing(System.ComponentModel.CancelEventArgs e)
		{
			base.OnClosing(e);
			SaveSettings();
		}

		protected void OnCurrentDocumentChange(IDocumentInformation sender)
		{
			var central = Central.Instance;
			var settings = central.Settings().Get<HistNav.FavoriteFolder>(HistNav.FavoriteFolder.DefaultSettingsName);
			settings.Validate(new Evdavik.Nodes.NodeResolver(TreeView1, sender.Document));
		}
		/// <summary>
		/// Shortcuts are only tried for keys the base window did not handle. Ctrl+Alt+S opens the
		/// options on four named pages, Ctrl+Alt+P opens only the RatingTuning page, and true is
		/// returned to mark the key as handled.
		/// </summary>
		protected override bool ProcessCmdKey(ref System.Windows.Forms.Message msg, Keys keyData)
		{
			var result = base.ProcessCmdKey(ref msg, keyData);
			if (result == false)
			{
				var central = Central.Instance;
				var optionsManager = central.Get(NavBase.Program.OptionsPageManagerKey);
				var document = _DocumentsExtension.CurrentDocumentInformation(central).Document;
				if (keyData == (Keys.S | Keys.Control | Keys.Alt))
					optionsManager.CmdOptions(document , new[] {"SimSimple", "GesamtRatingExpert", "Zusatzfunktionen", "RMCEEP"});
				else if (keyData == (Keys.P | Keys.Control | Keys.Alt))
					optionsManager.CmdOptionsSelectedPages(document, new[] {"RatingTuning"});
				else
					return result;
				return true;
			}

			return result;
		}

		/// <summary>
		/// New WindowOptions and TreeOptions objects capture the current state and replace the
		/// stored ones under their default names.
		/// </summary>
		public override void SaveSettings()
		{
			base.SaveSettings();
			var central = Central.Instance;

			var windowOptions = new WindowOptions();
			windowOptions.Save(this);
			central.Settings().Set(WindowOptions.DefaultSettingsName, windowOptions);

			var treeOptions = new TreeOptions();
			treeOptions.Save(TreeView1);
			central.Settings().Set(TreeOptions.DefaultSettingsName, treeOptions);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).BeginInit();
			this.SplitContainer1.Panel1.SuspendLayout();
			this.SplitContainer1.SuspendLayout();
			this.SuspendLayout();
			this.TreeView1.LineColor = System.Drawing.Color.Black;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.ClientSize = new System.Drawing.Size(438, 264);
			this.Name = "MainWindow";
			this.WindowState = System.Windows.Forms.FormWindowState.Minimized;
			this.SplitContainer1.Panel1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.SplitContainer1)).EndInit();
			this.SplitContainer1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}

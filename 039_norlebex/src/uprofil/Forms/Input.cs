/*
 * A base control that builds a scrollable input form from a named input plan in the JA
 * configuration catalog. The constructor runs Initialize2, which calls CreateBoxes to make one
 * GenericJABox per section name. It then calls CreateLines, which walks each section's lines and
 * passes them to Addline while the shared box field points at that section's box; subclasses
 * override Addline to create the actual controls. After DoLayout aligns the controls, the boxes
 * are stacked with a 6-pixel gap and widened to the widest box. The Return key moves focus along
 * the tab order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Properties;
using Evdavik.Aggr;
using Evdavik.Formatting;
using Evdavik.BaseCtrl;

namespace norlebex.uprofil.Forms
{
	public class Input : BaseControl
	{
		/// <summary>
		/// Wraps the provider being edited. Vorjahr is the previous year only when that provider is
		/// a Jahresabschluss, and null otherwise.
		/// </summary>
		public class InputData
		{
			public PropertyProvider j { get; }
			public PropertyProvider Vorjahr { get => (j as teldarel.data.Jahresabschluss)?.Vorjahr; }
			public InputData(PropertyProvider j) { this.j = j; }
		}
		public InputData Data { get; set; }

		/// <summary>
		/// Adapts a PropertyProvider to ITransferContainer, reading and writing members by key
		/// through the provider's object accessors.
		/// </summary>
		public class PropertyTransfer : ITransferContainer
		{
			protected PropertyProvider m_prop;
			public PropertyTransfer(PropertyProvider prop) { m_prop = prop; }

			public object this[string key]
			{
				get { return m_prop.GetObject(key); }
				set { m_prop.SetObject(key, value); }
			}

			public t GetItem<t>(string key)
			{
				return m_prop.get_ItemObject<t>(key);
			}

			public void SetItem<t>(string key, t value)
			{
				m_prop.set_ItemObject<t>(key, value);
			}

			/// <summary>
			/// When the provider has a template, every key except "bezeichnung" reports private
			/// handling; without a template, no key does.
			/// </summary>
			public bool UsePrivateHandling(string key)
			{
				// Alle Members der JT (vom Template IstProvider) verwenden den normalen Path
				if (m_prop.Template != null)
					return key != "bezeichnung";
				return false;
			}
		}

		public GenericJABox[] m_boxes;
		private readonly TemplateFormatter m_formatter;

		protected readonly PropertyTemplate m_jt;

		protected readonly string[] sections;
		protected string formname;
		protected IFormatProvider formatter { get => m_formatter; }

		protected GenericJABox box;
		private System.ComponentModel.IContainer components = null;

		public virtual int GenericTopLine { get { return 0; } }

		/// <summary>
		/// Throws InvalidProgramException when Data or its provider is null, and a cast exception
		/// when the provider is not a Jahresabschluss.
		/// </summary>
		internal teldarel.data.Jahresabschluss Jahr { get => ((teldarel.data.Jahresabschluss)Data?.j) ?? throw new System.InvalidProgramException("Jahresabschluss nicht definiert"); }

		public Input(PropertyTemplate jt, string formname, string[] sections)
		{
			InitializeComponent();

			m_formatter = new TemplateFormatter();

			this.formname = formname;
			this.sections = sections;
			m_jt = jt;
			Initialize2();
		}

		protected Input() { }

		public virtual void CreateBoxes()
		{
			teldarel.MJPlanung.JAConfig jac = Evdavik.Services._AggrServicesExtension.JAConfig(Evdavik.Services._CentralServices.Catalog(Central.Instance));
			if (string.IsNullOrEmpty(formname))
				throw new System.ArgumentException("FormName not defined");

			// An unknown form name throws. A section name missing from the plan still yields a
			// box, only with a null caption.
			var plan = jac.Input[formname] ?? throw new System.ArgumentException("Form " + formname + " not defined");
			m_boxes = sections
				.Select(x => new GenericJABox() { Text = plan.FindSection(x)?.langde })
				.ToArray();
		}

		public virtual void CreateLines()
		{
			var configs = Evdavik.Services._AggrServicesExtension.JAConfig(Evdavik.Services._CentralServices.Catalog(Central.Instance)).Input;
			var plan = configs[formname];
			// Relies on m_boxes matching sections index for index, as CreateBoxes builds them.
			// Afterwards, box is left pointing at the last section's box.
			for (int i = 0; i < sections.Length; i++)
			{
				box = m_boxes[i];
				var lines = plan.FindSection(sections[i])?.lines;
				if (lines != null)
				{
					foreach (var il in lines)
						Addline(il);
				}
				else
					MessageBox.Show("Section " + sections[i] + " nicht gefunden oder leer");
			}
		}

		protected virtual void Addline(teldarel.data.JAConfig.InputLine il)
		{
			// intentionally empty
		}

		public virtual void AddSeparator()
		{
			box.AddSeparator("");
			return;
		}

		public virtual void AddTextOnly(string text)
		{
			var ctrl = new IstInputControl() { Label = text };
			ctrl.InputControl.Visible = false;
			ctrl.InputControl.Enabled = false;
			ctrl.CurrencyControl.Visible = false;
			// The line height is 20 pixels scaled by GDIScale.Height, for example 30 at a factor
			// of 1.5.
			box.AddLine(ctrl, (int)System.Math.Round(20 * GDIScale.Height));
		}

		public string GetLabel(teldarel.data.JAConfig.InputLine il) => GetLabel(il.membername, il.label);

		/// <summary>
		/// A null format becomes "{0}". With a member name, the format receives that member's
		/// localized label, so "Summe {0}" with the label "Umsatz" gives "Summe Umsatz". Without a
		/// member name, the format text itself is returned as plain label text.
		/// </summary>
		public string GetLabel(string membername, string formatstring = "{0}")
		{
			if (formatstring == null)
				formatstring = "{0}";

			if (!string.IsNullOrEmpty(membername))
				return string.Format(formatter, formatstring, CulturePositionLabel.GetLabel(membername));

			return formatstring;
		}

		/// <summary>
		/// This Method handles the Enter Key.
		/// The focus moves on to the next control that is a tab stop.
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="hwnd"></param>
		/// <returns></returns>
		public bool HandleEnter(Control parent, System.IntPtr hwnd)
		{
			// Starts from the control owning the message window and steps forward past controls
			// that are not tab stops; a null result ends the loop without focusing anything. It
			// returns true even when the handle is not a control, so Return always counts as
			// handled.
			Control next = Control.FromHandle(hwnd);

			if (next != null)
			{
				bool found;
				do
				{
					next = parent.GetNextControl(next, true);
					found = (next == null || next.TabStop);
				} while (!found);

				next?.Focus();
			}
			return true;
		}

		public void Initialize2()
		{
			CreateBoxes();
			for (int i = 0; i < m_boxes.Length; i++)
			{
				m_boxes[i].Location = new System.Drawing.Point(6, 0);
				m_boxes[i].Size = new System.Drawing.Size(400, 30);
			}
			Controls.AddRange(m_boxes);

			CreateLines();

			DoLayout();

			// Stacking starts at GenericTopLine, which is 0 unless overridden. For example, boxes
			// 100 and 50 pixels high get tops 0 and 106.
			int top = GenericTopLine;
			int width = 0;
			for (int i = 0; i < m_boxes.Length; i++)
			{
				m_boxes[i].Top = top;
				top = m_boxes[i].Bottom + 6;
				width = System.Math.Max(width, m_boxes[i].Width);
			}

			// A second pass is needed because the common width is only known once every box has
			// been measured.
			for (int i = 0; i < m_boxes.Length; i++)
				m_boxes[i].Width = width;
		}

		public virtual void SetCurrency(INumberConvertible<double> currency)
		{
			// Every IJAControl inside any box gets the currency, and the form is then realigned.
			foreach (IJAControl c in m_boxes.SelectMany(x => x.Controls.OfType<IJAControl>()))
				c.Currency = currency;
			DoLayout();
		}

		public virtual void DoLayout()
		{
			// FormAlignLayout measures with a Graphics created from this control, which is
			// disposed after alignment.
			System.Drawing.Graphics g = CreateGraphics();
			FormAlignLayout fal = new FormAlignLayout(g);
			fal.FormAlign(this);
			g.Dispose();
		}

		public virtual void CreateTransferers(Evdavik.Transferer t, object container)
		{
			// Adds one transferer per IJAControl, all bound to the same container.
			foreach (IJAControl ijc in m_boxes.SelectMany(x => x.Controls.Cast<Control>()).OfType<IJAControl>())
				t.add(ijc.CreateTransfer(container));
		}

		protected override bool ProcessCmdKey(ref System.Windows.Forms.Message msg, Keys keyData)
		{
			// Return is handled here only when the base class has not already consumed the key.
			if (!base.ProcessCmdKey(ref msg, keyData))
			{
				if (keyData == Keys.Return)
					return HandleEnter(this, msg.HWnd);
				else
					return false;
			}
			return true;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// Input
			// 
			this.AutoScroll = true;
			this.Name = "Input";
			this.Size = new System.Drawing.Size(472, 404);
			this.ResumeLayout(false);
		}
		#endregion
	}
}

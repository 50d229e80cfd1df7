/*
 * Shows one loan's instruments as a vertical stack of instrument controls inside Box and keeps
 * that stack in step with the loan. Assigning instrumente rebuilds every control, the loan's
 * InstrumentAdded event appends one, and a delete request rebuilds the list without that
 * instrument. kredit and SetupCurrency should be set before instrumente, because each control is
 * created with m_kredit and m_fi.
 */
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace norlebex.KreditSpiegel {
	public class FormInstrumente : UserControl, Evdavik.ICultureChanged {
		private GenericJABox Box;
		private FlatButton ButtonNew;
		private System.Windows.Forms.ErrorProvider EP1;
		private System.ComponentModel.IContainer components;
		protected norlebex.Risikofaktor.Faktoreninventar m_fi;
		protected List<BaseInstrument> m_instrumente;
		private InstrumentTyp m_it;
		protected BaseKredit m_kredit;
		protected MenuKreditInstrumente m_menu;

		/// <summary>
		/// Y position for the next instrument control; it is reset to 20 whenever the list is
		/// rebuilt.
		/// </summary>
		protected int topline;

		public FormInstrumente() {
			this.InitializeComponent();
			ResourceCulture.Handle(this);
			topline = 20;
			this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			this.BackColor = Color.Transparent;
			m_instrumente = new List<BaseInstrument>();
			this.ButtonNew.Click += new System.EventHandler(ButtonNew_Click);
		}

		public event InstrumentInsertDeleteEventHandler InstrumentInsertDelete;

		public event InstrumentModifiedEventHandler InstrumentModified;

		public delegate void InstrumentInsertDeleteEventHandler();
		public delegate void InstrumentModifiedEventHandler(BaseInstrument b);

		private void ButtonNew_Click(object sender, System.EventArgs e) {
			// The menu is built for the current instrument type, loan and currency inventory, held
			// in m_menu, and opened just below the button.
			m_menu = new MenuKreditInstrumente(KSSetup.CreateInstrumenteMenu(m_it), kredit, m_fi);
			m_menu.ContextMenu.Show(this, new System.Drawing.Point(this.ButtonNew.Left, this.ButtonNew.Bottom));
		}

		protected override void Dispose(bool disposing) {
			// Detaches from the loan and from every instrument so they no longer call into this
			// control once it is disposed.
			if (disposing) {
				if (m_kredit != null) {
					m_kredit.InstrumentAdded -= OnAddInstrument;
				}
				if (m_instrumente != null) {
					foreach (BaseInstrument bi in m_instrumente) {
						bi.DeleteRequested -= OnDeleteInstrument;
						bi.Modified -= OnModified;
					}
				}
			}
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent() {
			this.Box = new Evdavik.BaseCtrl.GenericJABox();
			this.ButtonNew = new Evdavik.BaseCtrl.FlatButton();
			this.EP1 = new System.Windows.Forms.ErrorProvider();
			this.SuspendLayout();
			// 
			// Box
			// 
			this.Box.BackColor = System.Drawing.Color.Transparent;
			this.Box.Location = new System.Drawing.Point(5, 22);
			this.Box.Name = "Box";
			this.Box.Size = new System.Drawing.Size(776, 148);
			this.Box.TabIndex = 1;
			this.Box.TabStop = false;
			// 
			// ButtonNew
			// 
			this.ButtonNew.BackColor = System.Drawing.Color.White;
			this.ButtonNew.data = null;
			this.ButtonNew.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.ButtonNew.ForeColor = System.Drawing.Color.Black;
			this.ButtonNew.Location = new System.Drawing.Point(6, 0);
			this.ButtonNew.Name = "ButtonNew";
			this.ButtonNew.Size = new System.Drawing.Size(122, 22);
			this.ButtonNew.TabIndex = 2;
			this.ButtonNew.Text = "Neues Instrument";
			// 
			// EP1
			// 
			this.EP1.DataMember = null;
			// 
			// FormInstrumente
			// 
			this.Controls.Add(this.ButtonNew);
			this.Controls.Add(this.Box);
			this.Name = "FormInstrumente";
			this.Size = new System.Drawing.Size(786, 170);
			this.ResumeLayout(false);

		}

		protected void OnAddInstrument(BaseKredit kr, BaseInstrument bi, Risikofaktor.Faktoreninventar fi) {
			m_instrumente.Add(bi);
			var b = bi.CreateControl(m_kredit, EP1, fi);
			b.Kredit = m_kredit;
			var c = b.Control();
			b.instrument = bi;
			c.Tag = bi;
			c.Location = new Point(0, topline);
			// Controls stack with a 5-pixel gap: heights of 30 and then 40 place them at 20 and
			// 55, and the next control at 100.
			topline += c.Height + 5;
			Box.AddLine(c, c.Height);
			// On this path Box only ever grows, to the widest control plus 5.
			Box.Width = Math.Max(Box.Width, c.Width + 5);

			bi.DeleteRequested += OnDeleteInstrument;
			bi.Modified += OnModified;
			this.Height = Box.Bottom + 5;

			this.InstrumentInsertDelete?.Invoke();
		}

		public void OnCultureChanged() {
			ILocalizeString strings = _CentralServices.Translator(Central.Instance);
			ButtonNew.Text = strings["VC.NeuesInstrument"];
		}

		/// <summary>
		/// Reads the list through the getter, removes the first occurrence of z and assigns the
		/// result back. That unhooks every instrument and rebuilds all controls, and the event
		/// fires even if z was not in the list.
		/// </summary>
		public void OnDeleteInstrument(BaseInstrument z) {
			List<BaseInstrument> a = new List<BaseInstrument>();
			a.AddRange(instrumente);
			a.Remove(z);
			this.instrumente = a.ToArray();
			InstrumentInsertDelete?.Invoke();
		}

		public void OnModified(BaseInstrument z) {
			InstrumentModified?.Invoke(z);
		}

		public void SetupCurrency(Risikofaktor.Faktoreninventar fi) {
			m_fi = fi;
		}

		public BaseInstrument[] instrumente {
			get {
				// Pairs list entries and Box controls by position, replacing each entry with the
				// instrument its control holds, so the two must keep the same order and count.
				for (int i = 0; i <= m_instrumente.Count - 1; i++) {
					if (Box.Controls[i] is IInstrumentControl) {
						m_instrumente[i] = ((IInstrumentControl)Box.Controls[i]).instrument;
					}
				}
				return m_instrumente.ToArray();
			}
			set {
				if (m_instrumente != null) {
					foreach (BaseInstrument b in m_instrumente) {
						b.DeleteRequested -= OnDeleteInstrument;
						b.Modified -= OnModified;
					}
				}
				m_instrumente.Clear();
				this.Box.Clear();
				topline = 20;

				if (value != null) {
					m_instrumente.AddRange(value);

					// Unlike the add path, the width is recomputed from 1, so Box can shrink to
					// the widest new control plus 5; an empty array leaves it 6 wide.
					int w = 1;
					foreach (BaseInstrument instrument in m_instrumente) {
						instrument.DeleteRequested += OnDeleteInstrument;
						instrument.Modified += OnModified;
						var a = instrument.CreateControl(m_kredit, this.EP1, this.m_fi);
						a.Kredit = m_kredit;
						var b = a.Control();
						b.Location = new Point(0, topline);
						topline += b.Height + 5;
						Box.AddLine(b, b.Height);
						w = Math.Max(w, b.Width);
						a.instrument = instrument;
					}
					Box.Width = w + 5;
					this.Height = Box.Bottom + 5;
				}
			}
		}

		public InstrumentTyp it {
			get {
				return m_it;
			}
			set {
				m_it = value;
			}
		}

		public BaseKredit kredit {
			get {
				return m_kredit;
			}
			set {
				// Only a different loan causes re-subscription, so assigning the same loan again
				// does not attach OnAddInstrument twice.
				if (value != m_kredit) {
					if (m_kredit != null) {
						m_kredit.InstrumentAdded -= OnAddInstrument;
					}
					m_kredit = value;
					if (m_kredit != null) {
						m_kredit.InstrumentAdded += OnAddInstrument;
					}
				}
			}
		}
	}
}

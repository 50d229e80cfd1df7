/*
 * Shows a year picker above a report of two parts: a rating-impact view and a financial-ratio
 * rating for the chosen plan year. SetResults fills the picker from the document's plan
 * statements. A year change calls SetData, which rebuilds that year's base statement and rates it.
 * When the rating-impact part raises UpdateRI, the chosen X value is written into the current
 * period's statement and the rating is redone from that statement.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using norlebex.uprofil;
using teldarel.data;
using static teldarel.data.JA;
using static teldarel.MJPlanung.FinanzratingFunction;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Render;
using Evdavik.Services;

namespace norlebex.Risiken
{
	public class FormRatingImpact : UserControl, Evdavik.Render.IRendering, Evdavik.ICultureChanged
	{
		protected IDocument m_doc;
		protected SafeWrap<Jahresabschluesse> m_plan;
		protected readonly RenderedForm m_form;
		protected readonly Paragraph m_rc;
		protected readonly ResultLabel m_label;

		private int year = 0;
		private IContainer components;
		internal Label Label1;
		internal ComboBox YearBox;
		/// <summary>
		/// When true, SetDataRI rebuilds the base statement from the document. UpdateRI clears it,
		/// and SetResults and a year change set it again.
		/// </summary>
		private bool bSet = true;

		public FormRatingImpact(IDocument doc)
		{
			InitializeComponent();
			m_label = DefaultResultLabel.Create(doc);
			m_rc = new Paragraph(CreateRI(), this);
			m_doc = doc;
			m_plan = PLANJAHRESABSCHLUESSE.Wrap(doc);
			RenderedForm renderedForm =
				new RenderedForm(new Report(m_rc)) {
					Location = new Point(16, 40),
					Size = new Size(Width - 32, Height - 50),
					Anchor =
						AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left
						| AnchorStyles.Right
				};
			m_form = renderedForm;
			m_form.render();
			Controls.Add(renderedForm);
			Evdavik.Basics.ResourceCulture.Handle(this);
		}

		/// <summary>
		/// FormRatingImpact_UpdateRI and SetDataRI cast index 0 to RenderRatingImpact and index 1
		/// to RenderFinanzkennzahlenrating, so an override must keep those types at those
		/// positions.
		/// </summary>
		public virtual RenderInfo[] CreateRI()
		{
			RenderInfo[] result = {
				new RenderRatingImpact { year = year },
				new RenderFinanzkennzahlenrating()
			};
			((RenderRatingImpact)result[0]).UpdateRI += FormRatingImpact_UpdateRI;
			return result;
		}

		private void FormRatingImpact_UpdateRI(Zielwert.RatingImpact j)
		{
			// When selectedItem is null, or no result or setter exists for it, the period label
			// falls back to the plain "{0:d}" format.
			RenderRatingImpact rri = (RenderRatingImpact)m_rc.Statements()[0];
			string pos = rri.selectedItem;
			Jahresabschluss basis = (Jahresabschluss)j.currentPeriod.jahr;
			if (pos != null)
			{
				Zielwert.ZPoint erg = rri.SelectedResult;
				Zielwert.SetXValue setter = j.XValueSetter(pos);
				if (erg != null && setter != null)
				{
					// Writes the selected point's X into the period's statement and adds the
					// position label and formatted value to its label format, so the rating below
					// reflects that value.
					setter.SetValue(basis, erg.X);
					basis.bezeichnungformat = "{0:d}" +
					                               $" Rating-Impact mit {m_label.ResultPosition.PositionLabel(pos)}="
					                               +
					                               m_label.ResultPosition.PositionFormatter(pos).Format(erg.X);
				}
				else
				{
					basis.bezeichnungformat = "{0:d}";
				}
			}
			else
			{
				basis.bezeichnungformat = "{0:d}";
			}
			((RenderFinanzkennzahlenrating)m_rc.Statements()[1]).SetData(new MehrjahresFinanzrating(GewichteFinanzrating.CurrentInstance, basis, rconstants.fkr()),
				m_label.ResultPosition, "");
			// Cleared so that the next SetData keeps the edited statement instead of building a
			// fresh one.
			bSet = false;
			Render();
			m_form.Invalidate();
		}

		#region IRendering Members

		public void OnCultureChanged()
		{
			// none
		}

		public Image PaintSelectionToImage()
		{
			return m_form.PaintSelectionToImage();
		}

		public Image PaintToImage()
		{
			return m_form.PaintToImage();
		}

		public void Render()
		{
			m_form.render();
		}

		public void SetData(Paragraph r)
		{
			SetDataRI(r, m_doc);
		}

		public virtual void SetDataRI(Paragraph r,
			IDocument doc)
		{
			UseWaitCursor = true;
			m_doc = doc;
			m_plan = PLANJAHRESABSCHLUESSE.Wrap(doc);
			// Resets a stale index when the document has fewer plan years, e.g. index 4 with three
			// plan statements falls back to year 0.
			if (YearBox.SelectedIndex >= m_plan.Content.Length)
			{
				year = 0;
				YearBox.SelectedIndex = 0;
			}
			((RenderRatingImpact)r[0]).year = year;
			((RenderRatingImpact)r[0]).SetDocument(doc);
			if (bSet)
			{
				// Takes the alternative of the chosen year's plan statement and applies the
				// modifier, if the document yields one, before rating it.
				Jahresabschluss basis = new JAAlternativeManager(doc.PlanJahresabschluesse()[year], null)
					.Alternative;
				RenderRatingImpact.ModifierInclAusgleicher(doc)?.Apply(basis, year);
				IResultPositionLabel label = m_doc.Culture();
				((RenderFinanzkennzahlenrating)r[1]).SetData(
					new MehrjahresFinanzrating(GewichteFinanzrating.CurrentInstance, basis,
						rconstants.fkr()), label, "");
			}
			UseWaitCursor = false;
		}

		public void SetResults(IDocument doc)
		{
			m_doc = doc;
			m_plan = PLANJAHRESABSCHLUESSE.Wrap(doc);
			YearBox.Items.Clear();
			YearBox.Items.AddRange(Enumerable.Range(0, m_plan.Content.Length).Select(x => m_label.Period.NumberToName(x)).ToArray());
			// Clamps the kept year to the new list: with three periods and year 5 the index
			// becomes 2, and with no periods it becomes -1, meaning no selection.
			YearBox.SelectedIndex = Math.Min(YearBox.Items.Count - 1, year);
			year = YearBox.SelectedIndex;
			bSet = true;
		}

		public RenderInfo[] Selection => m_form.Selection;

		#endregion

		private void YearBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			try
			{
				Cursor = Cursors.WaitCursor;
				year = YearBox.SelectedIndex;
				bSet = true;
				SetData(m_rc);
				Render();
			}
			catch (Exception ex)
			{
				// Errors are reported rather than thrown, the cursor is restored in finally, and
				// the form is still invalidated afterwards.
				Central.Instance.ErrorHandler().ReportError(ex);
			}
			finally
			{
				Cursor = Cursors.Default;
			}

			m_form.Invalidate();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			Label1 = new Label();
			YearBox = new ComboBox();
			SuspendLayout();
			// 
			// Label1
			// 
			Label1.AutoSize = true;
			Label1.BackColor = Color.Transparent;
			Label1.Location = new Point(11, 7);
			Label1.Name = "Label1";
			Label1.Size = new Size(27, 13);
			Label1.TabIndex = 3;
			Label1.Text = "Jahr";
			// 
			// YearBox
			// 
			YearBox.DropDownStyle = ComboBoxStyle.DropDownList;
			YearBox.DropDownWidth = 200;
			YearBox.Location = new Point(55, 2);
			YearBox.Name = "YearBox";
			YearBox.Size = new Size(112, 21);
			YearBox.TabIndex = 2;
			YearBox.SelectedIndexChanged += YearBox_SelectedIndexChanged;
			// 
			// FormRatingImpact
			// 
			AutoScaleDimensions = new SizeF(6F, 13F);
			AutoScaleMode = AutoScaleMode.Font;
			Controls.Add(Label1);
			Controls.Add(YearBox);
			Name = "FormRatingImpact";
			Size = new Size(727, 272);
			ResumeLayout(false);
			PerformLayout();
		}

		public class KV
		{
			public string Key { get; set; }
			public string Value { get; set; }

			public KV(string K, string V)
			{
				Key = K;
				Value = V;
			}
		}
	}
}

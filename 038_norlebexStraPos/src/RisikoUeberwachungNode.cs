/*
 * Edits the monitoring settings and readings of one strategy dimension in a form that all
 * instances share. The scalar fields go through a Transferer whose bindings are built once. ToForm
 * points that Transferer at its own dimension, then fills the readings table. FromForm writes the
 * bound fields back through the base class and rebuilds messwerte and parents from the form. The
 * order of calls is control(), then ToForm, then FromForm.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using teldarel.common;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Controls;
using Evdavik.Documents;
using Evdavik.TransferItems;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using norlebex.StraPos.forms;

namespace norlebex.StraPos
{
	[Help("A11.html")]
	public class RisikoUeberwachungNode : FormNode

	{
		/// <summary>
		/// Static and shared across nodes, as are its transfer bindings; ToForm points them at the
		/// dimension of the node that shows the form.
		/// </summary>
		private static RisikoUeberwachung sharedform;
		private static Evdavik.Transferer sharedtransfer;
		private readonly StrategieDimension str;
		private readonly Strategieinventar si;
		private readonly string[] tabitems;
		private readonly int cursel;

		public RisikoUeberwachungNode(IDocument doc, StrategieDimension str, Strategieinventar si, 
			string[] tabitems, int cursel, int icon) :
			base(Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["SPos.Ueberwachung"], icon, doc)
		{
			this.str = str;
			this.si = si;
			this.tabitems = tabitems;
			this.cursel = cursel;
		}

		private RisikoUeberwachung form
		{
			get {
				return sharedform;
			}
		}

		public override Control control()
		{
			if (form == null)
			{
				sharedform = new RisikoUeberwachung(tabitems, cursel);
				// The node's own m_transfer and the static copy are set together; ToForm later
				// restores m_transfer from the static one.
				m_transfer = sharedtransfer = new Evdavik.Transferer(form);
				// Binds the cycle radio group and the text and threshold fields to properties of a
				// dimension by property name.
				m_transfer.add(new TransferRadio<int>(form.Zyklus2, form.zyklus, str, "zyklus"));
				m_transfer.add(new TransferItem(form.bewertung, str, "bewertung"));
				m_transfer.add(new TransferItem(form.StrategischeKennzahl, str, "strategischekennzahl"));
				m_transfer.add(new TransferItem(form.messgroesse, str, "messgroesse"));
				m_transfer.add(new TransferSingle(form.SchwelleGelb, str, "SchwelleGelb"));
				m_transfer.add(new TransferSingle(form.SchwelleRot, str, "SchwelleRot"));
			}
			return form;
		}

		public override void FromForm()
		{
			// The base call writes the bound fields into the dimension that ToForm last set as
			// container.
			base.FromForm();
			List<Messwert> messwerte = new List<Messwert>();
			Evdavik.Elements.Table.BaseTableMatrix m = form.IstWerte.matrix;
			for (int i = 0; i <= m.Rows - 1; i++)
			{
				// A row is kept if it has a value or a remark; a row with only a date is dropped.
				// A row without a date gets today's date.
				if (m[i, 1].Value != null | m[i, 2].Value != null)
				{
					Messwert messwert = new Messwert();
					if (m[i, 0].Value != null)
						messwert.DatumDt = (DateTime)m[i, 0].Value;
					else
						messwert.DatumDt = DateTime.Today;
					// A row with a remark but no value keeps no value (NaN), not zero.
					if (m[i, 1].Value != null)
						messwert.WertSg = (float)m[i, 1].Value;
					// Column 2 holds the remark and is cast to string.
					messwert.anmerkung = (string)m[i, 2].Value;
					messwerte.Add(messwert);
				}
			}
			// Replaces the parent key list with the one chosen in the form.
			str.parents = form.GetParents();
			str.messwerte = messwerte.ToArray();
		}

		public override string heading()
		{
			return str.bezeichnung();
		}

		public override void ToForm()
		{
			// Rebinds the shared transfer to this node's dimension before base.ToForm reads from
			// it.
			m_transfer = sharedtransfer;
			m_transfer.SetContainer(str);
			base.ToForm();
			if (str.messwerte == null)
			{
				((Evdavik.Elements.Table.FullTableMatrix)form.IstWerte.matrix).Reinitialize(0, false);
				form.IstWerte.matrix = form.IstWerte.matrix;
			}
			else
			{
				Evdavik.Elements.Table.BaseTableMatrix m = form.IstWerte.matrix;
				// The form is shared: the table takes as many rows as this dimension has readings.
				int n = str.messwerte.Length;
				((Evdavik.Elements.Table.FullTableMatrix)m).Reinitialize(n, false);
				for (int i = 0; i <= n - 1; i++)
				{
					m[i, 0].Value = str.messwerte[i].DatumDt;
					// NaN shows as an empty cell, which FromForm reads back as no value.
					m[i, 1].Value = float.IsNaN(str.messwerte[i].WertSg) ? null : (object)str.messwerte[i].WertSg;
					m[i, 2].Value = str.messwerte[i].anmerkung;
				}
				form.IstWerte.matrix = form.IstWerte.matrix;
			}
			// Gives the form the staff list, this dimension and the inventory, then updates its
			// edit box.
			form.SetMitarbeiter(m_document.Get<Mitarbeiter>(Allg.MITARBEITER), str, si);
			form.SetEditBox();
		}
	}
}

using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Commands.FavHistNav;
using Evdavik.Controls;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Formatting;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.TransferItems;
using Evdavik.Utilities;
using teldarel.common;
using Evdavik.Services;
using static Evdavik.Services._CommonServices;
using static Evdavik.Services._AggrServicesExtension;
using norlebex.StraPos.forms;
using MesswerteChart = norlebex.Risiken.Forms.MesswerteChart;

namespace norlebex.StraPos
{
	/// <summary>
	/// Eine Strategie wird in der Balanced-Scorecard Exploration erstellt.
	/// </summary>
	[Help("A8.html")]
	public class StrategieNode : PrintableNode, IRendering
	{
		#region BSC Demoversion
		/// <summary>
		/// Die demoversion von BSC verfügt nur über einen eigeschränkten Funktionsumfang (kein Verwaltungsknoten)
		/// hiermit kann die entsprechende Strategievariablen aktiviert/gesteuert werden
		/// </summary>
		[ExternalSwitch("BSC Demoversion")]
		public static bool BSCDemoVersion = false;
		#endregion
		#region BSC Einfache Version
		/// <summary>
		/// Einfache Version von BSC
		/// </summary>
		[ExternalSwitch("BSC Einfache Version")]
		public static bool SimpleVersion = false;
		#endregion
		#region Lokale Variablen und Methoden
		private readonly Risikoidentifikation form;

		/// <summary>
		/// die Dimension die dieser Knoten repräsentiert
		/// </summary>
		internal StrategieDimension str;

		protected StrategieGroupInventar grp;
		protected INumberConvertible<double> m_currency;
		protected Strategieinventar m_si;
		// The page is built with the node but filled only by ToForm; a child page left first saves
		// this node too (its parents are left with it), and a page never filled has nothing to read back.
		private bool m_filled;
		#endregion

		/// <summary>
		/// Name der Datei mit den Strategiedefinitionen
		/// </summary>
		private string m_configfile = "NORLEBEX.Strategien";
		[NodeSwitch("ConfigFile")]
		public string ConfigFile
		{
			get { return m_configfile; }
			// Null or empty values are ignored, so the default file name stays in effect.
			set { if (!string.IsNullOrEmpty(value)) m_configfile = value; }
		}

		public StrategieNode(
			IDocument doc,
			StrategieDimension str,
			int icon,
			TreeNode returnnode,
			StrategieGroupInventar grp,
			Strategieinventar si
		)
			: base(str.bezeichnung(), icon, doc)
		{
			// Keeps the node text in step with the dimension's designation.
			str.Rename += new StrategieDimension.RenameEventHandler(OnRename);
			this.str = str;
			m_si = si;

			// wenn der Knoten der BSC Einfache Version ist, dann sollen keine
			// Unterknoten erstellt werden.

			StrategieRisikenNode niknode = null;
			RisikoPraeventiveMassnahmenNode mannode = null;
			RisikoUeberwachungNode iknode = null;

			// The simple version creates no child nodes, and its form gets no tab titles.
			if (SimpleVersion)
			{
				form = new Risikoidentifikation(null, 0);
			}
			else
			{
				ILocalizeString locz = Evdavik.Services._CentralServices.Translator(Central.Instance);
				// The title order fixes tab indexes 0 to 3. The child nodes receive matching
				// cursel values, and OnSelect maps tab n to Nodes[n-1].
				string[] titel = new string[] { locz["SPos.Erlaeuterung"], locz["SPos.Ueberwachung"], locz["SPos.Massnahmen"], locz["SPos.Risiken"] };
				niknode = new StrategieRisikenNode(doc, str, titel, 3, icon);
				mannode = new RisikoPraeventiveMassnahmenNode(doc, str, titel, 2, icon);
				iknode = new RisikoUeberwachungNode(doc, str, si, titel, 1, icon);
				form = new Risikoidentifikation(titel, 0);
			}

			m_transfer = new Transferer(form);
			m_transfer.add(new TransferItem(form.Titel, str, "titel"));
			m_transfer.add(new TransferItem(form.Beschreibung, str, "beschreibung"));
			m_transfer.add(new TransferItem(form.Owner, str, "owner"));
			m_transfer.add(new TransferItem(form.Zielsetzung, str, "zielsetzung"));
			m_transfer.add(new TransferItem(form.Pol1, str, "pol1"));
			m_transfer.add(new TransferItem(form.Pol2, str, "pol2"));
			m_transfer.add(new TransferDropDownCombo(form.Bedeutung, str, "bedeutung"));
			m_transfer.add(new TransferDate(form.Datum, str, "erfassungsdatum"));

			if (!SimpleVersion)
			{
				// deaktivieren der anderen Tabs falls das eine Demoversion ist.
				if (BSCDemoVersion)
				{
					// Demo mode disables every control except labels and group boxes, then
					// re-enables the tab controls so switching tabs still works.
					DisableControl(iknode.control());
					DisableControl(mannode.control());
					DisableControl(niknode.control());
					((RisikoUeberwachung)iknode.control()).CTab.Enabled = true;
					((RisikoPraeventiveMassnahme)mannode.control()).CTab.Enabled = true;
					((StrategieRisiken)niknode.control()).CTab.Enabled = true;
				}

				// wird die ursprünglich keinen Kinder hat so werden sie neu angelegt.
				this.Nodes.Add(iknode);
				this.Nodes.Add(mannode);
				this.Nodes.Add(niknode);
			}

			// The event is static, so every node receives every tab click. OnSelect filters by
			// dimension.
			ColoredTabControl.TabClick += new ColoredTabControl.TabClickEventHandler(OnSelect);
			this.grp = grp;
			m_currency = _AggrServicesExtension.Currency(doc);
		}

		/// <summary>
		/// deaktiviert die Controls der gdemo Version
		/// </summary>
		/// <param name="root"></param>
		public static void DisableControl(Control root)
		{
			foreach (Control ctrl in root.Controls)
			{
				if (!(ctrl is Label) & !(ctrl is GroupBox))
				{
					ctrl.Enabled = false;
				}
				DisableControl(ctrl);
			}
		}

		/// <summary>
		/// verwaltet das Anzeigen von Strategien
		/// </summary>
		/// <param name="sel"></param>
		/// <param name="data"></param>
		private void OnSelect(int sel, object data)
		{
			// Reacts only to clicks for this node's dimension. Tab 0 selects this node, and higher
			// tabs select the matching child.
			if (ReferenceEquals(this.str, data) && TreeView != null)
				if (sel == 0)
					TreeView.SelectedNode = this;
				else if (sel > 0 && sel <= Nodes.Count)
					TreeView.SelectedNode = Nodes[sel - 1];
		}

		public override System.Windows.Forms.Control control()
		{
			return form;
		}

		/// <summary>
		/// umsetzen des Bezeichners beim verschieben
		/// </summary>
		private void OnRename()
		{
			Rename(str.bezeichnung());
		}

		/// <summary>
		/// vorgeben der Definition
		/// </summary>
		private Strategien Config
		{
			get
			{
				return Katalog.Strategien(this.ConfigFile);
			}
		}

		public override void ToForm()
		{
			m_filled = true;
			base.ToForm();

			Mitarbeiter ma = m_document.Get(Allg.MITARBEITER);
			form.SetMitarbeiter(ma);
			form.ToForm(str);
			// The category is looked up with the group name as a key prefix. An unknown group
			// shows an empty text.
			form.Kategorie.Text = Config.Kategorie(grp.name);
			form.Soll.Value = str.soll;
			form.Ist.Value = str.ist;
		}

		public override void FromForm()
		{
			if (!m_filled) return;
			base.FromForm();
			str.soll = form.Soll.Value;
			str.ist = form.Ist.Value;
		}

		/// <summary>
		/// klappt den Knoten beim Verlassen zu
		/// </summary>
		/// <param name="args"></param>
		/// <returns></returns>
		public override bool OnLeavingTree(NavigationEventArgs args)
		{
			base.Collapse();
			return true;
		}

		/// <summary>
		/// ermittel den Normalzustand für den Druck oder in Teilform
		/// </summary>
		/// <returns></returns>
		public override Paragraph CreateRenderInfo(bool printing)
		{
			if (!SimpleVersion)
			{
				RenderInfo chart;
				// falls noch keine Werte vorhanden sind, dann soll keine Anzeige der Kurve erhalten sein.
				// dazu wird ein leeres Chart verwendet
				if (str.messwerte == null || str.messwerte.Length == 0)
				{
					// Without measured values, an empty chart is rendered so no curve appears.
					chart = new ChartRenderInfo(null);
				}
				else
				{
					// Erstellen des Charts
					BaseChartControl ctrl = ((RisikoUeberwachung)((FormNode)Nodes[0]).control()).LineChartControl1;
					MesswerteChart dlgc = new MesswerteChart
					{
						XAxis = (XAxisDef)ctrl.XAxis,
						YAxis = ctrl.YAxis,
						titel = ctrl.Titel,
						YellowGreen = str.SchwelleGelb,
						RedYellow = str.SchwelleRot
					};

					// setzt die Werte neu. Soll ändern, daß bereits Punkte aus dem Dialog stammen.
					List<PointF> szwerte = new List<PointF>();
					// The base date is the earliest measurement date. Entries with zero ticks
					// (default DateTime) are ignored both here and when plotting.
					DateTime basisdate = DateTime.MaxValue;

					for (int i = 0; i < str.messwerte.Length; i++)
						if (str.messwerte[i].DatumDt.Ticks > 0 && basisdate.CompareTo(str.messwerte[i].DatumDt) > 0)
							basisdate = str.messwerte[i].DatumDt;

					for (int i = 0; i < str.messwerte.Length; i++)
					{
						if (str.messwerte[i].DatumDt.Ticks > 0 && !float.IsNaN(str.messwerte[i].WertSg))
						{
							// X is the number of days since the base date. Example: base 1 March,
							// measurement 11 March gives x = 10.
							TimeSpan ts = str.messwerte[i].DatumDt.Subtract(basisdate);
							szwerte.Add(new PointF(ts.Days, str.messwerte[i].WertSg));
						}
					}

					LineChartRow row = new LineChartRow();
					dlgc.AddRow(row);
					row.Length = szwerte.Count;
					for (int i = 0; i < szwerte.Count; i++)
						row[i] = szwerte[i];
					dlgc.ScaleYAxis();
					dlgc.ScaleXAxis();

					dlgc.XAxis.ticklabels.Clear();

					// The tick step is rounded up to whole days, with at least 1. A step of 20
					// days or more is labelled month/year, otherwise day.month.
					if (dlgc.XAxis.majortick > 0)
					{
						if (dlgc.XAxis.majortick < 1)
							dlgc.XAxis.majortick = 1;

						dlgc.XAxis.majortick = (float)Math.Ceiling(dlgc.XAxis.majortick);

						DateTime zd = basisdate;
						string format = dlgc.XAxis.majortick >= 20 ? "M\\/yy" : "d.M";
						// The do-while always labels the base date, then continues while the next
						// tick stays within the axis maximum.
						TimeSpan ts;
						do
						{
							ts = zd.Subtract(basisdate);
							dlgc.XAxis.ticklabels.Add(ts.Days, zd.ToString(format));
							zd = zd.AddDays(dlgc.XAxis.majortick);
							ts = zd.Subtract(basisdate);
						}
						while (ts.Days <= dlgc.XAxis.maxvalue);
					}

					// Height is capped at 200, and the width is practically unlimited.
					chart = new ChartRenderInfo(dlgc)
					{
						MaxSize = new Point(0x7fff, 200)
					};
				}

				// die Gesamtzusammensetzung des Ausdrucks
				return new Paragraph(
					new RenderInfo[]
					{
						new RenderStrategieMappe(),
						new RenderStrategieKennzahlen(),
						chart,
						new RenderStrategieMappeRisiken()
					},
					this
				);
			}
			else
			{
				// die Gesamtzusammensetzung des Ausdrucks
				return new Paragraph(new RenderStrategieMappe(), this);
			}
		}

		/// <summary>
		/// aktualisieren der Anzeige
		/// </summary>
		/// <param name="ri"></param>
		public void SetData(Paragraph ri)
		{
			// The indexes follow the array order in CreateRenderInfo. The chart at index 2 is
			// built there and is not updated here.
			if (!SimpleVersion)
			{
				((RenderStrategieMappe)ri[0]).SetData(str, m_currency, m_si, Config);
				((RenderStrategieKennzahlen)ri[1]).SetData(str);
				((RenderStrategieMappeRisiken)ri[3]).SetData(str);
			}
			else
			{

				((RenderStrategieMappe)ri[0]).SetData(str, m_currency, m_si, Config);
			}
		}
	}
}

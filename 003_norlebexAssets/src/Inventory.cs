/*
 * Ties one inventory group to a tree of form nodes and defines the FX article together with the
 * events that simulate it. InventoryGroupNode reads the group's Inventar from the document's
 * "NORLEBEX.Inventar" stock and builds one ArticleNode per article. It keeps those child nodes
 * index-aligned with the list through ListChanged. As IArticleCreator it picks the article type
 * and editor form from the group name, falling back to FX. FX.BuildEvents schedules a setup, then
 * per plan year a buy and three year-end events. DurationZins and DurationZinsYear interpolate a
 * rate between the 12M and 120M factors linearly in duration.
 */
using System;
using System.IO;
using Evdavik.Nodes;
using System.Windows.Forms;

using Evdavik.Inventory;
using System.ComponentModel;

//using Evdavik.Expression;
using Evdavik.TimeSeries;
using Evdavik.Properties;
using Evdavik.Documents;
using Evdavik.Algebra;
using Evdavik.Destiny;
//using Evdavik.Drawing;
using Evdavik.Framework;
using Evdavik.Documents;

//using norlebex.Assets.Families;

namespace norlebex.Assets
{
	public class InventoryGroupNode : FormNode, IArticleCreator
	{
		/// <summary>
		/// Created lazily by Form, so the control and its Creator/Group wiring exist only once the
		/// page is first shown.
		/// </summary>
		private FormInventar m_form = null;
		private string m_group;
		/// <summary>
		/// Assigned in OnSetDocument; the Inventar property reads through it, so it is only usable
		/// after a document has been set.
		/// </summary>
		private FastWrap<InventoryStock<AssetInventar>> m_stock;

		/// <summary>
		/// Constructor for InventoryGroupNode.
		/// </summary>
		public InventoryGroupNode(string group) : base()
		{
			m_group = group;
		}

		public FormInventar Form
		{
			get
			{
				if (m_form == null)
				{
					m_form = new FormInventar();
					m_form.Creator = this;
					m_form.Group = m_group;
				}
				return m_form;
			}
		}

		/// <summary>
		/// returns the form
		/// </summary>
		public override Control control()
		{
			return Form;
		}

		/// <summary>
		/// controls the Document
		/// </summary>
		protected override void OnSetDocument()
		{
			base.OnSetDocument();

			m_stock = new SafeWrap<InventoryStock<AssetInventar>>(m_document, "NORLEBEX.Inventar");

			// Clearing first makes a repeated document assignment rebuild the children instead of
			// appending duplicates.
			Nodes.Clear();

			foreach (Article child in Inventar.List)
				Nodes.Add(new ArticleNode(child, this));

			// Children get the document only after all of them are added, so each ArticleNode runs
			// its own OnSetDocument.
			foreach (FormNode child in Nodes)
				child.Document = m_document;

			// Removing before adding keeps a single subscription when OnSetDocument runs again on
			// the same list.
			Inventar.List.ListChanged -= new ListChangedEventHandler(List_ListChanged);
			Inventar.List.ListChanged += new ListChangedEventHandler(List_ListChanged);
		}

		/// <summary>
		/// Relies on Nodes[i] matching Inventar.List[i]; for each change type e.NewIndex is the
		/// affected position in both collections.
		/// </summary>
		private void List_ListChanged(object sender, ListChangedEventArgs e)
		{
			if (e.ListChangedType == ListChangedType.ItemAdded)
				Nodes.Insert(e.NewIndex, new ArticleNode(Inventar.List[e.NewIndex], this) { Document = Document });

			if (e.ListChangedType == ListChangedType.ItemDeleted)
				Nodes.RemoveAt(e.NewIndex);

			// Text is written only when the label really differs, so unrelated property changes
			// leave the node untouched.
			if (e.ListChangedType == ListChangedType.ItemChanged)
				if (Nodes[e.NewIndex].Text != Inventar.List[e.NewIndex].Label)
					Nodes[e.NewIndex].Text = Inventar.List[e.NewIndex].Label;
		}

		/// <summary>
		/// Return Inventar of m_group
		/// </summary>
		protected Inventar Inventar => m_stock.Content.GetInventar(m_group);

		/// <summary>
		/// Set FormData
		/// </summary>
		public override void ToForm()
		{
			base.ToForm();
			// Hands the current group's inventory to the form on every ToForm, so the form follows
			// the document's current stock.
			Form.Inventar = Inventar;
		}

		/// <summary>Leaving the page ends its new row (FormInventar.EndNew).</summary>
		public override void Deactivate()
		{
			base.Deactivate();
			// The null-conditional skips EndNew when the page was never opened and no form exists.
			m_form?.EndNew();
		}

		/// <summary>
		/// Builds a new article typed by group name and tags it with the group; any unlisted group
		/// gets an FX.
		/// </summary>
		Article IArticleCreator.CreateArticle()
		{
			switch (m_group)
			{
				case "Gold": return new Gold() { Group = m_group };
				case "GoldEUR": return new GoldEUR() { Group = m_group };
				case "FTE": return new FTE() { Group = m_group };
				case "Pension": return new Pension() { Group = m_group };
				case "FX": return new FX() { Group = m_group };
			}

			return new FX() { Group = m_group };
		}

		/// <summary>
		/// Mirrors CreateArticle; "FX" and any unlisted group share the FormFX fallback.
		/// </summary>
		IArticleControl IArticleCreator.CreateForm()
		{
			switch (m_group)
			{
				case "Gold": return new FormGold();
				case "GoldEUR": return new FormGoldEUR();
				case "FTE": return new FormFTE();
				case "Pension": return new FormPension();
			}

			return new FormFX();
		}

		/// <summary>
		/// True only for the "FX" group.
		/// </summary>
		bool IArticleCreator.MitUmschichtung => m_group == "FX";
	}


	/// <summary>
	/// Tree node for one article; its caption follows the article's Label and its editor comes from
	/// the owning IArticleCreator.
	/// </summary>
	public class ArticleNode : FormNode
	{
		private UserControl m_form = null;
		private Article m_article;
		IArticleCreator m_ac;

		/// <summary>
		/// Constructor for ArticleNode
		/// </summary>
		public ArticleNode(Article a, IArticleCreator ac) : base()
		{
			m_article = a;
			m_ac = ac;
			Text = a.Label;
			// Keeps the node caption in step with later label edits made elsewhere.
			a.PropertyChanged += new PropertyChangedEventHandler(ArticleNode_PropertyChanged);
		}

		void ArticleNode_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			if (e.PropertyName == "Label") Text = m_article.Label;
		}

		/// <summary>
		/// controls the Document
		/// </summary>
		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			// Covers a document set after the form exists; control() covers the reverse order, so
			// the preview gets the article in both cases.
			if (m_form is IArticleControl)
				(m_form as IArticleControl).Preview.SetArticle(m_article, m_document);
		}

		public override Control control()
		{
			if (m_form == null)
			{
				// A creator result that is not a UserControl leaves m_form null, and the next call
				// tries again.
				m_form = m_ac.CreateForm() as UserControl;

				if (m_form is IArticleControl && m_document != null)
					(m_form as IArticleControl).Preview.SetArticle(m_article, m_document);
			}
			return m_form;
		}

		/// <summary>
		/// set data from document to form.
		/// may be overridden in derived classes
		/// </summary>
		public override void ToForm()
		{
			base.ToForm();
			if (m_form is IArticleControl)
				(m_form as IArticleControl).Preview.ForcedUpdateEventsAndSpots();
		}
	}

	/// <summary>
	/// Asset position in a foreign currency. The constructor sets Duration to 1, so by default the
	/// interest factor is the plain 12M rate.
	/// </summary>
	public class FX : VermoegensPosition
	{
		/// <summary>
		/// FX constructor
		/// </summary>
		public FX() { Duration = 1; }

		/// <summary>
		/// Share held to maturity; MarktwertanpassungFX scales the interest effect by (1 -
		/// HTMAnteil).
		/// </summary>
		private double m_HTMAnteil;
		public double HTMAnteil
		{
			get { return m_HTMAnteil; }
			set
			{
				if (value != m_HTMAnteil)
				{
					m_HTMAnteil = value;
					OnPropertyChanged("HTMAnteil");
				}
			}
		}

		private double m_Duration;
		public double Duration
		{
			get { return m_Duration; }
			set
			{
				if (value != m_Duration)
				{
					m_Duration = value;
					OnPropertyChanged("Duration");
				}
			}
		}

		private double m_Marge;
		public double Marge
		{
			get { return m_Marge; }
			set
			{
				if (value != m_Marge)
				{
					m_Marge = value;
					OnPropertyChanged("Marge");
				}
			}
		}

		private string m_Currency;
		public string Currency
		{
			get { return m_Currency; }
			set
			{
				if (value != m_Currency)
				{
					m_Currency = value;
					OnPropertyChanged("Currency");
				}
			}
		}

		private double m_Startwert;
		public double Startwert
		{
			get { return m_Startwert; }
			set
			{
				if (value != m_Startwert)
				{
					m_Startwert = value;
					OnPropertyChanged("Startwert");
				}
			}
		}

		private double m_Einstandspreis;
		public double Einstandspreis
		{
			get { return m_Einstandspreis; }
			set
			{
				if (value != m_Einstandspreis)
				{
					m_Einstandspreis = value;
					OnPropertyChanged("Einstandspreis");
				}
			}
		}

		private double m_Einstandskurs;
		public double Einstandskurs
		{
			get { return m_Einstandskurs; }
			set
			{
				if (value != m_Einstandskurs)
				{
					m_Einstandskurs = value;
					OnPropertyChanged("Einstandskurs");
				}
			}
		}

		/// <summary>
		/// All three starting values must be strictly positive; zero or negative in any of them
		/// makes the article invalid.
		/// </summary>
		public override bool IsValid()
		{
			return Einstandskurs > 0 && Einstandspreis > 0 && Startwert > 0;
		}

		protected override void BuildEvents(Trajectory p, EventContext ec)
		{
			// Without a currency no factors can be looked up, so the article produces no events at
			// all.
			if (string.IsNullOrEmpty(Currency))
				return;

			// Starts one year before the plan and is advanced to the current year's factor at the
			// end of each iteration.
			IRisikofaktorYear previousYear = ec.fi[Currency, -1];

			p.Events.Add(new FXSetup(ec.fi[Currency, 0]) { Time = ec.plan[0].startdate });

			for (int t = 0; t < ec.plan.Length; t++)
			{
				IRisikofaktorYear rf = ec.fi[Currency, t];
				IRisikofaktorYear zins = DurationZinsYear.Create(ec.fi, Currency, t, Duration);

				// The first year has no reset; later years reset sums at their start.
				if (t > 0)
					p.Events.Add(new SummenReset() { Time = ec.plan[t].startdate });

				// The one-tick offset gives the buy a later time than the setup and reset that
				// share startdate.
				if ((ec.Inventar as AssetInventar).UseBeta)
					p.Events.Add(new BuyFXEventBeta(t, rf, previousYear, ec.plan[t].Vorjahr["MittelzuflussEigenveranlagung"], ec.trajectory, ec.InventorySum)
						{ Time = ec.plan[t].startdate.AddTicks(1) });
				else
					p.Events.Add(new BuyFXEventMarktwert(t, rf, previousYear, ec.plan[t].Vorjahr["MittelzuflussEigenveranlagung"], ec.InventorySum)
						{ Time = ec.plan[t].startdate.AddTicks(1) });

				p.Events.Add(new NRGAufloesungEvent(t, rf, previousYear) { Time = ec.plan[t].enddate });
				p.Events.Add(new MarktwertanpassungFX(t, rf, zins) { Time = ec.plan[t].enddate });
				p.Events.Add(new WertberichtigungAssetEvent(t, rf) { Time = ec.plan[t].enddate });

				previousYear = rf;
			}
		}
	}

	public class FXSetup : ArticleEvent
	{
		IRisikofaktorYear kursVorjahr;

		public FXSetup(IRisikofaktorYear usdkurs)
		{
			kursVorjahr = usdkurs;
		}

		/// <summary>
		/// Seeds the first snapshot with the entered start values and the initial hidden reserves.
		/// </summary>
		public override void Action(EventArguments args)
		{
			FX gold = (FX)args.Article;
			SnapShot s = args.Spots.Next();

			s["Marktwert"] = gold.Startwert;
			s["CURPreis"] = gold.Einstandspreis;
			s["CURkurs"] = gold.Einstandskurs;

			// Example: Startwert 100 at rate 1.1 gives kurswert 110; with Einstandspreis 100 NRG
			// is 10. A zero Startwert makes NRG 0.
			double kurswert = gold.Startwert == 0 ? gold.Einstandspreis : gold.Startwert * kursVorjahr.value();
			s["NRG"] = gold.Startwert == 0 ? 0 : kurswert > gold.Einstandspreis ? (kurswert - gold.Einstandspreis) : 0;
			// Example: Einstandspreis 100, rate 1.2, Einstandskurs 1.0 gives 100 / 0.2 = 500; a
			// rate at or below Einstandskurs gives 0.
			s["NRGCUR"] = kursVorjahr.value() > gold.Einstandskurs ? gold.Einstandspreis / (kursVorjahr.value() - gold.Einstandskurs) : 0;

			s.at = Time;
			s.EventLabel = Label;
		}

		public override string Description => "FX-Setup";

		public override void GetNotifications(ListeningToList list)
		{
			list.Add(kursVorjahr as INotifyPropertyChanged);
		}
	}

	/// <summary>
	/// Rate for an arbitrary duration, interpolated linearly between the 1-year (12M) and 10-year
	/// (120M) factors.
	/// </summary>
	public class DurationZins: IRisikofaktor
	{
		IRisikofaktor m_1Y;
		IRisikofaktor m_10Y;

		double m_const1;
		double m_const2;

		public DurationZins(IFaktoreninventar fi, string Currency, double Duration)
		{
			IRisikofaktor _1Y = fi[Currency + "12M"];
			IRisikofaktor _10Y = fi[Currency + "120M"];
			// 1 and 10 are rejected here because Create returns the underlying factor directly for
			// them.
			if (Duration <= 0 || Duration == 1 || Duration == 10)
				throw new InvalidOperationException("Duration darf nicht <=0, 1 oder 10 sein");
			m_1Y = _1Y;
			m_10Y = _10Y;
			// value = r10*c1 + r1*(1 - c1). Example: Duration 4 gives c1 = 1/3, c2 = -2/3, so
			// value = r10/3 + 2*r1/3.
			m_const1 = (Duration - 1) / 9;
			m_const2 = m_const1 - 1;
		}

		public static IRisikofaktor Create(IFaktoreninventar fi, string Currency, double Duration)
		{
			if (Duration == 1)
				return fi[Currency + "12M"];
			if (Duration == 10)
				return fi[Currency + "120M"];
			if (Duration <= 0)
				throw new InvalidOperationException("Duration darf nicht <=0 sein");
			return new DurationZins(fi, Currency, Duration);
		}


		double IRisikofaktor.this[int year]
		{
			get { return m_10Y[year] * m_const1 - m_1Y[year] * m_const2; }
		}

		double IRisikofaktor.GrowthRate(int year)
		{
			// Ratio of this year's interpolated rate to last year's, so year 0 reads year -1.
			return (this as IRisikofaktor)[year] / (this as IRisikofaktor)[year - 1];
		}
	}

	/// <summary>
	/// Per-year form of DurationZins; it also keeps the previous year's factors so GrowthRate needs
	/// no further lookups.
	/// </summary>
	public class DurationZinsYear : IRisikofaktorYear
	{
		IRisikofaktorYear m_1Y;
		IRisikofaktorYear m_10Y;

		IRisikofaktorYear m_1YP;
		IRisikofaktorYear m_10YP;

		double m_const1;
		double m_const2;

		public DurationZinsYear(IFaktoreninventar fi, string Currency, int year, double Duration)
		{
			if (Duration <= 0 || Duration == 1 || Duration == 10)
				throw new InvalidOperationException("Duration darf nicht <=0, 1 oder 10 sein");
			m_1Y = fi[Currency + "12M", year];
			m_10Y = fi[Currency + "120M", year];
			m_1YP = fi[Currency + "12M", year - 1];
			m_10YP = fi[Currency + "120M", year - 1];

			m_const1 = (Duration - 1) / 9;
			m_const2 = m_const1 - 1;
		}

		public static IRisikofaktorYear Create(IFaktoreninventar fi, string Currency, int year, double Duration)
		{
			if (Duration == 1)
				return fi[Currency + "12M", year];
			if (Duration == 10)
				return fi[Currency + "120M", year];
			if (Duration <= 0)
				throw new InvalidOperationException("Duration darf nicht <=0 sein");
			return new DurationZinsYear(fi, Currency, year, Duration);
		}

		double IRisikofaktorYear.value()
		{
			return m_10Y.value() * m_const1 - m_1Y.value() * m_const2;
		}

		double IRisikofaktorYear.GrowthRate()
		{
			// Same interpolation applied to year-1 factors in the denominator.
			return (m_10Y.value() * m_const1 - m_1Y.value() * m_const2) /
				(m_10YP.value() * m_const1 - m_1YP.value() * m_const2);
		}
	}

	public class MarktwertanpassungFX : MarktwertanpassungEvent
	{
		IRisikofaktorYear cur;
		IRisikofaktorYear zins;
		int t;

		public MarktwertanpassungFX(int t, IRisikofaktorYear currency, IRisikofaktorYear zins)
		{
			cur = currency;
			this.zins = zins;
			this.t = t;
		}

		public override void Action(EventArguments args)
		{
			FX gold = (FX)args.Article;

			// Example: currency growth 1.02, Duration 4, HTMAnteil 0.5, rate growth 1.1 gives 1 +
			// 4*0.5*0.1 = 1.2, so growth = 1.224. It is assigned before base.Action is called.
			growth = cur.GrowthRate() * (1 + (gold.Duration * (1 - gold.HTMAnteil) * (zins.GrowthRate() - 1)));
			// Marktwert is read before and after base.Action; Ertrag uses their average.
			double sum = args.Spots.Current()["Marktwert"];
			base.Action(args);
			sum += args.Spots.Current()["Marktwert"];
			// Example: 100 before, 110 after, rate 0.02, Marge 0.01 gives 0.03 * 105 = 3.15.
			args.Spots.Current()["Ertrag"] = (zins.value() + gold.Marge) * sum / 2.0;
		}

		public override string Description => "MarktwertanpassungFX";
	}

	/// <summary>
	/// Year-end release of hidden reserves: moves a per-year share of NRG and NRGCUR into RG and
	/// adjusts price and rate bases.
	/// </summary>
	public class NRGAufloesungEvent : ArticleEvent
	{
		IRisikofaktorYear usdkurs;
		IRisikofaktorYear usdkursvorjahr;
		int t;

		public NRGAufloesungEvent(int year,
					IRisikofaktorYear usdkurs,
					IRisikofaktorYear usdkursvorjahr)
		{
			Label = "NB-Auflösung";
			t = year;
			this.usdkurs = usdkurs;
			this.usdkursvorjahr = usdkursvorjahr;
		}

		public override void Action(EventArguments args)
		{
			// Supplies this year's release shares NRGAnteilPreis and NRGAnteilCUR.
			PerYearData gdy = ((FX)args.Article).PerYearDefault(t);
			SnapShot vj = args.Spots.Current();
			SnapShot kf = args.Spots.Next();


			// Read from the next snapshot before any writes, so the blend below uses the
			// carried-over price.
			double CURPreis_alt = kf["CURPreis"];
			double usdkurs_vorjahr = usdkursvorjahr.value();

			kf["RG"] += vj["NRG"] * gdy.NRGAnteilPreis + vj["NRGCUR"] * gdy.NRGAnteilCUR;
			// kf["NRG"] still holds the carried value here; it is overwritten only further down.
			if (kf["NRG"] == 0)
				kf["CURPreis"] = CURPreis_alt;
			else
				kf["CURPreis"] = CURPreis_alt * (1 - gdy.NRGAnteilPreis) + gdy.NRGAnteilPreis * kf["Marktwert"] * usdkurs_vorjahr;
			// The zero guard avoids dividing by a zero price.
			if (kf["CURPreis"] == 0)
				kf["CURKurs"] = 0;
			else
				kf["CURKurs"] = 1 / (1 / usdkurs_vorjahr - vj["NRGCUR"] / kf["CURPreis"] * (1 - gdy.NRGAnteilCUR));

			// Remaining reserves shrink by the released share. Example: NRG 10 with share 0.3
			// leaves 7.
			kf["NRGCUR"] = vj["NRGCUR"] * (1 - gdy.NRGAnteilCUR);
			kf["NRG"] = vj["NRG"] * (1 - gdy.NRGAnteilPreis);

			kf.at = Time;
			kf.EventLabel = Label;
		}

		public override string Description => string.Format("NB Auflösung");

		public override void GetNotifications(ListeningToList list)
		{
			list.Add(usdkurs as INotifyPropertyChanged);
			list.Add(usdkursvorjahr as INotifyPropertyChanged);
		}
	}
}

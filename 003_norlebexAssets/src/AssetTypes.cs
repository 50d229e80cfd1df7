using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.TimeSeries;
using static teldarel.data.JAConfig;

namespace norlebex.Assets
{
	/// <summary>
	/// The EUR rate of positions kept in EUR (GoldEUR, FTE, Pension): a EUR amount converts to EUR
	/// at 1 in every year, so it never causes a currency write-down.
	/// </summary>
	public class EuroKurs : IRisikofaktorYear
	{
		public static readonly EuroKurs Instance = new EuroKurs();
		public double value() => 1.0;
		public double GrowthRate() => 1.0;
	}

	/// <summary>
	/// The lines a catalogue group tree puts in place of one target position: one per leaf group
	/// (inventory), named target_inventory as the inventory simulation writes them (InvMap).
	/// </summary>
	public static class ArticleGroupLines
	{
		static string Member(string target, ArticleGroup leaf) => string.Format("{0}_{1}", target, leaf.name);

		public static InputLine[] InputLines(this ArticleGroup tree, InputLine line) =>
			tree.Leaves.Select(g => new InputLine
			{
				membername = Member(line.membername, g), label = g.label ?? g.name, allownegative = line.allownegative,
				_MinValue = line._MinValue, _MaxValue = line._MaxValue, bold = line.bold, hidden = line.hidden, withquote = line.withquote
			}).ToArray();

		public static ReportLine[] ReportLines(this ArticleGroup tree, ReportLine line) =>
			tree.Leaves.Select(g => new ReportLine(Member(line.formatcontent1, g), line.formatstring, line.keeptogether, line.style)).ToArray();

		/// <summary>
		/// The data positions replacing template position vt: one double position per leaf group
		/// mapping to it, labelled with the group label (plan and sim templates alike).
		/// </summary>
		public static IEnumerable<PropertyValueTemplate> DataLines(this ArticleGroup def, PropertyValueTemplate vt, bool plan)
		{
			var tree = def.GetTreeThatMapsTo(vt.Name);
			if (tree == null) yield break;
			foreach (var g in tree.Leaves)
			{
				var t = new PropertyDataTemplate<double>(Member(vt.Name, g));
				if (!string.IsNullOrEmpty(g.label)) t.SetAttribute(new Evdavik.Algebra.Attributes.AttrID<Evdavik.Properties.Prop, string>("label"), g.label);
				yield return t;
			}
		}
	}

	/// <summary>
	/// Editor of one asset position: its properties in a property grid. The node binds the article through
	/// Preview.SetArticle; its preview builds the events from the document's plan years and risk factors and the
	/// article's inventory.
	/// </summary>
	public class ArticleForm : UserControl, IArticleControl
	{
		readonly PropertyGrid m_grid = new PropertyGrid { Dock = DockStyle.Fill };
		public ArticleForm()
		{
			Controls.Add(m_grid);
			Preview = new ArticlePreview(null);
			Preview.ArticleSet += (s, e) =>
			{
				m_grid.SelectedObject = Preview.Article;
				var inv = (Preview.Document?["NORLEBEX.Inventar"] as AssetStock)?.GetInventar(((GroupedArticle)Preview.Article).Group);
				Preview.Context = inv == null ? null : new AssetEventContext(Preview.Document) { Inventar = inv, trajectory = inv }; // an FX position buys by its inventory's relation
			};
		}
		public Article Article
		{
			get { return Preview.Article; }
			set { Preview.SetArticle(value, Preview.Document); }
		}
		public ArticlePreview Preview { get; }
	}
	public class FormGold : ArticleForm { }
	public class FormGoldEUR : ArticleForm { }
	public class FormFTE : ArticleForm { }
	public class FormPension : ArticleForm { }
	public class FormFX : ArticleForm { }

	/// <summary>Options page "Vermögen": the asset parameters (VermoegensParam) in a property grid.</summary>
	public class AssetPage : UserControl
	{
		public AssetPage(IFormOptions form)
		{
			Controls.Add(new PropertyGrid { Dock = DockStyle.Fill, SelectedObject = new VermoegensParam() });
		}
	}
}

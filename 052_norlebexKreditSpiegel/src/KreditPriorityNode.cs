using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Tree node (type "KreditPriority") where the credits of the credit mirror and the further creditors are ranked
	/// (member KS.KreditePriorities, by the ids the simulation numbers the credits with): the property simulation (043)
	/// serves the lower ranks first, and its credit report lists the ranked ones. A credit without a rank counts as 1000.
	/// </summary>
	[Node("KreditPriority", "Kreditränge")]
	public class KreditPriorityNode : FormNode
	{
		/// <summary>A creditor ranked beside the credits.</summary>
		public class Creditor { public string ID, Label; }

		/// <summary>The further creditors: besides the credits this program keeps none.</summary>
		public static Creditor[] CreateList() => new Creditor[0];

		readonly DataGridView m_grid = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false };

		public override Control control() => m_grid;

		public override void ToForm()
		{
			base.ToForm();
			var ranks = m_document.Get(KS.KreditePriorities);
			var credits = m_document.Get(KS.Kredite);
			credits.CreateUniqueIDs(1);
			m_grid.DataSource = new BindingList<Rank>(credits.kredite.Select(k => new Rank(ranks, k.id, k.bezeichnung))
				.Concat(CreateList().Select(c => new Rank(ranks, c.ID, c.Label))).ToList());
		}

		/// <summary>A row: the creditor and its rank (empty: none).</summary>
		public class Rank
		{
			readonly KreditPriorities m_ranks;
			readonly string m_id;
			public Rank(KreditPriorities ranks, string id, string label) { m_ranks = ranks; m_id = id; Kredit = label; }
			public string Kredit { get; }
			public double? Rang
			{
				get => m_ranks.FirstOrDefault(x => x.id == m_id)?.priority;
				set
				{
					m_ranks.RemoveAll(x => x.id == m_id);
					if (value != null) m_ranks.Add(new KreditPriority { id = m_id, priority = value.Value });
				}
			}
		}
	}
}

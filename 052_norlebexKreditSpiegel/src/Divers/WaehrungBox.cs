using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Data;
using norlebex.Risikofaktor;

namespace norlebex.Divers
{
	/// <summary>
	/// Choice of a currency: EUR and the risk factors of the groups (default "currency") of the
	/// current document; items have ID and label (ValueMember "ID", DisplayMember "label").
	/// </summary>
	public class WaehrungBox : ComboBox
	{
		public class Item
		{
			public string ID { get; set; }
			public string label { get; set; }
			public override string ToString() => label;
		}

		private string[] m_groups = { "currency" };
		private string m_pending;

		public WaehrungBox()
		{
			DisplayMember = "label";
			ValueMember = "ID";
			DropDownStyle = ComboBoxStyle.DropDownList;
		}

		/// <summary>Risk factor groups listed besides EUR (null: "currency").</summary>
		public string[] Groups { get => m_groups; set { m_groups = value ?? new[] { "currency" }; Fill(); } }

		/// <summary>The chosen currency id ("EUR" or a risk factor id).</summary>
		public string SelectedRF
		{
			get => SelectedValue as string ?? m_pending;
			set
			{
				m_pending = value;
				if (DataSource == null) Fill();
				if (value != null && DataSource is List<Item> l)
				{
					if (!l.Any(i => string.Equals(i.ID, value, StringComparison.OrdinalIgnoreCase)))
					{
						l.Add(new Item { ID = value, label = value });
						DataSource = null; DataSource = l; DisplayMember = "label"; ValueMember = "ID";
					}
					SelectedValue = l.First(i => string.Equals(i.ID, value, StringComparison.OrdinalIgnoreCase)).ID;
				}
			}
		}

		protected override void OnCreateControl()
		{
			base.OnCreateControl();
			if (DataSource == null) Fill();
		}

		private void Fill()
		{
			var items = new List<Item> { new Item { ID = "EUR", label = "EUR" } };
			ITSDefinitions defs = NavBase.Program.CurrentDocumentInformation?.Document != null ? RFSetup.CurrentDefinitions : TSSetup.SysDefinitions;
			if (defs != null)
				foreach (var g in m_groups)
					items.AddRange(defs.Group(g).Where(d => d.ID != "EUR").Select(d => new Item { ID = d.ID, label = string.IsNullOrEmpty(d.label) ? d.ID : d.label }));
			string keep = m_pending;
			DataSource = items;
			DisplayMember = "label";
			ValueMember = "ID";
			if (keep != null && items.Any(i => i.ID == keep)) SelectedValue = keep;
		}
	}
}

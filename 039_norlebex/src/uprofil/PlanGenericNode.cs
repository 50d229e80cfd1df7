/*
 * Shows one planning year's data in a tree node, both as an editable form and as a printable
 * year-end-closing paragraph. control() builds the form lazily and wires two transferers, one for
 * the plan year and one for the reference-year defaults. ToForm then pushes plan data, currency
 * and the chosen reference year into the form, and Validating writes it back. Forms are cached
 * statically by section list, so several nodes can share one PlanInput. For that reason the
 * force-update handler refreshes only the node that is currently selected.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik.Aggr;
using teldarel.common;
using teldarel.data;
using Evdavik.Aggr.Charts;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Render;
using norlebex.uprofil.Forms;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.uprofil
{
	[NodeAttribute("PlanGeneric", "Plan-Generic")]
	public class PlanGenericNode : PrintableNode, IRendering, IJahresabschlussChild
	{
		protected PlanInput myform;
		/// <summary>
		/// Keyed by the comma-joined section list; nodes with the same sections get the same
		/// PlanInput instance.
		/// </summary>
		protected static PlanInput m_sharedform;
		protected static readonly Dictionary<string, PlanInput> m_formcache = new Dictionary<string, PlanInput>();
		protected RDoc doc;
		protected PlanInput.PlanData m_data;
		protected string[] m_sections;
		public override string FullName
		{
			get
			{
				return base.FullName + " " + Jahresabschluss.jahrgang;
			}
		}
		public Jahresabschluss Jahresabschluss
		{
			get
			{
				if (m_data != null)
					return (Jahresabschluss)m_data.j;
				else
					return null;
			}
			set
			{
				// Replaces the whole plan data holder, dropping any defaults transferer that
				// control() had attached to the old one.
				m_data = new PlanInput.PlanData(value, null);
			}
		}
		public string JAID { get; set; }
		public override NodeID NodeUniqueID
		{
			get
			{
				return new NodeID(@"#JA#\\" + JAID + @"\\" + NodeName);
			}
		}
		public Planjahr Planung
		{
			get
			{
				// Reads the same object as Jahresabschluss but casts it to Planjahr, so it only
				// works when a plan year was assigned.
				return (Planjahr)m_data.j;
			}
		}
		[NodeSwitch("Sections")]
		public string Sections
		{
			get
			{
				return string.Join(",", m_sections);
			}
			set
			{
				if (value != null)
				{
					// Trims only the whole string, so " a, b " becomes the sections "a" and " b",
					// and the cache key becomes "a, b".
					var s = value.Trim().Split(new char[] { ',' });
					if (s.Length > 0)
					{
						m_sections = s;
					}
				}
			}
		}
		public override void Activate()
		{
			base.Activate();
			m_transfer.Disabled = false;
			// Removing before adding keeps the handler from being attached twice when the node is
			// activated again; myform must already exist from control().
			myform.ForceDataToForm -= OnForceUpdate;
			myform.ForceDataToForm += OnForceUpdate;
		}
		public override Control control()
		{
			if (this.myform == null)
			{
				CreateForm();
				m_transfer = new Evdavik.Transferer(myform);
				m_transfer.AutoUpdate = true;
				// A Transferer is created only on first access; later calls reuse the form and
				// both transferers.
				myform.CreateTransferers(this.m_transfer, m_data.j);
				m_data.VorgabeTransfer = new Evdavik.Transferer(myform);
				myform.CreateTransferersVorgaben(m_data.VorgabeTransfer, m_data.Vorjahr);
				this.myform.ForceDataToForm += OnForceUpdate;
			}
			return this.myform;
		}
		public virtual void CreateForm()
		{
			PlanInput myform;
			if (!m_formcache.TryGetValue(Sections, out myform))
			{
				myform = new PlanInput((Evdavik.Properties.PropertyTemplate)m_data.j.Template, m_sections);
				m_formcache.Add(Sections, myform);
			}
			this.myform = myform;
		}
		public override Paragraph CreateRenderInfo(bool printing)
		{
			return new Paragraph(new RenderIstJahresabschluss(false, true) { title = HeaderText }, this);
		}
		public override void Deactivate()
		{
			base.Deactivate();
			m_transfer.Disabled = true;
			myform.ForceDataToForm -= OnForceUpdate;
		}
		void OnForceUpdate()
		{
			// The form may be shared with other nodes, so only the selected node pushes its data
			// into it.
			if (m_transfer != null && TreeView != null)
				if (TreeView.SelectedNode == this)
					m_transfer.DataToForm();
		}
		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			doc = new RDoc(m_document);
		}
		public void SetData(Paragraph ri)
		{
			var allgemeines = doc.doc.Get(UP.Allgemeines);
			((RenderIstJahresabschluss)(ri[0])).SetData(new JJdoc(doc.currency, m_data.j, allgemeines.groesse, allgemeines.branchenindex));
		}
		public override void ToForm()
		{
			myform.Data = this.m_data;
			myform.SetCurrency(doc.currency);
			base.ToForm();
			// Picks the reference year from the manager's years; refjahr is passed by ref and may
			// be changed. The defaults transferer is then bound to that year's properties.
			var jahresabschluss = myform.reference.SetReference(((teldarel.uprofil.data.JAManager)(doc.doc["TELDAREL.JAManager"])).ItemArray(), ref this.Planung.refjahr, Jahresabschluss);
			m_data.VorgabeTransfer.SetContainer(new Forms.Input.PropertyTransfer(jahresabschluss));
			m_data.VorgabeTransfer.DataToForm();
			myform.reference.VorgabeProzente.SetDoubleValue(Planung.VorgabePercent);
			myform.reference.NeuerUmsatz.NumberFormat = doc.currency;
			myform.reference.NeuerUmsatz.SetDoubleValue(Planung.VorgabeUmsatz);
			myform.reference.Umsatzerhoehung.SetDoubleValue(Planung.VorgabeUmsatzaenderung);
			myform.UpdatePercent();
		}
		public override bool Validating()
		{
			bool ok = base.Validating();
			// Copies form values into the data even when base validation failed; the base result
			// is still returned.
			m_transfer.FormToData();
			return ok;
		}
	}
}

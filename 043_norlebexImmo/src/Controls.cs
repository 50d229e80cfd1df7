// Editors of the model editor's property pane and the options page: each edits one
// list of a graph node (costs, risks, construction shares, known contracts, opportunities) in a grid.
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;

namespace norlebex.Immo
{
  /// <summary>A grid editing a list of TItem; the list is exposed to the property binding as an object (null/DBNull = new list).</summary>
  public class ListGridControl<TList, TItem> : UserControl where TList : BindingList<TItem>, new()
  {
    protected readonly DataGridView grid = new Evdavik.BaseCtrl.NewRowGrid { Dock = DockStyle.Fill, AutoGenerateColumns = true };
    protected TList m_list;

    public ListGridControl()
    {
      Controls.Add(grid);
      // bad cell values are dropped without the grid's error dialog
      grid.DataError += (s, e) => { };
    }

    protected object List
    {
      get => m_list;
      set
      {
        m_list = value == null || value is DBNull ? new TList() : (TList)value;
        grid.DataSource = m_list;
      }
    }

    /// <summary>Shows the column of member as a choice of the given items (under Mono with cells mapping their members, see MonoComboCell).</summary>
    protected void Choice(string member, object items, string display, string valuemember)
    {
      // the column made for member is named by its display name under Mono, by member under .NET
      var old = grid.Columns.Cast<DataGridViewColumn>().FirstOrDefault(c => c.DataPropertyName == member);
      if (items == null || old == null) return;
      var col = new DataGridViewComboBoxColumn { CellTemplate = valuemember != null && Type.GetType("Mono.Runtime") != null ? new Evdavik.BaseCtrl.MonoComboCell() : new DataGridViewComboBoxCell(), DataPropertyName = member, Name = member, HeaderText = old.HeaderText, DataSource = items, DisplayMember = display, ValueMember = valuemember };
      grid.Columns.Insert(old.Index, col);
      grid.Columns.Remove(old);
    }
  }

  /// <summary>Costs of a compound (property "Costs"); the cost id is chosen from the document's cost definitions.</summary>
  public class CostControl : ListGridControl<CostList, Cost>
  {
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public CostDefList Definitions { get; set; }

    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public object Costs { get => List; set { List = value; Choice("cid", Definitions, "label", "cid"); } }
  }

  /// <summary>Risks of a building (property "Risks").</summary>
  public class BuildingRiskControl : ListGridControl<BuildingRiskList, BuildingRisk>
  {
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public object Risks { get => List; set => List = value; }
  }

  /// <summary>Payment shares of a construction by month (property "Shares").</summary>
  public class ConstructionControl : ListGridControl<ConstructionShareList, ConstructionShare>
  {
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public object Shares { get => List; set => List = value; }
  }

  /// <summary>Known contracts of a compound (property "Contracts"); the prototype is chosen from the document's prototypes.</summary>
  public class KnownContractView : ListGridControl<KnownContractList, KnownContract>
  {
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public CostDefList CostDefinitions { get; set; }
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public PrototypeList Prototypes { get; set; }

    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public object Contracts { get => List; set { List = value; Choice("Prototype", Prototypes?.Select(x => x.typename).ToArray(), null, null); } }
  }

  /// <summary>Contract opportunities of a compound: prototypes weighted by their share (property "Opportunities").</summary>
  public class OpportunityControl : ListGridControl<OpportunityList, ContractOpportunity>
  {
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public CostDefList CostDefinitions { get; set; }
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public PrototypeList Prototypes { get; set; }

    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public object Opportunities { get => List; set { List = value; Choice("prototype", Prototypes?.Select(x => x.typename).ToArray(), null, null); } }
  }

  /// <summary>The sales editor when risk factors are loaded (same editor).</summary>
  public class SaleControlRF : SaleControl { }

  /// <summary>The building cost definitions in a grid; "Bezug" and "Turnus" are chosen from their values.</summary>
  public class BuildingCostDefControl : ListGridControl<BuildingCostDefList, BuildingCostDef>
  {
    [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public BuildingCostDefList Definitions
    {
      get => m_list;
      set { List = value; Choice("scale", Enum.GetValues(typeof(BuildingReferenceScale)), null, null); Choice("recurrence", Enum.GetValues(typeof(BuildingRecurrence)), null, null); }
    }
  }

  /// <summary>Dialog editing the building cost definitions.</summary>
  public class FormBuildingCostDefinition : Form
  {
    readonly BuildingCostDefControl grid = new BuildingCostDefControl { Dock = DockStyle.Fill };
    public FormBuildingCostDefinition()
    {
      Text = "Gebäudekosten";
      ClientSize = new System.Drawing.Size(700, 300); // the six columns in view
      Controls.Add(grid);
    }
    public BuildingCostDefList Definitions { get => grid.Definitions; set => grid.Definitions = value; }
  }

  /// <summary>The building cost definitions dialog when risk factors are loaded (same dialog).</summary>
  public class FormBuildingCostDefinitionRF : FormBuildingCostDefinition { }
}

namespace norlebex.Immo.Forms
{
  /// <summary>Options page "Immobilien": the simulated years of the property model.</summary>
  public class ImmoPage : UserControl
  {
    readonly NumericUpDown m_years = new NumericUpDown { Left = 160, Top = 8, Width = 80, Minimum = 1, Maximum = 100 };
    readonly ImmoDoc m_doc;

    public ImmoPage(IFormOptions form, IDocument doc)
    {
      m_doc = (ImmoDoc)doc["NORLEBEX.IMMO"];
      Controls.Add(new Label { Text = "Simulationsjahre", Left = 8, Top = 11, AutoSize = true });
      Controls.Add(m_years);
      m_years.Value = Math.Max(1, Math.Min(100, m_doc.SimulationYears));
      if (form != null) form.ApplyClicked += bOK => { if (bOK) Apply(); };
    }

    public void Apply() => m_doc.SimulationYears = (int)m_years.Value;
  }
}

/*
 * Shows and prints a one-year DuPont schema for one Jahresabschluss as a landscape page with a
 * title. CreateRenderInfo builds a paragraph of a title label followed by a DuPontRenderInfo, and
 * SetData fills both. Before filling the diagram, SetData passes the year through
 * ModifyJACallback, which defaults to ApplyMassnahme. ApplyMassnahme gathers the document's period
 * modifications into one list, applies it across all planned years and returns the modified year
 * at the input's position. PreRender lays out the title before the diagram, so the first page
 * loses the title's height.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;
//using Evdavik.Infrastructure.Config;
using Evdavik.Nodes;
using Evdavik.Render;
using static Evdavik.Transferer;
using Evdavik.Services;
using Evdavik.Formatting;

using teldarel.data;
using teldarel;
using teldarel.MJPlanung;
using teldarel.common;

namespace norlebex.uprofil
{
  [HelpAttribute ("U6.html")]
  [NodeAttribute ("DuPont", "DuPont-Schema (einjährig)")]
  public class DuPontNode : PrintableRenderedNode, IPreRender, IJahresabschlussChild
  {
    protected const bool takelast = false;
    /// <summary>
    /// A null callback makes SetData show the year unmodified.
    /// </summary>
    protected ModifyJA ModifyJACallback = ApplyMassnahme;

    public override string FullName
    {
      get
      {
        return base.FullName + " " + Jahresabschluss.jahrgang;
      }
    }

    public Jahresabschluss Jahresabschluss
    {
      get;
      set;
    }

    public string JAID
    {
      get;
      set;
    }

		public override NodeID NodeUniqueID
		{
			// JAID keeps the IDs of DuPont nodes for different years apart even though they share
			// NodeName.
			get { return new NodeID("#JA#\\\\" + JAID + "\\\\" + NodeName); }
		}

    public static Jahresabschluss ApplyMassnahme (Jahresabschluss j, IDocument doc)
    {
      var d = new RDoc (doc);

      int index = d.planungen.IndexOf (j);

      // A year that is not among the document's planungen is returned as is, as it also is when
      // the expected-value modification below is missing.
      if (index < 0)
        return j;

      var unzugezogen = doc["VC.DREIECK.ERWARTUNGSWERT"] as IPeriodModification;

      if (unzugezogen == null)
        return j;

      var additive = new ReportJahresabschlussKonfiguration ();

      var ze = doc[norlebex.Massnahmen.MN.MASSNAHMENZINSSATZ.Name] as IPeriodModification;

      var zm = doc[norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION.Name] as IPeriodModification;

      var rk = doc[norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN.Name] as IPeriodModification;

      var na = doc[norlebex.Massnahmen.MN.MASSNAHMENNORMALIZER.Name] as IPeriodModification;

      var ri = doc.AoRisikenErwartungswert ();

      ModificationList alle = new ModificationList (Central.Instance.Translator()["AlleMassnahmen"]);

      if (ze != null)
        alle.Add (ze);

      if (zm != null)
        alle.Add (zm);

      if (rk != null)
        alle.Add (rk, 0, 0);

      // Added without a null check, because the method has already returned when this modification
      // is missing.
      alle.Add (unzugezogen);

      if (ri != null)
        alle.Add (ri);

      if (na != null)
        alle.Add (na);

      if (! alle.IsEmpty ())
      {
        additive.AddVersion (alle);
      }

      // The index found in planungen is reused on this sequence, so the result is the modified
      // copy of j only while the sequence keeps ItemArray's order; for example, j at index 2 gives
      // sequence[2].
      var sequence = new JASequenceAlternativeManager (alle.ID.Name, d.planungen.ItemArray, 0).Sequence;

      JASequenceExtension.Apply (alle, sequence);

      return sequence[index];
    }

    public override Control control()
    {      
      Form.BackColor = Color.White;
      return Form;
    }

    public override Paragraph CreateRenderInfo (bool printing)
    {
      RenderInfo heading = new LabelRenderInfo (TableStyles.Title) {Landscape = true, ForcePageBreakBefore = true};

			// PreRender and SetData address the statements by position, 0 being the title and 1
			// the diagram, so this order must stay.
			return new Paragraph (new[] { heading , new norlebex.DuPont.DuPontRenderInfo() }, this) {pre = this};
    }

    public override TableRenderInfo[] GetTables ()
    {
      return null;
    }

    private Jahresabschluss EffectiveJA
    {
      get
      {
        return Jahresabschluss;
      }
    }
    
    public override string heading ()
    {
			return Central.Instance.Translator()["Dupont.Title"] + " " + EffectiveJA.jahrgang;
    }

    public override bool IsTableSelected ()
    {
      return false;
    }

    protected override void OnSetDocument()
    {
      base.OnSetDocument();      
    }

    public void PreRender (Paragraph r, RenderLayoutArgs rla)
    {
      rla.SetLandscape ();
      r.Statements ()[0].render (rla);
      // Reduces the first page's height by the title's height so that the diagram is laid out in
      // the space below it.
      rla.firstpageheight -= r.Statements ()[0].size.Height;
      r.Statements ()[1].render (rla);
    }

    public override bool Printable (ref string comment)
    {
      // Always returns true; the comment is passed to the year only when one is given.
      if (comment != null)
        EffectiveJA.PrintComment (ref comment);

      return true;
    }

    public override void SetData (Paragraph ri)
    {
      ((LabelRenderInfo)ri[0]).text = heading ();

      var doc = new RDoc (m_document);

      var j = ModifyJACallback == null ? Jahresabschluss : ModifyJACallback (Jahresabschluss, Document);

      ((norlebex.DuPont.DuPontRenderInfo)ri[1]).SetData (j, doc.currency);
    }
  }
}

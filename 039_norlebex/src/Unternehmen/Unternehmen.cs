/*
 * Gives typed access to a document's company record, currency, annual accounts and staff, and
 * registers how those are stored and computed. AllgExtension declares the stored members, the
 * cached industry ratio and the culture, and on load moves values from legacy string members into
 * the company record. AllgemeinesNode builds the company form once and binds its fields to the
 * record and currency through a Transferer. ToForm and FromForm copy the staff names through a
 * StringList that a MitarbeiterRowsetFormatter shows in a one-column table. The static
 * TransferDouble.DefaultFormatString is reset from the current document's currency after load, on
 * document change and after each FromForm.
 */
using System;
using System.Xml.Serialization;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Algebra;
using Evdavik.Nodes;
using Evdavik.Documents;
using Evdavik.TransferItems;
using Evdavik.Elements.Table;
using Evdavik.Controls;
using System.Xml;
using Evdavik.Aggr;
using Evdavik.Formatting;
using Evdavik.Services;
using Evdavik.Infrastructure.Attributes;
using teldarel.common;
using teldarel.data;
//using Evdavik.KnowledgeSystem;
using Evdavik.Render;
using Evdavik.Infrastructure;
//using Evdavik.KnowledgeSystem.Expressions;
using static norlebex.Unternehmen.AllgExtension;
using RowSet;
using CentralServices = Evdavik.Services._CentralServices;
using AggrServicesExtension = Evdavik.Services._AggrServicesExtension;
using JAMemberExtension = Evdavik.Services._AggrServicesExtension;

namespace norlebex.Unternehmen
{
/// <summary>
/// Read-only wrapper over one document: every property fetches its member anew from m_document, so
/// values reflect the document at the time of the call, not at construction.
/// </summary>
public class AllgemeinesData
{
  private IDocument m_document;
  public Allgemeines Company
  {
    get{ return m_document.Get<Allgemeines>(UP.Allgemeines); }
  }

  public INumberConvertible<double> currency
  {
    get {return AggrServicesExtension.Currency(m_document); }
  }

  public Jahresabschluesse istjae
  {
    get{ return JAMemberExtension.IstJahresabschluesse(m_document); }
  }

  public Mitarbeiter Mitarbeiter
  {
    get {return m_document.Get<Mitarbeiter>(Allg.MITARBEITER);}
  }

  public AllgemeinesData(IDocument document){m_document = document;}
}
#region Rowset Formatter

/// <summary>
/// Shows the staff names as a single editable column that is bound to the StringWrap member "text",
/// with a translated heading and a width of 600.
/// </summary>
public class MitarbeiterRowsetFormatter : RowsetFormatter<StringWrap>
{
  public delegate void ValueChangedEventHandler();
  public event ValueChangedEventHandler ValueChanged;

  public MitarbeiterRowsetFormatter(IRowset<StringWrap> rs, HeadedTable ht, TableTools tb) : base(rs, ht, tb)
  {
    ColumnDescription c = new ColumnDescription { RowType = typeof(StringWrap) };
    c.heading = CentralServices.Translator(Central.Instance)["Allg.MA.Name"];
    c.MemberName = "text";
    c.width = 600;

    MatrixSetup(new ColumnDescription[]{c}, rs.Count);
  }
}
#endregion
#region Reading of the <Branchenkennzahlen>-node in the Config.xml

[ConfigFile("TELDAREL.BKZ", "Branchenkennzahlen", typeof(Branchenkennzahlen))]
[Extension("Allg", "Allgemeine Informationen")]
public class AllgExtension : Extension
{
  private static Branchenkennzahlen _bkz;
  /// <summary>
  /// Loaded lazily on first access from the catalog entry "TELDAREL.BKZ" and validated once with
  /// check(); if the catalog yields null, nothing is cached and the next access asks the catalog
  /// again.
  /// </summary>
  public static Branchenkennzahlen bkz
  { get
    {
      if(_bkz == null)
      { 
        _bkz = CentralServices.Catalog(Central.Instance).Get<Branchenkennzahlen>("TELDAREL.BKZ");
        _bkz?.check();
      }
      return _bkz;
    }
  }


#region C'tor: Member-Definitionen
  public AllgExtension()
  {
    m_DisplayName = "Allgemeine Informationen";

    // The ten legacy members let older documents that stored each address field as its own string
    // element still load; AfterLoadData then moves their text into the Allgemeines object.
    MemberSpecification sp = UP.Allgemeines.DefaultSpecification("Allgemeines");
//------------------------------------------------------------------------
// Backward-Compatibility
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("firma",      typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("strasse",    typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("branche",    typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("plz",        typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("ort",        typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("tel",        typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("fax",        typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("homepage",   typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("email",      typeof(StringItem)));
    sp.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("bemerkung",  typeof(StringItem)));
//------------------------------------------------------------------------
    sp.Merger = new DefaultOverwriteMerger(UP.Allgemeines, "Allgemeines");
    AddSpecification(sp);


    // Currency is merged under the Allgemeines member's name, so it is overwritten together with
    // the company data, and it is exposed outside under the name "Currency".
    var curspec = Allg.CURRENCYChangable.DefaultSpecification(new DefaultOverwriteMerger(Allg.CURRENCY, "Währung", UP.Allgemeines.Name));
    curspec.ExternalName = "Currency";
    AddSpecification(curspec);
    AddSpecification(Allg.MITARBEITER.DefaultSpecification("Mitarbeiter", new DefaultOverwriteMerger(Allg.MITARBEITER, "Mitarbeiter", UP.Allgemeines.Name)));

    // The industry ratio is not stored; BranchenkennzahlComputation derives it from the company's
    // size and industry index, and the result is cached.
    AddSpecification(new CachedComputedMemberSpecification<teldarel.data.Branchenkennzahl, BranchenkennzahlComputation>(UP.Branchenkennzahl.Name));

    AddSpecification(new ComputedMemberSpecification<IResultPositionLabel>(Allg.CULTURE.Name, CreateCulture, false));
  }
#endregion

#region Daten-Provisionierung    
  public override void AfterLoadData(DocExtension de)
  {
    // The static default format for double fields is taken from this document's currency, so it
    // applies to all later-bound double fields, whichever document they belong to.
    TransferDouble.DefaultFormatString = ((currency)de["currency"]).NoText();

    IDocumentMember m = de.GetMember("TELDAREL.Allg");
    // Legacy values take precedence: where an old member holds a StringItem, its text replaces the
    // field's current value.
    Allgemeines temp = (Allgemeines)m.DataObject;
    temp.firma      = ReplaceOld(m, "firma",      temp.firma);
    temp.strasse    = ReplaceOld(m, "strasse",    temp.strasse);
    temp.plz        = ReplaceOld(m, "plz",        temp.plz);
    temp.ort        = ReplaceOld(m, "ort",        temp.ort);
    temp.tel        = ReplaceOld(m, "tel",        temp.tel);
    temp.fax        = ReplaceOld(m, "fax",        temp.fax);
    temp.homepage   = ReplaceOld(m, "homepage",   temp.homepage);
    temp.bemerkung  = ReplaceOld(m, "bemerkung",  temp.bemerkung);
    temp.email      = ReplaceOld(m, "email",      temp.email);
  }

  /// <summary>
  /// Generate a culture to format positions in the document context.
  /// </summary>
  /// <param name="doc"></param>
  /// <returns></returns>
  public static IResultPositionLabel CreateCulture(IDocument doc)
  {
    return new CulturePositionLabel(doc.Currency());
  }
#endregion

  public override void OnCurrentDocumentChange(IDocument doc)
  {
    base.OnCurrentDocumentChange (doc);
    // Switching documents must reset the shared format string, or numbers would keep the previous
    // document's currency format.
    TransferDouble.DefaultFormatString = ((currency)doc.Currency()).NoText();
  }


#region Methods
  /// <summary>
  /// Returns the legacy text for item if that member exists and holds a StringItem, else s
  /// unchanged. Example: an old "firma" member with item "A" makes the result "A" and sets that
  /// member's DataObject to null, so a second call returns s.
  /// </summary>
  protected string ReplaceOld(IDocumentMember m,string item ,string s)
  {
    IDocumentMember m2;
    if(m.BackwardCompatibleMember != null && m.BackwardCompatibleMember.TryGetValue(item, out m2))
    {
      StringItem tempsi = m2?.DataObject as StringItem;
      if(tempsi != null)
      {
        s = tempsi.item;
	m2.DataObject = null;
      }
    }
    return s;
  }
#endregion
#region StirngItem Class
  public class StringItem 
  {
    /// <summary>
    /// XmlText maps the legacy element's text content straight into item.
    /// </summary>
    [XmlText]
    public string item {get;set;}
  }
#endregion
}

#region Computed Member Specification

/// <summary>
/// Berechnes das Verbandskennzahlen-Objekt aus dem Allgemeines-Objekt.
/// </summary>
/// <remarks>Diese Ausrichtung müsste an sich auch für den Dokumenttyp relevant sein!</remarks>
public class BranchenkennzahlComputation : IComputedMember<teldarel.data.Branchenkennzahl>
{
  private FastWrap<Allgemeines> allg;

  public teldarel.data.Branchenkennzahl BranchenKennzahl()
  {
    // Looks up the size group first, then the industry inside it. Example: groesse 2 and
    // branchenindex 5 give bkz.groesse(2).branche(5); a missing catalog, size or industry yields
    // null.
    return AllgExtension.bkz?.groesse(allg.Content.groesse)?.branche(allg.Content.branchenindex);
  }

  #region IComputedMember Members

  public void SetDocument(IDocument doc)
  {
    // Must run before Compute, which reads allg.Content.
    allg = UP.Allgemeines.Wrap(doc);
  }

  teldarel.data.Branchenkennzahl IComputedMember<teldarel.data.Branchenkennzahl>.Compute()
  {
    return BranchenKennzahl();
  }

  #endregion
}

#endregion

#endregion

#region Formular-Knoten
[Node("ALLG",  "Allgemeines"), Help("U1.html")]
public class AllgemeinesNode : PrintableNode
{ Forms.Allgemeines form;
  //Datenbehälter
  RDoc data;
  MitarbeiterRowsetFormatter rsf;
  StringList rs;

  #region Formulardaten
  private SafeWrap<Allgemeines> allg;
  #endregion

  public AllgemeinesNode() : base() {}

  public override Control control()
  { 
    if(form == null)
    { 
      form = new Forms.Allgemeines();

      m_transfer = new Transferer(form);

      // data is set only by OnSetDocument; if the form is built before a document is set, no
      // fields are bound and this is not redone later.
      if(data != null)
      {
        m_transfer.add(new TransferItem(form.tbFirma, allg.Content, "firma"));
        m_transfer.add(new TransferDropDownCombo(form.Groesse, allg.Content, "groesse"));
        m_transfer.add(new TransferItem(form.tbStrasse, allg.Content, "strasse"));
        m_transfer.add(new TransferItem(form.tbPLZ, allg.Content, "plz"));
        m_transfer.add(new TransferItem(form.tbOrt, allg.Content, "ort"));
        m_transfer.add(new TransferItem(form.tbTelefon, allg.Content, "tel"));
        m_transfer.add(new TransferItem(form.tbFax, allg.Content, "fax"));
        m_transfer.add(new TransferItem(form.tbEMail, allg.Content, "email"));
        m_transfer.add(new TransferItem(form.tbHomepage, allg.Content, "homepage"));
        m_transfer.add(new TransferItem(form.tbLand,allg.Content,"land"));
        m_transfer.add(new TransferItem(form.Bemerkung, allg.Content, "bemerkung"));
        m_transfer.add(new TransferItem(form.tbWaehrung, data.currency, "text"));
        m_transfer.add(new TransferInt(form.digits, data.currency, "digits"));
        m_transfer.add(new TransferInt(form.exponent, data.currency,"exponent"));
        m_transfer.add(new TransferItem(form.tbExponentText, data.currency, "exponenttext"));
      }

      form.Branche.DisplayMember = "name";
      form.Branche.ValueMember = "index";
      // The industry combo shows each entry's "name" and stores its "index", which FromForm writes
      // into branchenindex.
      form.Branche.DataSource = AllgExtension.bkz?.titels;

      rs =new StringList();
      rsf = new MitarbeiterRowsetFormatter(rs, form.HeadedTable1, form.TableTools1);
    }

    return form;    
  }

  public override void FromForm()
  {
    base.FromForm();
    // The table's edits are pulled into rs first, so the name list stored next holds them.
    rsf.GetData();

    data.Mitarbeiter.NameList = rs.StringArray;
    // SelectedValue is unboxed to int, so the combo needs a selected entry whose value is an int.
    allg.Content.branchenindex = (int) form.Branche.SelectedValue;
    teldarel.data.Branchengroesse bkzgrp = AllgExtension.bkz.groesse(allg.Content.groesse);
    if(bkzgrp != null)
      bkzgrp.branche(allg.Content.branchenindex);
    TransferDouble.DefaultFormatString = ((currency)data.currency).NoText();
  }

  protected override void OnSetDocument()
  {
    base.OnSetDocument();

    // Both wrappers are rebuilt for each new document and must exist before control() binds
    // fields.
    data = new RDoc(m_document);
    allg = UP.Allgemeines.Wrap(m_document);
  }

  public override void ToForm()
  {
    base.ToForm();
    // rs is filled before SetData so the table shows the current names; control() must have run,
    // because rs, rsf and form are created there.
    rs.StringArray = data.Mitarbeiter.NameList;
    form.Branche.SelectedValue = allg.Content.branchenindex;

    rsf.SetData();
  }
}

#endregion
}

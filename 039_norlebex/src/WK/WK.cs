/*
 * Adds a value-chain page to the document: the extension registers the stored member, seeds new
 * chains from the "TELDAREL.WKette" defaults and publishes the root tree node.
 * WertschoepfungsketteNode edits a copy of the stages in a WKList that a WKetteRowsetFormatter
 * shows as a five-column table, and writes it back only after ToForm has filled it.
 * RenderWertschoepfungskette prints the same stages as a report table with a number column in
 * front.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using System.Drawing;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Algebra;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Controls;
//using Evdavik.Chart;
//using Evdavik.Transform;
using Evdavik.Nodes;
using Evdavik.Render;
//using Evdavik.Nodes.MemberAccess;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;
using norlebex.EP;
using Evdavik.Services;
using Evdavik.Fluctuation;
using RowSet;
using CentralServices = Evdavik.Services._CentralServices;
//using norlebex.data;

namespace norlebex.WK
{
#region Extension

/// <summary>
/// Registers the value-chain document member and its tree node; the defaults come from the
/// "TELDAREL.WKette" config file.
/// </summary>
[Extension("WKette", "TELDAREL Wertschöpfungskette")]
[ConfigFile("TELDAREL.WKette", "Wertschöpfungskette-Vorgabewerte", typeof(WKette))]
public class WKExtension: Extension
{
  /// <summary>
  /// Get the Wertschöpfungsketten-Defaults.
  /// DO NOT USE. This is only here to make the compile work. Use from Central as defined.
  /// </summary>
  [System.Obsolete]
  public static WKette WKette
  {
    // Not cached: each access asks the catalog again.
    get { return CentralServices.Catalog(Central.Instance).Get<WKette>("TELDAREL.WKette"); }
  }

  public WKExtension()
  {
    // The chain is merged in the EP merge group, so it is overwritten together with those members.
    AddSpecification(UP.Wertschoepfungskette.DefaultSpecification("Wertschoepfungskette", new DefaultOverwriteMerger(UP.Wertschoepfungskette, "Wertschoepfungskette", EPExtension.UProfilMergerGroup.MergeID)));
    m_DisplayName = "TELDAREL Wertschöpfungskette";

    SetService<Func<IDocument,DocumentContext,TreeNode[]>>(ExtensionExtension.RootNodesKey, GetRootNodes);
  }	

  public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
  {
    // Each new chain starts from the configured default stages.
    return new Wertschoepfungskette(WKExtension.WKette);
  }

  private TreeNode[] GetRootNodes(IDocument doc, DocumentContext context)
  {
    return new TreeNode[] { new WertschoepfungsketteNode(doc) };
  }
}

#endregion
#region Berichte
[Report("TELDAREL.WKette", "Wertschöpfungskette")]
public class RenderWertschoepfungskette : TableRenderInfo, IRenderDocument
{
  private Wertschoepfungskette data;
  
  public override void RenderTable(RenderLayoutArgs R)
  {
    // SetData or SetDocument must be called before rendering.
    if(data==null)
      throw new ArgumentNullException("RenderWertschoepfungskette-data");
    
    table = new TableDef();

    ILocalizeString t = CentralServices.Translator(Central.Instance);

    //-----------------------------------
    // Zeile: Überschrift der Tabelle
    TableRow title = table.AddRow();
    title.CopyProperties(TableStyles.Title);
    // The title spans all six columns that the header and stage rows use.
    title.AddCell(t["WK.Node"], false).colspan=6;
    
    //-----------------------------------
    // Zeile: Überschriften der Spalten
    TableRow headrow = table.AddRow();
    headrow.CopyProperties(TableStyles.Header);
    headrow.AddCell(t["WK.Nr"], false);
    headrow.AddCell(t["WK.Aktivitaet"], false);
    headrow.AddCell(t["WK.Bedeutung"], false);
    headrow.AddCell(t["WK.Bewertung"], false);
    headrow.AddCell(t["WK.Kernkompetenz"], false);
    headrow.AddCell(t["WK.Beurteilung"], false);
    headrow.isheader = true;
    
    //-----------------------------------
    // Zeile: Stufe n
    for(int i=0; i<data.Length; i++)
    {
      Wertschoepfungsstufe stufe = data[i];
      TableRow row = table.AddRow();
      // Stages are numbered from 1, so data[0] is shown as 1.
      row.AddCell((i+1).ToString(), false).align = System.Drawing.ContentAlignment.TopCenter;
      row.AddCell(stufe.aktion, false);
      row.AddCell(stufe.RelevanzText(), false);
      row.AddCell(stufe.BewertungsText(), false);
      row.AddCell(stufe.kompetenz, false);
      row.AddCell(stufe.BeurteilungsText(), false).textcolor = stufe.BeurteilungsFarbe();
    }

    TableStyles.DefaultTableFrame(table);
    table.KeepAllTogether();
    table.Columns[0].fixedwidth = 40;
    table.Render(R.g);
    // Fills the page width, rounded to whole units, e.g. 523.6 becomes 524.
    table.usefullwidth(R.g,(int)Math.Round(R.pagewidth));
  }

  public void SetData(Wertschoepfungskette data)
  { 
    this.data = data; 
  }

  #region IRenderDocument Members
  public void SetDocument(IDocument doc)
  {
    SetData(doc.Get<Wertschoepfungskette>(UP.Wertschoepfungskette));
  }
  #endregion
}
#endregion
#region Control

[Node("WK.Node", "Wertschöpfungskette"), Help("U21.html")]
public class WertschoepfungsketteNode: FormNode
{
  Forms.WKette       form; 
  WKetteRowsetFormatter rsf;
  readonly WKList list;
  bool shown; // ToForm has filled the form: leaving a child page (its report) saves this page too, unshown it holds no stages

  public WertschoepfungsketteNode(IDocument doc): base(CentralServices.Translator(Central.Instance)["WK.Node"], 23, doc)
  {
    SetAttribute("PreferedPosition", "TELDAREL.Erfolgspotentiale,BANKENRATING,BRANCHENRATING,+UProfil");
    m_titeltext = 17;
    list = new WKList();
  }
  public WertschoepfungsketteNode(): base()
  {
    Text = CentralServices.Translator(Central.Instance)["WK.Node"];
    SetAttribute("PreferedPosition", "TELDAREL.Erfolgspotentiale,BANKENRATING,BRANCHENRATING,+UProfil");
    m_titeltext = 17;
    list = new WKList();
  }


  public override Control control()
  {
    if(form == null) 
    {
      form = new Forms.WKette();
      rsf = new WKetteRowsetFormatter(list, form.HeadedTable1, form.TableTools1);
    }
    return form;
  }

  public override void FromForm()
  {
    if(!shown) return;
    rsf.GetData();   
    // The document's stages are replaced only here, from the list that holds the table's edits.
    m_document.Get<Wertschoepfungskette>(UP.Wertschoepfungskette).ReplaceAll(list.List);
  }

  public override void ToForm()
  {
    // ToArray copies the stages, so table edits reach the document only through FromForm.
    list.List = m_document.Get<Wertschoepfungskette>(UP.Wertschoepfungskette).m_list.ToArray();
    rsf.SetData();
    shown = true;
  }
}

public class WKetteRowsetFormatter : RowsetFormatter<Wertschoepfungsstufe>
{
  public WKetteRowsetFormatter(IRowset<Wertschoepfungsstufe> rs, HeadedTable ht, TableTools tb) : base(rs, ht, tb)
  {
    ColumnDescription[] c = new ColumnDescription[5];
    for(int i=0; i<5; i++)
        c[i] = new ColumnDescription { RowType = typeof(Wertschoepfungsstufe) };

    ILocalizeString t = CentralServices.Translator(Central.Instance);
    c[0].heading = t["WK.Aktivitaet"];
    c[0].MemberName = "aktion";
    c[0].width = 200;
    c[1].heading = t["WK.Bedeutung"];
    c[1].width = 100;
    c[1].MemberName = "relevanz";
    // Importance is stored as 1 to 3 and rating as 1 to 5; the editors show the matching text for
    // each value.
    c[1].editor = new DropDownEditor(Wertschoepfungsstufe.relevanztexte, new object[]{1,2,3}, 0);
        
    c[2].heading = t["WK.Bewertung"];
    c[2].width = 100;
    c[2].MemberName = "bewertung";
    c[2].editor = new DropDownEditor(Wertschoepfungsstufe.bewertungstexte, new object[]{1,2,3,4,5}, 0);
    
    c[4].heading = t["WK.Beurteilung"];
    c[4].width = 120;
    // The judgment column is bound to a text derived from the stage, not to an entered field.
    c[4].MemberName = "BeurteilungsText";

    c[3].heading = t["WK.Kernkompetenz"];
    c[3].width = 170;
    c[3].MemberName = "kompetenz";
    // Core-competence choices come from the configured defaults on each construction.
    c[3].editor = new TextDropDownEditor(WKExtension.WKette.kompetenzen);

    MatrixSetup(c, rs.Count);
  }

  public override void FormatRow(int line)
  {
    base.FormatRow (line);
    Wertschoepfungsstufe item = Rowset[line];
    matrix[line, 4].textcolor = item.BeurteilungsFarbe();
    matrix[line, 4].brush = Brushes.WhiteSmoke;
    matrix[line, 4].Bold = true;

    // Competence is cleared and locked unless importance is 3 and the rating is below 3. Example:
    // importance 3, rating 2 keeps it editable; importance 2 or rating 3 empties it.
    if(((int)matrix[line, 1].Value) < 3 || ((int)matrix[line, 2].Value) >= 3)
    {
      matrix[line, 3].Value = String.Empty;
      matrix[line, 3].ReadOnly=true;
    }
    else
      matrix[line, 3].ReadOnly=false;
  }

}

public class WKList : RowSetList<Wertschoepfungsstufe>
{
  public Wertschoepfungsstufe[] List
  {
    // Returns a copy, so callers cannot change the rows through it.
    get { return list.ToArray(); }
    set
    {
      // Null is accepted and leaves the list empty.
      list.Clear();
      if(value != null)
        list.AddRange(value);
    }
  }

  protected override Wertschoepfungsstufe CreateObject()
  {
    // Supplies a blank stage for each row added in the table.
    return new Wertschoepfungsstufe();
  }
}
#endregion
}

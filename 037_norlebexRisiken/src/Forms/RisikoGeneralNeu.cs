using Evdavik;
using Evdavik.Attachments;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Services;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.UI;

namespace norlebex.Risiken.Forms
{
  public partial class RisikoGeneralNeu : UserControl, ICultureChanged
  {
    teldarel.data.Risiko m_Risiko;
    teldarel.data.Risikoinventar _risikoInventar = new teldarel.data.Risikoinventar();

    public RisikoGeneralNeu()
    {
      InitializeComponent();
      // A context of its own binds the fields at once: Mono binds a field only when it first takes its parent's
      // context, which it missed when another page of the risk was shown first (the fields stayed empty).
      BindingContext = new BindingContext();
      // A risk without a field leaves no value selected: Mono writes that as DBNull, which the string refuses, and
      // the failed field then stops ValidateChildren (RisikoNode.FromForm) before the description fields are written.
      boxFeld.DataBindings["SelectedValue"].DataSourceNullValue = null;

      // Designer bounds are 46 pixels wide, so longer translated labels need to grow.
      lblKategorie.AutoSize = true;
      lblDatum.AutoSize = true;
      lblBezeichnung.AutoSize = true;
      lblMitarbeiter.AutoSize = true;
      lblFeld.AutoSize = true;
      // An attachment added on the page goes to the risk at once, as the measures' pages do it.
      boxAttachment.AttachmentsChanged += (s, e) => m_Risiko.attId = boxAttachment.AttList;

      ResourceCulture.Handle(this);
    }

    public void OnCultureChanged()
    {
      ILocalizeString _t = _CentralServices.Translator(Central.Instance);
      lblKategorie.Text = _t["Id.Kategorie"];
      lblBezeichnung.Text = _t["Id.Bezeichnung"];
      lblMitarbeiter.Text = _t["Id.Beauftragter"];
      lblDatum.Text = _t["Id.Datum"];
      lblFeld.Text = _t["Id.Risikofeld"];
      boxAllgemeineBeschreibung.Text = _t["Id.Risiko.AllgemeineBeschreibung"];
      BoxEinflussfaktoren.Text = _t["Id.Risiko.Einflussfaktoren"];
      boxIndividuelleBeschreibung.Text = _t["Id.Risiko.IndividuelleBeschreibung"];
      BoxWechselwirkungen.Text = _t["Id.Risiko.Wechselwirkungen"];
      boxHistorie.Text = _t["Id.Risiko.Historie"];
    }

    public void SetTabItem(TabItems items, int current)
    {
      coloredTabControl1.TabItems = items;
      coloredTabControl1.CurSel = current;
      coloredTabControl1.Visible = true;
    }

    public void SetDocument(IDocument doc)
    {
      TBOwner.SetDocument(doc);
      _risikoInventar = doc.Risikoinventar();
    }

    public teldarel.data.Risiko Risiko
    {
      get { return m_Risiko; }
      set
      {
        // value must not be null, because its category is read at once.
        m_Risiko = value;

        teldarel.data.Risikokategorien _kategorien = _CentralServices.Catalog(Central.Instance)
          .RisikoKategorien();
        boxKategorie.Text = _kategorien.d_Kategorie(m_Risiko.cat);

        ILocalizeString _t = _CentralServices.Translator(Central.Instance);
        // The first entry, with an empty key, means "no field" and always sits at index 0.
        List<FeldItem> fields = new List<FeldItem>
        {
            new FeldItem {key = string.Empty, label = _t["Risikokategorie.Ohne"] }
        };

        teldarel.data.Risikokategorie kat = _CentralServices.Catalog(Central.Instance)
          .RisikoKategorien().RKategorie(value.cat);
        // A category missing from the catalog leaves only the "no field" entry.
        if (kat != null)
        {
          foreach (teldarel.data.Risikofeld f in kat.risikofelder)
          {
            fields.Add(new FeldItem { key = f.id, label = f.bezeichnung });
          }
        }

        // The list must be the data source before a field is selected, or SelectedValue finds no
        // key to match.
        feldItemBindingSource.DataSource = fields;
        // A risk without a field shows the "no field" entry.
        if (string.IsNullOrEmpty(value.feld))
        {
          boxFeld.SelectedIndex = 0;
        }
        else
        {
          boxFeld.SelectedValue = value.feld;
        }

        RisikoBindingSource.DataSource = value;
        boxDatum.Value = value.erfassungsdatum;

        boxAttachment.AttList = value.attId;

        // A risk without history gets an empty list stored on the risk itself, so rows added in
        // the grid stay with it.
        if (m_Risiko.histories == null)
        {
          m_Risiko.histories = new BindingList<teldarel.data.RisikoHistorie>();
        }

        risikoHistorieBindingSource.DataSource = m_Risiko.histories;

      }
    }
  }
}

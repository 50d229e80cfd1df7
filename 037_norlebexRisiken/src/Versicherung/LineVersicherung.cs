/*
 * Edits one insurance record of one category as a row control. The designer binds its fields to a
 * binding source. The Versicherung setter points that source at a record and hands its attachment
 * list to the attachment control, and the getter copies the attachment list back before returning
 * the record. A caller supplies the linked risks and the currency, and listens to VDelete, which
 * passes back the constructor's index together with the record.
 */
using Evdavik.Attachments;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using static Evdavik.Central;
using Evdavik;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Formatting;
using teldarel.data;

namespace norlebex.Risiken.Versicherung
{
    public partial class LineVersicherung : BaseControl
    {
        /// <summary>
        /// Receives the line's position as given to the constructor and the record it shows.
        /// </summary>
        public delegate void DeleteHandler(int index, teldarel.data.Versicherung v);

        public event DeleteHandler VDelete;
        private readonly int kategorie;
        private readonly int index;

        public LineVersicherung(int kategorie, int index)
        {
            //Dieser Aufruf ist für den Designer erforderlich.
            InitializeComponent();
            this.kategorie = kategorie;
            // The drop-down offers the policy names of this line's category, but the binding
            // writes the box's Text to the record, so a name outside the list can still be typed.
            Police.Items.AddRange(VersicherungExtension.versicherungskategorien.Kategorie(this.kategorie).policen);
            this.index = index;

            //Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            // A binding context of its own: Mono gives a binding no manager when the line's page has none yet, and does not give it one later.
            BindingContext = new BindingContext();
            // A policy without dates (0 ticks, as generated or imported; the report leaves them blank) shows today: the pickers take none before 1753.
            Begin.DataBindings[0].Format += NoDate;
            Ende.DataBindings[0].Format += NoDate;
            Delete.Click += Delete_Click;

            ILocalizeString ils = Central.Instance.Translator();
            LPolice.Text = ils["Vers.Police"];
            LDeckung.Text = ils["Vers.Deckungssumme"];
            LSelbstbehalt.Text = ils["Vers.Selbstbehalt"];
            LMax.Text = ils["Vers.Max"];
            LCompany.Text = ils["Vers.Company"];
            LNr.Text = ils["Vers.Nr"];
            LPraemie.Text = ils["Vers.Praemie"];
            LBegin.Text = ils["Vers.Begin"];
            LEnde.Text = ils["Vers.Ende"];
            LRemark.Text = ils["Vers.Remark"];
            boxRisiken.Text = ils["Vers.Risiken"];

            linkRisiken.LinkClicked += LinkClicked;
        }

        /// <summary>
        /// Runs as a value moves from the record to a picker: only a DateTime of exactly 0 ticks is
        /// replaced, and any other date passes unchanged.
        /// </summary>
        static void NoDate(object sender, ConvertEventArgs e)
        {
            if (e.Value is DateTime d && d.Ticks == 0) e.Value = DateTime.Today;
        }

        public teldarel.data.Versicherung Versicherung
        {
            get
            {
                // Attachments are edited in the attachment control, so the record only sees them
                // after this copy; with no record set, null comes back.
                if (m_vers != null)
                {
                    m_vers.att = AttachmentControl1.AttList;
                }
                return m_vers;
            }
            set
            {
                m_vers = value;
                versicherungBindingSource.DataSource = value;
                AttachmentControl1.AttList = value.att;
            }
        }

        public IEnumerable<Risiko> Risiken
        {
            set 
            {
                // Old links are cleared first, so none can point into text left from an earlier
                // set of risks.
                linkRisiken.Links.Clear();
                if(value != null)
                {
                    linkRisiken.Text = string.Join("\n", value.Select(x => x.bezeichnung()));
                    int start = 0;
                    foreach(Risiko rs in value)
                    {
                        // Offsets follow the joined text, with each name taking its length plus
                        // one for the \n separator, so names of length 5 and 7 give links at start
                        // 0 length 5 and start 6 length 7.
                        int length = rs.bezeichnung().Length;
                        linkRisiken.Links.Add(start, length, rs);
                        start = start + length + 1;
                    }
                }
                else
                {
                    linkRisiken.Text = string.Empty;
                }
            }
        }

        /// <summary>
        /// The LinkData is the Risiko stored with that link in the Risiken setter.
        /// </summary>
        void LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            (e.Link.LinkData as Risiko).OnActivate(0);
        }

        private void Delete_Click(object sender, EventArgs e)
        {
            // With confirmation on, the question defaults to NO, and any answer other than YES
            // cancels.
            if (GeneralOptions.CurrentInstance.confirmdelete)
            {
                if (Evdavik.Services._CentralServices.LocaleConsole(Central.Instance).Question("Vers.ConfirmDelete",
                    ConsoleResult.NO, ConsoleCategory.info) != ConsoleResult.YES)
                {
                    return;
                }
            }
            if (VDelete != null)
            {
                // The stored record is passed rather than the getter's result, so the attachment
                // list is not copied into it here.
                VDelete(index, m_vers);
            }
        }

        public void SetCurrency(INumberConvertible<double> currency)
        {

            var unit = currency.unit();
            cur1.Text = unit;
            cur2.Text = unit;
            cur3.Text = unit;
            cur4.Text = unit;
            Praemie.NumberFormat = currency;
            Hoechstentschaedigung.NumberFormat = currency;
            Selbstbehalt.NumberFormat = currency;
            Deckungssumme.NumberFormat = currency;
        }
    }
}

/*
 * Binds a KreditFormula to the edit boxes of this control: three member/factor pairs, a combining
 * operation, an absolute value and a reference period. OnLoad fills the member and operation
 * lists, and SetDP then loads a formula into the boxes. From then on, each selection or validated
 * value is written straight back into that same formula object by the event handlers, so there is
 * no separate apply step. The combo-box positions are the shared key: member indexes map into
 * items, operation indexes into OperationType, and period indexes into BezugVorjahr.
 */
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using Evdavik.Formatting;
using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Evdavik.Aggr;

namespace norlebex.KreditSpiegel
{
    public partial class FormulaControl : UserControl, ICultureChanged
    {
        /// <summary>
        /// Lookup table for the three member boxes: the entry at combo index i is items[i], and
        /// index 0 is the empty string meaning no member.
        /// </summary>
        private string[] items;

        public FormulaControl()
        {
            InitializeComponent();

            ILocalizeString ls = _CentralServices.Translator(Central.Instance);

            // Index 0 is the current period and index 1 the previous one; SetDP and
            // BoxBezugsPeriode_SelectedIndexChanged rely on this order.
            this.BoxBezugsPeriode.Items.Add( ls["Kreditparam.Berechnung.AktPeriode"]);
            this.BoxBezugsPeriode.Items.Add(ls["Kreditparam.Berechnung.Vorperiode"]);

            this.Absolute1.NumberFormat = teldarel.common.currency.N2;
            this.Faktor1.NumberFormat = teldarel.common.currency.N2;
            this.Faktor2.NumberFormat = teldarel.common.currency.N2;
            this.Faktor3.NumberFormat = teldarel.common.currency.N2;

            ResourceCulture.Handle(this);
        }


        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            if (!DesignMode)
            {
                BoxMember1.Items.Add(string.Empty);
                BoxMember2.Items.Add(string.Empty);
                BoxMember3.Items.Add(string.Empty);

                this.items = new string[] { string.Empty };

                if (KSSetup.Dispokennzahlen().FormelPositionen != null)
                {
                    // Union keeps first-seen order and drops duplicates, including any empty
                    // string already at index 0, so combo indexes stay aligned with items.
                    // Example: positions {"A","","A","B"} give items {"","A","B"} and combo
                    // entries {"", label A, label B}.
                    this.items = this.items.Union(KSSetup.Dispokennzahlen().FormelPositionen).ToArray() ;
                    foreach (string item in this.items)
                    {
                        if (!string.IsNullOrEmpty(item))
                        {
                            BoxMember1.Items.Add(CulturePositionLabel.GetLabel(item));
                            BoxMember2.Items.Add(CulturePositionLabel.GetLabel(item));
                            BoxMember3.Items.Add(CulturePositionLabel.GetLabel(item));
                        }
                    }
                }

                ILocalizeString ls = _CentralServices.Translator(Central.Instance);
                // The order matters because OperationType value = combo index + 1, so Minimum is
                // 1, Maximum 2 and Summe 3.
                BoxOperation.Items.Add(ls["Kreditrahmen.Minimum"]);
                BoxOperation.Items.Add(ls["Kreditrahmen.Maximum"]);
                BoxOperation.Items.Add(ls["Kreditrahmen.Summe"]);
            }
        }

        public void OnCultureChanged()
        {
        }

        private KreditFormula m_dp;

        public string header
        {
            get
            {
                return this.LabelObergrenze.Text;
            }
            set
            {
                this.LabelObergrenze.Text = value;
            }
        }

        /// <summary>
        /// Call only after OnLoad has filled items, since Array.IndexOf throws on a null array.
        /// </summary>
        public void SetDP(KreditFormula dp)
        {
            // Assigned first because setting SelectedIndex below raises the change handlers, which
            // write into m_dp.
            m_dp = dp;

            BoxOperation.SelectedIndex = (int)m_dp.Operation - 1;
            Faktor1.SetDoubleValue(m_dp.Items[0].faktor);
            Faktor2.SetDoubleValue(m_dp.Items[1].faktor);
            Faktor3.SetDoubleValue(m_dp.Items[2].faktor);
            Absolute1.SetDoubleValue(m_dp.Absolute1);

            // A member missing from items gives -1, which clears the selection; the handler
            // ignores negative indexes, so the stored member is kept.
            this.BoxMember1.SelectedIndex = Array.IndexOf(items, m_dp.Items[0].member);
            this.BoxMember2.SelectedIndex = Array.IndexOf(items, m_dp.Items[1].member);
            this.BoxMember3.SelectedIndex = Array.IndexOf(items, m_dp.Items[2].member);

            this.BoxBezugsPeriode.SelectedIndex = dp.BezugVorjahr ? 1 : 0;

        }


        #region ereignisbehandlungen
        private void Absolute1_ValueValidated(double newvalue)
        {
            m_dp.Absolute1 = newvalue;
        }

        private void BoxMember1_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.BoxMember1.SelectedIndex >= 0) m_dp.Items[0].member = this.items[this.BoxMember1.SelectedIndex];
        }

        private void BoxMember2_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.BoxMember2.SelectedIndex >= 0) m_dp.Items[1].member = this.items[this.BoxMember2.SelectedIndex];
        }

        private void BoxMember3_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.BoxMember3.SelectedIndex >= 0) m_dp.Items[2].member = this.items[this.BoxMember3.SelectedIndex];
        }

        private void BoxOperation_SelectedIndexChanged(object sender, EventArgs e)
        {
            m_dp.Operation = (OperationType)(this.BoxOperation.SelectedIndex + 1);
        }


        private void Faktor1_ValueValidated(double newvalue)
        {
            m_dp.Items[0].faktor = newvalue;
        }

        private void Faktor2_ValueValidated(double newvalue)
        {
            m_dp.Items[1].faktor = newvalue;
        }

        private void Faktor3_ValueValidated(double newvalue)
        {
            m_dp.Items[2].faktor = newvalue;
        }

        private void BoxBezugsPeriode_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Only index 1, the previous period, sets BezugVorjahr.
            m_dp.BezugVorjahr = this.BoxBezugsPeriode.SelectedIndex == 1;
        }

        #endregion



    }
}

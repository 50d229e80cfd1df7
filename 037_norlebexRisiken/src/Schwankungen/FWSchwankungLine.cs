/*
 * Builds the foreign-currency variant of the fluctuation table: a header row and a data row whose
 * cells must line up one for one. Optional blocks in both rows are chosen by the same PUParts
 * flags. The data row edits a base value and a currency symbol and writes them into the
 * FWPlanungsunsicherheit held in Unsicherheiten.Current. The Unsicherheiten setter loads both
 * values back into the controls. Only one period is shown, and every period uses the same base
 * value.
 */
using Evdavik.Aggr;
using System;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Localisation = teldarel.common.currency;

namespace norlebex.Risiken.Schwankungen
{
    using static PUParts;

    internal class FremdwährungTitleLine : BasicLine
    {
        internal FremdwährungTitleLine(PUParts parts, TableLayoutPanel tlp) : base(tlp)
        {
            // Currency, Saldo and the two-cell InWaehrung heading cover the four cells taken by
            // the title, base value, currency combo and blank cell of FWSchwankungLine.
            AddLabel("JA.currency", false, 20.0f);
            AddLabel("JA.Saldo", false, 20.0f);
            AddLabel("JA.InWaehrung", true, 20.0f);

            if (parts.HasFlag(Normal))
                AddLabel("JA.Schwankung", true, 20.0f);

            // Four empty cells, matching the blank block the data row leaves for this flag.
            if (parts.HasFlag(PUParts.Koinzidenz))
                AddLabel(null, 4);

            if (parts.HasFlag(A1))
                AddLabel("Szenario.Process.A1", true, 20.0f);

            if (parts.HasFlag(Begrenzung))
                AddLabel("Szenario.Maximum", true, 20.0f);


            AddLabel("JA.SchwankungAbsolut", false, 20.0f);
            AddLabel("Ja.Mittelwertabweichung", false, 20.0f);
            AddLabel("JA.SchwankungChart", false, 20.0f);
            AddLabel("JA.SchwankungChartAbs", false, 20.0f);
            AddLabel(null, false, 20.0f);
        }
    }

    internal class FWSchwankungLine : BaseSchwankungLine
    {
        protected readonly DoubleBox m_basevalue;
        protected readonly ComboBox m_combo;
        public FWSchwankungLine(string label, PUParts parts, TableLayoutPanel panel, ErrorProvider ep, ToolTip tt) : base(panel)
        {
            m_title = Label(label);
            AddControl(m_title);

            m_basevalue = new DoubleBox { Anchor = AnchorStyles.Right };
            AddControl(m_basevalue);
            m_basevalue.Validated += M_basevalue_Validated;

            // The combo fills one cell and the null control leaves the next one empty, so this
            // block is two cells wide like the InWaehrung heading.
            m_combo = AddCombo(ep, OnComboValidated);
            AddControl(null, 1);

            if (parts.HasFlag(Normal))
            {
                m_normal = AddInput(ep, OnNormalValidated);
                m_normal.NumberFormat = Localisation.percentonedigit;
            }

            if (parts.HasFlag(PUParts.Koinzidenz))
                AddLabel(null, 4);

            if (parts.HasFlag(A1))
            {
                m_a1 = AddInput(ep, OnA1Validated);
                m_a1.NumberFormat = Localisation.percentonedigit;
            }

            if (parts.HasFlag(Begrenzung))
            {
                m_begrenzung = AddInput(ep, OnBegrenzungValidated);
                // The limit may be left empty.
                m_begrenzung.AllowNull = true;
                m_begrenzung.NumberFormat = Localisation.percentonedigit;
            }
             
            m_absolut = AddOutput("EW");
            m_mwdiff = AddOutput("Mittelwertverschiebung");
            m_pictureRel = AddPicture();
            m_pictureAbs = AddPicture();
            AddLabel(null, false, 20.0f);
            // Each picture carries its line in Tag, and the tooltips hold "false" for m_pictureRel
            // and "true" for m_pictureAbs.
            m_pictureRel.Tag = this;
            m_pictureAbs.Tag = this;

            tt.SetToolTip(m_pictureRel, "false");
            tt.SetToolTip(m_pictureAbs, "true");
        }

        /// <summary>
        /// NaN when the box holds no parsable number.
        /// </summary>
        protected override double BaseValue
        {
            get
            {
                return m_basevalue.GetDoubleValue(out var res) ? res : double.NaN;
            }
        }

        /// <summary>
        /// The year must be a Jahresabschluss, otherwise the cast throws. The formatter is always
        /// built for the "umsatz" position.
        /// </summary>
        public void SetStart(Evdavik.Formatting.INumberConvertible<double> currency, Evdavik.Properties.PropertyProvider year)
        {
            m_basevalue.NumberFormat = currency;
            m_formatstring = new CulturePositionLabel(currency).PositionFormatter("umsatz", Evdavik.Formatting.FormatGrading.Exact);
            m_startyear = ((teldarel.data.Jahresabschluss)year).startdate;
        }

        /// <summary>
        /// Assumes Current is an FWPlanungsunsicherheit. No selection clears the currency;
        /// otherwise the index picks the symbol, so index 2 gives "€".
        /// </summary>
        void OnComboValidated(object sender, EventArgs e)
        {
            var unsicherheiten = Unsicherheiten.Current as FWPlanungsunsicherheit;
            if (m_combo.SelectedIndex < 0)
                unsicherheiten.Currency = null;
            else
                unsicherheiten.Currency = CurrencyItems[m_combo.SelectedIndex] as string;
        }

        /// <summary>
        /// Unparsable text or a different uncertainty type leaves the model untouched.
        /// </summary>
        void M_basevalue_Validated(object sender, EventArgs e)
        {
            if (m_basevalue.GetDoubleValue(out var res) && Unsicherheiten.Current is FWPlanungsunsicherheit unsicherheiten)
                unsicherheiten.BaseValue = res;
        }

        protected override double GetBaseValue(int period)
        {
            return BaseValue;
        }

        protected override int PeriodsToShow => 1;

        public override IPlanungsunsicherheitenPerNameAndPeriod Unsicherheiten
        {
            get
            {
                return base.Unsicherheiten;
            }

            set
            {
                // A currency that is null or missing from CurrencyItems gives index -1 and leaves
                // the combo's selection as it was.
                base.Unsicherheiten = value;
                var unsicherheiten = value.Current as FWPlanungsunsicherheit;
                m_basevalue.SetDoubleValue(unsicherheiten.BaseValue);
                var idx = System.Array.IndexOf(CurrencyItems, unsicherheiten.Currency);
                if (idx >= 0)
                    m_combo.SelectedIndex = idx;
            }
        }
    }
}

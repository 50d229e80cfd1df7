/*
 * Lays out the standard fluctuation table. DefineColumns creates the column styles for the chosen
 * PUParts flags, SchwankungTitleLine writes the headings and each SchwankungLine forms one data
 * row for a SchwankungsDefinition. All three must agree cell for cell, and the columns must exist
 * before the lines are built, because two-cell headings set column widths. A data row keeps a
 * triangle's minimum, mode and maximum in Unsicherheiten.Current.Dreieck and calls
 * UpdateAbsolutwerte after each edit. SetBaseYear fills the per-period base values from history
 * and extends them by growth rates chosen by position.
 */
using teldarel.data;
using norlebex.Jitter;
using Evdavik.Aggr;
using Evdavik.Properties;
using System.Linq;
using System.Windows.Forms;
using Localisation = teldarel.common.currency;

namespace norlebex.Risiken.Schwankungen
{
    using static PUParts;

    internal class SchwankungTitleLine : BasicLine
    {
        /// <summary>
        /// Two-cell headings sit over an input and its "%" label, and they set the width of the
        /// second cell's column. Example with Normal: the first two labels leave RowItems at 2,
        /// Schwankung covers columns 2 and 3, and ColumnStyles[3].Width becomes 20.
        /// </summary>
        internal SchwankungTitleLine(PUParts parts, TableLayoutPanel tlp, ErrorProvider ep) : base(tlp)            
        {
            AddLabel(null, false, 20.0f);
            AddLabel("JA.Basisgroesse", false, 20.0f);

            if (parts.HasFlag(Normal))
                AddLabel("JA.Schwankung", true, 20.0f);

            // Three two-cell headings match the minimum, mode and maximum inputs of
            // SchwankungLine.
            if (parts.HasFlag(PUParts.Koinzidenz))
            {
                AddLabel("Szenario.Dreieck.Min.PUs", true, 20.0f);
                AddLabel("Szenario.Dreieck.Mod.PUs", true, 20.0f);
                AddLabel("Szenario.Dreieck.Max.PUs", true, 20.0f);
            }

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

        /// <summary>
        /// Creates two auto columns for the title and base, then an auto and a 20-pixel column for
        /// each input pair, then four closing columns, the last one taking the remaining width.
        /// Example: Normal and A1 give 2 + 2 + 2 + 4 = 10 columns. The trailing null label of each
        /// row needs no column, since it places no control.
        /// </summary>
        public static void DefineColumns(TableLayoutPanel tlp, PUParts parts)
        {
            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));

            if (parts.HasFlag(Normal))
            {
                Add2Columns(tlp);
            }
            if (parts.HasFlag(PUParts.Koinzidenz))
            {
                Add2Columns(tlp);
                Add2Columns(tlp);
                Add2Columns(tlp);
            }
            if (parts.HasFlag(A1))
            {
                Add2Columns(tlp);
            }
            if (parts.HasFlag(Begrenzung))
            {
                Add2Columns(tlp);
            }

            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 1.0f));

            tlp.ColumnCount = tlp.ColumnStyles.Count;
        }

        static void Add2Columns(TableLayoutPanel tlp)
        {
            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            tlp.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20.0f));
        }
    }

    /// <summary>
    /// The debugger shows the definition's name for each line.
    /// </summary>
    [System.Diagnostics.DebuggerDisplay("{Name}")]
    internal class SchwankungLine : BaseSchwankungLine
    {
        protected readonly SchwankungsDefinition m_def;
        protected readonly Evdavik.BaseCtrl.DoubleBox m_min;
        protected readonly Evdavik.BaseCtrl.DoubleBox m_plan;
        protected readonly Evdavik.BaseCtrl.DoubleBox m_max;        
        /// <summary>
        /// m_basevalue is the value in the single year passed to SetBaseYear. m_basevalues holds
        /// one value per period: history first, then the extended periods.
        /// </summary>
        protected double m_basevalue;
        protected double[] m_basevalues;

        protected override double BaseValue => m_basevalue; 

        public StringID<Fluct> Name => m_def.name;

        public SchwankungLine(SchwankungsDefinition def, PUParts parts, TableLayoutPanel panel, ErrorProvider ep, ToolTip tt) : base(panel)
        {
            m_def = def;
            m_title = Label(def.CurrentLabel);
            AddControl(m_title);

            // Output for the base value; its text starts as "basis".
            m_basis = AddOutput("basis");

            if (parts.HasFlag(Normal))
            {
                m_normal = AddInput(ep, OnNormalValidated);
                m_normal.NumberFormat = Localisation.percentonedigit;
            }


            // Three inputs for the triangle's minimum, mode (plan) and maximum, each taking two
            // cells.
            if (parts.HasFlag(PUParts.Koinzidenz))
            {                
                m_min = AddInput(ep, OnMinValidated);
                m_plan = AddInput(ep, OnPlanValidated);
                m_max = AddInput(ep, OnMaxValidated);

                m_min.NumberFormat = Localisation.percentonedigit;
                m_plan.NumberFormat = Localisation.percentonedigit;
                m_max.NumberFormat = Localisation.percentonedigit;

                //default settings!
                if (!parts.HasFlag(PUParts.IsRisikoKategorie))
                {
                    // Lines that are not risk categories get a minimum of -100 on all three
                    // inputs.
                    m_min.MinValue = -100;
                    m_plan.MinValue = -100;
                    m_max.MinValue = -100;
                }
            }

            if (parts.HasFlag(A1))
            {
                m_a1 = AddInput(ep, OnA1Validated);
                m_a1.NumberFormat = Localisation.percentonedigit;
            }

            if (parts.HasFlag(Begrenzung))
            {
                m_begrenzung = AddInput(ep, OnBegrenzungValidated);
                m_begrenzung.AllowNull = true;
                m_begrenzung.NumberFormat = Localisation.percentonedigit;
            }

            m_absolut = AddOutput("EW");
            m_mwdiff = AddOutput("Mittelwertverschiebung");
            m_pictureRel = AddPicture();
            m_pictureAbs = AddPicture();
            AddLabel(null, false, 20.0f);
            m_pictureRel.Tag = this;
            m_pictureAbs.Tag = this;

            tt.SetToolTip(m_pictureRel, "false");
            tt.SetToolTip(m_pictureAbs, "true");

            // Switches the three triangle inputs to the optional-digit format, replacing the
            // format set above.
            if (m_min != null)
            {
                m_min.NumberFormat = Localisation.percentoneoptionaldigit;
                m_max.NumberFormat = Localisation.percentoneoptionaldigit;
                m_plan.NumberFormat = Localisation.percentoneoptionaldigit;
            }
        }

        public override IPlanungsunsicherheitenPerNameAndPeriod Unsicherheiten
        {
            get
            {
                return base.Unsicherheiten;
            }
            set
            {
                // The triangle is loaded only when the inputs exist and the current uncertainty
                // has one; otherwise the boxes keep their values.
                base.Unsicherheiten = value;
                if (m_min != null && Unsicherheiten.Current.Dreieck != null)
                {
                    m_min.DoubleValue = Unsicherheiten.Current.Dreieck.minimum;
                    m_max.DoubleValue = Unsicherheiten.Current.Dreieck.maximum;
                    m_plan.DoubleValue = Unsicherheiten.Current.Dreieck.normal;
                }
            }
        }

        /// <summary>
        /// The value is stored only if a triangle exists and the text parses, but the absolute
        /// values are recomputed either way. The plan and minimum handlers below follow the same
        /// pattern.
        /// </summary>
        void OnMaxValidated(object sender, System.EventArgs e)
        {
            if (Unsicherheiten.Current.Dreieck != null && m_max.GetDoubleValue(out var tmp))
                Unsicherheiten.Current.Dreieck.maximum = tmp;
            UpdateAbsolutwerte();
        }

        void OnPlanValidated(object sender, System.EventArgs e)
        {
            if (Unsicherheiten.Current.Dreieck != null && m_plan.GetDoubleValue(out var tmp))
                Unsicherheiten.Current.Dreieck.normal = tmp;
            UpdateAbsolutwerte();
        }

        void OnMinValidated(object sender, System.EventArgs e)
        {
            if (Unsicherheiten.Current.Dreieck != null && m_min.GetDoubleValue(out var tmp))
                Unsicherheiten.Current.Dreieck.minimum = tmp;
            UpdateAbsolutwerte();
        }

        /// <summary>
        /// Refreshes this row's title after a language switch.
        /// </summary>
        public void OnCultureChanged()
        {
            if (m_title != null)
                m_title.Text = m_def.CurrentLabel;
        }

        /// <summary>
        /// baseyear must hold at least one period, because Last throws on an empty sequence. The
        /// position comes from the first Wirkung. Its value in year becomes m_basevalue, and its
        /// values across baseyear, in order, start m_basevalues, which then grows by
        /// PeriodsToExtend entries. Example: history 100 and 110 with two extra periods at a growth
        /// rate of 0.05 gives 115.5 and 121.275.
        /// </summary>
        public void SetBaseYear(Evdavik.Properties.PropertyProvider year, Evdavik.Formatting.INumberConvertible<double> currency, System.Collections.Generic.IEnumerable<Evdavik.Properties.PropertyProvider> baseyear, WachstumsGenerator wg, int PeriodsToShow, int PeriodsToExtend)
        {
            var formatting = new CulturePositionLabel(currency);
            string position = m_def.wirkungen[0].Position;
            m_startyear = ((teldarel.data.Jahresabschluss)year).startdate;
            m_basevalue = year[position];
            m_formatstring = formatting.PositionFormatter(position, Evdavik.Formatting.FormatGrading.Exact);
            m_PeriodsToShow = PeriodsToShow;
            
            var basevalues = baseyear.Select(x => x[position]).ToArray();

            double lastbase = basevalues.Last();
            m_basevalues = new double[basevalues.Length + PeriodsToExtend];
            System.Array.Copy(basevalues, m_basevalues, basevalues.Length);
            if (PeriodsToExtend > 0)
            {
                // The generator restarts and is stepped once per extended period, so the rate read
                // in step i applies to extended period i.
                wg.Reset();
                // The renaming only affects the growth lookup; m_basevalue and the formatter
                // already used the original position.
                if (position == "umsatzerloese")
                    position = "umsatz";

                if (umsatzwachstum.Contains(position))
                {
                    for (int i = 0; i < PeriodsToExtend; i++)
                    {
                        wg.NextYear(i);
                        lastbase = m_basevalues[i + basevalues.Length] = lastbase * (1.0 + wg.UmsatzWachstumsrate);
                    }
                }
                else if (kostenwachstum.Contains(position))
                {
                    for (int i = 0; i < PeriodsToExtend; i++)
                    {
                        wg.NextYear(i);
                        lastbase = m_basevalues[i + basevalues.Length] = lastbase * (1.0 + wg.KostenWachstumsrate);
                    }
                }
                else
                {
                    // Positions in neither growth set repeat the last historical value.
                    for (int i = 0; i < PeriodsToExtend; i++)
                    {
                        m_basevalues[i + basevalues.Length] = lastbase;
                    }
                }

            }
            UpdateAbsolutwerte();
        }

        /// <summary>
        /// Case-insensitive, so "forderungenlul" matches "ForderungenLuL".
        /// </summary>
        static readonly System.Collections.Generic.HashSet<string> umsatzwachstum = new System.Collections.Generic.HashSet<string>(System.StringComparer.OrdinalIgnoreCase)
        {
            "umsatz",
            "materialaufwand",
            "vorratsvermoegen",
            "ForderungenLuL",
            "verbindlichkeitenLuL"
        };

        static readonly System.Collections.Generic.HashSet<string> kostenwachstum = new System.Collections.Generic.HashSet<string>(System.StringComparer.OrdinalIgnoreCase)
        {
            "personalaufwand",
            "sonstigeraufwand"
        };

        /// <summary>
        /// Periods past the end use the last value: with four entries, period 6 reads index 3.
        /// </summary>
        protected override double GetBaseValue(int period)
        {
            return m_basevalues[System.Math.Min(period, m_basevalues.Length - 1)];
        }

        /// <summary>
        /// Set by SetBaseYear and zero until then.
        /// </summary>
        int m_PeriodsToShow;
        protected override int PeriodsToShow => m_PeriodsToShow;
    }
}

/*
 * Computes a year's financial rating from a set of key-figure values and exposes it as an external
 * property function, plus a probability-of-default function built on that rating. The rating
 * constants are loaded lazily from the catalog once and shared by every instance through a static
 * cache. Initialize must run first, binding one accessor per key figure and two delta accessors on
 * the template; ExternalFunction then builds the rating curves on its first call and combines the
 * bound values for each provider. DependsFrom reports the same member names so they are evaluated
 * before this function, and ToCodeString emits generated code for the same rating.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Aggr.Tools;
using Evdavik.Algebra;
using Evdavik.Compiler;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Properties;
using Evdavik.Sim;

namespace teldarel.MJPlanung
{
    [ConfigFile("TELDAREL.RConst", "Rating-Konstanten", typeof(teldarel.data.RatingConstants))]
    public partial class FinanzratingFunction : InitializedExternalFunction, IComplexPropertyCreator
    {
        /// <summary>
        /// The index picks which set of rating constants this instance uses; the accessor array is
        /// sized from the unfiltered key-figure list, so the constants must already be loadable
        /// here or the constructor throws.
        /// </summary>
        public FinanzratingFunction(int index)
        {
            m_kennzahlenindex = index;
            m_index = new IPropertyAccessor<double>[fkrkzRaw.Length];
        }
        int m_kennzahlenindex = 1;

        #region Implementation of InitializedExternalFunction
        protected bool m_initialized = false;
        protected ProviderTemplate m_template;


        protected teldarel.data.RatingFunction[]
                m_rating;
        /// <summary>
        /// Bestimmt das Rating einschließlich der Activvierung
        /// bestimmt das grundsätzliche Rating ohne Überleiung
        /// </summary>
        private void CreateRatingFunction()
        {
            // Builds one rating curve per filtered key figure; a figure is wrapped as an
            // equity-ratio or ROCE rating when either its member name equals the EKQ or GKR
            // constant or its RatingStyle says so, so the style alone is enough to trigger the
            // wrapper.
            var kz = fkrkz;
            m_rating = new teldarel.data.RatingFunction[kz.Length];
            for (int i = 0; i < kz.Length; i++)
            {
                m_rating[i] = kz[i].CreateRatingFunction(teldarel.data.GewichteFinanzrating.CurrentInstance.Smooth);
                if (kz[i].member == EKQ || kz[i].RatingStyle == teldarel.data.RatingStyle.EKQ)
                    m_rating[i] = new teldarel.data.RatingEKQ(kz[i], m_rating[i]);
                else if (kz[i].member == GKR || kz[i].RatingStyle == teldarel.data.RatingStyle.GKR)
                    m_rating[i] = new teldarel.data.RatingGKR(kz[i], m_rating[i]);
            }
        }



        /// <summary>
        /// One accessor per raw key figure, filled by Initialize in the same order as the constants
        /// list.
        /// </summary>
        protected IPropertyAccessor<double>[] m_index;

        double InitializedExternalFunction.ExternalFunction(PropertyProvider j)
        {
            // The rating curves are built on the first evaluation rather than at initialization,
            // and reused afterwards.
            if (m_rating == null) CreateRatingFunction();
            var indx = new double[m_index.Length];
            for (int i = 0; i < m_index.Length; i++)
            {
                indx[i] = m_index[i][j];
            }
            // Delta values are read only when the current weighting enables them; otherwise null
            // is passed and the rating uses no delta.
            teldarel.data.DeltaParam delta = (teldarel.data.GewichteFinanzrating.CurrentInstance.WithDelta) ?
                new teldarel.data.DeltaParam(m_ekq[j], m_gkr[j])
                : null;
            return teldarel.data.Finanzen.Rating(indx, m_rating, delta);
        }

        protected IPropertyAccessor<double> m_ekq;
        protected IPropertyAccessor<double> m_gkr;


        void InitializedExternalFunction.Initialize(ProviderTemplate t)
        {
            // Binds each key figure's member name to a double accessor on the template, by
            // position.
            var kz = rconstants.constants[m_kennzahlenindex].kennzahlen;
            for (int i = 0; i < m_index.Length; i++)
            {
                m_index[i] = t.SafeAccessorOf<double>(kz[i].member);
            }

            // The delta position comes from the first key figure styled EKQ (or GKR); if there is
            // none, or it has no DeltaPosition, the fixed names EKQAnstieg and GKRAnstieg are
            // used.
            var ekq = kz.FirstOrDefault(x => x.RatingStyle == teldarel.data.RatingStyle.EKQ);
            m_ekq = t.SafeAccessorOf<double>(ekq?.DeltaPosition ?? "EKQAnstieg");
            var gkr = kz.FirstOrDefault(x => x.RatingStyle == teldarel.data.RatingStyle.GKR);
            m_gkr = t.SafeAccessorOf<double>(gkr?.DeltaPosition ?? "GKRAnstieg");
            m_initialized = true;
            m_template = t;
        }


        /// <summary>
        /// Previous year's other revenue reserves plus the part of last year's net income not paid
        /// out, never reducing them. Example: reserves 500, net income 100, payout ratio 0.4 gives
        /// 500 + 60 = 560; with net income -50 the Max yields 0 and the result stays 500. The
        /// payout ratio is taken from the previous year when its template has that member,
        /// otherwise from the plan year; with no previous year the result is 0.
        /// </summary>
        public static double AndereGewinnruecklagen(PropertyProvider planjahr)
        {
            var rc1 = ((teldarel.data.Jahresabschluss)planjahr).Vorjahr;
            if (rc1 == null)
                return 0;
            var ag = rc1.Template.AccessorOf<double>("ausschuettungsquote");
            var ausschuettungsquote = ag == null ? planjahr["ausschuettungsquote"] : ag[rc1];
            return rc1["andereGewinnruecklagen"] + Math.Max(0, (rc1["Jahresueberschuss"] * (1.0 - ausschuettungsquote)));
        }

        /// <summary>
        /// The clone keeps only the constants index; it is not initialized and needs its own
        /// Initialize call.
        /// </summary>
        Evdavik.Properties.InitializedExternalFunction InitializedExternalFunction.Clone()
        {
            return new FinanzratingFunction(m_kennzahlenindex);
        }

        /// <summary>
        /// Yields the key figure's member, then its delta member. When any figure in the set has a
        /// non-normal style, the delta follows the style and the method stops there; otherwise it
        /// follows the member name. Example: member GKR_ROCE in a set with only normal styles
        /// yields GKR_ROCE and GKRAnstieg.
        /// </summary>
        private IEnumerable<string> DependsWithDelta(teldarel.data.RatingKennzahl kz, bool WithStyle)
        {
            if (kz?.member != null)
                yield return kz?.member ?? "";
            if (WithStyle)
                switch (kz.RatingStyle)
                {
                    case teldarel.data.RatingStyle.EKQ: yield return kz?.DeltaPosition ?? "EKQAnstieg";yield break;
                    case teldarel.data.RatingStyle.GKR: yield return kz?.DeltaPosition ?? "GKRAnstieg"; yield break;
                    default: yield break;
                }
            switch (kz.member)
            {
                case EKQ: yield return "EKQAnstieg"; break;
                case GKR: yield return "GKRAnstieg"; break;
            }
        }
        public const string EKQ = "eigenkapitalquotewirtschaftlichbereinigt";
        public const string GKR = "GKR_ROCE";

        public Dependency[] DependsFrom()
        {
            var konstanten = rconstants.constants[m_kennzahlenindex].kennzahlen;
            // One styled figure switches the whole set to style-based delta dependencies.
            var withstyle = konstanten.Any(x => x.RatingStyle != teldarel.data.RatingStyle.normal);
            var arr = konstanten
                .SelectMany(x => DependsWithDelta(x, withstyle))
                .Select(x => new Dependency(x))
                .ToArray();
            return arr;
        }


        /// <summary>
        /// Catalog key under which the rating constants are stored; it matches the ConfigFile
        /// attribute on the class.
        /// </summary>
        private static Evdavik.Key<Cat, teldarel.data.RatingConstants> mykatalog = new Evdavik.Key<Evdavik.Cat, teldarel.data.RatingConstants>("TELDAREL.RConst");


#pragma warning disable CA1720 // Unnötige Typname in Bezeichnern
        /// <summary>
        /// Registers the factories on TemplateLoader; as a static constructor this runs only when
        /// the class is first touched, before any instance or static member is used.
        /// </summary>
        static FinanzratingFunction()
#pragma warning restore CA1720 // Unnötige Typname in Bezeichnern
        {
            TemplateLoader.CreateFinanzratingFunction = index => new FinanzratingFunction(index);
            TemplateLoader.CreateAndereGewinnruecklagen = () => new PropertyDelegateTemplate.ExternalFunction(AndereGewinnruecklagen);
        }

        private static teldarel.data.RatingConstants _rconst;
        [Obsolete]
        public static teldarel.data.RatingConstants rconstants
        {
            get
            {
                // Lazily loads the shared constants. A null catalog result is not cached, so the
                // next access tries again; a failed selfcheck shows the message and clears the
                // cache, so the getter returns null.
                if (_rconst == null)
                {
                    var c = Evdavik.Central.Instance;
                    _rconst = Evdavik.Services._CentralServices.Catalog(c).Get<teldarel.data.RatingConstants>(mykatalog);
                    if (_rconst == null)
                        return null;
                    var test = _rconst.selfcheck();
                    if (test != "")
                    {
                        MessageBox.Show($"rconst{test}\r\n");
                        _rconst = null;
                    }
                }
                return _rconst;
            }
        }

        /// <summary>
        /// Key figures after the fkr filter; these drive the rating curves and the mean rating.
        /// </summary>
        private teldarel.data.RatingKennzahl[] fkrkz
        { 
            get
            {
                // fkr uses the filtered constants, while fkrkzRaw uses the raw list; both throw
                // when the constants are missing.
                var kz = rconstants?.fkr(m_kennzahlenindex).kennzahlen;
                if (kz == null) throw new InvalidProgramException("RatingConstants fehlen für Finanzrating");
                return kz;
            }
        }

        private teldarel.data.RatingKennzahl[] fkrkzRaw
        {
            get
            {
                var kz = rconstants?.constants[m_kennzahlenindex].kennzahlen;
                if (kz == null) throw new InvalidProgramException("RatingConstants fehlen für Finanzrating");
                return kz;
            }
        }
        #endregion

        public PropertyValueTemplate.ConstResult IsConst()
        {
            return PropertyValueTemplate.ConstResult.NotConst;
        }

        /// <summary>
        /// Rating of the simulation's conditional means for a year and alternative. Returns NaN
        /// when there is no simulation or any key figure lacks a conditional mean, and 0 when the
        /// constants are not available; with deltas enabled a zero delta is passed.
        /// </summary>
        public static double MWFinanzrating(Evdavik.Sim.Findings sim, int year,int alternative)
        {
            if (sim == null) return double.NaN;
            var rconst = teldarel.MJPlanung.FinanzratingFunction.rconstants?.fkr();
            if (rconst != null)
            {
                var mean = new double[rconst.kennzahlen.Length + 1];
                for (int i = 0; i < rconst.kennzahlen.Length; i++)
                {
                    var s = sim.Result[rconst.kennzahlen[i].member, year, alternative];
                    if (s?.conditionalmw == null)
                        return double.NaN;
                    mean[i] = (double)s.conditionalmw;
                }
                return teldarel.data.Finanzen.Rating(mean, rconst, teldarel.data.GewichteFinanzrating.CurrentInstance.Smooth, teldarel.data.GewichteFinanzrating.CurrentInstance.WithDelta ? new teldarel.data.DeltaParam(0, 0) : null);
            }
            return 0;
        }

        public string ToCodeString(CodeGeneratorArguments cga)
        {
            // The equity ratio and ROCE are registered as previous-period calls so the generated
            // code can read their prior-year values.
            cga.PrevPeriodCall.Register(EKQ);
            cga.PrevPeriodCall.Register(GKR);
            // The generated lines are prefixed with a declaration of the temporary variable they
            // use and joined with CRLF.
            return string.Join("\r\n",
                    new string[] { "double temp;" }.Concat(teldarel.data.Finanzen.RatingCodeString(cga, m_rating,teldarel.data.GewichteFinanzrating.CurrentInstance.WithDelta,teldarel.data.GewichteFinanzrating.CurrentInstance.Smooth)));
        }

        public bool IsIndependent => false;
    }

    /// <summary>The default probability of the year's financial rating (function="FinanzratingPD"): the options' rfaktor times the rating to the power rpotenz (BaseRatingData.R15_To_P).</summary>
    public class FinanzratingPDFunction : InitializedExternalFunction
    {
        IPropertyAccessor<double> m_rating;

        double InitializedExternalFunction.ExternalFunction(PropertyProvider j)
        {
            // The bound rating value is narrowed to float before conversion.
            return teldarel.rating.BaseRatingData.R15_To_P((float)m_rating[j]);
        }

        void InitializedExternalFunction.Initialize(ProviderTemplate t)
        {
            // Reads the rating computed under the member name Finanzrating, which is also the only
            // reported dependency.
            m_rating = t.SafeAccessorOf<double>("Finanzrating");
        }

        InitializedExternalFunction InitializedExternalFunction.Clone()
        {
            return new FinanzratingPDFunction();
        }

        public Dependency[] DependsFrom()
        {
            return new[] { new Dependency("Finanzrating") };
        }

        public PropertyValueTemplate.ConstResult IsConst()
        {
            return PropertyValueTemplate.ConstResult.NotConst;
        }

        public IComplexPropertySource CreateProperty(object custom)
        {
            throw new NotSupportedException();
        }

        public bool IsIndependent => false;
    }
}

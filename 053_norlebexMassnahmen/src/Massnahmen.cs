using Evdavik;
using Evdavik.Aggr;
using Evdavik.Algebra;
using Evdavik.Properties;
using teldarel.data;

namespace norlebex.Massnahmen
{
    /// <summary>
    /// Mischt die im Massnahmeinventar enthaltenen Massnahmekosten für die
    /// vorliegende Mischung und bucht deren Restkosten in das Jahr.
    /// </summary>
    public class MassnahmenModificationRestkosten : IPeriodModification, IMixable
    {
        Massnahme m;                    // Massnahme, die in der Mischung hervorgehen soll
        Massnahmeinventar mi;           // für allgemeine Zugriffe in Abhängigkeit von der Mischung
        private Mix m_mix;              // Mischung, die vorliegt
        int m_year;                     // Jahr, für das die Summenmassnahmen vorliegen
        
        /// Konstruktor für eine Mischung mit Massnahmeinventarzugriff
        public MassnahmenModificationRestkosten(Massnahmeinventar mi, Mix Mix)
        {
            this.mi = mi;
            // This must be set before Mixe is assigned below, because that setter reads m_year.
            m_year = 0;
            this.Mixe = Mix;
        }

        /// Nichts zu modifizieren
        public bool IsEmpty()
        {
            return m.IsEmpty;
        }

        /// Mischung wird verändert
        public Mix Mixe
        {
            get
            { return m_mix; }
            set {
                m_mix = value;
                // The summed measure is recomputed on every assignment, so m always belongs to the
                // current mix. The constructor relies on this to set m before IsEmpty is called.
                m = mi.QuotenSumme(m_year, value);
            }
        }

        /// <summary>
        /// Nimmt den gesamten Kontext entgegen; damit kann die Modifikation
        /// finden, in welcher Mischung sie vorliegt.
        /// </summary>
        public void Restkosten(PropertyProvider j, ModificationContext context)
        {
            if (context.ContainsKey(ML.Mix.ID))
            {
                // A mix in the context replaces the one given at construction, and m is recomputed
                // through the setter.
                Mixe = context.Get<teldarel.data.Mix>(ML.Mix);
            }
            // Nothing is booked unless the summed measure belongs to the current mix.
            if (m.IsInMix(m_mix))
            {
                // The extraordinary result is booked directly only when its template is writeable.
                // Otherwise the cost is split by sign into income or expense.
                if (j.Template.GetTemplate(Positionen.aoErgebnis).Writeable)
                {
                    // The sign rule: a positive residual cost lowers the extraordinary result, and
                    // a negative one raises it.
                    j[Positionen.aoErgebnis] -= m.Restkosten;
                }
                else if( m.Restkosten < 0.0)
                {
                    // Restkosten is negative here, so subtracting it raises the income by its
                    // absolute value. For example, -50 turns 200 into 250.
                    j[Positionen.aoertraege] -= m.Restkosten;
                }
                else
                {
                    j[Positionen.aoaufwendungen] += m.Restkosten;
                }
            }
        }

        /// <summary>
        /// The explicit interface call only forwards to Restkosten, so the year and the context
        /// pass through unchanged.
        /// </summary>
        void IPeriodModification.Apply(PropertyProvider year, ModificationContext context)
        {
            this.Restkosten(year, context);
        }
    }
    
    internal static class Positionen
    {
        public static IDType<Prop> verbindlichkeitenBanken = "verbindlichkeitenBanken";
        public static IDType<Prop> liquideMittel           = "liquideMittel";
        public static IDType<Prop> zinsaufwendungen        = "zinsaufwendungen";
        public static IDType<Prop> verzinslicheVerbindlichkeiten = "verzinslicheVerbindlichkeiten";
        public static IDType<Prop> zinsaufwendungenDispo   = "zinsaufwendungenDispo";
        public static IDType<Prop> sachanlagen             = "sachanlagen";
        public static IDType<Prop> abschreibungenIM        = "abschreibungenIM";
        public static IDType<Prop> abschreibungen          = "abschreibungen";
        public static IDType<Prop> gezKapital              = "gezKapital";
        public static IDType<Prop> eigenkapital            = "eigenkapital";
        public static IDType<Prop> aoErgebnis              = "aoErgebnis";
        public static IDType<Prop> aoertraege              = "aoertraege";
        public static IDType<Prop> aoaufwendungen          = "aoaufwendungen";
    }

    public interface JAAusgleich
    {
        void Ausgleich(PropertyProvider p);
        double fkzins { get; set; }
    }
}

/*
 * Provides two JARelation variants for non-dispo liabilities and interest. FixedJARelation returns
 * constants given to its constructor and claims nothing, while FixedJARelationBA reads external
 * liabilities from the annual statement's property of that name, claims it with transfer, and
 * reports zero for both fixed amounts.
 */
using System.Globalization;
using teldarel.data;
using Evdavik.Properties;

namespace norlebex.KreditSpiegel
{
    public class FixedJARelation:JARelation
    {
        private double m_FestVerbindlichkeiten;
        private double m_FestZinsaufwand;

        public FixedJARelation(double FestZinsaufwand,double FestVerbindlichkeiten)
        {
            m_FestZinsaufwand=FestZinsaufwand;
            m_FestVerbindlichkeiten=FestVerbindlichkeiten;
        }

        public override string NonDispoVerbindlichkeitenExternFormula()
        {
            // Invariant culture keeps a decimal point regardless of locale, e.g. 1234.5 becomes
            // "1234.5".
            return m_FestVerbindlichkeiten.ToString(NumberFormatInfo.InvariantInfo);
        }

        public override void ClaimNDVE(Evdavik.Properties.EffectedPositions ep)
        {
        }

        public override double NonDispoVerbindlichkeiten
        {
            get { return m_FestVerbindlichkeiten; }
        }

        public override double NonDispoZinsaufwand
        {
            get { return m_FestZinsaufwand; }
        }
    }

    public class FixedJARelationBA : JARelation
    {
        public FixedJARelationBA()
        { }

        public override double NonDispoVerbindlichkeitenExtern(Jahresabschluss j)
        {
            // The cast requires the statement to be a PropertyProvider; any other type throws
            // InvalidCastException.
            return ((PropertyProvider)j)["NonDispoVerbindlichkeitenExtern"];
        }

        public override string NonDispoVerbindlichkeitenExternFormula()
        {
            return "NonDispoVerbindlichkeitenExtern";
        }

        public override void ClaimNDVE(Evdavik.Properties.EffectedPositions ep)
        {
            ep.Add("NonDispoVerbindlichkeitenExtern", op.transfer);
        }

        public override double NonDispoVerbindlichkeiten
        {
            get { return 0; }
        }

        public override double NonDispoZinsaufwand
        {
            get { return 0; }
        }
    }
}

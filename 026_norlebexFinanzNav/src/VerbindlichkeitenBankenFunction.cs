/*
 * Computes bank liabilities for a plan year by iterating between dispo interest expense and
 * interest income on liquid funds until the two settle. SetDocument binds the actual annual
 * accounts, the credit inventory and the factor inventory from the document. Initialize binds
 * property accessors on the provider template. ExternalFunction then writes zinsertraegeLiMi and
 * zinsaufwendungenDispo into the provider and returns verbindlichkeitenBanken0. Clone copies the
 * object and rebinds the copy to the same document.
 */
using System;
using System.Collections.Generic;
using Evdavik.Properties;
using Evdavik.Compiler;
using Evdavik.Algebra;
using Evdavik.Documents;
using teldarel.data;
using norlebex.Risikofaktor;
using norlebex.KreditSpiegel;



namespace norlebex.FinanzNav
{
    public class VerbindlichkeitenBankenFunction : 
        InitializedExternalFunction , 
        IComplexPropertyCreator, ISetDocument
    {
        #region IComplexPropertyCreator Members

        public IComplexPropertySource CreateProperty(object custom)
        {
            throw new NotImplementedException();
        }

        #endregion
        #region IDependentFromTemplate Members

        public Dependency[] DependsFrom()
        {
            List<Dependency> deps = new List<Dependency>();
            deps.Add(new Dependency("zinsaufwendungenDispo"));
            deps.Add(new Dependency("verbindlichkeitenBanken0"));
            deps.Add(new Dependency("zinsertraegeLiMi"));
            deps.Add(new Dependency("liquideMittel"));
            return null;
        }
        #endregion

        public double ExternalFunction(Evdavik.Properties.PropertyProvider p)
        {
            // Before SetDocument has run, m_Jae is null and the function yields 0.
            if (m_Jae == null)
                return 0.0;

            // yearOffset counts the steps back from p until its predecessor is the last actual
            // year, so the first plan year after the actuals gets offset 0 and the year after that
            // gets 1.
            System.DateTime firstDate = m_Jae.Content.letzter().enddate;
            Jahresabschluss ps = (Jahresabschluss)p;
            int yearOffset = 0;
            while (!ps.Vorjahr.enddate.Equals(firstDate))
            {
                yearOffset++;
                ps = ps.Vorjahr;
            }

            norlebex.KreditSpiegel.OnlyDispoZinsaufwandPlanung zaPlan = new OnlyDispoZinsaufwandPlanung(
                (Jahresabschluss)p, m_kreditinventar.Content, m_faktoreninventar.Content, yearOffset);

            double formerZa = p[this.m_zinsaufwendungenDispo];
            // Runs at most 11 passes. Each pass recomputes interest income from the current
            // balances, then recomputes the dispo interest expense, which depends on it.
            for (int i = 0; i <= 10; i++)
            {   
                // The base is liquid funds minus the non-positive part of
                // verbindlichkeitenBanken0: with 100 in liquid funds and liabilities of -20 the
                // base is 120, and with liabilities of +20 it stays 100.
                p[this.m_zinsertraegeLiMi] = (p[this.m_liquideMittel] -
                    (Math.Min(p[this.m_verbindlichkeitenBanken0], 0.0))) * m_faktoreninventar.Content.CurrentSzenario[RFSetup.Configuration.LiMiZinsertrag.zinssatz].Erwartungswert(yearOffset);
                double nzi = zaPlan.Compute();
                // If the new expense equals the old one exactly, the loop stops without writing
                // anything, because the stored value is already correct.
                if (formerZa == nzi)
                    break;

                p[this.m_zinsaufwendungenDispo] = nzi;
                // Stops once the relative change is under 0.1%: going from 1000 to 1000.5 gives
                // |1000/1000.5 - 1| ≈ 0.0005. The check is skipped when nzi is 0, which avoids a
                // division by zero.
                if (nzi != 0 && Math.Abs(formerZa / nzi - 1) < 0.001)
                    break;

                formerZa = nzi;
            }

            return p[this.m_verbindlichkeitenBanken0];
        }

        protected IDocument m_doc;
        protected FastWrap<teldarel.data.Jahresabschluesse> m_Jae;

        protected Evdavik.Properties.IPropertyAccessor<double> m_zinsaufwendungenDispo;
        protected Evdavik.Properties.IPropertyAccessor<double> m_verbindlichkeitenBanken0;
        protected Evdavik.Properties.IPropertyAccessor<double> m_zinsertraegeLiMi;
        protected Evdavik.Properties.IPropertyAccessor<double> m_liquideMittel;

        protected FastWrap<Kreditinventar> m_kreditinventar;
        protected FastWrap<Faktoreninventar> m_faktoreninventar;

        public InitializedExternalFunction Clone()
        {
            VerbindlichkeitenBankenFunction clone = (VerbindlichkeitenBankenFunction)this.MemberwiseClone();
            // MemberwiseClone only copies the document wrappers, so SetDocument fetches them again
            // for the clone from the same document.
            if (m_doc != null) clone.SetDocument(m_doc);
            return clone;
        }

        public void Initialize(ProviderTemplate t)
        {
                this.m_zinsaufwendungenDispo = t.SafeAccessorOf<double>("zinsaufwendungenDispo");
                this.m_verbindlichkeitenBanken0 = t.SafeAccessorOf<double>("verbindlichkeitenBanken0");
                this.m_zinsertraegeLiMi = t.SafeAccessorOf<double>("zinsertraegeLiMi");
                this.m_liquideMittel = t.SafeAccessorOf<double>("liquideMittel");
         }

        #region IConstableFunction Members

        public PropertyValueTemplate.ConstResult IsConst()
        {
            // Reported as mutable, so the result is never treated as a constant.
            return PropertyValueTemplate.ConstResult.Mutable;
        }

        #endregion

        public void SetDocument(IDocument doc)
        {
            this.m_doc = doc;
            m_Jae = JA.ISTJAHRESABSCHLUESSE.Wrap(doc);
            m_kreditinventar = KS.Kredite.Wrap(doc);
            m_faktoreninventar = RF.RFI.Wrap(doc);
        }

        public bool IsIndependent
        {
            get { return false; }
        }
    }
}

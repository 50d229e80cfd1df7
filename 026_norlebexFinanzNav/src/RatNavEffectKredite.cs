/*
 * Builds the credit objects for the finance navigator's credit effect. The constructor sets a
 * translated name, CreateKredit picks the credit kind for each base credit, and Claim widens the
 * set of positions the module touches.
 */
using norlebex.Risikofaktor;
using norlebex.KreditSpiegel;
using static norlebex.KreditSpiegel.KreditDoc;

namespace norlebex.FinanzNav
{
    public class RatNavEffectKredite : EffectKredite
    {
        public RatNavEffectKredite(IThreadedFaktoreninventar faktoren)
            : base(faktoren) 
        {
            this.Name = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["VC.FinanzNavigatorKrediteMitAufteilung"];
        }

        override public EffectKredite.XKredit CreateKredit(BaseKredit bk, KreditInitializer ini)
        {
            // This check comes first, so a liability credit whose first phase is a bond phase
            // still becomes an Anleihe. bk needs at least one phase, or the index throws.
            if (bk.Phasen[0] is PhaseAnleihe)
                return new EffectKredite.Anleihe(bk.bezeichnung, bk.waehrung, ini);

            if (bk.Haftungskredit)
                return new HaftungsKredit(bk.bezeichnung, bk.waehrung, ini);
        
            return new Kredit(bk.bezeichnung, bk.waehrung, ini);
        }

        override public void Claim(Evdavik.Properties.EffectedPositions ep)
        {
            base.Claim(ep);
            // Claims the interest expense outside the credit line with op.None, on top of the
            // positions the base module claims.
            ep.Add("zinsaufwendungenNonDispo", Evdavik.Properties.op.None);
        }
    }
}

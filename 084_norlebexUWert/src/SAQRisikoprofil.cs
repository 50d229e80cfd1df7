// using norlebex.uprofil.data;
using Evdavik.Documents;
using Evdavik.Sim;

namespace norlebex.UWert
{
    /// <summary>
    /// Auswirkungen von (dynamischen) Massnahmen
    /// </summary>
    public class SAQRisikoprofil : SAQ
    {
        public SAQRisikoprofil(UnternehmenswertParameter u, IDocument doc)
            : base(u, doc)
        {
        }

        // Ersparnis Akzeptanzabschlag
        public double SEAbschlag(
            Result zahlung,
            int year)
        {
            // Multiplies the diversified loss from Verlust by the risk price that marktRisiko
            // gives for this year.
            return Verlust(zahlung) * marktRisiko.Risikopreis(year);
        }

        // Risiko der Zahlung (z.B. Verkaufspreisrisiko)
        public double Verlust(Result zahlung)
        {
            // The risk measure is built anew on every call from the type set in u.Risikomass.
            IRisikomass risikomass = Risikomass.CreateRisikomass(u.Risikomass);
            // Scales the risk amount at level u.Niveau by the undiversified share, e.g. factor
            // 0.25 keeps 75 percent and factor 1 yields zero.
            return
                risikomass.Risikomenge(zahlung, u.Niveau)
                * (1 - u.Diversifikationsfaktor);
        }
    }
}

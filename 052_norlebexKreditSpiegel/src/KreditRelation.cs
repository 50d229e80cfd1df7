/*
 * Default names of the bank-liability and bond positions; the fields are public and can be
 * reassigned.
 */
namespace norlebex.KreditSpiegel
{
    public class KreditRelation
    {
        public string langfristig = "langfristigeBankverbindlichkeiten";
        public string kurzfristig = "kurzfristigeBankverbindlichkeiten";
        public string haftungskredit = "verbindlichkeitenBankenHaftung";
        public string anleihen = "langfristigeAnleihen";
    }
}

/*
 * Pairs a menu title with a factory that builds a new instrument for a given credit;
 * CreateInstrumenteMenu fills these and MenuKreditInstrumente shows them.
 */
using teldarel.data;

namespace norlebex.KreditSpiegel
{
    public class MenuInstrument
    {
        public delegate BaseInstrument InstrumentCreateFunction(BaseKredit kredit);
			
        public MenuInstrument.InstrumentCreateFunction creator;
        public string title;
        public MenuInstrument(string title, InstrumentCreateFunction creator)
        {
            this.title = title;
            this.creator = creator;
        }
    } // MenuInstrument
}

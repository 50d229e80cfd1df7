/*
 * Pairs a menu title with a factory that takes no argument and builds a new credit;
 * CreateKreditMenu fills these and MenuKredite shows them.
 */
using teldarel.data;

namespace norlebex.KreditSpiegel
{
    public class MenuKredit
    {
        public delegate BaseKredit KreditCreateFunction();
			
        public MenuKredit.KreditCreateFunction creator;
        public string title;
        public MenuKredit(string title, KreditCreateFunction creator)
        {
            this.title = title;
            this.creator = creator;
        }
    } // MenuKredit
}

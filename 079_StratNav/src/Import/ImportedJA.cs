/*
 * Holds one imported Jahresabschluss together with a name and two double values, aq and wachstum.
 */
using teldarel.data;
using Evdavik.BasicApp;
using Evdavik.Basics;
using Evdavik.Documents;
using System.Windows.Forms;

namespace StratNav.Import
{
    public class ImportedJA
    {
        public Jahresabschluss ja { get; set; }
        public string name { get; set; }

        public double aq { get; set; }
        public double wachstum { get; set; }
    }
}

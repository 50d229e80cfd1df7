// The simulator of the annual-statement frames with abort conditions (base of 084 UWertSplitted,
// 077): the standard SimBase2 loop; the abort conditions themselves are effects of the frame's AC
// component.
using Evdavik.Sim;

namespace Evdavik.Aggr
{
    public class ACJahresabschluss : SimBase2
    {
        public ACJahresabschluss(SimSetup setup) : base(setup) { }
    }
}

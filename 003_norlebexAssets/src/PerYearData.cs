/*
 * Per-period settings of a position: beta and the two NRG shares. Beta starts at 1, and the shares
 * start at 0.
 */
using Evdavik;
using Evdavik.Framework;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.Sim;
//using Evdavik.SimBody;
using System.CodeDom.Compiler;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.Assets
{
    public class PerYearData
    {
        public double Beta { get; set; } 
        public double NRGAnteilPreis { get; set; } 
        public double NRGAnteilCUR { get; set; }

        public PerYearData()
        {
            Beta = 1;
        }
    }
}

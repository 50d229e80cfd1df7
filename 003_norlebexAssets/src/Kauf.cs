/*
 * Holds a single purchase of a position: its date, market value, AHK and nominal amount.
 */
using Evdavik;
using Evdavik.Framework;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.Sim;
//using Evdavik.SimBody;
using System;
using System.CodeDom.Compiler;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.Assets
{
    public class Kauf
    {
        public DateTime Datum { get; set; }
        public double Marktwert { get; set; }
        public double AHK { get; set; }
        public double Nominal { get; set; }
        public Kauf()
        {
            // New purchases are dated with the current local time.
            Datum = DateTime.Now;
        }
    }
}

/*
 * Groups units under one building and holds a weighted draw over simulation prototypes. Create
 * must return true before Draw or prototypes are used, since both read the drawer it sets.
 * MarketPrices later reads prototypes to fill MarcetPrice. Clone is a shallow copy that gets its
 * own list of cloned units.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace norlebex.Immo.Simulation
{
    [DebuggerDisplay("Compound {id}")]
    public class Compound
    {
        public readonly string id;
        public List<Unit> units;
        public readonly Building Building;
        /// <summary>
        /// Drawer set by Create. It is random for several prototypes and constant for exactly one,
        /// and stays null until Create returns true.
        /// </summary>
        DrawPrototype discr;

        public MarketPrices.MarcetPrice[] MarcetPrice;

        public Compound(string id, Building Building)
        {
            this.units = new List<Unit>();
            this.id = id;
            this.Building = Building;
        }
        /// <summary>
        /// The clone gets its own units list holding clones of this compound's units.
        /// </summary>
        public Compound Clone()
        {
            var c = (Compound)MemberwiseClone();
            c.units = new List<Unit>(units.Count);
            for (int i = 0, m = units.Count; i < m; i++)
                c.units.Add(units[i].Clone());
            return c;
        }

        public DrawPrototype.Prototype[] prototypes { get { return discr.Prototypes; } }

        public SimPrototype Draw()
        {
            return discr.Draw();
        }
        public bool Create(Dictionary<string, SimPrototype> ptypes, OpportunityList ol, StringIndex kou)
        {
            if (ol == null || ol.Count <= 0)
                return false;
            // Weights are normalized by the sum over all entries, so weights 3 and 1 give shares
            // 0.75 and 0.25. Entries with zero or negative weight are dropped afterwards. A
            // prototype name missing from ptypes throws KeyNotFoundException.
            var weightsum = ol.Sum(x => x.weight);
            var parr = ol
                .Where(x => x.weight > 0d)
                .Select(x => new DrawPrototype.Prototype(ptypes[x.prototype], x.weight / weightsum, kou))
                .ToArray();
            if (parr.Length == 0)
                return false;
            if (parr.Length > 1)
                discr = new RndPrototype(Evdavik.Central.Instance.Get<Evdavik.Destiny.Randomizer>(Evdavik.Destiny.Randomizer.Key).GetDefaultGenerator(), parr);
            else
                discr = new ConstantPrototype(parr[0].p, kou);
            return true;
        }
    }
}

using System;
using System.Collections.ObjectModel;
using Evdavik.Properties;

namespace norlebex.Risiken
{
    /// <summary>Fixed values of one random source (dispenser) per year, set by the user in the dispenser form.</summary>
    [Serializable]
    public class Vote
    {
        public string Name { get; set; }
        public double[] values = new double[0];

        /// <summary>Makes room for the given number of years, keeping the values set.</summary>
        public void PrepareYears(int years)
        {
            if (values == null) values = new double[years];
            else if (values.Length < years) Array.Resize(ref values, years);
        }
    }

    [Serializable]
    public class VoteCollection : KeyedCollection<string, Vote>
    {
        protected override string GetKeyForItem(Vote item) => item.Name;
    }

    /// <summary>
    /// The fixed random numbers of a document ("Evdavik.Dispenser"): sources named here take their
    /// value per period (DestinyVoted); AutoDraw fills them from a drawn run.
    /// </summary>
    [Serializable]
    public class Voting
    {
        public bool AutoDraw { get; set; }
        public VoteCollection votes { get; set; } = new VoteCollection();
    }

    /// <summary>A position offered as stop condition: its name and label.</summary>
    public class SupportedResult
    {
        public SupportedResult(string name, string label) { this.name = name; this.label = label; }
        public string name { get; }
        public string label { get; }
    }

    public enum ConditionOperator
    {
        Equal, Greater, Smaller,
        // names of the dispenser form
        Equals = Equal, GreaterThan = Greater, LessThan = Smaller
    }

    /// <summary>A condition on the values of one simulated period.</summary>
    public abstract class CCondition
    {
        public abstract bool Check(PropertyProvider p);
    }
}

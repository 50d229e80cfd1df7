/*
 * Pairs a time series with its definition and makes sure both exist and share an ID.
 */
using Evdavik;
using System;
using Evdavik.Basics;
using static Evdavik.Central;
using Evdavik.Destiny;
// using Evdavik.Summary;

namespace Evdavik.TimeSeries
{
    public class TSWithDef
    {
        public readonly ITSDef Def;
        public readonly Risikofaktor TimeSeries;

        public string ID => Def.ID;

        public TSWithDef(ITSDef def, Risikofaktor ts)
        {
            Def = def ?? throw new ArgumentNullException();
            TimeSeries = ts ?? throw new ArgumentNullException();
            // Uses an ordinal, case-sensitive comparison, unlike Assortment's key lookup.
            if (Def.ID != TimeSeries.id)
                throw new InvalidOperationException("ID's " + Def.ID + " and " + TimeSeries.id + " don't match");
        }
    }

}

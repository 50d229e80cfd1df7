/*
 * Adds group queries to ITSDefinitions. Group filters All by each definition's group with a
 * case-insensitive ordinal comparison, and the four named helpers and the two Is checks only fix
 * the group string.
 */
using Evdavik.Algebra;
using Evdavik.Destiny;
using Evdavik.Sim;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.TimeSeries.Data
{
    public static class ITSExtension
    {
        public static IEnumerable<ITSDef> Group(this ITSDefinitions its, string key)
        {
            // The Where is deferred, so the filter runs again on every enumeration; a group
            // "Equity" matches the key "equity".
            return its.All.Where(x => string.Equals(x.group, key, StringComparison.OrdinalIgnoreCase));
        }

        public static IEnumerable<ITSDef> equities(this ITSDefinitions its) => its.Group("equity");
        public static IEnumerable<ITSDef> commodities(this ITSDefinitions its) => its.Group("commodity");
        public static IEnumerable<ITSDef> interests(this ITSDefinitions its) => its.Group("interest");
        public static IEnumerable<ITSDef> currencies(this ITSDefinitions its) => its.Group("currency");

        public static bool HasGroup(this ITSDefinitions its, string rfid, string group)
        {
            // If the indexer returns null, group is null and never matches a non-null group.
            // Whether an unknown rfid gives null or throws depends on the indexer;
            // RFSysDefinitions throws KeyNotFoundException.
            return StringComparer.OrdinalIgnoreCase.Equals(group, its[rfid]?.group);
        }

        public static bool IsInterest(this ITSDefinitions its, string rfid) => its.HasGroup(rfid, "interest");
        public static bool IsCurrency(this ITSDefinitions its, string rfid) => its.HasGroup(rfid, "currency");
    }
}

/*
 * Pairs a deferred boolean check with the NegativeResultReason attached to it. IsValid evaluates
 * the check anew on each call, so any captured state is read at that moment.
 */
using System;
using System.Collections.Generic;

namespace SolroTo.Licensing.Client.License.RuleEngine
{
    public class Rule
    {
        public Func<bool> Condition { get; }
        public NegativeResultReason Reason { get; }

        public Rule(Func<bool> condition, NegativeResultReason reason)
        {
            Condition = condition;
            Reason = reason;
        }

        public bool IsValid()
        {
            return Condition();
        }
        public static IEnumerable<Rule> CreateRuleSet()
        {
            return new List<Rule>();
        }
    }
}

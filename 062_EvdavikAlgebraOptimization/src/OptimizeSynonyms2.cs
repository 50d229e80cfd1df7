/*
 * Static optimization passes over a TemplateAnalysis2, each fitting OptimizeDelegate and returning
 * how many properties it changed. Each pass hands a collection of property analyses and a
 * per-property predicate to Iterate, which counts the true results. Passes over UsedExecutable
 * take a ToList snapshot first, so changes a pass makes to the analysis do not disturb the
 * enumeration. FindUnusedMembers repeats its removal round until one round removes nothing.
 */
using Evdavik.Algebra.Formatter;
using Evdavik.Compiler;
using Evdavik.Properties;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Algebra.Optimization
{
    public static class OptimizeSynonyms2
    {
        /// <summary>
        /// Shared shape of every pass; the result is the number of properties the pass changed, and
        /// several passes never read auth.
        /// </summary>
        public delegate int OptimizeDelegate(TemplateAnalysis2 ta, Authorities auth);


        /// <summary>
        /// Counts the items for which func returns true, so an empty list yields 0. An exception
        /// from func is rethrown as InvalidOperationException with the property name as its message
        /// and the original as inner exception, which identifies the failing property.
        /// </summary>
        internal static int Iterate(IEnumerable<PropertyAnalysis2> list, Func<PropertyAnalysis2, bool> func)
        {
            int ret = 0;
            foreach (PropertyAnalysis2 pa in list)
            {
                try
                {
                    if (func(pa))
                        ret++;
                }
                catch (Exception ex)
                {
                    throw new InvalidOperationException(pa.name, ex);
                }
            }
            return ret;
        }

        public static int FindSynonyms(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.UsedExecutable.ToList(), x => (x.Item as ExecutableItem).FindSynonyms(x));
        }

        public static int InlineShort(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.UsedExecutable.ToList(), x => (x.Item as ExecutableItem).InlineShort(x));
        }

        public static int InlineConst(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.UsedExecutable.ToList(), x => (x.Item as ExecutableItem).InlineConst(x));
        }

        public static int InlineSelfReferringPredecessor(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.UsedExecutable.ToList(), x => (x.Item as ExecutableItem).SelfReferringPredecessor(x));
        }

        public static int InlineVersionTest(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.UsedExecutable.ToList(), x => (x.Item as ExecutableItem).InlineVersionTest(x,ta));
        }

        public static int InlineParamaterToRelation(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.UsedExecutable.ToList(), x => (x.Item as ExecutableItem).InlineParamaterToRelation(x, auth));
        }

        public static int InlineUniqueUse(TemplateAnalysis2 ta, Authorities auth)
        {
            // Unlike the passes above, this one calls into the analysis object itself rather than
            // its ExecutableItem.
            return Iterate(ta.UsedExecutable.ToList(), x => x.InlineUniqueUse());
        }


        public static int CheckUnnecessarySubTerms(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.Used, x => x.CheckUnnecessarySubTerms());
        }


        public static int CheckVolatile(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.Used, x => x.CheckVolatile());
        }

        public static int CheckVorjahr(TemplateAnalysis2 ta, Authorities auth)
        {
            return Iterate(ta.UsedExecutable, x => x.CheckVorjahr());
        }

        public static int CheckInitialConstant(TemplateAnalysis2 ta, Authorities auth)
        {
            // The Where filter keeps only DataItem properties, so the cast inside the predicate
            // does not yield null.
            return Iterate(ta.Used.Where(x => x.Item is DataItem), x => (x.Item as DataItem).CheckInitialConstant(auth, x));
        }

        // Filters all non-needed properties off, iterates
        public static int FindUnusedMembers(TemplateAnalysis2 ta, Authorities auth)
        {
            // Each round takes the properties that nothing needs, cuts their links to everything
            // they depend on, and drops their Member part. Cutting links can leave a dependency
            // with no remaining user, so another round follows. Example: B is unused and A feeds
            // only B; round 1 removes B, which empties A's BaseFor, round 2 removes A, round 3
            // finds 0 and the method returns 2.
            int ret = 0;
            int i;
            do
            {
                i = Iterate(ta.Used.Where(x => !x.NecessaryForSomebody).ToList(), x =>
                {
                    foreach (PropertyAnalysis2 dep in x.Item.DependsFrom.ToList())
                    {
                        // remove propertyanalysis2 of depending argument
                        dep.RemoveBaseForMe(x);
                    }
                    x.Ignore(UsedParts.Member, "Unused (M004)");
                    return true;
                });
                ret += i;
            }
            while (i > 0);
            return ret;
        }
    }
}

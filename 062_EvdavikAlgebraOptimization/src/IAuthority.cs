/*
 * Declares the contracts the optimizer works against: a source of executives and named initial
 * values that also records lock and unlock ranks, an observer that receives a TemplateAnalysis2
 * and builds effected positions, and a name-keyed parameter lookup.
 */
using System;
using System.Collections.Generic;
using Evdavik.Properties;

namespace Evdavik.Algebra.Optimization
{
    public interface IAuthority
    {
        IEnumerable<IExecutive> Executives();
        T InitialValue<T>(string name);
        bool HasInitialValue(string name);
        void AddLock(string name, int rank);
        void AddUnlock(string name, int rank);
    }

    public interface IObserver
    {
        TemplateAnalysis2 Analysis { set; }
        bool Notify { get; }
        EffectedPositions CreateEffectedPositions();
    }
    public interface IParameter
    {
        object ValueByName(string key);
    }
    [Flags]
    public enum PropertyJobs {
        Const = 1,
        Synonyms = 2,
        IsFormula = 4
    }
    [Flags]
    public enum UsedParts
    {
        None = 0,
        Member = 1,
        Predecessor = 2,
        Accessor =4,
        /// <summary>
        /// All combines Member, Predecessor and Accessor (1 | 2 | 4) but leaves Synonym out.
        /// </summary>
        All = 7,
        Synonym = 8,
    }
}

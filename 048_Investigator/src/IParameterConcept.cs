/*
 * Declares contracts for parameters and their lookup. An IScheme maps string keys to
 * ParameterConcept entries, and IParameter exposes its name, type and dependencies.
 */
using System.Collections.Generic;
using System;


namespace Investigator
{
    public interface IParameterSet
    {
        System.Collections.IEnumerable Values { get; }
        void Clear();
    }

    public interface IParameter
    {
        string name { get; }
        Type DataType { get; }
        IEnumerable<Dependency> DependsFrom();
    }

    public interface IScheme
    {
        IEnumerable<ParameterConcept> Parameters();
        ParameterConcept this[string key] { get; set; }
        bool Contains(string key);
        bool TryGetValue(string key, out ParameterConcept parameter);
    }

    /// <summary>
    /// The keyed set adds generic get and set methods, so each call picks the value type on top of
    /// the untyped Values enumeration.
    /// </summary>
    public interface IParameterSet<TKey> : IParameterSet
    {
        T get_ItemOf<T>(TKey key);
        void set_Item<T>(TKey key, T value);
    }
}

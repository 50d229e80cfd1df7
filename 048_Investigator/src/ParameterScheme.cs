/*
 * Describes named, typed parameters and keeps them in a case-insensitive name table.
 * ParameterConcept carries a name, label and runtime type. It compares by those three values,
 * supplies a default value and checks a value's exact type, while subclasses add ranges or
 * dependencies. ParameterScheme is the lookup that workflows and scheme builders fill through its
 * indexer, where assigning an existing name replaces the entry.
 */
using System;
using System.Collections.Generic;

namespace Investigator
{
    [System.Diagnostics.DebuggerDisplay("ParameterConcept = {name}")]
    public abstract class ParameterConcept : IParameter
    {
        /// <summary>
        /// Shared zero-length array returned when a concept has no dependencies, so callers can
        /// enumerate the result without a null check.
        /// </summary>
        public static Dependency[] emptyDependencies = new Dependency[0];
        public string name { get; set; }
        public Type DataType { get; set; }
        public string label;

        public ParameterConcept()
        {

        }
        public ParameterConcept(string name, Type dataType)
        {
            this.name = name;
            this.DataType = dataType;
        }

        public override bool Equals(object obj)
        {
            if (object.ReferenceEquals(this, obj))
            {
                return true;
            }
            var other = obj as ParameterConcept;
            if (other == null)
            {
                return false;
            }
            // Equality is by value: two distinct instances with the same name, label and type are
            // equal, and at this level a subclass instance can equal a base one.
            return this.name == other.name
                && this.label == other.label
                && this.DataType == other.DataType;
        }

        public virtual IEnumerable<Dependency> DependsFrom()
        {
            return emptyDependencies;
        }

        public virtual object CreateDefault()
        {
            // Value types get their zero value, e.g. typeof(double) yields a boxed 0.0; reference
            // types get null.
            if (DataType.IsValueType)
            { 
                return Activator.CreateInstance(DataType);
            }
            return null;
        }

        public virtual void Validate(object d)
        {
            // Only an exact type match passes: a derived type, or an int given for a double
            // parameter, throws.
            if (d.GetType() != this.DataType)
            {
                throw new InvalidOperationException(string.Format("Parameter type conflict {0}", this.name));
            }
        }
    }

    public class DoubleParameter : ParameterConcept
    {
        public double MinValue;
        public double MaxValue;
        public DoubleParameter()
        {
            // The defaults span the whole double range, so no bound applies until one is set.
            MinValue = double.MinValue;
            MaxValue = double.MaxValue;
        }

    }
    public class ParameterScheme : IScheme
    {
        private Dictionary<string, ParameterConcept> m_concepts;
        public ParameterScheme()
        {
            // Keys are case-insensitive, so "Speed" and "speed" address one entry.
            m_concepts = new Dictionary<string, ParameterConcept>(StringComparer.InvariantCultureIgnoreCase);
            var dt = this.GetType();
            var tc = Type.GetTypeCode(dt);
      
        }

        public System.Collections.Generic.IEnumerable<ParameterConcept> Parameters()
        {
            return m_concepts.Values;
        }

        #region Indexer

        public ParameterConcept this[string key]
        {
            get
            {
                // The getter throws KeyNotFoundException for an unknown name; use TryGetValue or
                // Contains to probe first.
                return m_concepts[key];
            }
            set
            {
                m_concepts[key] = value;
            }
        }

        #endregion

        #region IScheme Members

        public bool Contains(string key)
        {
            return m_concepts.ContainsKey(key);
        }

        public bool TryGetValue(string key, out ParameterConcept parameter)
        {
            return m_concepts.TryGetValue(key, out parameter);
        }
            
        #endregion
    }

}

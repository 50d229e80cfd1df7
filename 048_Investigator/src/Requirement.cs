/*
 * Defines a requirement: a parameter concept that also records where its value is expected to come
 * from, an optional group, allowed values and the names it depends on. Dependency is the immutable
 * name-and-group pair used for those links.
 */
using System;
using System.Collections.Generic;

namespace Investigator
{
    public class Requirement : ParameterConcept
    {
        public object[] rangeofvalues;
        public ExpectedSource source;
        private Dependency[] m_dependsFrom;
        public Dependency[] dependsFrom
        {
            get
            {
                // Never returns null: an unset list reads as the shared empty array.
                return m_dependsFrom ?? ParameterConcept.emptyDependencies;
            }
            set
            {
                m_dependsFrom = value;
            }
        }

        public string Group { get; set; }
        public Requirement(string name, Type dataType = null, ExpectedSource source = ExpectedSource.Unknown)
            : base(name, dataType ?? typeof(double))
        {
            this.name = name;
            this.source = source;
        }
        public override IEnumerable<Dependency> DependsFrom()
        {
            return dependsFrom;
        }
        public override bool Equals(object obj)
        {
            if (object.ReferenceEquals(this, obj))
            {
                return true;
            }
            if (!base.Equals(obj))
            {
                return false;
            }
            var other = obj as Requirement;
            if (other == null)
            {
                return false;
            }

            // Two requirements are equal only when the base fields match and their sources match
            // too.
            return source == other.source;
        }

    }

    public class Dependency
    {
        public readonly string item;
        public readonly string Group;
        public Dependency(string item)
        {
            this.item = item;
            // Group stays null when only an item name is given.
            this.Group = null;
        }
        public Dependency(string item, string group)
        {
            this.item = item;
            this.Group = group;
        }
    }
}

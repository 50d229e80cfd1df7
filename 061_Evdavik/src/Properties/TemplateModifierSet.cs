/*
 * Collects template modifiers under case-insensitive keywords or under keyword predicates, and
 * applies them to a template for a given keyword. Apply first runs the modifiers registered for
 * that keyword, in the order added. It then runs each filtered group whose predicate accepts the
 * keyword. The first Apply locks the set, and any later Add throws.
 */
using System;
using System.Collections.Generic;
using Evdavik.Algebra.Collections;
using Evdavik.Collections;


namespace Evdavik.Properties
{
    public class TemplateModifierSet : ITemplateModifierSet
    {
        #region Service Managment
        static public CentralKey<ITemplateModifierSet> DefaultInstance;
        static TemplateModifierSet()
        {
            // Gives Central a service entry for this key, whose factory builds a new, empty set.
            DefaultInstance = (CentralKey<ITemplateModifierSet>)"TemplateModifierSet";
            Evdavik.Central.Instance.SetInformation(new Evdavik.Intern.StandaloneServiceInformation<ITemplateModifierSet>(DefaultInstance, () =>
            {
                return new TemplateModifierSet();
            }));
        }
        #endregion
        class FilteredModifier
        {
            private readonly Func<string, bool> m_filter;
            private readonly ITemplateModifier[] m_modifier;
            public FilteredModifier(Func<string,bool> filter,ITemplateModifier[] modifier)
            {
                m_filter = filter;
                m_modifier = modifier;
            }
            public void Apply(string keyword, PropertyTemplate template)
            {
                // The predicate sees the keyword passed to Apply; on a match, every modifier of
                // the group runs in the order given to Add.
                if (m_filter(keyword))
                    foreach (var item in m_modifier)
                        item.Modify(template);
            }
        }
        private bool m_locked;
        /// <summary>
        /// The factory gives each keyword its own empty list; keys compare with OrdinalIgnoreCase,
        /// so "Foo" and "foo" share modifiers.
        /// </summary>
        private readonly AutoDictionary<string, List<ITemplateModifier>> m_modifier = new AutoDictionary<string, List<ITemplateModifier>>(k => new List<ITemplateModifier>(), StringComparer.OrdinalIgnoreCase);
        private readonly List<FilteredModifier> m_filtered = new List<FilteredModifier>();

        public TemplateModifierSet()
        { }
        public void Add(string keyword, params ITemplateModifier[] modifier)
        {
            if (this.m_locked)
                throw new InvalidOperationException("cannot Add more modifiers, after it has been applied");
            this.m_modifier[keyword].AddRange(modifier);
        }

        public void Add(Func<string, bool> filter, params ITemplateModifier[] modifier)
        {
            if (this.m_locked)
                throw new InvalidOperationException("cannot Add more modifiers, after it has been applied");
            this.m_filtered.Add(new FilteredModifier( filter , modifier));
        }
        

        public void Apply(string keyword, PropertyTemplate template)
        {
            // The set is locked before any modifier runs, so an Add attempted from inside a
            // modifier also throws.
            this.m_locked = true;
            foreach (ITemplateModifier item in this.m_modifier[keyword])
                item.Modify(template);

            foreach (FilteredModifier item in this.m_filtered)
                item.Apply(keyword, template);
        }
    }
}

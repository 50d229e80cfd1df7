/*
 * Holds named boolean value sources in a case-insensitive keyed collection, and describes a
 * request for one such condition that is tied to the period and alternative of a competence.
 */
using Evdavik.DropZone;
using Evdavik.Properties;
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;

namespace Evdavik.Sim
{
    public class ConditionCollection : KeyedCollection<string,IValueSource<bool>>
    {
        public ConditionCollection():base(StringComparer.InvariantCultureIgnoreCase)
        {
        }
        /// <summary>
        /// Each source is keyed by its Name, so adding a second source whose name differs only in
        /// case throws ArgumentException from KeyedCollection.
        /// </summary>
        protected override string GetKeyForItem(IValueSource<bool> item)
        {
            return item.Name;
        }
    }

    [DebuggerDisplay("ConditionRequest {Name} {Field}")]
    public class ConditionRequest:IRequest
    {
        public string Name { get; }
        public ConditionField Field { get; }
        public IValueSource<bool> Source { get; set; }

        public ConditionRequest(string name, ICompetence competence)
        {
            if(string.IsNullOrEmpty(name))
                throw new ArgumentNullException("name");

            Name = name;
            Field = new ConditionField() { ResultName = new ResultName(name,competence.period,competence.alternative) };
        }
    }
}

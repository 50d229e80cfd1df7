using Evdavik.Algebra.Collections;

namespace Evdavik.Sim
{
    /// <summary>
    /// key class
    /// </summary>
    public class SID
    {

    }

    /// <summary>
    /// a typesafe key
    /// </summary>
    /// <typeparam name="TElementType">type of the element</typeparam>
    public class SimContextMember<TElementType> : Key< SID, TElementType>
    {
        public SimContextMember(string name) : base(name) { }
        public SimContextMember(IDType<SID> id) : base(id) { }

        /// <summary>
        /// These conversions let a plain string act as a key, and a key act as an ID or name,
        /// without casts.
        /// </summary>
        public static implicit operator SimContextMember<TElementType>(string name) => new SimContextMember<TElementType>(name);
        public static implicit operator IDType<SID>(SimContextMember<TElementType> dm) => dm.ID;
        public static implicit operator string(SimContextMember<TElementType> dm) => dm.ID.Name;
    }

    /// <summary>
    /// Properties and Memebrers are mostly independent objects that don't know from each other.
    /// SimulationContext provides a public service thorugh ActionParameter which enables them to share data.
    /// Member Autoassign for performance
    /// </summary>
    public class SimulationContext : BunchOfThingsAuto<SID>
    {
        public SimulationContext()
        {
        }

        /// <summary>
        /// read member of context in a thread save way, thanks to ID usage
        /// The Member has to be available within the context, if its not allocated
        /// The result is null
        /// </summary>
        /// <typeparam name="T">type of the member</typeparam>
        /// <param name="key">the key making it save</param>
        /// <returns>value or null</returns>
        public T Get<T>(SimContextMember<T> key)
        {
            // The cast throws if the slot holds an incompatible type, and a reference-typed slot
            // that is empty yields null.
            return ((T)this[key.ID]);
        }

        /// <summary>
        /// set member of context in a thread save way, thanks to the ID usage.
        /// The Member will be automaticly allocated at initialize stage
        /// </summary>
        /// <param name="key">the key making it save</param>
        /// <param name="value">value to be passed</param>
        public void Set<T>(SimContextMember<T> key, T value)
        {
            this[key.ID] = value;
        }

    }

}

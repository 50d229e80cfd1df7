/*
 * Represents a typed position that registers its name in IDType<Prop> when constructed and reads
 * Name back from that ID. Implicit conversions turn a string into a position and a position back
 * into its name.
 */
using System.Diagnostics;

namespace Evdavik.Properties
{
    [DebuggerDisplay("KnownPosition {name}")]
    public class KnownPosition<T> : IPosition<T>
    {
        private readonly IDType<Prop> m_ID;

        public string Name => m_ID.Name;

        /// <summary>
        /// The ID is fixed at construction, and assigning it throws NotImplementedException.
        /// </summary>
        public IDType<Prop> ID { get => m_ID; set => throw new System.NotImplementedException(); }

        public KnownPosition(string name)
        {
            m_ID = IDType<Prop>.RegisterExplicit(name);
        }

        public static implicit operator KnownPosition<T>(string name)
        {
            return new KnownPosition<T>(name);
        }
        public static implicit operator string(KnownPosition<T> name)
        {
            return name.Name;
        }
    }
}

namespace Evdavik.Properties
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Factory für VarAccessorPool
    /// </summary>
    public abstract class LateBoundAccessor
    {
        /// <summary>
        /// Slots are indexed by the registration index of the name in IDType&lt;Prop&gt;, so one
        /// accessor exists per name for the whole process and is never removed.
        /// </summary>
        static readonly List<LateBoundAccessor>  m_items = new List<LateBoundAccessor>();

        /// <summary>
        /// Lock-Objekt für Statische Operationen
        /// </summary>
        static readonly object Sync = new object();

        // man find que ca peut etre indispensable à certain endroit que les index soient sequentielles
        // sinon plantage
        static LateBoundAccessor()
        {
            // Keeps m_items at least as long as the registry, so that a newly registered index can
            // be used directly as a list position without an out-of-range error.
            IDType<Prop>.Added += MyDict_Grow;
        }
        static void MyDict_Grow(Collections.AddedIDHandlerArguments<string> args)
        {
            // Fills the gap with nulls up to the new index; for example, if Count is 3 and index 5
            // is added, three nulls are appended, leaving Count at 6.
            lock (Sync)
            {
                while (args.Index >= m_items.Count)
                {
                    
                    m_items.Add(null);
                }
            }
        }
        /// <summary>
        /// Erstellt einen LateBoundAccessor für den angegebenen Wert. Dieser wird nicht mehr gelöscht.
        /// </summary>
        /// <param name="name">Name des Wertes</param>
        /// <returns>Ein LateBoundAccessor<typeparamref name="T"/></returns>
        public static LateBoundAccessor<T> GetLBA<T>(string name)
        {
            // Registration and the first write into the slot must happen under one lock, otherwise
            // two threads could each create a different accessor for the same name.
            lock (Sync)
            {
                var rego = IDType<Prop>.RegisterExplicit(name);
                // Names registered before this class was first used never reached the Added
                // handler, so m_items is grown here too; a negative index means registration failed.
                while (rego.Index >= 0 && rego.Index >= m_items.Count)
                    m_items.Add(null);
                if (rego.Index < 0 || rego.Index >= m_items.Count)
                    throw new InvalidOperationException("registration failed");
                
                if (m_items[rego.Index] == null)
                {
                    var newobj = new LateBoundAccessor<T>(name);
                    m_items[rego.Index] = newobj;
                    return newobj;
                }
                // The slot is shared across all T, so a name first requested as one type and later
                // as another fails here rather than being silently retyped.
                var obj = m_items[rego.Index] as LateBoundAccessor<T>;
                if (obj == null)
                    throw new InvalidOperationException("type mismatch in late binding property " + name + "; type " + typeof(T).Name + " requested but not found");
                return obj;
            }
        }
    }

    /// <summary>
    /// Zuweisungseinrichtung, für Berechnungszugriffe auf Memberwerte, 
    /// Die Member werden nur über den Namen zugegriffen. Der Name wird bei der Erstellung aufgelöst
    /// es ist nur bei Lesender Berechnung sinnvoll,
    /// der Unterschied zum VarAccessorPool besteht darin, dass bei nicht Vorhandensein
    /// keine Ausnahme entsteht, in der Regel ist es besser ein PropAccessPool zu nutzen, dies erzeugt einen clonefähigen Member.
    /// </summary>
    public class LateBoundAccessor<T> : LateBoundAccessor, IPropertyAccessor<T>, IReadOnlyAccessor<T>
    {
        readonly IDType<Prop> m_id;
        /// <summary>
        /// Internal so that instances come only from GetLBA and stay unique per name; LBA is the
        /// one subclass that calls it directly.
        /// </summary>
        internal LateBoundAccessor(string name)
        {
            m_id = name;
        }
        /// <summary>
        /// liefert die VarAccessorPool-Factory für den angegebenen Wert. resultiert aus einer Writeable Property
        /// </summary>
        /// <param name="name">Name des Wertes</param>
        /// <returns></returns>
        public static implicit operator LateBoundAccessor<T>(string name)
        {
            return GetLBA<T>(name);
        }
        /// <summary>
        /// liefert die VarAccessorPool-Factory für den angegebenen Wert. resultiert aus einer Writeable Property
        /// </summary>
        /// <param name="name">Name des Wertes</param>
        /// <returns></returns>
        public static LateBoundAccessor<T> Get(string name)
        {
            return GetLBA<T>(name);
        }
        public IPropertyAccessor<T> Inner(PropertyProvider provider)
        {
            // Resolved against the provider's template on every access, so the same accessor works
            // across templates; this returns null when the template lacks the name.
            return provider.Template.AccessorOf<T>(m_id);
        }
        private IPropertyAccessor<double> Dbl(PropertyProvider provider)
        {
            return provider.Template.AccessorOf<double>(m_id);
        }


        public IPropertyAccessor<T> SafeInner(PropertyProvider provider)
        {
            var inner = Inner(provider);
            if (inner == null)
                throw new InvalidOperationException("Member not valid for current template");
            return inner;
        }
        private IPropertyAccessor<double> SafeDbl(PropertyProvider provider)
        {
            var inner = Dbl(provider);
            if (inner == null)
                throw new InvalidOperationException("Member not valid for current template");
            return inner;
        }

        public T this[PropertyProvider provider]
        {
            // Both directions throw InvalidOperationException when the provider's template has no
            // member of this name and type.
            get { return SafeInner(provider)[provider]; }
            set { SafeInner(provider)[provider] = value; }
        }

        public string Name { get { return m_id; } }

        /// <summary>
        /// ermittelt ob der Zugriff überhaupt einen Schreibzugriff zulöässt, das ist normalerweise der Falls es sei denn es handelt sich um eine Funktion.
        /// </summary>
        public bool Writeable
        {
            get { throw new NotImplementedException("use Inner(provider).Writable to find out"); }
        }

        public IDType<Prop> ID
        {
            get
            {
                return m_id;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public void CopyValue(PropertyProvider source, PropertyProvider target)
        {
            // Source and target are each resolved against their own template, so they may use
            // different templates as long as each one holds the name.
            SafeInner(target)[target] = SafeInner(source)[source];
        }

        public object get_Value(PropertyProvider provider)
        {
            return SafeInner(provider).get_Value(provider);
        }

        public void set_Value(PropertyProvider provider, object value)
        {
            SafeInner(provider).set_Value(provider, value);
        }
    }
    /// <summary>
    /// The double variant, which also supports group multiplication and addition by delegating to
    /// the resolved template accessor.
    /// </summary>
    public class LBA : LateBoundAccessor<double>,Properties.IMul, Properties.IAdd
    {
        public LBA(string name) : base(name)
        {
        }
        public void Add(PropertyProvider obj, double d)
        {
            // Prefers the accessor's own Add; otherwise it falls back to a proportional grow, and
            // that fallback does nothing when the current value is 0.
            var add = SafeInner(obj) as IAdd;
            if (add != null)
            {
                add.Add(obj,d);
                return;
            }
            var acc =SafeInner(obj);
            obj.GrowItemAdditive(acc, d);
        }
        public void Mul(PropertyProvider source, double factor)
        {
            // Delegates to PropertyProvider.GrowItem, which uses the accessor's IMul if present
            // and otherwise multiplies the whole group named like it.
            source.GrowItem(SafeInner(source), factor);
        }
        public void Mul(PropertyProvider source, double factor, int precision)
        {
            source.GrowItem(SafeInner(source), factor,precision);
        }
    }
}

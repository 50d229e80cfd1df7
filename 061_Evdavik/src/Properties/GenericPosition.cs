/*
 * Represents a position identified by name, whose numeric ID is looked up in the IDType<Prop>
 * registry when the position is constructed. If the name is not registered yet, the ID stays empty
 * and the instance subscribes to the static Added event through a WeakAddedHandler. It then takes
 * its ID when a matching name is registered later. The handler unsubscribes once the position has
 * its ID or has been collected. Create<T> with bAuto goes through LateBoundAccessor instead of
 * building a GenericPosition.
 */
using Evdavik.Collections;
using Evdavik.Compiler;
using System;

namespace Evdavik.Properties
{
    public class GenericPosition : IPosition
    {
        public string Name { get; }

        public IDType<Prop> ID { get; set; } = IDType<Prop>.Empty;

        GenericPosition(string name)
        {
            Name = name;
            // Name is assigned before the check, but a null or empty name still throws
            // ArgumentNullException, so no instance escapes.
            if (string.IsNullOrEmpty(name))
                throw new ArgumentNullException("GenericPosition.Name");
            ID = new IDType<Prop>(IDType<Prop>.TryGet(name));

            // The static event holds only a weak reference to this instance, so the subscription
            // does not keep it alive.
            if (ID.IsEmpty)
                IDType<Prop>.Added += new WeakAddedHandler(this).Handle;
        }
        /// <summary>
        /// With bAutoCreate the name is registered at once. The subscription is only added if the
        /// ID is still empty afterwards.
        /// </summary>
        GenericPosition(string name, bool bAutoCreate)
        {
            Name = name;
            if (string.IsNullOrEmpty(name))
                throw new ArgumentNullException("GenericPosition.Name");
            if (bAutoCreate)
                ID = IDType<Prop>.RegisterExplicit(name);
            else
                ID = new IDType<Prop>(IDType<Prop>.TryGet(name));
            if (ID.IsEmpty)
                IDType<Prop>.Added += new WeakAddedHandler(this).Handle;
        }

        private sealed class WeakAddedHandler
        {
            readonly WeakReference<GenericPosition> target;

            public WeakAddedHandler(GenericPosition position)
            {
                target = new WeakReference<GenericPosition>(position);
            }

            public void Handle(Collections.AddedIDHandlerArguments<string> args)
            {
                GenericPosition position;
                if (target.TryGetTarget(out position))
                    position.IDType_Added(args);
                // A registration of some other name leaves the handler subscribed so it keeps
                // waiting for its own name. It detaches only when the target is gone or the ID is
                // filled.
                if (position == null || !position.ID.IsEmpty)
                    IDType<Prop>.Added -= Handle;
            }
        }


        public static IPosition Create(string name)
        {
            // A null name gives null here, but an empty name reaches the constructor and throws.
            if (name == null)
                return null;

            return new GenericPosition(name);
        }

        public static IPosition AutoCreate<T>(string name)
        {
            return LateBoundAccessor.GetLBA<T>(name);
        }

        public static IPosition Create<T>(string name, bool bAuto = true)
        {
            if (bAuto)
                return AutoCreate<T>(name);
            return Create(name);
        }

        public static implicit operator GenericPosition(string name)
        {
            return new GenericPosition(name);
        }

        void IDType_Added(Collections.AddedIDHandlerArguments<string> args)
        {
            // The name match ignores case, so "Umsatz" picks up the ID registered for "UMSATZ".
            if (string.Equals(Name, args.Item, StringComparison.OrdinalIgnoreCase))
                ID = new IDType<Prop>(args.Index);
        }

        public override string ToString()
        {
            return Name;
        }
    }
}

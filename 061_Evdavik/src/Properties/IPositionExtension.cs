/*
 * Provides extension overloads on IReadonlyTemplate that take an IPosition instead of an ID or a
 * name. Each overload forwards to the template's ID-based overload when the position carries a
 * registered ID, and otherwise to the name-based overload. They cover the presence test,
 * attributes, value templates, and accessors in plain, safe and safe-writeable form, both untyped
 * and typed. A GenericPosition can receive its ID after it was created, so the same position may
 * take the name path first and the ID path later. A null position throws NullReferenceException
 * when its ID is read.
 */
using Evdavik.Compiler;

namespace Evdavik.Properties
{
    public static class IPositionExtension
    {
        /// <summary>
        /// An empty ID means the name was not registered when the position was created or checked.
        /// In that case the lookup falls back to the name.
        /// </summary>
        public static bool HasTemplate(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.HasTemplate(position.ID);
            return template.HasTemplate(position.Name);
        }
        public static IReadonlyAttributed<Prop> GetAttributes(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.GetAttributes(position.ID);
            return template.GetAttributes(position.Name);
        }

        public static PropertyValueTemplate GetTemplate(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.GetTemplate(position.ID);
            return template.GetTemplate(position.Name);
        }

        public static PropertyValueTemplate GetSafeTemplate(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.GetSafeTemplate(position.ID);
            return template.GetSafeTemplate(position.Name);
        }

        public static IPropertyAccessor AccessorOf(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.AccessorOf(position.ID);
            return template.AccessorOf(position.Name);
        }

        public static IPropertyAccessor SafeAccessorOf(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.SafeAccessorOf(position.ID);
            return template.SafeAccessorOf(position.Name);
        }
        public static IPropertyAccessor SafeWriteableAccessorOf(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.SafeWriteableAccessorOf(position.ID);
            return template.SafeWriteableAccessorOf(position.Name);
        }
        /// <summary>
        /// The typed overloads follow the same ID-then-name rule and pass T through to the
        /// template's own generic lookup.
        /// </summary>
        public static IPropertyAccessor<T> AccessorOf<T>(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.AccessorOf<T>(position.ID);
            return template.AccessorOf<T>(position.Name);
        }
        public static IPropertyAccessor<T> SafeAccessorOf<T>(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.SafeAccessorOf<T>(position.ID);
            return template.SafeAccessorOf<T>(position.Name);
        }

        public static IPropertyAccessor<T> SafeWriteableAccessorOf<T>(this IReadonlyTemplate template, IPosition position)
        {
            if (!position.ID.IsEmpty)
                return template.SafeWriteableAccessorOf<T>(position.ID);
            return template.SafeWriteableAccessorOf<T>(position.Name);
        }
    }

}

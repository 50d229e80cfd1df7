using System;

namespace Evdavik.Conversion
{
    /// <summary>Helpers on types used by the property templates.</summary>
    public static class Primitives
    {
        /// <summary>The zero (default) value of a type: 0 for numbers, null for reference types.</summary>
        public static object GetZero(this Type t)
        {
            if (t == typeof(string) || !t.IsValueType) return null;
            return Activator.CreateInstance(t);
        }

        /// <summary>True if <paramref name="derived"/> is <paramref name="t"/> or derives from / implements it.</summary>
        public static bool IsBaseOf(this Type t, Type derived)
        {
            return derived != null && t.IsAssignableFrom(derived);
        }

        /// <summary>True if <paramref name="t"/> is <paramref name="baseType"/> or derives from / implements it.</summary>
        public static bool IsDerivedFrom(this Type t, Type baseType)
        {
            return baseType != null && baseType.IsAssignableFrom(t);
        }
    }
}

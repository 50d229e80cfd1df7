/*
 * Declares an empty internal sealed attribute class with no members.
 */
namespace Microsoft.CodeAnalysis
{
    using System;

    internal sealed class EmbeddedAttribute : System.Attribute
    {
    }
}

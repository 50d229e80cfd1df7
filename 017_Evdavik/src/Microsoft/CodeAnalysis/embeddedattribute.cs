/*
 * Marker attribute for types; it carries Embedded itself and is not inherited by derived types.
 */
using System;

namespace Microsoft.CodeAnalysis
{
	[AttributeUsage( AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Delegate | AttributeTargets.Interface | AttributeTargets.Enum, Inherited = false )]
	[Embedded]
	internal sealed class EmbeddedAttribute : Attribute
	{
	}
}

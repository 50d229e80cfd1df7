using System;

namespace Microsoft.CodeAnalysis
{
	/// <summary>
	/// technical roslyn Attribute only
	/// </summary>
	internal sealed class EmbeddedAttribute : Attribute
	{
	}
}

/*
 * Module-level attribute holding one version number, set read-only in the constructor; at most one
 * may appear per module.
 */
using System;
using System.Runtime.CompilerServices;
using Microsoft.CodeAnalysis;

namespace System.Runtime.CompilerServices
{
	[Embedded, AttributeUsage( AttributeTargets.Module, AllowMultiple = false, Inherited = false )]
	internal sealed class RefSafetyRulesAttribute : Attribute
	{
		public readonly int Version;

		public RefSafetyRulesAttribute( int version )
		{
			this.Version = version;
		}

	}
}

/*
 * Declares a COM worksheet interface with three members, each bound to a fixed dispatch ID. Name
 * is marshalled as a BSTR in both directions, Cells returns a Range interface, and the indexer
 * selects a Range from one or two VARIANT cell arguments.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using Excel;

namespace Excel
{
	[ComImport, Guid("000208D8-0000-0000-C000-000000000046"), TypeIdentifier]
	public interface _Worksheet
	{
		#region Methodes, Excel

		[DispId(110)]
		string Name
		{
			[DispId(110)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[DispId(110)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[param: In, MarshalAs(UnmanagedType.BStr)]
			set;
		}


		[DispId(238)]
		Range Cells
		{
			[DispId(238)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// IndexerName makes the indexer appear as a property named Range; Cell2 may be omitted.
		/// </summary>
		[IndexerName("Range")]
		[DispId(197)]
		Range this[[In, MarshalAs(UnmanagedType.Struct)] object Cell1, [Optional, In, MarshalAs(UnmanagedType.Struct)] object Cell2]
		{
			[DispId(197)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		#endregion Methodes, Excel
	}
}

/*
 * Declares two COM interfaces whose members are reached by dispatch ID; TypeIdentifier lets them
 * match equivalent embedded interop types by GUID. Sheets exposes only its default member, DispId
 * 0, which takes any Index as a VARIANT and returns the item as an IDispatch object.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Reflection;
using Excel;

namespace Excel
{
	# region Collections: Sheets, Workbooks

	[ComImport, Guid("000208D7-0000-0000-C000-000000000046"), TypeIdentifier]
	public interface Sheets : System.Collections.IEnumerable
	{
		[IndexerName("_Default")]
		[DispId(0)]
		object this[[In, MarshalAs(UnmanagedType.Struct)] object Index]
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.IDispatch)]
			get;
		}
	}

	[ComImport, Guid("000208DB-0000-0000-C000-000000000046")]
	[DefaultMember("_Default")]
	[TypeIdentifier]
	public interface Workbooks : System.Collections.IEnumerable
	{
		/// <summary>
		/// LCIDConversion(1) makes the runtime pass the locale ID as the second unmanaged argument,
		/// after Template, which callers may omit.
		/// </summary>
		[DispId(181), LCIDConversion(1), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Workbook Add([MarshalAs(UnmanagedType.Struct), In, Optional] object Template);
	}

	# endregion Collections: Sheets, Workbooks
}

/*
 * Declares the COM collection of a part's reference planes, which offers only indexed lookup
 * through Item and enumeration through IEnumerable.
 */
namespace SolidEdge.Part.Interop
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Reflection;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Runtime.Versioning;

	[ComImport()]
	[Guid("9025F1C0-35F9-11CE-B307-0800363A1E02")]
	[DefaultMember("Item")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeIdentifier]
	public interface RefPlanes : IEnumerable
	{
		/// <summary>
		/// Index is marshaled as a VARIANT, so a boxed value is passed through.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		RefPlane Item([In][MarshalAs(UnmanagedType.Struct)] object Index);
	}
}

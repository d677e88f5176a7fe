/*
 * Declares the dispatch-only COM interface for a part's collection of models, so each call reaches
 * the COM object through IDispatch by its DispId. Callers can count the models, fetch one through
 * Item, enumerate them with foreach, add a body by type and name, add one by tag, or add a copied
 * part. No member has a managed body. The runtime forwards every call to the COM object, so the
 * DispIds and marshaling attributes must match the COM type.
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
	[Guid("49852F8C-A403-11CE-818E-0800363A1E02")]
	[DefaultMember("Item")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeIdentifier]
	public interface Models : IEnumerable
	{
		[DispId(5)]
		int Count
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(5)]
			get;
		}

		/// <summary>
		/// DispId -4 is the standard new-enum id. The custom marshaler wraps the returned COM
		/// enumerator as an IEnumerator, which is what lets foreach walk the collection.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		/// <summary>
		/// Index travels as a VARIANT, so a boxed value of any type is passed through; which values
		/// are valid is decided by the COM object.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Model Item([In][MarshalAs(UnmanagedType.Struct)] object Index);

		[DispId(262)]
		ToggleToDesigns ToggleToDesigns
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(262)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Returns nothing, so the added body is not handed back, unlike AddCopiedPartEx and
		/// AddBodyByTag.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(263)]
		void AddBody([In] AddBodyTypeConstants igBodyType, [In][MarshalAs(UnmanagedType.BStr)] string BodyName);

		/// <summary>
		/// ConfigName is sent as a BSTR and the other optional arguments as VARIANTs, so omitted
		/// ones are left for the COM side to handle.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(275)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Model AddCopiedPartEx([In][MarshalAs(UnmanagedType.BStr)] string FileName, [In][Optional][MarshalAs(UnmanagedType.Struct)] object XScale, [In][Optional][MarshalAs(UnmanagedType.Struct)] object YScale, [In][Optional][MarshalAs(UnmanagedType.Struct)] object ZScale, [In][Optional][MarshalAs(UnmanagedType.Struct)] object MirrorOrFlattenPlane, [In][Optional][MarshalAs(UnmanagedType.Struct)] object Flatten, [In][Optional][MarshalAs(UnmanagedType.Struct)] object FamilyOfPartsMember, [In][Optional][MarshalAs(UnmanagedType.Struct)] object CoordinateSystem, [In][Optional][MarshalAs(UnmanagedType.Struct)] object MergeIntoSingleBody, [In][Optional][MarshalAs(UnmanagedType.BStr)] string ConfigName, [In][Optional][MarshalAs(UnmanagedType.Struct)] object DeleteVoids);

		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(276)]
		[return: MarshalAs(UnmanagedType.Interface)]
		Model AddBodyByTag([In] int nBodyTag);
	}
}

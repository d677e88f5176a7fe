/*
 * Declares the dispatch-only COM interface for a part document. It gives accessors to the
 * document's collections (models, reference planes, sketches, constructions, family members,
 * coordinate systems), to framework objects such as windows, units and named views, and to its
 * full name and geometric version. It also exposes a modeling mode that can be both read and set.
 * Callers usually reach bodies through Models and the Models interface, and switch modes with
 * ModelingModeConstants values. Each accessor is dispatched by its DispId, so those numbers must
 * match the COM type.
 */
namespace SolidEdge.Part.Interop
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Runtime.Versioning;

	[ComImport()]
	[Guid("23C52E80-4698-11CE-B307-0800363A1E02")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	[TypeIdentifier]
	public interface PartDocument
	{
		/// <summary>
		/// The full name of the document including its path and extension.
		/// </summary>
		[DispId(9)]
		string FullName
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(9)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		/// <summary>
		/// global:: anchors the name at the root namespace, so it cannot bind to a nested SolidEdge
		/// name.
		/// </summary>
		[DispId(48)]
		global::SolidEdge.Framework.Interop.Windows Windows
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(48)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Declared as a plain IDispatch object, so callers must bind late or cast before using it;
		/// FaceStyles works the same way.
		/// </summary>
		[DispId(52)]
		object Properties
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(52)]
			[return: MarshalAs(UnmanagedType.IDispatch)]
			get;
		}

		[DispId(68)]
		global::SolidEdge.Framework.Interop.UnitsOfMeasure UnitsOfMeasure
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(68)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(49)]
		global::SolidEdge.Framework.Interop.NamedViews NamedViews
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(49)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(24677)]
		RefPlanes RefPlanes
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24677)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Entry point to the Models collection, through which bodies are counted, enumerated and
		/// added.
		/// </summary>
		[DispId(24681)]
		Models Models
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24681)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// The property is named Sketches while its type is Sketchs; both are used as declared.
		/// </summary>
		[DispId(24684)]
		Sketchs Sketches
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24684)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(24686)]
		Constructions Constructions
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24686)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(24687)]
		FamilyMembers FamilyMembers
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24687)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(24688)]
		CoordinateSystems CoordinateSystems
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24688)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(24711)]
		object FaceStyles
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24711)]
			[return: MarshalAs(UnmanagedType.IDispatch)]
			get;
		}

		[DispId(24716)]
		int GeometricVersion
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24716)]
			get;
		}

		[DispId(24747)]
		global::SolidEdge.FrameworkSupport.Interop.PMI PMI
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24747)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Getter and setter share DispId 24753, so reads and writes go to the same COM property;
		/// its values are the ModelingModeConstants members.
		/// </summary>
		[DispId(24753)]
		ModelingModeConstants ModelingMode
		{
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24753)]
			get;
			[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
			[DispId(24753)]
			set;
		}

		/// <summary>
		/// Both results come back as IDispatch objects through out parameters, so the caller must
		/// cast or bind late to use them.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
		[DispId(24759)]
		void GetContainerDocumentAndOccurrenceOfIPADoc([MarshalAs(UnmanagedType.IDispatch)] out object ContainerDocument, [MarshalAs(UnmanagedType.IDispatch)] out object IPAOccurrence);
	}
}

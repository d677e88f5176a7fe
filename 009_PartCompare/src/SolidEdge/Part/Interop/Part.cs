/*
 * Declares the late-bound COM contract the program uses to reach a Solid Edge sheet metal document
 * and its sketch, subtract, union and toggle-to-design collections. Every interface is
 * dispatch-only, so each call is routed through IDispatch by the DispId on the member. The Guid
 * together with TypeIdentifier lets the runtime treat each embedded type as equivalent to a
 * same-Guid type embedded in another assembly. A caller starts at the document and reads
 * collection properties such as Sketches. It then fetches items with Item or enumerates them, and
 * the collections that declare Add build new items from arrays of bodies.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace SolidEdge.Part.Interop
{
    /// <summary>
    /// Only the members declared here can be reached through this type. Because dispatch goes by
    /// DispId, the order of members does not matter, but each DispId must match the server's, or
    /// the call lands on a different member.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("DD8522E0-2375-11D0-AC05-080036FD1802"), TypeIdentifier]
    public interface SheetMetalDocument
    {
        /// <summary>
        /// The full name of the document including its path and extension.
        /// </summary>
        [DispId(9)]
        string FullName { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(9)][return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(48)]
        SolidEdge.Framework.Interop.Windows Windows { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(48)][return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// This is typed as a bare IDispatch object, so callers must cast it or use dynamic to
        /// reach its members.
        /// </summary>
        [DispId(52)]
        object Properties { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(52)][return: MarshalAs(UnmanagedType.IDispatch)] get; }

        [DispId(68)]
        SolidEdge.Framework.Interop.UnitsOfMeasure UnitsOfMeasure { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(68)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(49)]
        SolidEdge.Framework.Interop.NamedViews NamedViews { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(49)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(24677)]
        RefPlanes RefPlanes { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24677)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(24681)]
        Models Models { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24681)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(24684)]
        Sketchs Sketches { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24684)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(24686)]
        Constructions Constructions { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24686)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(24687)]
        FamilyMembers FamilyMembers { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24687)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(24688)]
        CoordinateSystems CoordinateSystems { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24688)][return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// This is returned as an untyped IDispatch object, like Properties, so callers cast it or
        /// use dynamic before use.
        /// </summary>
        [DispId(24711)]
        object FaceStyles { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24711)][return: MarshalAs(UnmanagedType.IDispatch)] get; }

        [DispId(24716)]
        int GeometricVersion { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24716)] get; }

        [DispId(24748)]
        SolidEdge.FrameworkSupport.Interop.PMI PMI { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24748)][return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// This is the only settable member in these interfaces; reading and writing both go
        /// through DispId 24753.
        /// </summary>
        [DispId(24753)]
        ModelingModeConstants ModelingMode { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24753)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(24753)] set; }

        /// <summary>
        /// Both results come back as untyped IDispatch out parameters, so the caller must cast each
        /// one to the interface it expects.
        /// </summary>
        [DispId(24759)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void GetContainerDocumentAndOccurrenceOfIPADoc([MarshalAs(UnmanagedType.IDispatch)] out object ContainerDocument, [MarshalAs(UnmanagedType.IDispatch)] out object IPAOccurrence);
    }

    /// <summary>
    /// Item uses DispId 0, the dispatch default value, and DefaultMember names it so languages with
    /// default-property syntax can index the collection directly. Implementing IEnumerable lets
    /// foreach walk the sketches through the COM enumerator.
    /// </summary>
    [ComImport, DefaultMember("Item"), Guid("64BB0AAD-BD80-11D0-944D-080036D42202"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeIdentifier]
    public interface Sketchs : IEnumerable
    {
        /// <summary>
        /// The index is marshaled as a VARIANT, so any value the runtime can wrap in one may be
        /// passed. Which index kinds are accepted is decided by the document server.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        Sketch Item([In][MarshalAs(UnmanagedType.Struct)] object Index);
    }

    [ComImport, DefaultMember("Item"), Guid("D0C9F70D-C750-42A7-8B55-0220803D3026"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeIdentifier]
    public interface Subtracts : IEnumerable
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        Subtract Item([In][MarshalAs(UnmanagedType.Struct)] object Index);

        /// <summary>
        /// Each count travels separately from its array, so callers must keep nNumTargets and
        /// nNumTools matched to the lengths of TargetArray and ToolsArray. Those two arrays are
        /// marshaled as SAFEARRAYs of IDispatch and must hold COM objects. DirectionArray has no
        /// subtype given, so its element type is not pinned to IDispatch.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(104)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        Subtract Add([In] int nNumTargets, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] ref Array TargetArray, [In] int nNumTools, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] ref Array ToolsArray, [In] ref Array DirectionArray, [In] SETargetDesignBodyOption TargetDesignBodyOption, [In] SETargetConstructionBodyOption TargetConstructionBodyOption);
    }

    /// <summary>
    /// Delete (5008) and GetStatusEx (5057) share their DispIds with Union, so these feature
    /// interfaces differ only by Guid in what they declare.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("18C20F92-D310-4B45-8DB7-A1BDC5058055"), TypeIdentifier]
    public interface Subtract
    {
        [DispId(5008)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Delete();

        /// <summary>
        /// Description is an optional VARIANT out parameter, while the returned enum carries the
        /// feature's status.
        /// </summary>
        [DispId(5057)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        FeatureStatusConstants GetStatusEx([Out][Optional][MarshalAs(UnmanagedType.Struct)] out object Description);
    }

    [ComImport, DefaultMember("Item"), Guid("2B079B74-EB49-46EE-B308-32D3DADD6AB5"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeIdentifier]
    public interface Unions : IEnumerable
    {
        [DispId(0)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Union Item([In][MarshalAs(UnmanagedType.Struct)] object Index);

        /// <summary>
        /// This has the same shape as Subtracts.Add but has no DirectionArray, so the two target
        /// options follow directly after ToolsArray.
        /// </summary>
        [DispId(104)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Union Add([In] int nNumTargets, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] ref Array TargetArray, [In] int nNumTools, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] ref Array ToolsArray, [In] SETargetDesignBodyOption TargetDesignBodyOption, [In] SETargetConstructionBodyOption TargetConstructionBodyOption);
    }

    [ComImport, DefaultMember("Item"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("3318C4A5-34A7-46E2-A3EB-97C9356CFC71"), TypeIdentifier]
    public interface ToggleToDesigns : IEnumerable
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        ToggleToDesign Item([In][MarshalAs(UnmanagedType.Struct)] object Index);

        /// <summary>
        /// Unlike the boolean Add methods, this one is bound to DispId 10, and NumOfBodies must
        /// agree with the length of the IDispatch SAFEARRAY in BodyArray.
        /// </summary>
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        ToggleToDesign Add([In] int NumOfBodies, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] ref Array BodyArray);
    }

    /// <summary>
    /// This mirrors Subtract member for member, including its DispIds, but is identified by its own
    /// Guid.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("C82028E3-B1B0-4813-A9BF-F82CD372D564"), TypeIdentifier]
    public interface Union
    {
        [DispId(5008)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Delete();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5057)]
        FeatureStatusConstants GetStatusEx([Out][Optional][MarshalAs(UnmanagedType.Struct)] out object Description);
    }
}

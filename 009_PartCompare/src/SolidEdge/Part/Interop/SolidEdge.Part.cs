/*
 * Declares .NET views of a part-modeling library's COM automation objects and the enums their
 * methods take or return. Every interface is a dispinterface, so members are reached through
 * IDispatch by DispId, and TypeIdentifier lets the runtime match each declaration to others with
 * the same GUID or scope and name. The call path runs from a Constructions collection, through
 * Item to a ConstructionModel, and from there to its Intersects collection or other Boolean
 * collections. Constructions also exposes CopyConstructions, whose Add returns a CopyConstruction
 * that reports its status with GetStatusEx and can be removed with Delete. Coordinate systems and
 * family members follow the same collection-then-item pattern.
 */
namespace SolidEdge.Part.Interop
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The integers are sent to the server unchanged and have to match its constants.
    /// </summary>
    [TypeIdentifier("8A7EFA42-F000-11D1-BDFC-080036B4D502", "SolidEdge.Part.Interop.AddBodyTypeConstants")]
    public enum AddBodyTypeConstants
    {
        igPartType = 1,
        igSheetMetalType = 2
    }

    /// <summary>
    /// Each property call queries the live model object, so repeated reads return whatever the
    /// server currently holds.
    /// </summary>
    [ComImport]
    [Guid("20C65610-AF87-11D1-A255-0800362BDC02")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeIdentifier]
    public interface ConstructionModel
    {
        [DispId(0x2c)]
        Unions Unions { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x2c)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0x2d)]
        Subtracts Subtracts { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x2d)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0x2e)]
        Intersects Intersects { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x2e)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// Body is returned as an untyped dispatch object; the caller has to cast it or use late
        /// binding to work with it.
        /// </summary>
        [DispId(0x31)]
        object Body { [DispId(0x31), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)] get; }

        /// <summary>
        /// BodyName has both a getter and a setter, and both travel as BSTRs, so assigning a string
        /// renames the body on the server side.
        /// </summary>
        [DispId(0x7f)]
        string BodyName { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x7f)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x7f)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
    }

    /// <summary>
    /// Item is the default member, at DispId 0, and returns the typed ConstructionModel directly,
    /// unlike the geometry collection, which returns a bare object.
    /// </summary>
    [ComImport]
    [Guid("C42C9A10-90F2-11D1-A24E-0800362BDC02")]
    [DefaultMember("Item")]
    [TypeIdentifier]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface Constructions : IEnumerable
    {
        [DispId(5)]
        int Count { [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }

        [DispId(14)]
        CopyConstructions CopyConstructions { [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// The index is a VARIANT; which kinds of index the server accepts is decided on its side.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ConstructionModel Item([In, MarshalAs(UnmanagedType.Struct)] object Index);
    }

    [ComImport]
    [Guid("A71C54E7-F998-11D2-BEE5-080036B4D502")]
    [TypeIdentifier]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CoordinateSystem
    {
        /// <summary>
        /// All six results come back as VARIANTs, so the caller converts each one to a number. If
        /// RelativeToParent or ZFirstRotation is left out, C# passes a missing value and the
        /// server's default applies.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(3)]
        void GetOrientation([Optional, MarshalAs(UnmanagedType.Struct)] out object XOffset, [Optional, MarshalAs(UnmanagedType.Struct)] out object YOffset, [Optional, MarshalAs(UnmanagedType.Struct)] out object ZOffset, [Optional, MarshalAs(UnmanagedType.Struct)] out object XRotation, [Optional, MarshalAs(UnmanagedType.Struct)] out object YRotation, [Optional, MarshalAs(UnmanagedType.Struct)] out object ZRotation, [In, Optional, MarshalAs(UnmanagedType.Struct)] object RelativeToParent, [In, Optional, MarshalAs(UnmanagedType.Struct)] object ZFirstRotation);
        
        /// <summary>
        /// The DispId for Delete differs from one interface to the next in this code (7, 0x2014,
        /// 0x1390), so copying a declaration between interfaces would invoke a different member.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Delete();

        /// <summary>
        /// The name of the Coordinate System.
        /// </summary>
        [DispId(5046)]
        string DisplayName { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(5046)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    [ComImport]
    [Guid("A71C54F3-F998-11D2-BEE5-080036B4D502")]
    [DefaultMember("Item")]
    [TypeIdentifier]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CoordinateSystems : IEnumerable
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CoordinateSystem Item([In, MarshalAs(UnmanagedType.Struct)] object Index);

        /// <summary>
        /// The matrix has to be a SAFEARRAY of doubles; its layout is defined by the server.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x10)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CoordinateSystem AddByMatrix([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_R8)] ref Array Matrix);
    }

    [ComImport]
    [Guid("20033070-90F0-11D1-A24E-0800362BDC02")]
    [TypeIdentifier]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CopyConstruction
    {
        /// <summary>
        /// Delete removes the copy on the server, so a reference held in .NET is not meant to be
        /// used afterwards.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x2014)]
        void Delete();

        /// <summary>
        /// The return value gives the status as a FeatureStatusConstants value, and Description
        /// comes back as a VARIANT that the caller converts.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x13c1)]
        FeatureStatusConstants GetStatusEx([Optional, MarshalAs(UnmanagedType.Struct)] out object Description);
    }

    [ComImport]
    [Guid("5C1D6360-90F0-11D1-A24E-0800362BDC02")]
    [TypeIdentifier]
    [DefaultMember("Item")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CopyConstructions : IEnumerable
    {
        /// <summary>
        /// Only FileName is required; the other thirteen parameters are optional VARIANTs. A C#
        /// caller can leave them out, and each omitted one reaches the server as a missing value,
        /// so the server's defaults apply. The inclusion flags, NumberOfIncludeBodies and
        /// IncludeBodies are sent independently of one another, so any agreement between the count
        /// and the body list is left to the caller.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CopyConstruction Add([In, MarshalAs(UnmanagedType.BStr)] string FileName, [In, Optional, MarshalAs(UnmanagedType.Struct)] object XScale, [In, Optional, MarshalAs(UnmanagedType.Struct)] object YScale, [In, Optional, MarshalAs(UnmanagedType.Struct)] object ZScale, [In, Optional, MarshalAs(UnmanagedType.Struct)] object MirrorPlane, [In, Optional, MarshalAs(UnmanagedType.Struct)] object FamilyOfPartsMember, [In, Optional, MarshalAs(UnmanagedType.Struct)] object CoordinateSystem, [In, Optional, MarshalAs(UnmanagedType.Struct)] object IncludeDesignBody, [In, Optional, MarshalAs(UnmanagedType.Struct)] object IncludeConstructionSolidBodies, [In, Optional, MarshalAs(UnmanagedType.Struct)] object IncludeConstructionSurfaceBodies, [In, Optional, MarshalAs(UnmanagedType.Struct)] object IncludeConstructionCurveBodies, [In, Optional, MarshalAs(UnmanagedType.Struct)] object NumberOfIncludeBodies, [In, Optional, MarshalAs(UnmanagedType.Struct)] object IncludeBodies, [In, Optional, MarshalAs(UnmanagedType.Struct)] object CopyColors);

        [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CopyConstruction Item([In, MarshalAs(UnmanagedType.Struct)] object Index);
    }

    [ComImport]
    [Guid("5814CE60-BFA1-11D1-B535-0060973D474C")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeIdentifier]
    public interface FamilyMember
    {
        /// <summary>
        /// Status reads back as a FamilyMemberStatusConstants value.
        /// </summary>
        [DispId(0x1f)]
        FamilyMemberStatusConstants Status { [DispId(0x1f), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }

        [DispId(0x13b6)]
        string DisplayName { [DispId(0x13b6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        /// <summary>
        /// DocumentName can be both read and set as a BSTR.
        /// </summary>
        [DispId(0x20)]
        string DocumentName { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x20)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x20)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
    }

    [ComImport]
    [Guid("5814CE61-BFA1-11D1-B535-0060973D474C")]
    [TypeIdentifier]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch), DefaultMember("Item")]
    public interface FamilyMembers : IEnumerable
    {
        [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        FamilyMember Item([In, MarshalAs(UnmanagedType.Struct)] object Index);
    }

    /// <summary>
    /// These values run from 0 to 4 and map directly onto the integers the server returns.
    /// </summary>
    [TypeIdentifier("8A7EFA42-F000-11D1-BDFC-080036B4D502", "SolidEdge.Part.Interop.FamilyMemberStatusConstants")]
    public enum FamilyMemberStatusConstants
    {
        seStatusLinkBroken = 4,
        seStatusNotCreated = 1,
        seStatusOutOfDate = 3,
        seStatusUnknown = 0,
        seStatusUpToDate = 2
    }

    /// <summary>
    /// The five values are consecutive integers, so code that tests for them is clearer comparing
    /// by name than by number.
    /// </summary>
    [TypeIdentifier("8A7EFA42-F000-11D1-BDFC-080036B4D502", "SolidEdge.Part.Interop.FeatureStatusConstants")]
    public enum FeatureStatusConstants
    {
        igFeatureOK = 0x4881f496,
        igFeatureFailed = 0x4881f497,
        igFeatureWarned = 0x4881f498,
        igFeatureSuppressed = 0x4881f499,
        igFeatureRolledBack = 0x4881f49a
    }

    [ComImport]
    [Guid("C97077C4-567C-4F98-A645-F0F8326953FE")]
    [TypeIdentifier]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface Intersect
    {
        /// <summary>
        /// Delete here uses its own DispId, 0x1390.
        /// </summary>
        [DispId(0x1390), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Delete();

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x13c1)]
        FeatureStatusConstants GetStatusEx([Optional, MarshalAs(UnmanagedType.Struct)] out object Description);
    }

    [ComImport]
    [Guid("ABE70C87-2BCE-4EBD-B76B-AE233DA4FD64")]
    [DefaultMember("Item"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeIdentifier]
    public interface Intersects : IEnumerable
    {
        [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Intersect Item([In, MarshalAs(UnmanagedType.Struct)] object Index);

        /// <summary>
        /// Each array is a SAFEARRAY of dispatch pointers, so its elements have to be COM objects.
        /// The target and tool counts travel separately from the arrays, so the caller keeps each
        /// count in step with its array. The two option arguments are passed by value as enum
        /// integers.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x68)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Intersect Add([In] int nNumTargets, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref Array TargetArray, [In] int nNumTools, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref Array ToolsArray, [In] SETargetDesignBodyOption TargetDesignBodyOption, [In] SETargetConstructionBodyOption TargetConstructionBodyOption);
    }
}

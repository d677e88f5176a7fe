/*
 * Declares .NET views of a solid-modeling geometry library's COM face objects and the integer
 * constant sets they use. Calls run late-bound through IDispatch, so each member's DispId has to
 * match the server; member order does not matter. A Faces collection is indexed through Item,
 * which returns a plain dispatch object that the caller casts to Face. Face then reports its
 * geometric type as a GNTTypePropertyConstants value, its area, its identifiers and its bounding
 * range. No state is held on the .NET side: every property read goes to the live COM object.
 */
namespace SolidEdge.Geometry.Interop
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// DispId 0 with DefaultMember("Item") makes Item the default, indexer-style member, and
    /// IEnumerable lets foreach walk the COM collection's own enumerator.
    /// </summary>
    [ComImport]
    [TypeIdentifier]
    [DefaultMember("Item")]
    [Guid("09FCA061-DFBF-11D0-A275-080036C5ED02"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface Faces : IEnumerable
    {
        /// <summary>
        /// The index travels as a VARIANT, and the result comes back as a bare dispatch object, so
        /// the caller casts it to Face.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(0)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Item([In, MarshalAs(UnmanagedType.Struct)] object index);
    }
    /// <summary>
    /// These values are passed to the server as they stand, so each has to stay equal to the
    /// library's constant; declaration order is irrelevant.
    /// </summary>
    [TypeIdentifier("3E2B3BE1-F0B9-11D1-BDFD-080036B4D502", "SolidEdge.Geometry.Interop.FeatureTopologyQueryTypeConstants")]
    public enum FeatureTopologyQueryTypeConstants
    {
        igQueryAll = 1,
        igQueryCone = 7,
        igQueryCylinder = 10,
        igQueryEllipse = 4,
        igQueryPlane = 6,
        igQueryRoundable = 2,
        igQuerySpline = 5,
        igQuerySphere = 9,
        igQueryStraight = 3,
        igQueryTorus = 8
    }

    [ComImport, TypeIdentifier]
    [Guid("09FCA063-DFBF-11D0-A275-080036C5ED02"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface Face
    {
        [DispId(0x30)]
        GNTTypePropertyConstants Type { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x30)] get; }
        [DispId(0xe0)]
        double Area { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0xe0)] get; }
        [DispId(0x260)]
        int ID { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x260)] get; }
        [DispId(0x261)]
        int Tag { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x261)] get; }

        /// <summary>
        /// Both arrays are SAFEARRAYs of doubles passed by reference with In and Out, so the
        /// coordinates the server writes come back in the caller's variables.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x84)]
        void GetExactRange([In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array MinRangePoint, [In, Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_R8)] ref Array MaxRangePoint);
    }

    /// <summary>
    /// Face.Type returns one of these; a value missing from this list still converts to the enum as
    /// an unnamed number rather than failing.
    /// </summary>
    [TypeIdentifier("3E2B3BE1-F0B9-11D1-BDFD-080036B4D502", "SolidEdge.Geometry.Interop.GNTTypePropertyConstants")]
    public enum GNTTypePropertyConstants
    {
        igBody = 167551091,
        igShell = 167551088,
        igFace = 167551075,
        igLoop = 167551097,
        igEdgeUse = 167551099,
        igEdge = 167551093,
        igVertex = 167551101,
        igBSplineSurface = 1465959633,
        igCylinder = -114972029,
        igCone = -114972031,
        igPlane = -1909484335,
        igMesh = -2071771273,
        igSphere = -114972027,
        igTorus = -114972025,
        igBSplineCurve = 167551103,
        igCircle = 167551105,
        igEllipse = 167551107,
        igLine = 167551109,
        igPLine = 434530178,
        igParamBSplineCurve = -1811952078,
        igCurveBody = -1020639371,
        igCurvePath = -1020639369,
        igCurve = -1020639367,
        igCurveVertex = -1020639365,
        igShells = 167551078,
        igFaces = 167551073,
        igLoops = 167551080,
        igEdgeUses = 167551095,
        igEdges = 167551084,
        igVertices = 167551086
    }
}

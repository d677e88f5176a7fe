// Stands in for the CAD system's geometry interop (SolidEdge.Geometry.Interop): the body members the project's code calls.
using System;

namespace SolidEdge.Geometry.Interop
{
    public interface Body
    {
        /// <summary>The faces of the body that fit the query, as a Faces collection.</summary>
        [System.Runtime.CompilerServices.IndexerName("Faces")]
        object this[FeatureTopologyQueryTypeConstants QueryType] { get; }
        double Volume { get; }
        int Tag { get; }
        bool Visible { get; set; }
        /// <summary>Facet count by tolerance: body.FacetCount[tolerance].</summary>
        FacetCounts FacetCount { get; }
        void GetReferenceKey(ref Array ReferenceKey, out object KeySize);
        void GetExactRange(ref Array MinRangePoint, ref Array MaxRangePoint);
        void SetFacesStyle(int NumFaces, ref Array Faces, object FaceStyle);
    }

    public interface FacetCounts
    {
        int this[double Tolerance] { get; }
    }
}

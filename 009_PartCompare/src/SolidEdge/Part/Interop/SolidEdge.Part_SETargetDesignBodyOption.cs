/*
 * Chooses how non-manifold results are handled for design bodies: several bodies (0), failing (1),
 * or one body (2).
 */
namespace SolidEdge.Part.Interop
{
	using System.Runtime.InteropServices;
	using System.Runtime.Versioning;

	[TypeIdentifier("8A7EFA42-F000-11D1-BDFC-080036B4D502", "SolidEdge.Part.Interop.SETargetDesignBodyOption")]
	public enum SETargetDesignBodyOption
	{
		igCreateMultipleDesignBodiesOnNonManifoldOption,
		igFailOnNonManifoldOption,
		igCreateSingleDesignBodyOnNonManifoldOption
	}
}

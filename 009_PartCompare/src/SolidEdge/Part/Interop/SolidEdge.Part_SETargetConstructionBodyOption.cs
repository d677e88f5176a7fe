/*
 * Chooses how non-manifold results form construction bodies: several bodies (0) or one general
 * body (1).
 */
namespace SolidEdge.Part.Interop
{
	using System.Runtime.InteropServices;
	using System.Runtime.Versioning;

	[TypeIdentifier("8A7EFA42-F000-11D1-BDFC-080036B4D502", "SolidEdge.Part.Interop.SETargetConstructionBodyOption")]
	public enum SETargetConstructionBodyOption
	{
		igCreateMultipleConstructionBodiesOnNonManifoldOption,
		igCreateSingleConstructionGeneralBodyOnNonManifoldOption
	}
}

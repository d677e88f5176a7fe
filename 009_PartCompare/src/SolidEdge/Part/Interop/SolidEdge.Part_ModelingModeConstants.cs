/*
 * Lists the part-document modeling modes used by the COM ModelingMode property.
 */
namespace SolidEdge.Part.Interop
{
	using System.Runtime.InteropServices;
	using System.Runtime.Versioning;

	[TypeIdentifier("8A7EFA42-F000-11D1-BDFC-080036B4D502", "SolidEdge.Part.Interop.ModelingModeConstants")]
	public enum ModelingModeConstants
	{
		seModelingModeSynchronous = 1,
		/// <summary>
		/// Implicitly equals 2.
		/// </summary>
		seModelingModeOrdered
	}
}

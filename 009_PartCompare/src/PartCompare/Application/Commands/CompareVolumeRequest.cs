/*
 * Request type for volume comparison; it adds no members to BaseGeometryRequest.
 */
namespace PartCompare.Application.Commands
{
	public class CompareVolumeRequest : BaseGeometryRequest
	{
	}
}

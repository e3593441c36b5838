/*
 * Pairs a long Start and a long End in an immutable record with value equality.
 */
namespace Util
{
	public record LineRange(long Start, long End);
}

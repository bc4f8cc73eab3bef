/*
 * Declares an empty class with no members or state.
 */
namespace BM3Infrastructure.Common;

public class BasicRegions
{
}

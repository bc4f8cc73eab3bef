/*
 * Declares an empty public Library class in this namespace.
 */
namespace bm3dotnet
{
    public class Library
    {
    }
}

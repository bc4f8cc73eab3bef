/*
 * Marker interface with no members; implementing it requires nothing.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Interfaces
{
    public interface IBridgemateLocalSettings
    {
    }
}

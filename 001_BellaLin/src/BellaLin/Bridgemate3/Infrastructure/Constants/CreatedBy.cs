/*
 * String constants naming who created a record: BCS or App.
 */
namespace BellaLin.Bridgemate3.Infrastructure.Constants;

public static class CreatedBy
{
    public const string BCS = "BCS";
    public const string App = "App";
}

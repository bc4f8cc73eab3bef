using BellaLin.Bridge.Net5.Domain;
using BellaLin.Bridge.Net5.Factories;

namespace BellaLin.Bridgemate3.Infrastructure;

/// <summary>
/// Looks up a hand record by section letter and board number.
/// </summary>
public interface IGetHandrecord
{
    BridgeHandrecord GetHandrecord(string sectionLetter, int boardNumber);
}

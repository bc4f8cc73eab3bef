/*
 * Gets the hand record for one board number in one section.
 */
using BellaLin.Bridge.Net5.Domain;

namespace BellaLin.Bridgemate3.Infrastructure;

public interface IGetHandrecord
{
    BridgeHandrecord GetHandrecord(string sectionLetter, int boardNumber);
}

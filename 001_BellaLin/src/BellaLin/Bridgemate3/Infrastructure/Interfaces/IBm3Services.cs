using System.Threading.Tasks;

namespace BellaLin.Bridgemate3.Infrastructure.Interfaces;

/// <summary>
/// Raw byte transport; bytes passed in and returned carry no framing added here.
/// </summary>
public interface IBm3Services
{
    Task<bool> ConnectToServiceAsync();
    Task WriteBytes(byte[] bytes);
    Task<byte[]> ReadBytes();
}

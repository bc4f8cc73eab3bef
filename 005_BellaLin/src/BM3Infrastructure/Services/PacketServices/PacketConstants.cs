/*
 * Start and end marker bytes that frame every packet: the ASCII STX and ETX control codes.
 */
namespace BM3Infrastructure.Services.PacketServices
{
    public static class PacketConstants
    {
        public static byte Stx {
            get
            {
                return 0x02;
            }
        }
        public static byte Etx
        {
            get
            {
                return 0x03;
            }
        }
    }
}

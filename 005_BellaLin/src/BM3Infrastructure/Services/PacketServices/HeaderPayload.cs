/*
 * The packet header is a single command byte, written and read right after Stx.
 */
namespace BM3Infrastructure.Services.PacketServices
{
    public class HeaderPayload 
    {
        public byte Command {get;  set;}

        public void Write(IDataOutputStream outputStream)
        {
            outputStream.Write(Command);
        }
        
        public void Read(IDataInputStream inputStream)
        {
            Command = inputStream.ReadByte();
        }
    }
}

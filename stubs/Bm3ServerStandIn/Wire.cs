// Stand-in for the Bridgemate 3 server device: the byte layer of its wire protocol. A frame is
// 02, command, 4-byte big-endian length, payload, CRC-16/CCITT-FALSE (big-endian) over
// command + length + payload, 03. Fields are big-endian; strings are a one-byte byte count + UTF-8.
using System.Buffers.Binary;
using System.Text;

namespace Bm3ServerStandIn;

static class Frame
{
    const byte Stx = 0x02, Etx = 0x03;

    // The client reads a reply as 6 header bytes and then length + 1 more, the last being Etx, so the
    // length a reply carries counts the CRC and Etx beyond the payload. Requests carry the payload length.
    const int ReplyLengthExtra = 2;

    public static ushort Crc(ReadOnlySpan<byte> data)
    {
        ushort crc = 0xFFFF;
        foreach (var b in data)
        {
            crc ^= (ushort)(b << 8);
            for (var i = 0; i < 8; i++)
                crc = (crc & 0x8000) != 0 ? (ushort)((crc << 1) ^ 0x1021) : (ushort)(crc << 1);
        }
        return crc;
    }

    /// <summary>Reads one request frame; Error is set when its end marker or CRC is wrong.</summary>
    public static async Task<(byte Cmd, byte[] Payload, string Error)> ReadAsync(Stream s)
    {
        var one = new byte[1];
        do await s.ReadExactlyAsync(one); while (one[0] != Stx);
        var head = new byte[5];
        await s.ReadExactlyAsync(head);
        var length = BinaryPrimitives.ReadInt32BigEndian(head.AsSpan(1));
        if (length is < 0 or > 16 << 20) throw new InvalidDataException($"Invalid payload length {length}");
        var rest = new byte[length + 3];
        await s.ReadExactlyAsync(rest);
        var payload = rest[..length];
        var error = rest[^1] != Etx ? "Frame does not end with Etx"
            : BinaryPrimitives.ReadUInt16BigEndian(rest.AsSpan(length)) != Crc([.. head, .. payload]) ? "Checksum error"
            : null;
        return (head[0], payload, error);
    }

    public static byte[] Build(byte cmd, byte[] payload)
    {
        var f = new byte[payload.Length + 9];
        f[0] = Stx;
        f[1] = cmd;
        BinaryPrimitives.WriteInt32BigEndian(f.AsSpan(2), payload.Length + ReplyLengthExtra);
        payload.CopyTo(f, 6);
        BinaryPrimitives.WriteUInt16BigEndian(f.AsSpan(6 + payload.Length), Crc(f.AsSpan(1, 5 + payload.Length)));
        f[^1] = Etx;
        return f;
    }
}

/// <summary>Reads the fields of a request payload; every number comes back as a long.</summary>
sealed class In(byte[] data)
{
    int _pos;

    public int Left => data.Length - _pos;
    public int Peek() => data[_pos];
    public long B() => Take(1)[0];
    public long H() => BinaryPrimitives.ReadInt16BigEndian(Take(2));
    public long I() => BinaryPrimitives.ReadInt32BigEndian(Take(4));
    public long L() => BinaryPrimitives.ReadInt64BigEndian(Take(8));
    public string S() => Encoding.UTF8.GetString(Take((int)B()));

    ReadOnlySpan<byte> Take(int n)
    {
        if (n > Left) throw new InvalidDataException("payload too short");
        _pos += n;
        return data.AsSpan(_pos - n, n);
    }
}

/// <summary>Writes the fields of a reply payload.</summary>
sealed class Out
{
    readonly MemoryStream _m = new();

    public int Length => (int)_m.Length;
    public Out B(long v) { _m.WriteByte((byte)v); return this; }
    public Out H(long v) { Span<byte> b = stackalloc byte[2]; BinaryPrimitives.WriteInt16BigEndian(b, (short)v); return Raw(b); }
    public Out HLe(long v) { Span<byte> b = stackalloc byte[2]; BinaryPrimitives.WriteInt16LittleEndian(b, (short)v); return Raw(b); }
    public Out I(long v) { Span<byte> b = stackalloc byte[4]; BinaryPrimitives.WriteInt32BigEndian(b, (int)v); return Raw(b); }
    public Out L(long v) { Span<byte> b = stackalloc byte[8]; BinaryPrimitives.WriteInt64BigEndian(b, v); return Raw(b); }
    public Out Raw(ReadOnlySpan<byte> bytes) { _m.Write(bytes); return this; }
    public byte[] ToArray() => _m.ToArray();

    public Out S(string v)
    {
        var b = Encoding.UTF8.GetBytes(v ?? "");
        var n = Math.Min(b.Length, 255);
        _m.WriteByte((byte)n);
        _m.Write(b, 0, n);
        return this;
    }
}

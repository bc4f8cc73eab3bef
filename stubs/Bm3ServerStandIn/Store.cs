// Stand-in for the Bridgemate 3 server device: its record store. Per kind, records are kept by their
// key fields and laid out as the Get replies return them: Puts store, Gets filter on the request's flag
// bits, Deletes remove what the filter names.
using KV = System.Collections.Generic.KeyValuePair<string, string>;

namespace Bm3ServerStandIn;

sealed partial class Device
{
    // Field types of a record layout: s String8, b byte, h int16, i int32, l int64,
    // n int16 count + int32 list, d bridgemate settings (int16 little-endian count + key/value pairs).
    sealed record Kind(string Layout, params int[] Key);

    static readonly Dictionary<string, Kind> Kinds = new()
    {
        ["session"] = new("ssl", 0),
        ["section"] = new("sssiihbbsb", 1),
        ["scoring"] = new("ib", 0),
        ["table"] = new("si", 0, 1),
        ["bridgemate"] = new("sibsbbbi", 0, 1, 2),       // section, table, direction, mac, battery, connected, locked, mode
        ["hand"] = new("ii" + new string('s', 16) + new string('b', 20), 0, 1),
        ["settings"] = new("sibd", 0, 1, 2),
        ["tdcall"] = new("sibbil", 0, 1, 2),            // section, table, direction, connected, round, time
        ["player"] = new("sssss", 0),                    // id, first, last, country, club location
        ["team"] = new("iss", 0),
        ["member"] = new("issssb", 0, 1),
        ["board"] = new("siin", 0, 1, 2),
        ["movement"] = new("siibiiiiiiiisii", 0, 1, 2),  // ..., pair NS, pair EW, N, E, S, W, team NS, team EW, opponent
        ["result"] = new("siiibibbbbbbbbb", 0, 1, 2, 3, 4),
        ["participation"] = new("siibbsssss", 0, 1, 2, 3, 4),
        ["timer"] = new("sibiib", 0, 1),
        ["barcat"] = new("bhs", 0),
        ["baritem"] = new("bbhis", 0),
    };

    // Replies whose record count the client reads little-endian (BitConverter.ToInt16).
    static readonly HashSet<byte> LittleEndianCount = [0x26, 0x31, 0x41, 0x49, 0x4B];

    static string KeyOf(string kind, object[] rec) => string.Join('\u001f', Kinds[kind].Key.Select(i => rec[i]));

    object[] Find(string kind, params object[] key) => _db[kind].GetValueOrDefault(KeyOf(kind, key));

    void Store(string kind, object[] rec) => _db[kind][KeyOf(kind, rec)] = rec;

    /// <summary>Stores every record of a put (one, or many back to back) as it is read.</summary>
    (byte, byte[]) Put(In r, string kind, Func<object[]> readOne)
    {
        while (r.Left > 0) Store(kind, readOne());
        return Ok();
    }

    (byte, byte[]) Reply(byte cmd, string kind, Func<object[], bool> match) => Reply(cmd, kind, _db[kind].Values.Where(match));

    /// <summary>Writes the records in key order, as the device answers from its tables.</summary>
    (byte, byte[]) Reply(byte cmd, string kind, IEnumerable<object[]> records)
    {
        var list = Kinds[kind].Key.Aggregate(records.OrderBy(_ => 0), (o, i) => o.ThenBy(rec => rec[i])).ToList();
        var w = new Out();
        if (cmd == 0x33) w.B(list.Count);
        else if (LittleEndianCount.Contains(cmd)) w.HLe(list.Count);
        else w.H(list.Count);
        list.ForEach(rec => Write(w, Kinds[kind].Layout, rec));
        return (cmd, w.ToArray());
    }

    /// <summary>A delete that names records and finds none is refused; one without a filter always succeeds.</summary>
    (byte, byte[]) Delete(string kind, (Func<object[], bool> Match, bool Any) filter) =>
        Remove(kind, filter.Match) == 0 && filter.Any ? Fail(3, $"No matching {kind} found") : Ok();

    int Remove(string kind, Func<object[], bool> match)
    {
        var keys = _db[kind].Where(e => match(e.Value)).Select(e => e.Key).ToList();
        keys.ForEach(k => _db[kind].Remove(k));
        return keys.Count;
    }

    (byte, byte[]) Update(string kind, Func<object[], bool> match, bool any, Action<object[]> change)
    {
        var hits = _db[kind].Values.Where(match).ToList();
        foreach (var rec in hits)
        {
            var copy = (object[])rec.Clone();
            change(copy);
            Store(kind, copy);
        }
        return hits.Count == 0 && any ? Fail(3, $"No matching {kind} found") : Ok();
    }

    static object[] Read(In r, string layout) => layout.Select(c => c switch
    {
        's' => r.S(),
        'b' => r.B(),
        'h' => r.H(),
        'i' => r.I(),
        'l' => r.L(),
        'n' => (object)Enumerable.Range(0, (int)r.H()).Select(_ => r.I()).ToArray(),
        _ => throw new ArgumentOutOfRangeException(nameof(layout)),
    }).ToArray();

    static void Write(Out w, string layout, object[] rec)
    {
        for (var i = 0; i < layout.Length; i++)
        {
            switch (layout[i])
            {
                case 's': w.S((string)rec[i]); break;
                case 'b': w.B((long)rec[i]); break;
                case 'h': w.H((long)rec[i]); break;
                case 'i': w.I((long)rec[i]); break;
                case 'l': w.L((long)rec[i]); break;
                case 'n':
                    w.H(((long[])rec[i]).Length);
                    foreach (var n in (long[])rec[i]) w.I(n);
                    break;
                case 'd':
                    w.HLe(((List<KV>)rec[i]).Count);
                    foreach (var kv in (List<KV>)rec[i]) w.S(kv.Key).S(kv.Value);
                    break;
            }
        }
    }

    // ---- request filters ----

    /// <summary>
    /// A filter block: a flags byte, then every filter value. Bit k of the flags applies value k to record
    /// field at[k]; a one-value filter applies whenever a flag is set.
    /// </summary>
    static (Func<object[], bool> Match, bool Any) Filter(In r, string layout, params int[] at)
    {
        var flags = r.B();
        return (Bits(flags, Read(r, layout), at), flags != 0);
    }

    static Func<object[], bool> Bits(long flags, object[] v, params int[] at) =>
        rec => at.Select((field, k) => (at.Length == 1 ? flags == 0 : (flags >> k & 1) == 0) || Equals(rec[field], v[k])).All(ok => ok);

    /// <summary>Leading fields the client writes only each with the one before, up to a fixed tail.</summary>
    static object[] Nested(In r, string layout, int tail) =>
        layout.TakeWhile(_ => r.Left > tail).Select(c => Read(r, c.ToString())[0]).ToArray();

    static Func<object[], bool> Prefix(object[] v) => rec => v.Select((x, k) => Equals(rec[k], x)).All(ok => ok);

    /// <summary>Bar filter: flags, then one id byte when filtered. at = -1: flags 1 names an item, 2 a category.</summary>
    static (Func<object[], bool> Match, bool Any) ByteFilter(In r, int at)
    {
        var flags = r.B();
        if (r.Left == 0) return (_ => true, false);
        var id = r.B();
        var field = at >= 0 ? at : flags == 2 ? 1 : 0;
        return (rec => Equals(rec[field], id), true);
    }

    /// <summary>Delete round / movement: optional section and table, the round, and "this round and later".</summary>
    static (Func<object[], bool> Match, bool Any) RoundFilter(In r)
    {
        r.B();
        var v = Nested(r, "si", 5);
        var (round, subsequent) = (r.I(), r.B() != 0);
        var prefix = Prefix(v);
        return (rec => prefix(rec) && (subsequent ? (long)rec[2] >= round : (long)rec[2] == round), true);
    }

    /// <summary>Delete board / result: section, table, round by flag bits, "later rounds too", an optional board.</summary>
    static (Func<object[], bool>, bool, long?) ResultFilter(In r)
    {
        var f = r.B();
        object[] v = [(f & 1) != 0 ? r.S() : null, (f & 2) != 0 ? r.I() : null, (f & 4) != 0 ? r.I() : null];
        var subsequent = r.B() != 0;
        long? board = r.Left >= 4 ? r.I() : null;
        return (rec => v.Select((x, k) => x == null || (k == 2 && subsequent ? (long)rec[2] >= (long)x : Equals(rec[k], x))).All(ok => ok),
            (f & 7) != 0, board);
    }
}

// Stand-in for the Bridgemate 3 server device: what its table terminals do, read from standard input
// one action a line, and the event queue the server keeps of them (PollNewEventData / AckNewEventData).
//   result <section> <table> <round> <board> <contract> <declarer> <tricks> [<lead>]   e.g. result A 1 1 3 4SX N 10 HK
//   result <section> <table> <round> <board> PASS
//   player <section> <table> <round> <seat> <player number>
//   tdcall <section> <table> <seat> [<round>]
//   connect <section> <table> <seat> <mac address>
//   disconnect <section> <table> <seat>
//   wifi <ssid> <signal dBm> [open]        (a network in range, found by the next wifi scan)
// Seats are N, E, S, W; contracts 1C..7NT with X or XX; a lead is suit + rank (HK, C2, ST).
// Each line prints "event <id>", "ok" or "error: <why>".
namespace Bm3ServerStandIn;

sealed partial class Device
{
    readonly List<(long Id, byte[] Data)> _queue = [];
    readonly List<(string Ssid, long Signal, bool Open)> _wifiInRange = [];
    long _nextEventId = 1;

    /// <summary>Carries out one line; returns what to print, or null for a blank or # line.</summary>
    public string Terminal(string line)
    {
        var t = line.Split(' ', StringSplitOptions.RemoveEmptyEntries);
        if (t.Length == 0 || t[0].StartsWith('#')) return null;
        lock (_gate)
        {
            try
            {
                return Act(t);
            }
            catch (Exception e) when (e is FormatException or IndexOutOfRangeException or ArgumentException or OverflowException)
            {
                return $"error: {e.Message} ({line})";
            }
        }
    }

    string Act(string[] t)
    {
        if (t[0] == "wifi")
        {
            _wifiInRange.RemoveAll(n => n.Ssid == t[1]);
            _wifiInRange.Add((t[1], long.Parse(t[2]), t.Length > 3 && t[3] == "open"));
            return "ok";
        }
        var (section, table) = (t[1].ToUpperInvariant(), long.Parse(t[2]));
        SectionNumber(section);
        switch (t[0])
        {
            case "result":
                return Result(section, table, Byte(t[3]), Byte(t[4]), t[5..]);
            case "player":
                // Entered on the table's North terminal, before play.
                return Enqueue(7, section, table, 1, new Out().B(Byte(t[3])).B(10).B(Seat(t[4]) - 1).S(t[5]));
            case "tdcall":
            {
                var (seat, round) = (Seat(t[3]), t.Length > 4 ? Byte(t[4]) : 0);
                Store("tdcall", [section, table, seat, Find("bridgemate", section, table, seat)?[5] ?? 0L, round, Clock()]);
                return Enqueue(19, section, table, seat, new Out().B(round).B(1));
            }
            case "connect":
            case "disconnect":
            {
                var (seat, connect) = (Seat(t[3]), t[0] == "connect");
                var b = Find("bridgemate", section, table, seat) ?? [section, table, seat, "", 0L, 0L, 0L, 0L];
                var mac = connect ? t[4] : (string)b[3];
                Store("bridgemate", [.. b[..3], mac, connect ? 100L : b[4], connect ? 1L : 0L, b[6], b[7]]);
                return connect
                    ? Enqueue(2, section, table, seat, new Out().B(0).S(mac))
                    : Enqueue(3, section, table, seat, new Out().S(mac));
            }
            default:
                throw new ArgumentException($"unknown action '{t[0]}'");
        }
    }

    /// <summary>A board result entered at a table: queued as SaveBoardResult and stored as a board result.</summary>
    string Result(string section, long table, long round, long board, string[] a)
    {
        var contract = a[0].ToUpperInvariant();
        var pass = contract == "PASS";
        var (declarer, tricks) = pass ? (0L, 0L) : (Seat(a[1]), long.Parse(a[2]));
        long level = 90, denomination = 0, stake = 0, suit = 0, rank = 0;   // 90: passed
        if (!pass)
        {
            var bare = contract.TrimEnd('X');
            (level, stake) = (bare[0] - '0', contract.Length - bare.Length + 1);
            denomination = bare[1..] == "NT" ? 5 : bare.Length == 2 ? "CDHS".IndexOf(bare[1]) + 1 : 0;
            if (a.Length > 3)
                (suit, rank) = ("CDHS".IndexOf(char.ToUpperInvariant(a[3][0])) + 1, "23456789TJQKA".IndexOf(char.ToUpperInvariant(a[3][^1])) + 2);
            if (level is < 1 or > 7 || denomination == 0 || stake > 3 || tricks is < 0 or > 13 || a.Length > 3 && (suit == 0 || rank < 2))
                throw new FormatException("expected a contract like 4S, 3NTX or PASS, a seat, 0-13 tricks and a lead like HK");
        }

        // The terminal knows the pairs (or players) from the movement: NS and EW pairs, or N, E, S, W.
        var m = Find("movement", section, table, round);
        long[] seats = m == null ? [0, 0, 0, 0]
            : (long)m[6] != 0 ? [(long)m[6], (long)m[7], (long)m[8], (long)m[9]]
            : [(long)m[4], (long)m[5], 0, 0];
        byte[] bytes = pass
            ? [0, 0, 0x0F]
            : [(byte)((stake - 1) << 6 | (denomination - 1) << 3 | level), (byte)((declarer - 1) << 6 | tricks),
               (byte)(suit == 0 ? 0 : (suit - 1) << 4 | rank)];

        Store("result", [section, table, round, board, 1L, seats[0], 0L, declarer, denomination, level, stake, tricks, suit, rank, 1L]);
        return Enqueue(12, section, table, 1, new Out().B(round).B(board).Raw(bytes).I(seats[0]).I(seats[1]).I(seats[2]).I(seats[3]));
    }

    /// <summary>Queues an event: id, session of the section, type, length, section number, table, terminal seat, body, time.</summary>
    string Enqueue(long type, string section, long table, long seat, Out body)
    {
        var id = _nextEventId++;
        var session = _db["section"].Values.FirstOrDefault(s => Equals(s[1], section))?[0] ?? "";
        var rest = new Out().B(SectionNumber(section)).H(table).B(seat - 1).Raw(body.ToArray()).L(Clock());
        _queue.Add((id, new Out().I(id).S((string)session).B(type).H(rest.Length).Raw(rest.ToArray()).ToArray()));
        return $"event {id}";
    }

    static long SectionNumber(string s) =>
        s.Length is >= 1 and <= 3 && s[0] is >= 'A' and <= 'Z' && s.All(c => c == s[0])
            ? (s.Length - 1) * 26 + s[0] - 'A' + 1
            : throw new FormatException($"section '{s}' is not one of A-Z, AA-ZZ, AAA-ZZZ");

    static long Seat(string s) =>
        "NESW".IndexOf(s.ToUpperInvariant()) is var i and >= 0 && s.Length == 1 ? i + 1 : throw new FormatException($"seat '{s}' is not N, E, S or W");

    static long Byte(string s) =>
        long.Parse(s) is var v and >= 0 and <= 255 ? v : throw new FormatException($"{s} is outside 0-255");
}

// Stand-in for the Bridgemate 3 server device: the state it keeps and its answer to each command.
// Event data (sessions, sections, tables, movements, results, players ...) sits in the record store
// (Store.cs); variables, clock, registration, update state, wifi and the event queue are kept here.
using KV = System.Collections.Generic.KeyValuePair<string, string>;

namespace Bm3ServerStandIn;

sealed partial class Device
{
    const int ProtocolVersion = 1, ServerVersion = 1;
    const string Firmware = "HwVersion:3;Build:standin;Serial:BM3-STANDIN", DeviceMac = "02:00:00:00:00:01";

    readonly object _gate = new();
    Dictionary<string, Dictionary<string, object[]>> _db = Kinds.Keys.ToDictionary(k => k, _ => new Dictionary<string, object[]>());
    Dictionary<string, Dictionary<string, object[]>> _saved;     // state at BeginUpdate
    Dictionary<string, string> _vars = DefaultVariables();
    TimeSpan _clockOffset;
    string _club, _registrationMessage = "";
    (long Time, long Result, string Detail) _update;
    long _wifiPower = 1, _wifiTest;
    string _wifiCurrent;
    readonly Dictionary<string, (long Auth, long? Ip, long? Mask, long? Gateway)> _wifiConfigured = new();
    List<(string Ssid, long Signal, bool Open)> _wifiScan = [];

    static Dictionary<string, string> DefaultVariables() => new() { ["RfChannel"] = "1", ["RfRegion"] = "1" };

    public static (byte, byte[]) Ok() => (0xE0, []);

    public static (byte, byte[]) Fail(int code, string message) => (0xE1, new Out().H(code).S(message).ToArray());

    public (byte, byte[]) Handle(byte cmd, byte[] payload)
    {
        lock (_gate)
        {
            try
            {
                return Answer(cmd, new In(payload));
            }
            catch (Exception e)
            {
                return Fail(1, $"Invalid request 0x{cmd:X2}: {e.Message}");
            }
        }
    }

    (byte, byte[]) Answer(byte cmd, In r)
    {
        switch (cmd)
        {
            case 0x00:
                return (0x00, new Out().I(ProtocolVersion).I(ServerVersion).S(Firmware).S("").ToArray());
            case 0x01:
            {
                var names = Enumerable.Range(0, (int)r.H()).Select(_ => r.S()).ToList();
                var unknown = names.FirstOrDefault(n => !_vars.ContainsKey(n));
                if (unknown != null) return Fail(3, $"Unknown variable '{unknown}'");
                var w = new Out().H(names.Count);
                names.ForEach(n => w.S(_vars[n]));
                return (0x01, w.ToArray());
            }
            case 0x02:
                for (var n = r.H(); n > 0; n--) _vars[r.S()] = r.S();
                return Ok();
            case 0x03:
            {
                var unknown = Enumerable.Range(0, (int)r.H()).Select(_ => r.S()).Where(n => !_vars.Remove(n)).ToList();
                return unknown.Count == 0 ? Ok() : Fail(3, $"Unknown variable(s): {string.Join(", ", unknown)}");
            }

            // Bar menu: categories and items; bar orders come from terminals, and none are held here.
            case 0x04: return Put(r, "barcat", () => Read(r, "bhs"));
            case 0x05: return Reply(0x05, "barcat", ByteFilter(r, 0).Match);
            case 0x06: return Delete("barcat", ByteFilter(r, 0));
            case 0x07: return Put(r, "baritem", () => Read(r, "bbhis"));
            case 0x08: return Reply(0x08, "baritem", ByteFilter(r, -1).Match);
            case 0x09: return Delete("baritem", ByteFilter(r, -1));
            case 0x0A:
            {
                var byIds = r.B() == 2;
                r.B();
                return byIds && r.Left > 2 ? Fail(3, "No bar order with the given id") : Ok();
            }

            case 0x10: return Put(r, "session", () => Read(r, "ssl"));
            case 0x11:
            {
                var s = Find("session", r.S());
                return s == null ? Fail(3, "Event not found") : ((byte)0x11, new Out().S((string)s[0]).S((string)s[1]).L((long)s[2]).ToArray());
            }
            case 0x12: return Reply(0x12, "session", _ => true);
            case 0x13:
            {
                var guid = r.S();
                return Delete("session", (s => guid == "" || Equals(s[0], guid), guid != ""));
            }
            case 0x18: return Put(r, "section", () => Read(r, "sssiihbbsb"));
            case 0x19: return Reply(0x19, "section", _ => true);
            case 0x1A:
            {
                var letters = r.S();
                return Delete("section", (s => Equals(s[1], letters), true));
            }
            case 0x1C: return Put(r, "scoring", () => Read(r, "ib"));
            case 0x1D: return Reply(0x1D, "scoring", _ => true);
            case 0x1E:
            {
                var id = r.I();
                return Delete("scoring", (s => Equals(s[0], id), true));
            }

            case 0x20:
            {
                var tables = new List<object[]>();
                while (r.Left > 0) tables.Add(Read(r, "si"));
                var existing = tables.FirstOrDefault(t => Find("table", t) != null);
                if (existing != null)
                    return Fail(4, $"UNIQUE constraint failed: bridgetable.section, bridgetable.table ({existing[0]}{existing[1]})");
                tables.ForEach(t => Store("table", t));
                return Ok();
            }
            case 0x21: return Reply(0x21, "table", Filter(r, "si", 0, 1).Match);
            case 0x22: return Delete("table", Filter(r, "si", 0, 1));

            case 0x24:
                return Put(r, "bridgemate", () =>
                {
                    var key = Read(r, "sib");
                    var old = Find("bridgemate", key) ?? [.. key, "", 0L, 0L, 0L, 0L];
                    return [.. key, old[3], old[4], old[5], old[6], r.I()];
                });
            case 0x25: return Reply(0x26, "bridgemate", Filter(r, "sib", 0, 1, 2).Match);
            case 0x26:
            {
                var mac = r.S();
                var found = _db["bridgemate"].Values.Where(b => Equals(b[3], mac)).ToList();
                return found.Count == 0 ? Fail(3, $"No bridgemate with MAC address '{mac}'") : Reply(0x26, "bridgemate", found.Contains);
            }
            case 0x27: return Delete("bridgemate", Filter(r, "si", 0, 1));

            case 0x28: return Put(r, "hand", () => Read(r, Kinds["hand"].Layout));
            case 0x29: return Reply(0x29, "hand", Filter(r, "ii", 0, 1).Match);
            case 0x2A: return Delete("hand", Filter(r, "ii", 0, 1));

            case 0x30:
                return Put(r, "settings", () =>
                {
                    var f = r.B();
                    object[] key = [(f & 1) != 0 ? r.S() : "", (f & 2) != 0 ? r.I() : 0L, (f & 4) != 0 ? r.B() : 0L];
                    var settings = Enumerable.Range(0, (int)r.B()).Select(_ => new KV(r.S(), r.S())).ToList();
                    var old = (List<KV>)Find("settings", key)?[3] ?? [];
                    return [.. key, old.Where(o => settings.All(s => s.Key != o.Key)).Concat(settings).ToList()];
                });
            case 0x31:
            {
                var f = r.B();
                var v = Read(r, "sibs");
                var match = Bits(f & 7, v, 0, 1, 2);
                return Reply(0x31, "settings", _db["settings"].Values.Where(match)
                    .Select(s => (f & 8) == 0 ? s : [s[0], s[1], s[2], ((List<KV>)s[3]).Where(kv => kv.Key == (string)v[3]).ToList()])
                    .Where(s => ((List<KV>)s[3]).Count > 0 || (f & 8) == 0));
            }
            case 0x32: return Delete("settings", Filter(r, "sib", 0, 1, 2));
            case 0x33: return Reply(0x33, "tdcall", Filter(r, "si", 0, 1).Match);

            case 0x34:
                return Put(r, "player", () =>
                {
                    r.B();
                    var p = Read(r, "sssss");
                    p[4] = "";   // the fifth string of a put is the search text; a get returns the club location there
                    return p;
                });
            case 0x35:
            {
                r.B();
                var id = r.Left > 0 && r.Peek() != 0 ? r.S() : null;
                var (offset, max) = r.Left >= 8 ? (r.I(), r.I()) : (0L, int.MaxValue);
                var players = _db["player"].Values.Where(p => id == null || Equals(p[0], id)).ToList();
                var page = players.Skip((int)offset).Take((int)max).ToList();
                var w = new Out().I(players.Count).H(page.Count);
                page.ForEach(p => Write(w, "sssss", p));
                return (0x35, w.ToArray());
            }
            case 0x36: return Delete("player", Filter(r, "s", 0));
            case 0x37: return (0x37, new Out().I(_db["player"].Count).ToArray());
            case 0x38: return Put(r, "team", () => { r.B(); return Read(r, "iss"); });
            case 0x39: return Reply(0x39, "team", Filter(r, "i", 0).Match);
            case 0x3A: return Delete("team", Filter(r, "i", 0));
            case 0x3C: return Put(r, "member", () => { r.B(); return Read(r, "issssb"); });
            case 0x3D: return Reply(0x3D, "member", Filter(r, "i", 0).Match);
            case 0x3E: return Delete("member", Filter(r, "i", 0));

            case 0x40: return Put(r, "board", () => Read(r, "siin"));
            case 0x41: return Reply(0x41, "board", Filter(r, "sii", 0, 1, 2).Match);
            case 0x42:
            {
                var (match, any, board) = ResultFilter(r);
                if (board == null) return Delete("board", (match, any));
                var hits = _db["board"].Values.Where(b => match(b) && ((long[])b[3]).Contains(board.Value)).ToList();
                foreach (var b in hits)
                {
                    var left = ((long[])b[3]).Where(n => n != board).ToArray();
                    if (left.Length == 0) _db["board"].Remove(KeyOf("board", b));
                    else Store("board", [b[0], b[1], b[2], left]);
                }
                return hits.Count == 0 ? Fail(3, $"No matching board {board} found") : Ok();
            }
            case 0x44:
                return Put(r, "movement", () =>
                {
                    var f = r.B();
                    var m = Read(r, "siib");
                    long[] pairs = (f & 2) != 0 ? [r.I(), r.I()] : [0, 0];
                    long[] nesw = (f & 4) != 0 ? [r.I(), r.I(), r.I(), r.I()] : [0, 0, 0, 0];
                    var teams = (f & 8) != 0 ? Read(r, "iisii") : [0L, 0L, "", 0L, 0L];
                    return [.. m, .. pairs, .. nesw, .. teams];
                });
            case 0x45: return Reply(0x45, "movement", Filter(r, "sii", 0, 1, 2).Match);
            case 0x46: return Delete("movement", RoundFilter(r));

            case 0x48: return Put(r, "result", () => Read(r, "siiibibbbbbbbbb"));
            case 0x49: return Reply(0x49, "result", Filter(r, "siii", 0, 1, 2, 3).Match);
            case 0x4A:
            {
                var (match, any, board) = ResultFilter(r);
                return Delete("result", (res => match(res) && (board == null || Equals(res[3], board)), any || board != null));
            }
            case 0x4B:
            {
                var match = Filter(r, "siii", 0, 1, 2, 3).Match;
                var w = new Out();
                var results = _db["result"].Values.Where(match).ToList();
                w.HLe(results.Count);
                results.ForEach(x => w.S((string)x[0]).I((long)x[1]).I((long)x[2]).I((long)x[3]).B((long)x[4]).B((long)x[6]).HLe(Score(x)).B((long)x[14]));
                return (0x4B, w.ToArray());
            }
            case 0x4C:
                return Put(r, "participation", () =>
                {
                    var withNames = (r.B() & 0x40) != 0;
                    return [.. Read(r, "siibbs"), .. withNames ? Read(r, "ssss")[..3] : ["", "", ""], ""];
                });
            case 0x4D:
                // A seat put by player number alone gets its names from the player store.
                return Reply(0x4D, "participation", _db["participation"].Values.Where(Filter(r, "sii", 0, 1, 2).Match)
                    .Select(p => (string)p[6] == "" && Find("player", p[5]) is { } pl ? [.. p[..6], pl[1], pl[2], pl[3], ""] : p));
            case 0x4E:
            {
                // Each filter field is present only when its flag is set; the subsequent flag sits before the moment.
                var f = r.B();
                object[] v = [(f & 1) != 0 ? r.S() : null, (f & 2) != 0 ? r.I() : null, (f & 4) != 0 ? r.I() : null,
                              (f & 8) != 0 ? r.B() : null, r.B() != 0, (f & 16) != 0 ? r.B() : null, (f & 32) != 0 ? r.S() : null];
                var subsequent = (bool)v[4];
                int[] at = [0, 1, 2, 4, -1, 3, 5];
                return Delete("participation", (p => at.Select((field, k) => field < 0 || v[k] == null
                    || (field == 2 && subsequent ? (long)p[2] >= (long)v[2] : Equals(p[field], v[k]))).All(ok => ok), (f & 63) != 0));
            }

            case 0x50:
            {
                var (match, any) = Filter(r, "sib", 0, 1, 2);
                var locked = r.B();
                return Update("bridgemate", match, any, b => b[6] = locked);
            }
            case 0x51:
            {
                r.B();
                var v = Nested(r, "sib", 0);
                return Update("bridgemate", Prefix(v), v.Length > 0, b => b[5] = 0L);
            }
            case 0x55:
            {
                r.B();
                var v = Nested(r, "sib", 0);
                return Update("bridgemate", Prefix(v), v.Length > 0, _ => { });
            }
            case 0x56:
                // A single set starts with an int16 count of 1; a put of many has no count.
                if (r.Left > 1 && r.Peek() == 0) r.H();
                return Put(r, "timer", () =>
                {
                    var f = r.B();
                    object[] key = [(f & 1) != 0 ? r.S() : "", (f & 2) != 0 ? r.I() : 0L];
                    var t = (object[])(Find("timer", key) ?? [.. key, 0L, 0L, 0L, 0L]).Clone();
                    if ((f & 4) != 0) t[2] = r.B();
                    if ((f & 8) != 0) t[3] = r.I();
                    if ((f & 16) != 0) t[4] = r.I();
                    if ((f & 32) != 0) t[5] = r.B();
                    return t;
                });
            case 0x57:
                r.B();
                return Reply(0x57, "timer", Prefix(Nested(r, "si", 0)));

            case 0x60:
            {
                var from = r.Left >= 4 ? r.I() : long.MinValue;
                var items = _queue.Where(q => q.Id > from).ToList();
                var w = new Out().H(items.Count);
                items.ForEach(q => w.Raw(q.Data));
                return (0x60, w.ToArray());
            }
            case 0x61:
            {
                var upTo = r.I();
                _queue.RemoveAll(q => q.Id <= upTo);
                return Ok();
            }

            case 0xC0:
                _wifiPower = r.B();
                if (_wifiPower == 0) _wifiCurrent = null;
                return Ok();
            case 0xC1:
            {
                string name = null, psk = "";
                long auth = 0x10;
                long? ip = null, mask = null, gateway = null;
                while (r.Left > 0)
                {
                    switch (r.B())
                    {
                        case 0: name = r.S(); break;
                        case 1: auth = r.B(); break;
                        case 2: psk = r.S(); break;
                        case 16: ip = r.I(); break;
                        case 17: mask = r.I(); break;
                        case 24: gateway = r.I(); break;
                        default: return Fail(1, "Unknown network parameter");
                    }
                }
                if (string.IsNullOrWhiteSpace(name)) return Fail(4, "Access point name missing");
                _wifiConfigured[name] = (auth, ip, mask, gateway);
                (_vars["WifiNetworkName"], _vars["WifiPSK"], _vars["WifiAuthType"]) = (name, psk, auth.ToString());
                return Ok();
            }
            case 0xC2:
            {
                if (r.Left == 0)
                {
                    _wifiCurrent = null;
                    return Ok();
                }
                var name = r.S();
                if (_wifiPower == 0) return Fail(4, "Wifi is off");
                if (!_wifiConfigured.ContainsKey(name)) return Fail(3, $"Network '{name}' is not configured");
                // This stub marks any configured network as connected, with no check of range or
                // key, whereas a real Wi-Fi connection fails when the access point is absent or
                // the key is wrong.
                _wifiCurrent = name;
                return Ok();
            }
            // This stub scans no radio and copies a fixed in-range list, whereas a real Wi-Fi scan
            // reports the networks that the device's radio actually hears at that moment.
            case 0xC3:
                if (_wifiPower == 0) return Fail(4, "Wifi is off");
                _wifiScan = [.. _wifiInRange];
                return Ok();
            case 0xC4: return Ok();
            case 0xC5:
            {
                var w = new Out();
                _wifiScan.ForEach(n => w.S(n.Ssid).B(n.Signal).B(n.Open ? 0 : 1));
                return (0xC5, w.ToArray());
            }
            case 0xC6:
            {
                var w = new Out();
                foreach (var n in _wifiConfigured.Keys) w.S(n);
                return (0xC6, w.ToArray());
            }
            case 0xC7:
            {
                var name = r.S();
                if (!_wifiConfigured.Remove(name)) return Fail(3, $"Network '{name}' is not configured");
                if (_wifiCurrent == name) _wifiCurrent = null;
                return Ok();
            }
            case 0xC8:
            {
                var c = _wifiCurrent == null ? default : _wifiConfigured[_wifiCurrent];
                var state = _wifiPower == 0 ? 0 : _wifiCurrent == null ? 1 : c.Auth == 0 ? 3 : 7;
                return (0xC8, new Out().B(state).S(_wifiCurrent ?? "").S(DeviceMac).S("")
                    .S(Address(c.Ip)).S(Address(c.Mask)).S(Address(c.Gateway)).ToArray());
            }

            case 0xD0:
                if (_saved != null) return Fail(4, "An update is already in progress");
                _saved = _db.ToDictionary(e => e.Key, e => new Dictionary<string, object[]>(e.Value));
                return Ok();
            case 0xD1:
            case 0xD2:
                if (_saved == null) return Fail(4, "No update in progress");
                if (cmd == 0xD2) _db = _saved;
                _saved = null;
                return Ok();
            case 0xD7:
                r.B();
                return (0xD7, new Out().B(1).L(r.L()).ToArray());
            case 0xD9:
                Console.WriteLine($"log: {r.S()}");
                return Ok();

            case 0xF0:
            {
                // Keeps the persistent data (players, bar menu) unless the reset type drops it; 0x80 wipes all.
                var type = r.B();
                var wipe = (type & 0x80) != 0;
                foreach (var (kind, records) in _db)
                    if (wipe || !(kind == "player" && (type & 1) == 0 || kind.StartsWith("bar") && (type & 2) == 0))
                        records.Clear();
                _queue.Clear();
                _saved = null;
                if (wipe)
                {
                    _vars = DefaultVariables();
                    _wifiConfigured.Clear();
                    (_wifiCurrent, _club, _registrationMessage) = (null, null, "");
                }
                return Ok();
            }
            case 0xF1:
                return Ok();
            case 0xF2:
            {
                var file = r.S();
                var action = r.B() & 0x3F;
                if (action == 3)
                {
                    var w = new Out().L(_update.Time).B(_update.Result).B(0);
                    return (0xF2, (_update.Result == 0xFF ? w.S(_update.Detail) : w).ToArray());
                }
                if (action is 1 or 2) _update = (Clock(), 0, "");   // no update is ever available here
                if (action == 2 && file != "")
                {
                    _update = (Clock(), 0xFF, $"Update file '{file}' not found");
                    return Fail(3, _update.Detail);
                }
                return Ok();
            }
            case 0xF3:
            {
                // The fields are UTC; the zone that follows is the terminals' local zone.
                var (year, month, day, hour, minute, second) = (r.H(), r.B(), r.B(), r.B(), r.B(), r.B());
                _clockOffset = new DateTimeOffset((int)year, (int)month, (int)day, (int)hour, (int)minute, (int)second, TimeSpan.Zero) - DateTimeOffset.Now;
                return Ok();
            }
            case 0xF5:
            {
                var (option, club, code) = (r.B(), r.S(), r.S());
                if (option == 0)
                {
                    if (club == "" || code == "") return Fail(4, "Club ID and verification code are required");
                    (_club, _registrationMessage) = (club, $"Registered to club {club}");
                    return Ok();
                }
                if (option == 1)
                {
                    if (_club == null || club != _club) return Fail(3, $"Not registered to club '{club}'");
                    (_club, _registrationMessage) = (null, $"Unregistered from club {club}");
                    return Ok();
                }
                return (0xF5, new Out().B(_club == null ? 0 : 1).S(_club ?? "").S("").S(_registrationMessage).ToArray());
            }
            case 0xF7:
            {
                var (code, channel, _, _, power) = (r.B(), r.B(), r.B(), r.B(), r.B());
                if (code != 0xFF)
                {
                    if (channel is < 1 or > 14 || power > 63) return Fail(4, "Channel must be 1-14 and power 0-63");
                    _wifiTest = code;
                }
                return (0xF7, new Out().B(_wifiTest).ToArray());
            }
            default:
                return Fail(1, $"Unknown command 0x{cmd:X2}");
        }
    }


    long Clock() => (DateTimeOffset.Now + _clockOffset).ToUnixTimeSeconds();

    static string Address(long? a) =>
        a == null ? "" : new System.Net.IPAddress([(byte)(a >> 24), (byte)(a >> 16), (byte)(a >> 8), (byte)a]).ToString();

    /// <summary>Duplicate-bridge score of a stored result, seen from its scoring side.</summary>
    static long Score(object[] res)
    {
        var (declarer, denomination, level, stake, tricks, board) = ((long)res[7], (long)res[8], (long)res[9], (long)res[10], (long)res[11], (long)res[3]);
        if (level is < 1 or > 7) return 0;
        var northSouth = declarer is 1 or 3;
        var v = "ONEBNEBOEBONBONE"[(int)((board + 15) % 16)];
        var vul = v == 'B' || v == (northSouth ? 'N' : 'E');
        var mult = stake == 3 ? 4 : stake == 2 ? 2 : 1;
        var over = tricks - 6 - level;
        long score;
        if (over < 0)
            score = mult == 1 ? over * (vul ? 100 : 50)
                : -(mult / 2) * (vul ? -300 * over - 100 : over >= -3 ? -200 * over - 100 : -300 * over - 400);
        else
        {
            var trick = denomination <= 2 ? 20 : 30;
            var points = (trick * level + (denomination == 5 ? 10 : 0)) * mult;
            score = points + (points >= 100 ? vul ? 500 : 300 : 50)
                + (level == 6 ? vul ? 750 : 500 : level == 7 ? vul ? 1500 : 1000 : 0)
                + mult / 2 * 50
                + over * (mult == 1 ? trick : (vul ? 200 : 100) * mult / 2);
        }
        return northSouth == ((long)res[4] != 2) ? score : -score;
    }
}

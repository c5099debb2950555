// Stand-in for the survey server: a small test double of its RemoteControl JSON-RPC API, for
// running the desktop program against local data. It is not the real server; every reply is
// computed from the files in a data folder (see README.md for the format).
//
//   mono SURVEYSERVER.exe <port> <datafolder> [, | ;]
//
// Listens on http://127.0.0.1:<port>/ only and answers a POST of JSON-RPC on ANY path.
// CSV delimiter of export_responses: a path segment "v3" (e.g. /v3/index.php/admin/remotecontrol)
// gives ";", any other "vN" segment gives ",", otherwise the optional third argument (default ",").
// This mirrors the program, which uses ";" when SERVERS.json gives "V":3 for the link.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Web.Script.Serialization;

namespace SURVEYSERVER
{
    /// <summary>A JSON object whose keys keep their order when written.</summary>
    class J : List<KeyValuePair<string, object>>
    {
        /// <summary>
        /// Session keys are held only in this in-memory table and never expire, unlike the real
        /// server, which lets its session keys time out.
        /// </summary>
        public void Add(string k, object v) => Add(new KeyValuePair<string, object>(k, v));
    }

    class RpcError : Exception { public RpcError(string m) : base(m) { } }

    static class Program
    {
        static string DataDir;
        static string DefaultDelim = ",";
        static readonly Dictionary<string, string> Sessions = new Dictionary<string, string>(); // key -> user
        static readonly JavaScriptSerializer Js = new JavaScriptSerializer { MaxJsonLength = int.MaxValue };
        static readonly UTF8Encoding Utf8 = new UTF8Encoding(false);
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        static int Main(string[] args)
        {
            if (args.Length < 2 || !int.TryParse(args[0], out int port) || (args.Length > 2 && args[2] != "," && args[2] != ";"))
            {
                Console.Error.WriteLine("usage: mono SURVEYSERVER.exe <port> <datafolder> [, | ;]");
                return 2;
            }
            DataDir = Path.GetFullPath(args[1]);
            if (args.Length > 2) DefaultDelim = args[2];
            if (!File.Exists(Path.Combine(DataDir, "users.json")))
            {
                Console.Error.WriteLine("no users.json in " + DataDir);
                return 2;
            }
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            Console.WriteLine("survey server stand-in on http://127.0.0.1:" + port + "/  data=" + DataDir + "  delimiter=" + DefaultDelim);
            while (true)
            {
                var ctx = listener.GetContext();
                try { Handle(ctx); }
                catch (Exception e) { Console.Error.WriteLine(e); try { ctx.Response.Abort(); } catch { } }
            }
        }

        static void Handle(HttpListenerContext ctx)
        {
            string body;
            using (var r = new StreamReader(ctx.Request.InputStream, Utf8)) body = r.ReadToEnd();
            string delim = DefaultDelim;
            foreach (var seg in ctx.Request.Url.AbsolutePath.Split('/'))
                if (seg.Length > 1 && char.ToLowerInvariant(seg[0]) == 'v' && seg.Skip(1).All(char.IsDigit))
                    delim = seg.Substring(1) == "3" ? ";" : ",";
            object id = null;
            string method = "", reply;
            try
            {
                var req = (body.Trim() == "" ? null : Js.DeserializeObject(body)) as IDictionary<string, object>;
                if (req == null) throw new RpcError("expected a JSON-RPC object {\"method\":..,\"params\":[..],\"id\":..}");
                req.TryGetValue("id", out id);
                method = req.TryGetValue("method", out var m) ? Convert.ToString(m, Inv) : "";
                var p = req.TryGetValue("params", out var pp) && pp is IList l ? l : new object[0];
                reply = ToJson(new J { { "id", id }, { "result", Call(method, p, delim) }, { "error", null } });
            }
            catch (Exception e)
            {
                if (!(e is RpcError)) Console.Error.WriteLine(e);
                reply = ToJson(new J { { "id", id }, { "result", null }, { "error", e.Message } });
            }
            Console.WriteLine(DateTime.Now.ToString("HH:mm:ss", Inv) + " " + ctx.Request.HttpMethod + " " + ctx.Request.Url.AbsolutePath
                + " " + method + " -> " + (reply.Length > 120 ? reply.Substring(0, 117) + "..." : reply));
            var bytes = Utf8.GetBytes(reply);
            ctx.Response.ContentType = "application/json; charset=utf-8";
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        static object Call(string method, IList p, string delim)
        {
            string P(int i) => i < p.Count && p[i] != null ? Convert.ToString(p[i], Inv) : "";
            switch (method)
            {
                case "get_session_key":
                    var ud = Load("users.json") as IDictionary<string, object>;
                    var users = ud != null && ud.TryGetValue("users", out var uo) ? uo as IDictionary<string, object> : null;
                    if (P(0) == "" || users == null || !users.TryGetValue(P(0), out var pw) || Convert.ToString(pw, Inv) != P(1))
                        return Status("Invalid user name or password");
                    var key = NewKey();
                    Sessions[key] = P(0);
                    return key;
                case "release_session_key":
                    Sessions.Remove(P(0));
                    return "OK";
                case "getdataplus":
                    return GetDataPlus(P(0), P(1));
            }
            if (!Sessions.TryGetValue(P(0), out var user)) return Status("Invalid session key");
            IDictionary<string, object> sv;
            object err;
            switch (method)
            {
                case "list_surveys":
                    var who = P(1) == "" ? user : P(1);
                    var mine = Surveys().Where(s => Strs(s, "owners").Contains(user) && Strs(s, "owners").Contains(who))
                        .Select(s => new J { { "sid", S(s, "sid") }, { "surveyls_title", S(s, "title") }, { "active", "Y" } }).ToList();
                    return mine.Count == 0 ? Status("No surveys found") : mine;

                case "list_groups":
                    if ((err = Survey(P(1), user, "No Data, invalid survey ID", out sv)) != null) return err;
                    var groups = Groups(sv).Select((g, i) => new J {
                        { "id", new J { { "gid", g.gid }, { "language", "nl" } } }, { "sid", S(sv, "sid") },
                        { "group_name", S(g.g, "name") }, { "group_order", (i + 1).ToString(Inv) }, { "language", "nl" } }).ToList();
                    return groups.Count == 0 ? Status("No Data, survey has no groups") : groups;

                case "list_questions":
                    if ((err = Survey(P(1), user, "No Data, invalid survey ID", out sv)) != null) return err;
                    var gs = Groups(sv).Where(g => P(2) == "" || g.gid == P(2)).ToList();
                    if (gs.Count == 0) return Status("No Data, invalid group ID");
                    var qs = gs.SelectMany(g => L(g.g, "questions").Select((q, i) => new J {
                        { "sid", S(sv, "sid") }, { "gid", g.gid }, { "type", S(q, "type") }, { "title", S(q, "title") },
                        { "question", S(q, "question") }, { "question_order", (i + 1).ToString(Inv) }, { "language", "nl" } })).ToList();
                    return qs.Count == 0 ? Status("No Data, no questions") : qs;

                case "export_responses":
                    if ((err = Survey(P(1), user, "No Data, invalid survey ID", out sv)) != null) return err;
                    if (P(2) != "csv") return Status("Invalid extension: this stand-in only exports csv");
                    return ExportCsv(sv, P(4), P(6) == "long", delim);

                case "list_participants":
                    if ((err = Survey(P(1), user, "No Tokens, invalid survey ID", out sv)) != null) return err;
                    int start = int.TryParse(P(2), out var st) ? st : 0, limit = int.TryParse(P(3), out var li) ? li : 10;
                    var attrs = p.Count > 5 && p[5] is IList al ? al.Cast<object>().Select(a => Convert.ToString(a, Inv)).ToList() : new List<string>();
                    var parts = L(sv, "participants").Select((t, i) => (t, i)).Skip(start).Take(limit).Select(x =>
                    {
                        var o = new J { { "tid", (x.i + 1).ToString(Inv) }, { "token", S(x.t, "token") }, { "participant_info", new J {
                            { "firstname", S(x.t, "firstname") }, { "lastname", S(x.t, "lastname") }, { "email", S(x.t, "email") } } } };
                        foreach (var a in attrs) o.Add(a, S(x.t, a));
                        return o;
                    }).ToList();
                    return parts.Count == 0 ? Status("No Tokens: no survey participants found") : parts;
            }
            throw new RpcError("unknown method: " + method);
        }

        /// <summary>Base64 of the UTF-8 CSV: id, [token,] submitdate, then one column per answer.</summary>
        static object ExportCsv(IDictionary<string, object> sv, string completion, bool longText, string delim)
        {
            var cols = new List<(string code, IDictionary<string, object> q)>();
            foreach (var g in Groups(sv))
                foreach (var q in L(g.g, "questions"))
                {
                    var subs = L(q, "subquestions").ToList();
                    if (subs.Count == 0) cols.Add((S(q, "title"), q));
                    else cols.AddRange(subs.Select(sq => (S(q, "title") + "[" + S(sq, "code") + "]", q)));
                }
            bool withToken = L(sv, "participants").Any();
            var rows = L(sv, "responses").Select((r, i) => (r, i))
                .Where(x => completion == "complete" ? S(x.r, "submitdate") != "" : completion == "incomplete" ? S(x.r, "submitdate") == "" : true).ToList();
            if (rows.Count == 0) return Status("No Data, could not get max id.");
            string Line(IEnumerable<string> f) => string.Join(delim, f.Select(v => "\"" + v.Replace("\"", "\"\"") + "\"")) + "\r\n";
            var head = new List<string> { "id" };
            if (withToken) head.Add("token");
            head.Add("submitdate");
            var csv = new StringBuilder(Line(head.Concat(cols.Select(c => c.code))));
            foreach (var (r, i) in rows)
            {
                var f = new List<string> { S(r, "id") == "" ? (i + 1).ToString(Inv) : S(r, "id") };
                if (withToken) f.Add(S(r, "token"));
                f.Add(S(r, "submitdate"));
                foreach (var c in cols)
                {
                    var v = S(r, c.code);
                    var opt = L(c.q, "answers").FirstOrDefault(a => S(a, "code") == v);
                    f.Add(longText && v != "" && opt != null ? S(opt, "text") : v);
                }
                csv.Append(Line(f));
            }
            return Convert.ToBase64String(Utf8.GetBytes(csv.ToString()));
        }

        /// <summary>Two base64 CSV lines (header, data) for the apikey/email pair, comma-separated.</summary>
        static object GetDataPlus(string apikey, string email)
        {
            var row = L(Load("getdataplus.json") as IDictionary<string, object>, "rows").FirstOrDefault(d => S(d, "apikey") == apikey
                && string.Equals(S(d, "email"), email.Trim(), StringComparison.OrdinalIgnoreCase));
            if (row == null) return "USER/INTERVENTIE NIET GEVONDEN";
            string Line(string k) => string.Join(",", Strs(row, k).Select(v => "\"" + v.Replace("\"", "\"\"") + "\""));
            return new List<object> { Convert.ToBase64String(Utf8.GetBytes(Line("header"))), Convert.ToBase64String(Utf8.GetBytes(Line("data"))) };
        }

        static object Survey(string sid, string user, string missing, out IDictionary<string, object> sv)
        {
            sv = Surveys().FirstOrDefault(s => S(s, "sid") == sid);
            if (sv == null) return Status(missing);
            if (!Strs(sv, "owners").Contains(user)) { sv = null; return Status("No permission"); }
            return null;
        }

        static IEnumerable<(string gid, IDictionary<string, object> g)> Groups(IDictionary<string, object> sv) =>
            L(sv, "groups").Select((g, i) => (S(g, "gid") == "" ? (i + 1).ToString(Inv) : S(g, "gid"), g));

        static List<IDictionary<string, object>> Surveys()
        {
            var dir = Path.Combine(DataDir, "surveys");
            if (!Directory.Exists(dir)) return new List<IDictionary<string, object>>();
            return Directory.GetFiles(dir, "*.json").OrderBy(f => f, StringComparer.Ordinal)
                .Select(f => Load(Path.Combine("surveys", Path.GetFileName(f))) as IDictionary<string, object>)
                .Where(s => s != null).OrderBy(s => S(s, "sid"), StringComparer.Ordinal).ToList();
        }

        static object Load(string rel)
        {
            var f = Path.Combine(DataDir, rel);
            if (!File.Exists(f)) return null;
            try { return Js.DeserializeObject(File.ReadAllText(f, Utf8)); }
            catch (Exception e) { throw new RpcError("bad data file " + rel + ": " + e.Message); }
        }

        static string S(IDictionary<string, object> d, string k) =>
            d != null && d.TryGetValue(k, out var v) && v != null && !(v is IDictionary) && !(v is IList) ? Convert.ToString(v, Inv) : "";

        static IEnumerable<IDictionary<string, object>> L(IDictionary<string, object> d, string k) =>
            d != null && d.TryGetValue(k, out var v) && v is IList l ? l.OfType<IDictionary<string, object>>() : Enumerable.Empty<IDictionary<string, object>>();

        static List<string> Strs(IDictionary<string, object> d, string k) =>
            d != null && d.TryGetValue(k, out var v) && v is IList l ? l.Cast<object>().Select(x => Convert.ToString(x, Inv)).ToList() : new List<string>();

        static J Status(string text) => new J { { "status", text } };

        static string NewKey()
        {
            const string abc = "abcdefghijklmnopqrstuvwxyz0123456789";
            var b = new byte[32];
            using (var rng = RandomNumberGenerator.Create()) rng.GetBytes(b);
            return new string(b.Select(x => abc[x % abc.Length]).ToArray());
        }

        /// <summary>Compact JSON with only \" \\ \n \r \t escapes (no \/ and no \u), as the client parser expects.</summary>
        static string ToJson(object v)
        {
            switch (v)
            {
                case null: return "null";
                case string s: return Q(s);
                case int _: case long _: return Convert.ToString(v, Inv);
                case J o: return "{" + string.Join(",", o.Select(kv => Q(kv.Key) + ":" + ToJson(kv.Value))) + "}";
                case IEnumerable e: return "[" + string.Join(",", e.Cast<object>().Select(ToJson)) + "]";
                default: return Q(Convert.ToString(v, Inv));
            }
        }

        static string Q(string s)
        {
            var b = new StringBuilder("\"");
            foreach (var c in s)
                switch (c)
                {
                    case '"': b.Append("\\\""); break;
                    case '\\': b.Append("\\\\"); break;
                    case '\n': b.Append("\\n"); break;
                    case '\r': b.Append("\\r"); break;
                    case '\t': b.Append("\\t"); break;
                    default: if (c >= ' ') b.Append(c); break;
                }
            return b.Append('"').ToString();
        }
    }
}

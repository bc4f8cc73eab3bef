// Stands in for the scoring web service that 006's VB6ApiClient calls ({endpoint}/session/...), keeping the
// sessions it is sent in memory, and for the update server that 007 reads: the folder given by --files is
// served under /updates/ with byte ranges. Start: dotnet run --project stubs/WebStandIn -- --port 5080 [--files <folder>]
using System.Collections.Concurrent;
using System.Text.Json.Nodes;
using Microsoft.Extensions.FileProviders;

var builder = WebApplication.CreateBuilder(args);
builder.Services.AddRequestDecompression(); // the client gzips bodies above its threshold
var app = builder.Build();
app.UseRequestDecompression();
if (app.Configuration["files"] is string files)
    app.UseStaticFiles(new StaticFileOptions { FileProvider = new PhysicalFileProvider(Path.GetFullPath(files)), RequestPath = "/updates", ServeUnknownFileTypes = true });

var sessions = new ConcurrentDictionary<string, JsonObject>();
IResult Ok(object data = null) => Results.Json(new { Success = true, Errors = Array.Empty<string>(), Data = data });
IResult Fail(string error) => Results.Json(new { Success = false, Errors = new[] { error } });
string Id(JsonNode body) => body?["internalid"]?.ToString();
// runs a job on a known session; a job's text is its failure
IResult With(string id, Func<JsonObject, string> job)
{
    if (id == null || !sessions.TryGetValue(id, out var s)) return Fail($"Unknown session '{id}'");
    lock (s) return job(s) is string error ? Fail(error) : Ok(s.DeepClone());
}
IResult Store(JsonObject body, string key) => With(Id(body), s => { s[key] = body[key]?.DeepClone(); return null; });
string DtoId(HttpRequest r) => Id(JsonNode.Parse(r.Query["sessionDTO"].ToString() is { Length: > 0 } dto ? dto : "{}"));

var api = app.MapGroup("/session");
api.MapPost("/create", (JsonObject b) => Id(b) is string id
    ? Ok(sessions[id] = new JsonObject { ["name"] = b["name"]?.DeepClone(), ["alive"] = true })
    : Fail("No internalid"));
api.MapPost("/initialize", (JsonObject b) => With(Id(b), s => { s["initialized"] = true; return null; }));
api.MapPost("/initializeonlineevent", (JsonObject b) => With(Id(b), s => { s["online"] = true; return null; }));
api.MapPost("/alive", (JsonObject b) => With(Id(b), s => (bool)s["alive"] ? null : "Session is finished"));
api.MapPost("/finish", (JsonObject b) => With(Id(b), s => { s["alive"] = false; return null; }));
api.MapPost("/updateboardresults", (JsonObject b) => Store(b, "boardresults"));
api.MapPost("/updaterankings", (JsonObject b) => Store(b, "rankings"));
api.MapPost("/tdcalls", (JsonObject b) => Store(b, "tdCalls"));
api.MapGet("/slowresponse", async () => { await Task.Delay(3000); return Ok(); });
api.MapPost("/retrieveonlineevents", () => Ok(sessions.Where(p => (bool)p.Value["alive"] && p.Value["online"] != null).Select(p => p.Key).ToList()));
api.MapGet("/retrieveboardresults", (HttpRequest r) => With(DtoId(r), s => null));
api.MapGet("/retrieveonlinedata", (HttpRequest r) => With(DtoId(r), s => null));
api.MapGet("/{id}", (string id) => With(id, s => null));

app.Run($"http://127.0.0.1:{app.Configuration["port"] ?? "5080"}");

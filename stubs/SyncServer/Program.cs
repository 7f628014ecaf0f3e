// Stand-in for the central sync server that 003's cServerSync, frmSettings and cWebSocket talk to.
//
// Start: dotnet run --project stubs/SyncServer -- --urls http://127.0.0.1:30001 --data <folder>
//
// The data folder (all plain text, UTF-8):
//   <list>.csv        one per list the server serves (users.csv, zones.csv, readers.csv, ...): in the form
//                     cServerSync.UpdateDatabaseFromCSVFile reads: a header row of column names, then one row
//                     per record, fields split by ',' (a comma inside a value written as 0x2C, '"' dropped),
//                     the fields of cServerSync.alBase64Fields and Binary columns Base64, a row with deleted_at
//                     set deletes the record. The list's version is the file's last write time in UTC,
//                     yyyy-MM-dd HH:mm:ss. The file is sent as it is.
//   <list>_pictures/  files a list's "picture" cells name by their path in the zip ("users_pictures/7.png");
//                     sent in the zip with the list.
//   logins.csv        who may set up a reader: header row "badge_no,pass", then one row per login.
//   readers.csv       also the readers list: /reader_setup/ appends a row (id, name, guid, profile_id = the first
//                     row of reader_profiles.csv) for a new guid; created as "id,name,guid,profile_id" if missing.
//   credentials.txt   written by the server: "reader_id,credential" per registered reader.
//   activities.txt    written by the server: each posted activity, one line as posted
//                     ("&request=...&reader_id=...&timestamp=...&message_content=...").
//
// Endpoints: GET / ; POST /reader_setup/ ; POST /all_lists ; POST /activities ; websocket /reader_stream?guid=
// The /reader_setup/ form is decoded; the other posted bodies are read raw (not form-decoded), as the client signs them.
using System.Globalization;
using System.Net.WebSockets;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using Ionic.Zip;

var builder = WebApplication.CreateBuilder(args);
var app = builder.Build();
string dataDir = Path.GetFullPath(builder.Configuration["data"] ?? throw new ArgumentException("--data <folder> is required"));
string readersFile = Path.Combine(dataDir, "readers.csv");
string credentialsFile = Path.Combine(dataDir, "credentials.txt");
var fileLock = new object();

app.UseWebSockets();

app.MapGet("/", () => "Sync server stand-in");

app.MapPost("/reader_setup", async (HttpContext ctx) =>
{
    string body = "&" + await ReadBody(ctx);
    string badge = FormValue(body, "badge_no"), pass = FormValue(body, "pass");
    string guid = FormValue(body, "guid"), name = FormValue(body, "name");
    bool known = ReadCsv(Path.Combine(dataDir, "logins.csv")).Rows.Any(r => r.Length >= 2 && r[0] == badge && r[1] == pass);
    if (!known) return Results.Text("login failed: badge_no or pass not accepted");
    if (guid == "") return Results.Text("guid missing");

    string credential = Convert.ToHexString(RandomNumberGenerator.GetBytes(16));
    int readerId;
    lock (fileLock)
    {
        if (!ReaderIdsByGuid().TryGetValue(guid, out readerId))
        {
            if (!File.Exists(readersFile)) File.WriteAllText(readersFile, "id,name,guid,profile_id\r\n");
            var readers = ReadCsv(readersFile);
            int iId = Array.IndexOf(readers.Header, "id");
            readerId = readers.Rows.Select(r => int.TryParse(r[iId], out int i) ? i : 0).DefaultIfEmpty(0).Max() + 1;
            var profiles = ReadCsv(Path.Combine(dataDir, "reader_profiles.csv"));
            string profileId = profiles.Rows.Length > 0 ? profiles.Rows[0][Array.IndexOf(profiles.Header, "id")] : "";
            var row = readers.Header.Select(c => c switch
            {
                "id" => readerId.ToString(),
                "name" => name.Replace(",", "0x2C"),
                "guid" => guid,
                "profile_id" => profileId,
                _ => ""
            });
            string text = File.ReadAllText(readersFile);
            File.AppendAllText(readersFile, (text.EndsWith('\n') ? "" : "\r\n") + string.Join(",", row) + "\r\n");
        }
        var lines = File.Exists(credentialsFile) ? File.ReadAllLines(credentialsFile).ToList() : new List<string>();
        lines.RemoveAll(l => l.StartsWith(readerId + ","));
        lines.Add(readerId + "," + credential);
        File.WriteAllLines(credentialsFile, lines);
    }
    string json = JsonSerializer.Serialize(new
    {
        Message = "success",
        Credential = credential,
        reader_id = readerId,
        timestamp = DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    });
    return Results.Text(json, "application/json");
});

app.MapPost("/all_lists", async (HttpContext ctx) =>
{
    var (credential, signed) = CheckCredential(await ReadBody(ctx));
    if (credential == null) return Results.Text("invalid credential");

    var headers = new StringBuilder();
    using var zip = new ZipFile { Password = credential, Encryption = EncryptionAlgorithm.WinZipAes256 };
    var csvEntries = new List<(string, byte[])>();
    foreach (var (list, file) in Lists())
    {
        string version = Version(file);
        int count = 0;
        if (Uri.UnescapeDataString(ParseUrl(signed, list)).Trim() != version)
        {
            count = ReadCsv(file).Rows.Length;
            csvEntries.Add((list + ".csv", File.ReadAllBytes(file)));
            string pictures = Path.Combine(dataDir, list + "_pictures");
            if (Directory.Exists(pictures)) zip.AddDirectory(pictures, list + "_pictures");
        }
        headers.Append($"&{list}={version}&{list}_count={count}");
    }
    headers.Append("&more_user_data=0&more_item_data=0&activity_queue_count=0");
    zip.AddEntry("headers.txt", Encoding.UTF8.GetBytes(headers.ToString()));
    foreach (var (entry, bytes) in csvEntries) zip.AddEntry(entry, bytes);
    var ms = new MemoryStream();
    zip.Save(ms);
    return Results.File(ms.ToArray(), "application/zip", "all_lists.zip");
});

app.MapPost("/activities", async (HttpContext ctx) =>
{
    var (credential, signed) = CheckCredential(await ReadBody(ctx));
    if (credential == null) return Results.Text("invalid credential");
    // The client posts its activity lines, then "&reader_id=<id>", then "&credential=<hash>".
    string activities = signed.Substring(0, signed.LastIndexOf("&reader_id=", StringComparison.OrdinalIgnoreCase));
    var lines = activities.Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l != "");
    lock (fileLock) File.AppendAllLines(Path.Combine(dataDir, "activities.txt"), lines);
    return Results.Text("success");
});

app.Map("/reader_stream", async (HttpContext ctx) =>
{
    if (!ctx.WebSockets.IsWebSocketRequest) { ctx.Response.StatusCode = 400; return; }
    using var ws = await ctx.WebSockets.AcceptWebSocketAsync();
    try
    {
        if (!ReaderIdsByGuid().ContainsKey(ctx.Request.Query["guid"].ToString()))
        {
            await Send(ws, "invalid guid");
            await ws.CloseAsync(WebSocketCloseStatus.PolicyViolation, "invalid guid", CancellationToken.None);
            return;
        }
        var receiving = Task.Run(async () =>
        {
            var buffer = new byte[4096];
            while ((await ws.ReceiveAsync(buffer, CancellationToken.None)).MessageType != WebSocketMessageType.Close) { }
        });
        while (!receiving.IsCompleted)
        {
            string versions = string.Concat(Lists().Select(l => $"&{l.Key}={Version(l.Value)}"));
            await Send(ws, "&versions_hash=" + GenerateHash(versions));
            await Task.WhenAny(receiving, Task.Delay(5000));
        }
        if (ws.State == WebSocketState.CloseReceived)
            await ws.CloseOutputAsync(WebSocketCloseStatus.NormalClosure, "", CancellationToken.None);
    }
    catch (WebSocketException) { }
});

app.Run();

static Task Send(WebSocket ws, string text) =>
    ws.SendAsync(Encoding.UTF8.GetBytes(text), WebSocketMessageType.Text, true, CancellationToken.None);

static async Task<string> ReadBody(HttpContext ctx)
{
    using var reader = new StreamReader(ctx.Request.Body, Encoding.UTF8);
    return await reader.ReadToEndAsync();
}

// As modDatabaseSync.ParseURL: the value after "&name=" (name matched case-insensitively) up to the next '&'.
static string ParseUrl(string url, string section)
{
    int start = url.IndexOf("&" + section + "=", StringComparison.OrdinalIgnoreCase);
    if (start < 0) return "";
    start += section.Length + 2;
    int end = url.IndexOf('&', start);
    return end < 0 ? url.Substring(start) : url.Substring(start, end - start);
}

// A form field's value, decoded as a server decodes an application/x-www-form-urlencoded body.
static string FormValue(string body, string name) => System.Net.WebUtility.UrlDecode(ParseUrl(body, name));

// As modVersions.GenerateHash: Base64 of the MD5 of the UTF-16 (little-endian) text.
static string GenerateHash(string text) => Convert.ToBase64String(MD5.HashData(Encoding.Unicode.GetBytes(text)));

static string Version(string file) =>
    File.GetLastWriteTimeUtc(file).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);

static (string[] Header, string[][] Rows) ReadCsv(string file)
{
    if (!File.Exists(file)) return (Array.Empty<string>(), Array.Empty<string[]>());
    var lines = File.ReadAllLines(file).Where(l => l.Trim() != "").Select(l => l.Trim().Split(',')).ToArray();
    return lines.Length == 0 ? (Array.Empty<string>(), Array.Empty<string[]>()) : (lines[0], lines[1..]);
}

// Every <list>.csv of the data folder but logins.csv, by list name.
SortedDictionary<string, string> Lists()
{
    var lists = new SortedDictionary<string, string>(StringComparer.Ordinal);
    foreach (string file in Directory.GetFiles(dataDir, "*.csv"))
        if (Path.GetFileName(file) != "logins.csv") lists[Path.GetFileNameWithoutExtension(file)] = file;
    return lists;
}

Dictionary<string, int> ReaderIdsByGuid()
{
    var readers = ReadCsv(readersFile);
    int iId = Array.IndexOf(readers.Header, "id"), iGuid = Array.IndexOf(readers.Header, "guid");
    var ids = new Dictionary<string, int>();
    if (iId < 0 || iGuid < 0) return ids;
    foreach (var r in readers.Rows)
        if (r.Length == readers.Header.Length && r[iGuid] != "" && int.TryParse(r[iId], out int id)) ids[r[iGuid]] = id;
    return ids;
}

// Checks the "&credential=<hash>" the client appends (cServerSync.AddCredential: GenerateHash("_1234567890_" &
// credential & data)) against the credential of the reader named by the last "&reader_id=" of the data.
// Returns the reader's credential and the signed data, or (null, null).
(string, string) CheckCredential(string body)
{
    int at = body.LastIndexOf("&credential=", StringComparison.OrdinalIgnoreCase);
    if (at < 0) return (null, null);
    string signed = body.Substring(0, at), hash = body.Substring(at + "&credential=".Length).Trim();
    int idAt = signed.LastIndexOf("&reader_id=", StringComparison.OrdinalIgnoreCase);
    string readerId = idAt < 0 ? "" : ParseUrl(signed.Substring(idAt), "reader_id").Trim();
    string credential;
    lock (fileLock)
        credential = File.Exists(credentialsFile)
            ? File.ReadAllLines(credentialsFile).Where(l => l.StartsWith(readerId + ",")).Select(l => l.Substring(readerId.Length + 1)).LastOrDefault()
            : null;
    if (readerId == "" || credential == null || GenerateHash("_1234567890_" + credential + signed) != hash) return (null, null);
    return (credential, signed);
}

/*
 * Launches a game client from a Game folder beside the executable after checking its SHA-256 hash,
 * and stands between that client and a remote HTTP service while the game runs. Main first checks
 * the server's /api/version reply, then opens loopback listeners through GameLink, rewrites the
 * screen size in three config files, starts the client and waits for it. GameLink answers the
 * client's local login requests by forwarding them to the service and keeps the session token it
 * gets back under a lock. Connections on the world ports are then relayed by WindowsZone over a
 * WinHTTP WebSocket that carries that token.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using System.Web.Script.Serialization;
using System.Windows.Forms;

static class Program
{
    /// <summary>
    /// Called before the screen bounds are read, so that the primary screen is measured in physical
    /// pixels rather than DPI-scaled ones.
    /// </summary>
    [DllImport("user32.dll")] static extern bool SetProcessDPIAware();

    /// <summary>
    /// Streams the file through SHA-256 and returns 64 lowercase hex digits with BitConverter's
    /// dashes removed, which is the form the expected constants are compared against.
    /// </summary>
    static string Hash(string path) {
        using (var h = SHA256.Create()) using (var s = File.OpenRead(path)) return BitConverter.ToString(h.ComputeHash(s)).Replace("-", "").ToLowerInvariant();
    }

    /// <summary>
    /// Rewrites the screenwidth and screenheight lines of a config file. Codepage 28591 maps each
    /// byte to one char and back, so all other bytes survive the round trip unchanged. For
    /// 1920x1080, a line ScreenWidth=800 becomes screenwidth=1920, because the key is written back
    /// in lower case.
    /// </summary>
    static void SetSize(string file, int width, int height)
    {
        Encoding latin = Encoding.GetEncoding(28591);
        byte[] original = File.ReadAllBytes(file);
        string text = latin.GetString(original);
        string[][] values = { new[] { "screenwidth", width.ToString() }, new[] { "screenheight", height.ToString() } };
        foreach (string[] value in values) {
            // The key must fill a whole line followed only by digits, matched case-insensitively;
            // the lookahead lets the line end in CRLF without consuming the CR.
            var setting = new Regex("^" + value[0] + "=[0-9]+(?=\\r?$)", RegexOptions.Multiline | RegexOptions.IgnoreCase);
            // A missing key throws before anything is written, so a half-updated file is never
            // produced.
            if (!setting.IsMatch(text)) throw new InvalidDataException("Display settings are missing. Please extract the whole ZIP again.");
            text = setting.Replace(text, value[0] + "=" + value[1]);
        }
        byte[] replacement = latin.GetBytes(text);
        // Writing is skipped when nothing changed, so a config that already matches the screen is
        // left untouched.
        if (!string.Equals(latin.GetString(original), text, StringComparison.Ordinal)) {
            // New contents go to a uniquely named sibling first and File.Replace swaps them in, so
            // a failed write leaves the original intact; the finally removes the temporary file if
            // the swap did not consume it.
            string temporary = file + "." + Guid.NewGuid().ToString("N") + ".tmp";
            try {
                File.WriteAllBytes(temporary, replacement);
                File.Replace(temporary, file, null);
            } finally { if (File.Exists(temporary)) File.Delete(temporary); }
        }
    }

    /// <summary>
    /// Starts HuntViewport.exe from the launcher folder with the game's process id as its only
    /// argument, but only when its hash matches the pinned value. A missing file, a hash mismatch,
    /// and I/O, access or start failures are all swallowed, so the game runs without it.
    /// </summary>
    static void StartHuntViewport(int pid)
    {
        try {
            string root = AppDomain.CurrentDomain.BaseDirectory;
            string path = Path.Combine(root, "HuntViewport.exe");
            const string expected = "e097c0dac1e69369271d9980ed2061ab79db78bcf3e480ea82fe23b80b32069b";
            if (!File.Exists(path) || Hash(path) != expected) return;
            var info = new ProcessStartInfo(path, pid.ToString(CultureInfo.InvariantCulture)) { WorkingDirectory = root, UseShellExecute = false, CreateNoWindow = true };
            // The Process handle is disposed at once; the helper is not waited for.
            using (Process.Start(info)) { }
        } catch (IOException) { } catch (UnauthorizedAccessException) { } catch (System.ComponentModel.Win32Exception) { }
    }

    [STAThread]
    static int Main(string[] args)
    {
        // Every exception below, including the friendly IOException and InvalidDataException
        // messages, ends in an information box and exit code 1.
        try
        {
            // Applies to the HttpWebRequest calls made by GameLink.Fetch.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12;
            // Disposing the link on every exit path stops the listeners and clears the session
            // token, including after the game exits normally.
            using (var link = new GameLink())
            {
                // Any command-line argument makes the launcher return 2 before the link is
                // started.
                if (args.Length != 0) return 2;
                string root = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Game");
                string exe = Path.Combine(root, "HTLauncher.exe");
                const string expected = "63f99726fe800952bfd297c97c31d413b38fbb6e79cfbfd8438e99e56f6d05ba";
                if (!File.Exists(exe) || Hash(exe) != expected) throw new InvalidDataException("Please extract the complete ZIP to a folder, then open Play Tantra Evolution again.");

                byte[] metadata;
                // Any failure of the version probe, including a non-200 status or an oversized
                // body, is replaced by one connectivity message.
                try { metadata = GameLink.Fetch("/api/version", null, out _); }
                catch { throw new IOException("The Tantra Evolution server is unavailable. Check your internet connection and try again."); }
                var serializer = new JavaScriptSerializer();
                var version = serializer.Deserialize<Dictionary<string, object>>(Encoding.UTF8.GetString(metadata));
                // JavaScriptSerializer turns a JSON integer into an int, so the check compares
                // boxed ints; a protocol sent as the string "1" fails.
                if (version == null || !version.ContainsKey("service") || !version.ContainsKey("protocol") || !Equals(version["service"], "tantra-evolution") || !Equals(version["protocol"], 1)) throw new IOException("This client does not match the server version. Download the current client from the beta website.");

                // Listeners open only after the server checks pass; a port already bound surfaces
                // as a SocketException, and Start has already disposed the listeners it opened.
                try { link.Start(); } catch (SocketException) { throw new IOException("Tantra is already running, or another program is using one of its local ports. Close the other copy and retry."); }

                SetProcessDPIAware();
                Rectangle area = Screen.PrimaryScreen.Bounds;
                // All three files must exist and contain both keys; the first failure aborts the
                // launch before the game starts.
                string[] configFiles = { "HTSpec.cfg", "system/HTSpec.cfg", "system/HTStartup.cfg" };
                foreach (string file in configFiles) {
                    SetSize(Path.Combine(root, file), area.Width, area.Height);
                }
                // The client runs from its own folder so that its relative config paths resolve
                // inside Game.
                var psi = new ProcessStartInfo(exe, "6.9.0.6 6.9.0.6") { WorkingDirectory = root, UseShellExecute = false };
                // The launcher blocks until the game exits and returns its exit code, keeping the
                // listeners open the whole time.
                using (Process game = Process.Start(psi)) { StartHuntViewport(game.Id); game.WaitForExit(); return game.ExitCode; }
            }
        }
        catch (Exception ex) { MessageBox.Show(ex.Message, "Tantra Evolution", MessageBoxButtons.OK, MessageBoxIcon.Information); return 1; }
    }
}

/// <summary>
/// Owns the loopback listeners and the single current session token. Start is called once; Dispose
/// stops listening and invalidates any login still in progress.
/// </summary>
sealed class GameLink : IDisposable
{
    readonly List<TcpListener> listeners = new List<TcpListener>();
    readonly object authLock = new object();
    /// <summary>
    /// connections counts live accepted sockets across all listeners; loginVersion lets a newer
    /// login, or Dispose, cancel an older login that is still waiting on the server.
    /// </summary>
    int connections, loginVersion;
    string sessionToken;
    bool stopped;
    /// <summary>
    /// Zone z listens on WorldPort + z - 1, so with WorldPort 3001 zone 1 uses 3001 and zone 12
    /// uses 3012.
    /// </summary>
    static readonly int[] TravelZones = { 1, 2, 6, 7, 8, 9, 12 };

    /// <summary>
    /// Yields the auth port first, then one port per travel zone, eight ports in all.
    /// </summary>
    static IEnumerable<int> LocalPorts()
    {
        yield return PublicSettings.AuthPort;
        for (int zone = 0; zone < TravelZones.Length; zone++) yield return PublicSettings.WorldPort + TravelZones[zone] - 1;
    }

    internal void Start()
    {
        try {
            foreach (int port in LocalPorts()) {
                // ExclusiveAddressUse keeps another socket from binding the same port while the
                // launcher holds it.
                var listener = new TcpListener(PublicSettings.LocalAddress, port) { ExclusiveAddressUse = true };
                listener.Start(16);
                listeners.Add(listener);
                // Accept is async void and returns at its first await, so this loop moves straight
                // on to the next port.
                Accept(listener, port);
            }
        } catch { Dispose(); throw; }
    }

    /// <summary>
    /// Accepts clients until the listener is stopped, when the pending accept throws and the loop
    /// breaks. At most 16 connections run at once across all listeners, and the 17th is closed
    /// immediately. Each client is handled on a pool thread and is always closed and uncounted in
    /// the finally, whatever the handler throws.
    /// </summary>
    async void Accept(TcpListener listener, int port)
    {
        while (!stopped) {
            try {
                TcpClient client = await listener.AcceptTcpClientAsync().ConfigureAwait(false);
                if (Interlocked.Increment(ref connections) > 16) { client.Close(); Interlocked.Decrement(ref connections); continue; }
                ThreadPool.QueueUserWorkItem(delegate {
                    try {
                        client.NoDelay = true;
                        // World-port clients are dropped until a login has stored a token; the
                        // route comes from the port, so port 3006 maps to /game/v1/zone6.
                        if (port == PublicSettings.AuthPort) Authenticate(client.GetStream());
                        else { string token; lock (authLock) token = sessionToken; if (token != null) WindowsZone.Relay(client, "/game/v1/zone" + (port - PublicSettings.WorldPort + 1).ToString(CultureInfo.InvariantCulture), token); }
                    } catch (Exception) { } finally { client.Close(); Interlocked.Decrement(ref connections); }
                });
            } catch (SocketException) { break; } catch (ObjectDisposedException) { break; }
        }
    }

    /// <summary>
    /// Writes a minimal HTTP/1.1 response with an exact Content-Length and Connection: close; every
    /// status other than 200 gets the reason phrase Error.
    /// </summary>
    static void Reply(NetworkStream local, int status, byte[] body)
    {
        // This page is a narrow synthetic API, never executable HTML.
        byte[] header = Encoding.ASCII.GetBytes("HTTP/1.1 " + status + (status == 200 ? " OK" : " Error") + "\r\nContent-Type: text/plain\r\nCache-Control: no-store\r\nConnection: close\r\nContent-Length: " + body.Length + "\r\n\r\n");
        local.Write(header, 0, header.Length);
        local.Write(body, 0, body.Length);
    }

    /// <summary>
    /// Copies a stream to memory in 4 KB reads and throws InvalidDataException as soon as the total
    /// would exceed limit; a body of exactly limit bytes is accepted.
    /// </summary>
    static byte[] ReadBounded(Stream src, int limit)
    {
        var data = new byte[4096];
        using (var output = new MemoryStream()) {
            for (int count; (count = src.Read(data, 0, data.Length)) > 0;) {
                if (output.Length + count > limit) throw new InvalidDataException();
                output.Write(data, 0, count);
            }
            return output.ToArray();
        }
    }

    /// <summary>
    /// Sends a GET, or a form POST when form is non-null, to a path on the configured endpoint and
    /// returns a body of at most 64 KB. Redirects are not followed, so a redirect that reaches the
    /// status check throws. The X-Tantra-Session header, or null when it is absent, is returned
    /// through token.
    /// </summary>
    internal static byte[] Fetch(string path, byte[] form, out string token)
    {
        var request = (HttpWebRequest)WebRequest.Create(new Uri(PublicSettings.Endpoint, path));
        request.AllowAutoRedirect = false;
        request.Timeout = 12000;
        request.ReadWriteTimeout = 15000;
        request.Method = form == null ? "GET" : "POST";
        request.UserAgent = "TantraEvolutionBeta/1";
        if (form != null) {
            request.ContentType = "application/x-www-form-urlencoded";
            request.ContentLength = form.Length;
            using (Stream body = request.GetRequestStream()) body.Write(form, 0, form.Length);
        }
        using (var response = (HttpWebResponse)request.GetResponse()) {
            if (response.StatusCode != HttpStatusCode.OK) throw new IOException("Service unavailable");
            token = response.Headers["X-Tantra-Session"];
            using (Stream source = response.GetResponseStream()) return ReadBounded(source, 65536);
        }
    }

    /// <summary>
    /// Accepts 1 to 4096 characters drawn only from ASCII letters, digits and -._~+/=, so a stored
    /// token can never carry CR or LF into the Authorization line built in Relay.
    /// </summary>
    static bool TokenOk(string token)
    {
        if (string.IsNullOrEmpty(token) || token.Length > 4096) return false;
        foreach (char c in token)
            if ((c < 'a' || c > 'z') && (c < 'A' || c > 'Z') && (c < '0' || c > '9') && "-._~+/=".IndexOf(c) < 0) return false;
        return true;
    }

    /// <summary>
    /// Serves one local HTTP request on the auth port and answers at most once. Every refusal sends
    /// the body 0; a login body from the server is passed through unchanged.
    /// </summary>
    void Authenticate(NetworkStream local)
    {
        local.ReadTimeout = 5000; local.WriteTimeout = 5000;
        var header = new List<byte>();
        // Reads byte by byte until CRLF CRLF or 12000 bytes; if the client closes first, nothing
        // is sent.
        while (header.Count < 12000) { int c = local.ReadByte(); if (c < 0) return; header.Add((byte)c); int n = header.Count; if (n >= 4 && c == 10 && header[n-2] == 13 && header[n-3] == 10 && header[n-4] == 13) break; }
        string[] lines = Encoding.ASCII.GetString(header.ToArray()).Split(new[]{"\r\n"}, StringSplitOptions.None);
        string[] request = lines[0].Split(' ');
        byte[] denied = Encoding.ASCII.GetBytes("0");
        // Only a GET whose target starts with a slash and is at most 3000 characters is served.
        if (header.Count >= 12000 || request.Length != 3 || request[0] != "GET" || !request[1].StartsWith("/", StringComparison.Ordinal) || request[1].Length > 3000) { Reply(local, 400, denied); return; }
        foreach (string value in lines)
            if (value.StartsWith("Origin:", StringComparison.OrdinalIgnoreCase) || value.StartsWith("Sec-Fetch-", StringComparison.OrdinalIgnoreCase)) { Reply(local, 403, denied); return; }
            else if (value.StartsWith("Host:", StringComparison.OrdinalIgnoreCase)) {
                string host = value.Substring(5).Trim();
                if (host != "127.0.0.1:" + PublicSettings.AuthPort && host != "localhost:" + PublicSettings.AuthPort && host != PublicSettings.LocalAddress + ":" + PublicSettings.AuthPort) { Reply(local, 403, denied); return; }
            }

        string target = request[1];
        int question = target.IndexOf('?');
        string requestedPath = question < 0 ? target : target.Substring(0, question);
        // The realm path is proxied straight to /api/game/realms, and a failure there gives 502.
        if (requestedPath == "/etc/gamelogin/LoginResult.php") { try { Reply(local, 200, Fetch("/api/game/realms", null, out _)); } catch { Reply(local, 502, denied); } return; }
        if (requestedPath != "/etc/gamelogin/login.php") { Reply(local, 404, denied); return; }
        int version;
        // Each attempt clears the token and takes a new version first, so world relays stop until
        // this attempt succeeds and an older attempt that finishes later cannot overwrite the
        // token.
        lock (authLock) { sessionToken = null; version = ++loginVersion; }
        try {
            NameValueCollection query = HttpUtility.ParseQueryString(question < 0 ? "" : target.Substring(question + 1));
            string user = query["user_id"], pass = query["user_pass"];
            // Exactly one non-empty user_id and one user_pass are required, within 128 and 256
            // characters; otherwise the reply is 0 without contacting the server.
            if (string.IsNullOrEmpty(user) || string.IsNullOrEmpty(pass) || user.Length > 128 || pass.Length > 256 || query.GetValues("user_id").Length != 1 || query.GetValues("user_pass").Length != 1) { Reply(local, 200, denied); return; }
            // The decoded query values are re-encoded into a form body rather than forwarding the
            // raw query text.
            byte[] form = Encoding.UTF8.GetBytes("user_id=" + HttpUtility.UrlEncode(user) + "&user_pass=" + HttpUtility.UrlEncode(pass));
            string token;
            byte[] result = Fetch("/api/game/login", form, out token);
            // Only a body of 1 stores the token, and only if the token passes TokenOk and
            // loginVersion is unchanged; any other body passes through without changing state.
            if (Encoding.ASCII.GetString(result).Trim() == "1") { if (!TokenOk(token)) { Reply(local, 200, denied); return; } lock (authLock) { if (version != loginVersion) { Reply(local, 200, denied); return; } sessionToken = token; } }
            Reply(local, 200, result);
        } catch { Reply(local, 200, denied); }
    }

    /// <summary>
    /// Setting stopped and stopping each listener ends the accept loops, and bumping loginVersion
    /// makes a login still in flight discard its token.
    /// </summary>
    public void Dispose() { stopped = true; foreach (var listener in listeners) listener.Stop(); lock (authLock) { sessionToken = null; loginVersion++; } }
}

static class WindowsZone
{
    [DllImport("winhttp.dll", CharSet=CharSet.Unicode, SetLastError=true)] static extern IntPtr WinHttpOpen(string agent, uint access, string proxy, string bypass, uint flags);
    [DllImport("winhttp.dll", CharSet=CharSet.Unicode, SetLastError=true)] static extern IntPtr WinHttpConnect(IntPtr session, string host, ushort port, uint reserved);
    [DllImport("winhttp.dll", CharSet=CharSet.Unicode, SetLastError=true)] static extern IntPtr WinHttpOpenRequest(IntPtr connection, string method, string path, string version, string referer, IntPtr accepts, uint flags);
    [DllImport("winhttp.dll", SetLastError=true)] static extern bool WinHttpSetOption(IntPtr handle, uint option, IntPtr value, uint length);
    [DllImport("winhttp.dll", EntryPoint="WinHttpSetOption", SetLastError=true)] static extern bool SetInteger(IntPtr handle, uint option, ref uint value, uint length);
    [DllImport("winhttp.dll", SetLastError=true)] static extern bool WinHttpSetTimeouts(IntPtr handle, int resolve, int connect, int send, int receive);
    [DllImport("winhttp.dll", CharSet=CharSet.Unicode, SetLastError=true)] static extern bool WinHttpSendRequest(IntPtr request, string headers, uint headerLength, IntPtr data, uint length, uint total, IntPtr context);
    [DllImport("winhttp.dll", SetLastError=true)] static extern bool WinHttpReceiveResponse(IntPtr request, IntPtr reserved);
    [DllImport("winhttp.dll", SetLastError=true)] static extern IntPtr WinHttpWebSocketCompleteUpgrade(IntPtr request, IntPtr context);
    [DllImport("winhttp.dll")] static extern uint WinHttpWebSocketSend(IntPtr ws, uint type, byte[] data, uint length);
    [DllImport("winhttp.dll")] static extern uint WinHttpWebSocketReceive(IntPtr ws, byte[] data, uint capacity, out uint read, out uint type);
    [DllImport("winhttp.dll")] static extern bool WinHttpCloseHandle(IntPtr h);
    /// <summary>
    /// A null handle or a false result becomes a Win32Exception, which picks up the last error
    /// recorded by the SetLastError imports.
    /// </summary>
    static IntPtr Valid(IntPtr h) { if (h == IntPtr.Zero) throw new System.ComponentModel.Win32Exception(); return h; }
    static void Check(bool ok) { if (!ok) throw new System.ComponentModel.Win32Exception(); }
    /// <summary>
    /// Zero handles are skipped, so the finally can close whichever handles were actually opened.
    /// </summary>
    static void Close(IntPtr h) { if (h != IntPtr.Zero) WinHttpCloseHandle(h); }

    /// <summary>
    /// Opens a WinHTTP session, connection and GET request for route, sends the bearer token and
    /// completes a WebSocket upgrade, then pumps bytes both ways on two long-running tasks. Any
    /// failure before the upgrade throws out to the handler in Accept.
    /// </summary>
    internal static void Relay(TcpClient local, string route, string token)
    {
        Uri uri = PublicSettings.Endpoint;
        IntPtr session = IntPtr.Zero, connection = IntPtr.Zero, request = IntPtr.Zero, socket = IntPtr.Zero;
        Task sender = null, receiver = null;
        try {
            session = Valid(WinHttpOpen("TantraEvolutionBeta/1", 4, null, null, 0));
            Check(WinHttpSetTimeouts(session, 10000, 10000, 15000, 20000));
            connection = Valid(WinHttpConnect(session, uri.Host, (ushort)uri.Port, 0));
            // The secure-request flag is passed only when the endpoint scheme is https.
            request = Valid(WinHttpOpenRequest(connection, "GET", route, null, null, IntPtr.Zero, uri.Scheme == "https" ? 0x00800000u : 0));
            uint bypassProxy = 0; Check(SetInteger(request, 88, ref bypassProxy, 4)); Check(WinHttpSetOption(request, 114, IntPtr.Zero, 0));
            string auth = "Authorization: Bearer " + token + "\r\n";
            Check(WinHttpSendRequest(request, auth, (uint)auth.Length, IntPtr.Zero, 0, 0, IntPtr.Zero)); Check(WinHttpReceiveResponse(request, IntPtr.Zero));
            // The request handle is no longer needed after the upgrade; zeroing it keeps the
            // finally from closing it a second time.
            socket = Valid(WinHttpWebSocketCompleteUpgrade(request, IntPtr.Zero)); Close(request); request = IntPtr.Zero;
            var stream = local.GetStream();
            IntPtr ws = socket;
            // Each chunk read from the client goes out as one WebSocket send; a zero-byte read or
            // a non-zero send result ends this direction.
            sender = Task.Factory.StartNew(delegate {
                byte[] buffer = new byte[32768];
                int count;
                while ((count = stream.Read(buffer, 0, buffer.Length)) > 0) if (WinHttpWebSocketSend(ws, 0, buffer, (uint)count) != 0) return;
            }, TaskCreationOptions.LongRunning);
            // Received data is written back to the client as it arrives, including message
            // fragments.
            receiver = Task.Factory.StartNew(delegate {
                byte[] buffer = new byte[32768];
                uint read, type;
                while (WinHttpWebSocketReceive(ws, buffer, (uint)buffer.Length, out read, out type) == 0) {
                    if (type != 0 && type != 1) return; // close/control ends the tunnel
                    if (read > 0) stream.Write(buffer, 0, (int)read);
                }
            }, TaskCreationOptions.LongRunning);
            // The tunnel ends as soon as either direction finishes.
            Task.WaitAny(sender, receiver);
        } finally {
            // Handles are closed in the reverse of their opening order, then the task still
            // running is waited on for at most 1.5 seconds and its exceptions are ignored.
            local.Close(); Close(socket); Close(request); Close(connection); Close(session);
            if (sender != null && receiver != null) { try { Task.WaitAll(new[] { sender, receiver }, 1500); } catch (AggregateException) {} }
        }
    }
}

/// <summary>
/// Fixed ports and the remote endpoint; Endpoint comes from the Endpoint app setting and falls back
/// to a built-in URI when that setting is unset.
/// </summary>
static class PublicSettings
{
    internal const int AuthPort = 18775;
    internal const int RealmPort = 3006;
    internal const int WorldPort = 3001;
    internal static readonly Uri Endpoint = new Uri(ConfigurationManager.AppSettings["Endpoint"] ?? "https://game-service.example");
    /// <summary>
    /// Every listener binds to loopback only, so only processes on this machine can connect.
    /// </summary>
    internal static readonly IPAddress LocalAddress = IPAddress.Loopback;
}

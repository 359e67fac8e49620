/*
 * Checks the launcher's Program entry points and the GameLink login relay through reflection and
 * raw loopback sockets. Main and SetSize are invoked through Messages.Call, and message boxes Main
 * shows are answered and collected by Messages.Answer. For the relay tests, a GameService listens
 * on the configured endpoint port, a GameLink is started, and hand-built HTTP requests go to
 * PublicSettings.AuthPort. The link's private session token is then compared with the sessions the
 * service recorded. Each link and service sits in a using block, so its ports are released before
 * the next test.
 */
using System;
using System.IO;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using Stubs;
using Xunit;

namespace Tests
{
    public class LauncherTests
    {
        /// <summary>
        /// Program has no namespace and is found by name in GameLink's assembly; the result is null
        /// if no such type exists.
        /// </summary>
        static readonly Type Program = typeof(GameLink).Assembly.GetType("Program");

        [Fact]
        public void AnArgumentEndsTheLauncherWithCodeTwo()
        {
            // The cast to object makes the string array a single argument; without it the array
            // would fill the params array itself and Main would receive "x" instead.
            Assert.Equal(2, Messages.Call(Program, "Main", (object)new[] { "x" }));
        }

        [Fact]
        public void WithoutTheGameFilesItAsksForTheCompleteZip()
        {
            object code = null;
            // Answer runs Main while a timer closes each message box; the exit code leaves the
            // lambda through the captured variable.
            var shown = Messages.Answer(() => code = Messages.Call(Program, "Main", (object)new string[0]));
            Assert.Equal(1, code);
            // Assert.Single also fails if Main showed more or fewer than one box.
            Assert.Contains("Please extract the complete ZIP", Assert.Single(shown));
        }

        // The session header's name, taken from the string loads (ldstr) of GameLink.Fetch, the
        // one place that names it.
        static string SessionHeader()
        {
            // Fetch is private and static, so both binding flags are needed or GetMethod returns
            // null.
            MethodInfo fetch = typeof(GameLink).GetMethod("Fetch", BindingFlags.NonPublic | BindingFlags.Static);
            byte[] il = fetch.GetMethodBody().GetILAsByteArray();
            // The bound keeps the opcode and all four token bytes after it inside the array.
            for (int i = 0; i + 4 < il.Length; i++)
                if (il[i] == 0x72 && il[i + 4] == 0x70) {
                    string text = fetch.Module.ResolveString(BitConverter.ToInt32(il, i + 1));
                    // The first loaded string that begins with "X-" is taken as the header name;
                    // if none matches, the method returns null.
                    if (text.StartsWith("X-", StringComparison.Ordinal)) return text;
                }
            return null;
        }

        // The stand-in on the port of the Endpoint setting (tests/Tests/App.config).
        static GameService Service() => new GameService(PublicSettings.Endpoint.Port, new[] { "service test", "header " + SessionHeader(), "account player secret", "realm First realm", "realm Second realm" });

        /// <summary>
        /// The target and headers are joined into one request whose Host is the loopback address
        /// and login port; each extra header must end in CRLF, and the final CRLF closes the header
        /// block.
        /// </summary>
        static string Get(string target, string headers = "") => "GET " + target + " HTTP/1.1\r\nHost: 127.0.0.1:" + PublicSettings.AuthPort + "\r\n" + headers + "\r\n";

        static string Login(string query) => Get("/etc/gamelogin/login.php?" + query);

        // Sends one request to the link's login port; answers "STATUS BODY". The link closes first;
        // closing with a reset then leaves no TIME_WAIT that would keep the next link off the port.
        static string Ask(string request)
        {
            using (var socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp) { LingerState = new LingerOption(true, 0) })
            {
                socket.Connect("127.0.0.1", PublicSettings.AuthPort);
                socket.Send(Encoding.ASCII.GetBytes(request));
                // ReadToEnd returns only when the link closes the connection, so the whole answer
                // is read.
                string answer = new StreamReader(new NetworkStream(socket), Encoding.UTF8).ReadToEnd();
                // Nine characters skip "HTTP/1.1 ", so "HTTP/1.1 200 OK\r\n...\r\n\r\n1" becomes
                // "200 1".
                return answer.Substring(9, 3) + " " + answer.Substring(answer.IndexOf("\r\n\r\n", StringComparison.Ordinal) + 4);
            }
        }

        /// <summary>
        /// A null token afterwards shows that the link holds no session.
        /// </summary>
        static object Token(GameLink link) => typeof(GameLink).GetField("sessionToken", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(link);

        [Fact]
        public void TheLoginLinkLogsInWithTheServicesAccountsAndPassesItsRealmsOn()
        {
            using (var service = Service())
            using (var link = new GameLink())
            {
                link.Start();
                // Body "1" means the login succeeded, and the service maps the link's token to the
                // account name.
                Assert.Equal("200 1", Ask(Login("user_id=player&user_pass=secret")));
                Assert.Equal("player", service.Sessions[(string)Token(link)]);
                // A wrong password answers "0" and also clears the token kept from the earlier
                // login.
                Assert.Equal("200 0", Ask(Login("user_id=player&user_pass=wrong")));
                Assert.Null(Token(link));
                // An empty user id and a repeated user_id are refused by the link itself, which
                // the unchanged request count proves.
                int asked = service.Requests;
                Assert.Equal("200 0", Ask(Login("user_id=&user_pass=secret")));
                Assert.Equal("200 0", Ask(Login("user_id=player&user_id=player&user_pass=secret")));
                Assert.Equal(asked, service.Requests);
                // The service's two realm lines come back joined by a single newline.
                Assert.Equal("200 First realm\nSecond realm", Ask(Get("/etc/gamelogin/LoginResult.php")));
            }
        }

        [Fact]
        public void TheLoginLinkRefusesOtherRequestsAndAnswersNoWhenTheServiceIsDown()
        {
            // No GameService is started here, so nothing answers on the service port.
            using (var link = new GameLink())
            {
                link.Start();
                // Only GET is accepted, and a request line without an HTTP version is also
                // refused.
                Assert.StartsWith("400 ", Ask("POST /etc/gamelogin/login.php HTTP/1.1\r\n\r\n"));
                Assert.StartsWith("400 ", Ask("GET /etc/gamelogin/login.php\r\n\r\n"));
                // A foreign Origin, a cross-site Sec-Fetch-Site or a foreign Host is answered 403.
                Assert.StartsWith("403 ", Ask(Get("/etc/gamelogin/login.php", "Origin: http://example.com\r\n")));
                Assert.StartsWith("403 ", Ask(Get("/etc/gamelogin/login.php", "Sec-Fetch-Site: cross-site\r\n")));
                Assert.StartsWith("403 ", Ask("GET /etc/gamelogin/login.php HTTP/1.1\r\nHost: example.com\r\n\r\n"));
                Assert.StartsWith("404 ", Ask(Get("/etc/gamelogin/other.php")));
                // Without the service, a login answers a plain failure rather than an error
                // status, while the realm request answers 502.
                Assert.Equal("200 0", Ask(Login("user_id=player&user_pass=secret")));
                Assert.StartsWith("502 ", Ask(Get("/etc/gamelogin/LoginResult.php")));
            }
        }

        [Fact]
        public void ASecondLinkOnTheSamePortsFailsToStart()
        {
            using (var first = new GameLink())
            using (var second = new GameLink())
            {
                first.Start();
                // The first link already holds the ports, so the second bind throws.
                Assert.Throws<SocketException>(() => second.Start());
            }
        }

        [Fact]
        public void SetSizeWritesTheSizeKeepingTheOtherBytesAndRefusesAFileWithoutIt()
        {
            string file = Path.GetTempFileName();
            try
            {
                // Code page 28591 is Latin-1, so é is one byte that must come back unchanged; the
                // mixed-case key is matched and rewritten in lower case, and screenwidthmax is
                // left alone.
                File.WriteAllBytes(file, Encoding.GetEncoding(28591).GetBytes("name=\u00e9\r\nScreenWidth=800\r\nscreenheight=600\r\nscreenwidthmax=1\r\n"));
                Messages.Call(Program, "SetSize", file, 1920, 1080);
                Assert.Equal(Encoding.GetEncoding(28591).GetBytes("name=\u00e9\r\nscreenwidth=1920\r\nscreenheight=1080\r\nscreenwidthmax=1\r\n"), File.ReadAllBytes(file));
                // A file with no screenheight line is refused with InvalidDataException and left
                // exactly as it was.
                File.WriteAllText(file, "screenwidth=800\r\n");
                Assert.Throws<InvalidDataException>(() => Messages.Call(Program, "SetSize", file, 1920, 1080));
                Assert.Equal("screenwidth=800\r\n", File.ReadAllText(file));
            }
            finally { File.Delete(file); }
        }
    }
}

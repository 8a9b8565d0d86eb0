// Stand-in for the maker's web services (statistics, update check, usage counters, ban check, sign-in): an HTTP server on 127.0.0.1, reached through http_proxy.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Security.Cryptography;
using System.Text;
using System.Threading;

namespace WebServices
{
    [DataContract]
    public class StatisticsObject
    {
        [DataMember(IsRequired = true)] public string LCPDVersion;
        [DataMember(IsRequired = true)] public string LCPDGUID;
        [DataMember(IsRequired = true)] public int GTAVersion;
        [DataMember(IsRequired = true)] public string WinVersion;
        [DataMember(IsRequired = true)] public int CPUCount;
        [DataMember(IsRequired = true)] public double RAMCount;
    }

    public class Program
    {
        static readonly Dictionary<string, string> accounts = new Dictionary<string, string>();
        static readonly HashSet<string> banned = new HashSet<string>();
        static readonly List<StatisticsObject> statistics = new List<StatisticsObject>();
        static readonly Dictionary<string, long> counters = new[] { "chases", "arrests", "tickets", "backup", "noose", "helis", "officersdown", "accidents" }.ToDictionary(n => n, n => 0L);
        static string stable, beta;

        public static readonly List<string> Lines = new List<string>();
        static TcpListener listener;

        public static void Main(string[] args)
        {
            Start(args);
            Thread.Sleep(Timeout.Infinite);
        }

        /// <summary>Starts listening (port 0: any free port) and returns the port; Main's arguments are the options.</summary>
        public static int Start(params string[] args)
        {
            int port = 8642;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                string v = args[i + 1];
                switch (args[i])
                {
                    case "--port": port = int.Parse(v); break;
                    case "--account": int c = v.IndexOf(':'); accounts[v.Substring(0, c)] = v.Substring(c + 1); break;
                    case "--ban": banned.Add(v); break;
                    case "--stable": stable = v; break;
                    case "--beta": beta = v; break;
                    default: Console.Error.WriteLine("usage: WebServices.exe [--port N] [--account USER:PASSWORD]... [--ban USER]... [--stable VERSION] [--beta VERSION]"); Environment.Exit(2); break;
                }
            }
            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            port = ((IPEndPoint)listener.LocalEndpoint).Port;
            Print("listening on 127.0.0.1:" + port);
            TcpListener l = listener;
            // A connection that fails (a client that closes or resets it early) ends alone; the server goes on.
            new Thread(() =>
            {
                try { while (true) { TcpClient client = l.AcceptTcpClient(); new Thread(() => { try { Serve(client); } catch (Exception e) { Print("connection ended: " + e.Message); } }) { IsBackground = true }.Start(); } }
                catch (Exception) { }
            }) { IsBackground = true }.Start();
            return port;
        }

        public static void Stop() => listener.Stop();

        static void Print(string line)
        {
            lock (counters) { Console.WriteLine("[webservices] " + line); lock (Lines) Lines.Add(line); }
        }

        static void Serve(TcpClient client)
        {
            using (client)
            using (NetworkStream stream = client.GetStream())
            {
                var reader = new StreamReader(stream, Encoding.ASCII);
                string[] requestLine = (reader.ReadLine() ?? "").Split(' ');
                while (!string.IsNullOrEmpty(reader.ReadLine())) { }
                int status = 200;
                string body;
                try
                {
                    string target = requestLine.Length > 1 ? requestLine[1] : "/";
                    if (target.StartsWith("http://")) target = target.Substring(target.IndexOf('/', 7) < 0 ? target.Length : target.IndexOf('/', 7));
                    int q = target.IndexOf('?');
                    string path = q < 0 ? target : target.Substring(0, q);
                    body = Handle(path, ParseQuery(q < 0 ? "" : target.Substring(q + 1)));
                    if (body == null) { status = 404; body = "Not found"; }
                }
                catch (Exception ex) { status = 500; body = ex.Message; }
                byte[] data = Encoding.UTF8.GetBytes(body);
                // The body ends where the connection closes: Mono frees a connection whose response is never closed only then.
                byte[] head = Encoding.ASCII.GetBytes("HTTP/1.1 " + status + (status == 200 ? " OK" : " Error") + "\r\nContent-Type: text/plain\r\nConnection: close\r\n\r\n");
                stream.Write(head, 0, head.Length);
                stream.Write(data, 0, data.Length);
            }
        }

        static Dictionary<string, string> ParseQuery(string query)
        {
            var result = new Dictionary<string, string>();
            foreach (string pair in query.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int e = pair.IndexOf('=');
                Func<string, string> decode = s => Uri.UnescapeDataString(s.Replace('+', ' '));
                result[decode(e < 0 ? pair : pair.Substring(0, e))] = e < 0 ? "" : decode(pair.Substring(e + 1));
            }
            return result;
        }

        static string Handle(string path, Dictionary<string, string> query)
        {
            Func<string, string> get = k => query.TryGetValue(k, out string v) ? v : "";
            switch (path)
            {
                case "/statistics_send.php": return Statistics(get("json"));
                case "/check.php":
                    string latest = get("beta") == "yes" ? beta : stable;
                    Print("update check from " + get("version") + " (beta=" + get("beta") + "): newest " + (latest ?? "unknown"));
                    return latest;
                case "/cops/usagestats/endpoint.php": return Endpoint(get("variable"), get("action"), get("value"), get("randomNumber"), get("checksum"), get("username"));
                case "/auth/verify.php":
                    string answer = accounts.TryGetValue(get("username"), out string password) && password == get("password") ? "SUCCESS" : "FAILED";
                    Print("sign-in of '" + get("username") + "': " + answer);
                    return answer;
                case "/auth/tester.php":
                    Print("tester check of '" + get("username") + "': FAILED");
                    return "FAILED";
            }
            return null;
        }

        static string Statistics(string json)
        {
            StatisticsObject stats;
            try
            {
                stats = (StatisticsObject)new DataContractJsonSerializer(typeof(StatisticsObject)).ReadObject(new MemoryStream(Encoding.UTF8.GetBytes(json)));
            }
            catch (Exception ex)
            {
                Print("statistics refused (" + ex.GetType().Name + "): " + json);
                return "INVALID";
            }
            if (stats == null) return "INVALID";
            lock (statistics) statistics.Add(stats);
            Print("statistics #" + statistics.Count + " kept: LCPDVersion=" + stats.LCPDVersion + " LCPDGUID=" + stats.LCPDGUID + " GTAVersion=" + stats.GTAVersion + " WinVersion=" + stats.WinVersion + " CPUCount=" + stats.CPUCount + " RAMCount=" + stats.RAMCount);
            return "OK";
        }

        static string Endpoint(string variable, string action, string value, string randomNumber, string checksum, string username)
        {
            byte[] hash = MD5.Create().ComputeHash(Encoding.ASCII.GetBytes("SALT_PART_1" + variable + "SALT_PART_2" + action + "SALT_PART_3" + value + "SALT_PART_4" + randomNumber));
            if (string.Concat(hash.Select(b => b.ToString("x2"))) != checksum)
            {
                Print("usage call refused, bad checksum: " + variable + " " + action + " " + value);
                return "badchecksum";
            }
            if (action == "add" && counters.ContainsKey(variable) && int.TryParse(value, out int add))
            {
                lock (counters) Print("counter " + variable + " +" + add + " = " + (counters[variable] += add));
                return "okay";
            }
            if (variable == "banned" && action == "check")
            {
                string answer = banned.Contains(username) ? "banned" : "clear";
                Print("ban check of '" + username + "': " + answer);
                return answer;
            }
            return "unknown";
        }
    }
}

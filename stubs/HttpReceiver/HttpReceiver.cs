// Stand-in: an HTTP receiver on 127.0.0.1 that takes the posts of penDirector's configurations and of
// RenmeVex, stores each one in a folder and answers from what it stored (RenmeVex's reply codes:
// 000 ok, 001 failure, 002 ok with a link, 003 ok with a message; Router-* headers for a photo or a
// confirmation). Not the maker's server.
//
//   mono HttpReceiver.exe [port] [store]      (or HTTP_RECEIVER_PORT / HTTP_RECEIVER_STORE; 8099, /tmp/http-receiver)
//
// Each post N is stored as <store>/NNNNNN.body (the bytes) and <store>/NNNNNN.meta (method, URL, headers);
// multipart parts go to <store>/NNNNNN.parts/<filename>. GET /posts/N gives
// post N's body back.
// The reply mode of a post: a path segment ok|fail|link|message|attach|confirm, else the first word of
// <store>/MODE, else ok. While <store>/FAIL exists every post is answered with HTTP 500 ("001" + its text).
// GET /prolink/... stands in for the prolink licence server (HttpUtils' restUrl): it refuses every key.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;

namespace HttpReceiver
{
    public static class Program
    {
        static readonly Encoding Ansi = Encoding.GetEncoding(1252);
        static readonly string[] Modes = { "ok", "fail", "link", "message", "attach", "confirm" };
        static string _store;
        static string _root;
        static int _count;
        static readonly object Gate = new object();

        public static int Main(string[] args)
        {
            string port = args.Length > 0 ? args[0] : Environment.GetEnvironmentVariable("HTTP_RECEIVER_PORT");
            if (string.IsNullOrEmpty(port)) port = "8099";
            _store = args.Length > 1 ? args[1] : Environment.GetEnvironmentVariable("HTTP_RECEIVER_STORE");
            if (string.IsNullOrEmpty(_store)) _store = "/tmp/http-receiver";
            Directory.CreateDirectory(_store);
            _count = Directory.GetFiles(_store, "*.meta").Length;
            _root = "http://127.0.0.1:" + port + "/";

            var listener = new HttpListener();
            listener.Prefixes.Add(_root);
            listener.Start();
            Console.WriteLine("HttpReceiver listening on " + _root + ", storing in " + _store);
            while (true)
            {
                HttpListenerContext ctx = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
            }
        }

        static void Handle(HttpListenerContext ctx)
        {
            try
            {
                var req = ctx.Request;
                byte[] body;
                using (var ms = new MemoryStream()) { req.InputStream.CopyTo(ms); body = ms.ToArray(); }
                if (req.HttpMethod == "GET") { Get(ctx); return; }

                int id;
                lock (Gate) id = ++_count;
                string name = id.ToString("D6");
                File.WriteAllBytes(Path.Combine(_store, name + ".body"), body);
                var meta = new StringBuilder();
                meta.Append(req.HttpMethod).Append(' ').Append(req.Url).Append('\n');
                foreach (string key in req.Headers.AllKeys) meta.Append(key).Append(": ").Append(req.Headers[key]).Append('\n');
                meta.Append("Length: ").Append(body.Length).Append('\n');
                List<string> parts = SaveParts(req.ContentType, body, Path.Combine(_store, name + ".parts"));
                foreach (string p in parts) meta.Append("Part: ").Append(p).Append('\n');
                File.WriteAllText(Path.Combine(_store, name + ".meta"), meta.ToString());
                Console.WriteLine("post " + name + " " + req.Url + " " + body.Length + " bytes");

                string fail = Path.Combine(_store, "FAIL");
                if (File.Exists(fail))
                {
                    Answer(ctx, 500, "001" + ReadFirstLine(fail, "Receptor en modo fallo") + " (envío " + id + ")");
                    return;
                }
                Answer(ctx, 200, Reply(ctx, id, body, parts));
            }
            catch (Exception ex)
            {
                Console.WriteLine("error: " + ex.Message);
                try { Answer(ctx, 500, "001" + ex.Message); } catch { }
            }
        }

        // RenmeVex's protocol, answered from what this post carried and from the stored posts.
        static string Reply(HttpListenerContext ctx, int id, byte[] body, List<string> parts)
        {
            var req = ctx.Request;
            string name = id.ToString("D6");
            string[] segs = req.Url.AbsolutePath.Trim('/').Split('/');
            if (segs.Length >= 2 && (segs[0] == "reply" || segs[0] == "posts")) segs[1] = FileName(segs[1]);
            string value = req.QueryString["VALUE"];

            // Follow-up of an earlier post: /reply/<id>?ACTION=FILEATTACH|CONFIRM[&VALUE=YES|NO]
            if (segs.Length >= 2 && segs[0] == "reply")
            {
                string parent = Path.Combine(_store, segs[1] + ".body");
                if (!File.Exists(parent)) return "001No existe el envío " + segs[1];
                if (req.QueryString["ACTION"] == "FILEATTACH")
                {
                    if (parts.Count == 0) return "001No se ha recibido ninguna foto para el envío " + segs[1].TrimStart('0');
                    File.AppendAllText(Path.Combine(_store, segs[1] + ".meta"), "Photo: " + name + " " + parts[0] + "\n");
                    return "000Foto " + Path.GetFileName(parts[0]) + " (" + new FileInfo(parts[0]).Length + " bytes) unida al envío " + segs[1].TrimStart('0');
                }
                File.AppendAllText(Path.Combine(_store, segs[1] + ".meta"), "Confirmation: " + value + "\n");
                if (value == "YES") return "000Envío " + segs[1].TrimStart('0') + " confirmado (" + new FileInfo(parent).Length + " bytes)";
                return "001Envío " + segs[1].TrimStart('0') + " no confirmado";
            }

            if (body.Length == 0) return "001Envío vacío (" + id + ")";

            string mode = segs.Select(s => s.ToLowerInvariant()).FirstOrDefault(s => Modes.Contains(s));
            if (mode == null) mode = ReadFirstLine(Path.Combine(_store, "MODE"), "ok").Split(' ')[0].ToLowerInvariant();
            string what = "envío " + id + " (" + body.Length + " bytes" +
                (string.IsNullOrEmpty(req.Headers["IDPUESTO"]) ? "" : ", puesto " + req.Headers["IDPUESTO"]) + ")";
            string back = _root + "reply/" + id;
            switch (mode)
            {
                case "fail":
                    return "001Rechazado por el receptor: " + what;
                case "link":
                    return "002" + _root + "posts/" + id;
                case "message":
                    return "003Recibido " + what;
                case "attach":
                    ctx.Response.AddHeader("Router-Interaction-BaseURL", back);
                    ctx.Response.AddHeader("Router-Interaction-Actions", "?ACTION=FILEATTACH");
                    ctx.Response.AddHeader("Router-Interaction-Type", "FILEATTACH");
                    return "000Adjunte una foto para el " + what;
                case "confirm":
                    ctx.Response.AddHeader("Router-Interaction-BaseURL", back);
                    ctx.Response.AddHeader("Router-Interaction-Actions", "?ACTION=CONFIRM");
                    ctx.Response.AddHeader("Router-Interaction-Type", "CONFIRMATION");
                    ctx.Response.AddHeader("Router-Interaction-Instruction", "Confirma el " + what.Replace("í", "i") + "?");
                    return "000Pendiente de confirmación: " + what;
                default:
                    ctx.Response.AddHeader("Router-Commit-Message", "guardado " + id);
                    return "000Recibido " + what;
            }
        }

        static void Get(HttpListenerContext ctx)
        {
            string[] segs = ctx.Request.Url.AbsolutePath.Trim('/').Split('/');
            if (segs.Length == 2) segs[1] = FileName(segs[1]);
            if (segs.Length == 2 && segs[0] == "posts" && File.Exists(Path.Combine(_store, segs[1] + ".body")))
            {
                byte[] data = File.ReadAllBytes(Path.Combine(_store, segs[1] + ".body"));
                ctx.Response.ContentType = "application/octet-stream";
                ctx.Response.ContentLength64 = data.Length;
                ctx.Response.OutputStream.Write(data, 0, data.Length);
                ctx.Response.Close();
                return;
            }
            if (segs[0] == "prolink")
            {
                // The prolink licence server's stand-in: it refuses every key.
                Answer(ctx, 200, "<reply><status><code>1</code><message>licence key refused</message></status><data><prolinkStatus>0</prolinkStatus>" +
                    "<description>no licence is granted here</description><penId>" + System.Security.SecurityElement.Escape(ctx.Request.QueryString["penId"] ?? "") + "</penId></data></reply>");
                return;
            }
            Answer(ctx, 404, "001No encontrado: " + ctx.Request.Url.AbsolutePath);
        }

        // Saves the files of a multipart/form-data body; returns their paths.
        static List<string> SaveParts(string contentType, byte[] body, string folder)
        {
            var saved = new List<string>();
            if (contentType == null || !contentType.StartsWith("multipart/form-data")) return saved;
            int b = contentType.IndexOf("boundary=");
            if (b < 0) return saved;
            byte[] delim = Ansi.GetBytes("--" + contentType.Substring(b + 9).Trim('"'));
            int pos = IndexOf(body, delim, 0);
            while (pos >= 0)
            {
                int start = pos + delim.Length;
                int headEnd = IndexOf(body, Ansi.GetBytes("\r\n\r\n"), start);
                int next = IndexOf(body, delim, start);
                if (headEnd < 0 || next < 0 || headEnd > next) break;
                string head = Ansi.GetString(body, start, headEnd - start);
                int f = head.IndexOf("filename=\"");
                string file = f < 0 ? "part" + saved.Count : head.Substring(f + 10, head.IndexOf('"', f + 10) - f - 10);
                int dataStart = headEnd + 4, dataEnd = next - 2; // the CRLF before the delimiter
                if (dataEnd < dataStart) dataEnd = dataStart;
                Directory.CreateDirectory(folder);
                string path = Path.Combine(folder, Path.GetFileName(file));
                using (var fs = File.Create(path)) fs.Write(body, dataStart, dataEnd - dataStart);
                saved.Add(path);
                pos = next;
            }
            return saved;
        }

        // A post's number as written in the answers ("12") or as stored ("000012").
        static string FileName(string number)
        {
            int n;
            return int.TryParse(number, out n) ? n.ToString("D6") : number;
        }

        static int IndexOf(byte[] data, byte[] what, int from)
        {
            for (int i = from; i <= data.Length - what.Length; i++)
            {
                int j = 0;
                while (j < what.Length && data[i + j] == what[j]) j++;
                if (j == what.Length) return i;
            }
            return -1;
        }

        static string ReadFirstLine(string path, string fallback)
        {
            if (!File.Exists(path)) return fallback;
            string line = File.ReadAllLines(path).FirstOrDefault(l => l.Trim().Length > 0);
            return line == null ? fallback : line.Trim();
        }

        static void Answer(HttpListenerContext ctx, int status, string text)
        {
            byte[] data = Ansi.GetBytes(text);
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = "text/plain; charset=windows-1252";
            ctx.Response.ContentLength64 = data.Length;
            ctx.Response.OutputStream.Write(data, 0, data.Length);
            ctx.Response.Close();
        }
    }
}

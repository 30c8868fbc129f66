// Stand-in: a small working replacement of the LCA calculation web service (loopback HTTP, own sample data), not the real service.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace LcaService
{
    /// <summary>One uploaded material row and the result computed for it.</summary>
    internal class Line
    {
        public string Id, Category, Class, Type, Material, Unit, UserClassification;
        public double Quantity, Thickness, PerUnit, Absolute, Percent;
        public bool ValidThickness;
        public JObject Resource;
        public string Status = "IGNORED", Label = "none", Warning = "";
        public int IntensityQ, AbsoluteQ;
    }

    internal static class Program
    {
        private static string user, password, libraryText;
        private static List<JObject> resources;
        private static JArray benchmarks;
        private static readonly object Gate = new object();
        private static readonly Dictionary<string, DateTime> Tokens = new Dictionary<string, DateTime>();
        private static readonly Dictionary<string, byte[]> Results = new Dictionary<string, byte[]>();
        private static readonly Dictionary<string, List<Line>> Projects = new Dictionary<string, List<Line>>();

        // Unit code -> (dimension, size in the metric unit of that dimension).
        private static readonly Dictionary<string, Tuple<string, double>> Units = new Dictionary<string, Tuple<string, double>>
        {
            ["M3"] = Tuple.Create("volume", 1.0), ["CU FT"] = Tuple.Create("volume", 0.3048 * 0.3048 * 0.3048),
            ["CU YD"] = Tuple.Create("volume", 0.9144 * 0.9144 * 0.9144), ["M2"] = Tuple.Create("area", 1.0),
            ["SQ FT"] = Tuple.Create("area", 0.3048 * 0.3048), ["M"] = Tuple.Create("length", 1.0),
            ["FT"] = Tuple.Create("length", 0.3048), ["KG"] = Tuple.Create("mass", 1.0), ["UNIT"] = Tuple.Create("count", 1.0),
        };

        private static readonly string[] ResultHeaders =
        {
            "Category", "Class", "Type", "Unit", "IFCMaterial", "ResultStatus", "ResultAbsolute", "ResultByVolume", "IdData",
            "DataLabel", "PercentOfTotal", "IntensityQuintile", "AbsoluteShareQuintile", "Warning", "IsValidThickness",
            "Thickness", "UserClassification"
        };

        private static int Main(string[] args)
        {
            if (args.Length < 3 || !int.TryParse(args[0], out var port))
            {
                Console.Error.WriteLine("usage: LcaService.exe <port> <user> <password>");
                return 2;
            }
            user = args[1];
            password = args[2];
            var dir = AppDomain.CurrentDomain.BaseDirectory;
            libraryText = File.ReadAllText(Path.Combine(dir, "resources.json"));
            resources = JObject.Parse(libraryText)["resources"].Children<JObject>().ToList();
            benchmarks = JArray.Parse(File.ReadAllText(Path.Combine(dir, "benchmarks.json")));

            var listener = new HttpListener();
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Prefixes.Add($"http://localhost:{port}/");
            listener.Start();
            Console.WriteLine($"listening on http://127.0.0.1:{port}/ and http://localhost:{port}/");
            Console.Out.Flush();
            // Runs until the process is killed; standard input is never read.
            while (true)
            {
                var ctx = listener.GetContext();
                ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
            }
        }

        private static void Handle(HttpListenerContext ctx)
        {
            var req = ctx.Request;
            var res = ctx.Response;
            try
            {
                var path = req.Url.AbsolutePath.Trim('/');
                var post = req.HttpMethod == "POST";
                var q = req.QueryString;
                var baseUrl = req.Url.GetLeftPart(UriPartial.Authority) + "/";
                var body = new MemoryStream();
                req.InputStream.CopyTo(body);

                if (post && path == "login")
                {
                    var form = Form(body.ToArray(), req.ContentType);
                    if (form.TryGetValue("username", out var u) && form.TryGetValue("password", out var p) && u == user && p == password)
                    {
                        var token = Guid.NewGuid().ToString();
                        var expires = DateTime.UtcNow.AddHours(12);
                        lock (Gate) Tokens[token] = expires;
                        var json = new JObject { ["token"] = token, ["expires"] = expires.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture) };
                        Send(res, 200, "application/json", json.ToString(Formatting.None));
                    }
                    else Send(res, 401, "text/plain", "wrong username or password");
                    return;
                }

                if (path == "upload" || path == "results" || path == "web")
                {
                    var token = Token(req);
                    if (token == null) { Send(res, 401, "text/plain", "not signed in or token expired"); return; }
                    // Keyed by the bare name: a directory part or an ".xlsx" ending sent with it is dropped.
                    var file = Regex.Replace(q["file"] ?? "", @"^.*[/\\]|\.xlsx$", "", RegexOptions.IgnoreCase);
                    var key = token + "\n" + file;
                    if (post && path == "upload")
                    {
                        var lines = Calculate(body.ToArray());
                        lock (Gate) Results[key] = ResultWorkbook(lines);
                        Send(res, 200, "text/plain", "OK");
                    }
                    else if (!post && path == "results")
                    {
                        byte[] xlsx;
                        lock (Gate) Results.TryGetValue(key, out xlsx);
                        if (xlsx == null) Send(res, 404, "text/plain", "nothing uploaded as " + q["file"]);
                        else Send(res, 200, "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet", xlsx);
                    }
                    else if (post && path == "web")
                    {
                        var lines = Calculate(body.ToArray());
                        var id = Guid.NewGuid().ToString("N").Substring(0, 24);
                        lock (Gate) Projects[id] = lines;
                        Send(res, 200, "text/plain", baseUrl + "projects/" + id);
                    }
                    else Send(res, 404, "text/plain", "not found");
                    return;
                }

                if (!post && path == "resources") Send(res, 200, "application/json", libraryText);
                else if (!post && path == "benchmarks") Send(res, 200, "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet", BenchmarkWorkbook());
                else if (!post && path == "link")
                {
                    if (FindById(q["id"]) == null) Send(res, 404, "text/plain", "unknown resource");
                    else Send(res, 200, "text/plain", baseUrl + "resources/" + q["id"]);
                }
                else if (!post && path.StartsWith("resources/"))
                {
                    var r = FindById(path.Substring("resources/".Length));
                    if (r == null) Send(res, 404, "text/plain", "unknown resource");
                    else Send(res, 200, "text/html", Page((string)r["staticFullName"], $"<p>Unit: {H((string)r["unit"])}</p><p>{Num((double)r["kgCO2ePerUnit"])} kg CO2e per {H((string)r["unit"])}</p>"));
                }
                else if (!post && path.StartsWith("projects/"))
                {
                    List<Line> lines;
                    lock (Gate) Projects.TryGetValue(path.Substring("projects/".Length), out lines);
                    if (lines == null) { Send(res, 404, "text/plain", "unknown project"); return; }
                    var sb = new StringBuilder("<table><tr><th>Category</th><th>Type</th><th>Material</th><th>Quantity</th><th>Unit</th><th>Resource</th><th>kg CO2e</th></tr>");
                    foreach (var l in lines)
                        sb.Append($"<tr><td>{H(l.Category)}</td><td>{H(l.Type)}</td><td>{H(l.Material)}</td><td>{Num(l.Quantity)}</td><td>{H(l.Unit)}</td><td>{H(l.Label)}</td><td>{Num(l.Absolute)}</td></tr>");
                    Send(res, 200, "text/html", Page("Project", sb.Append("</table>").ToString()));
                }
                else Send(res, 404, "text/plain", "not found");
            }
            catch (Exception ex)
            {
                try { Send(res, ex is InvalidDataException ? 400 : 500, "text/plain", ex.Message); } catch { }
            }
        }

        /// <summary>The bearer token of the request when the service issued it and it has not expired, else null.</summary>
        private static string Token(HttpListenerRequest req)
        {
            var auth = req.Headers["Authorization"] ?? "";
            if (!auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase)) return null;
            var token = auth.Substring(7).Trim();
            lock (Gate) return Tokens.TryGetValue(token, out var exp) && exp > DateTime.UtcNow ? token : null;
        }

        /// <summary>Form fields of a url-encoded or multipart body.</summary>
        private static Dictionary<string, string> Form(byte[] body, string contentType)
        {
            var text = Encoding.UTF8.GetString(body);
            var form = new Dictionary<string, string>();
            if (contentType != null && contentType.StartsWith("multipart/form-data", StringComparison.OrdinalIgnoreCase))
                foreach (Match m in Regex.Matches(text, "name=\"?([^\";\\r\\n]*)\"?[^\\r\\n]*\\r\\n(?:[^\\r\\n]+\\r\\n)*\\r\\n(.*?)\\r\\n--", RegexOptions.Singleline))
                    form[m.Groups[1].Value] = m.Groups[2].Value;
            else
                foreach (var pair in text.Split('&'))
                {
                    var kv = pair.Split(new[] { '=' }, 2);
                    if (kv[0] != "") form[WebUtility.UrlDecode(kv[0])] = kv.Length > 1 ? WebUtility.UrlDecode(kv[1]) : "";
                }
            return form;
        }

        private static JObject FindById(string id) => resources.FirstOrDefault(r => (string)r["_id"] == id);

        /// <summary>
        /// Factor that turns a value per unit `from` into a value per unit `to`, or null when the
        /// two units measure different things.
        /// </summary>
        private static double? Factor(string from, string to)
        {
            if (!Units.TryGetValue(from, out var f) || !Units.TryGetValue(to, out var t) || f.Item1 != t.Item1) return null;
            return t.Item2 / f.Item2;
        }

        /// <summary>Reads the "Materials" sheet of an upload and computes each row's result.</summary>
        private static List<Line> Calculate(byte[] xlsx)
        {
            ISheet sheet;
            try { sheet = new XSSFWorkbook(new MemoryStream(xlsx)).GetSheet("Materials"); }
            catch (Exception ex) { throw new InvalidDataException("not an xlsx workbook: " + ex.Message); }
            if (sheet == null || sheet.GetRow(0) == null) throw new InvalidDataException("the workbook has no sheet \"Materials\" with a header row");
            var cols = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            var head = sheet.GetRow(0);
            for (var c = 0; c < head.LastCellNum; c++)
            {
                var name = Text(head.GetCell(c));
                if (name != "" && !cols.ContainsKey(name)) cols[name] = c;
            }

            var lines = new List<Line>();
            for (var r = 1; r <= sheet.LastRowNum; r++)
            {
                var row = sheet.GetRow(r);
                if (row == null) continue;
                ICell Cell(string name) => cols.TryGetValue(name, out var c) ? row.GetCell(c) : null;
                var l = new Line
                {
                    Category = Text(Cell("Category")), Class = Text(Cell("Class")), Type = Text(Cell("Type")),
                    Material = Text(Cell("Material")), Unit = Text(Cell("Unit")), UserClassification = Text(Cell("UserClassification")),
                    Quantity = Number(Cell("Quantity")), Thickness = Number(Cell("Thickness")), ValidThickness = Bool(Cell("IsValidThickness")),
                };
                var unit = l.Unit.Trim().ToUpperInvariant();
                var byId = FindById(Text(Cell("ResourceId")));
                var candidates = (byId != null ? new[] { byId } : new JObject[0]).Concat(resources.Where(res =>
                    res["keywords"].Any(k => l.Material.IndexOf((string)k, StringComparison.OrdinalIgnoreCase) >= 0)));
                foreach (var res in candidates)
                {
                    var factor = Factor((string)res["unit"], unit);
                    if (factor == null) continue;
                    l.Resource = res;
                    l.Id = Text(Cell("Id"));
                    l.Status = "OK";
                    l.Label = (string)res["staticFullName"];
                    l.PerUnit = (double)res["kgCO2ePerUnit"] * factor.Value;
                    l.Absolute = l.PerUnit * l.Quantity;
                    if (l.Quantity == 0) l.Warning = "no quantity for " + l.Material;
                    break;
                }
                if (l.Resource == null) l.Warning = "No matching resource for " + l.Material;
                lines.Add(l);
            }

            var matched = lines.Where(l => l.Resource != null).ToList();
            var total = matched.Sum(l => l.Absolute);
            foreach (var l in matched) l.Percent = total == 0 ? 0 : l.Absolute / total * 100;
            var ranked = matched.Where(l => l.Quantity != 0).ToList();
            Quintiles(ranked, l => l.Absolute, (l, q) => l.AbsoluteQ = q);
            Quintiles(ranked, l => l.PerUnit, (l, q) => l.IntensityQ = q);
            return lines;
        }

        /// <summary>
        /// Ranks from the largest value down and cuts the ranking into five groups: position p
        /// (1-based) of n gets the first k with p &lt;= round(k * n / 5), else 5.
        /// </summary>
        private static void Quintiles(List<Line> lines, Func<Line, double> value, Action<Line, int> set)
        {
            var sorted = lines.OrderByDescending(value).ToList();
            var cut = sorted.Count / 5m;
            for (var i = 0; i < sorted.Count; i++)
            {
                var q = 1;
                while (q < 5 && i + 1 > Math.Round(q * cut)) q++;
                set(sorted[i], q);
            }
        }

        private static byte[] ResultWorkbook(List<Line> lines)
        {
            var wb = new XSSFWorkbook();
            var sheet = wb.CreateSheet("Results");
            var head = sheet.CreateRow(0);
            for (var c = 0; c < ResultHeaders.Length; c++) head.CreateCell(c).SetCellValue(ResultHeaders[c]);
            var r = 1;
            foreach (var l in lines)
            {
                var row = sheet.CreateRow(r++);
                var values = new object[]
                {
                    l.Category, l.Class, l.Type, l.Unit, l.Material, l.Status, l.Absolute, l.PerUnit, l.Id ?? "", l.Label,
                    l.Percent, (double)l.IntensityQ, (double)l.AbsoluteQ, l.Warning, l.ValidThickness, l.Thickness, l.UserClassification
                };
                for (var c = 0; c < values.Length; c++)
                {
                    var cell = row.CreateCell(c);
                    if (values[c] is double d) cell.SetCellValue(d);
                    else if (values[c] is bool b) cell.SetCellValue(b);
                    else cell.SetCellValue((string)values[c]);
                }
            }
            return Bytes(wb);
        }

        /// <summary>The benchmark table as a workbook: header row of the field names, then one full row per benchmark.</summary>
        private static byte[] BenchmarkWorkbook()
        {
            var wb = new XSSFWorkbook();
            var sheet = wb.CreateSheet("Benchmarks");
            var names = ((JObject)benchmarks[0]).Properties().Select(p => p.Name).ToList();
            var head = sheet.CreateRow(0);
            for (var c = 0; c < names.Count; c++) head.CreateCell(c).SetCellValue(names[c]);
            for (var r = 0; r < benchmarks.Count; r++)
            {
                var row = sheet.CreateRow(r + 1);
                for (var c = 0; c < names.Count; c++)
                {
                    var v = benchmarks[r][names[c]];
                    var cell = row.CreateCell(c);
                    if (v != null && (v.Type == JTokenType.Integer || v.Type == JTokenType.Float)) cell.SetCellValue((double)v);
                    else cell.SetCellValue(v == null || v.Type == JTokenType.Null ? "" : (string)v);
                }
            }
            return Bytes(wb);
        }

        private static byte[] Bytes(IWorkbook wb)
        {
            var ms = new MemoryStream();
            wb.Write(ms, true);
            return ms.ToArray();
        }

        private static string Text(ICell cell)
        {
            if (cell == null) return "";
            switch (cell.CellType)
            {
                case CellType.String: return cell.StringCellValue;
                case CellType.Numeric: return cell.NumericCellValue.ToString(CultureInfo.InvariantCulture);
                case CellType.Boolean: return cell.BooleanCellValue ? "True" : "False";
                default: return "";
            }
        }

        private static double Number(ICell cell)
        {
            if (cell == null) return 0;
            if (cell.CellType == CellType.Numeric) return cell.NumericCellValue;
            return double.TryParse(Text(cell), NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? d : 0;
        }

        private static bool Bool(ICell cell) =>
            cell != null && (cell.CellType == CellType.Boolean ? cell.BooleanCellValue : string.Equals(Text(cell), "true", StringComparison.OrdinalIgnoreCase));

        private static string H(string s) => WebUtility.HtmlEncode(s ?? "");

        private static string Num(double d) => d.ToString("0.###", CultureInfo.InvariantCulture);

        private static string Page(string title, string body) =>
            $"<!DOCTYPE html><html><head><meta charset=\"utf-8\"><title>{H(title)}</title></head><body><h1>{H(title)}</h1>{body}</body></html>";

        private static void Send(HttpListenerResponse res, int status, string type, string text) =>
            Send(res, status, type + "; charset=utf-8", Encoding.UTF8.GetBytes(text));

        private static void Send(HttpListenerResponse res, int status, string type, byte[] data)
        {
            res.StatusCode = status;
            res.ContentType = type;
            res.ContentLength64 = data.Length;
            res.OutputStream.Write(data, 0, data.Length);
            res.OutputStream.Close();
        }
    }
}

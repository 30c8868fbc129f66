// HTTP client of the LCA service.
using System;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json.Linq;
using Seltator.Properties;

namespace Seltator
{
    public static class Http
    {
        private static string token;

        /// <summary>
        /// Keeps the given token for later calls; they send the saved login key instead whenever one is set.
        /// </summary>
        public static void getSecurityToken(string securitytoken, string originatingsystem)
        {
            token = securitytoken;
        }

        /// <summary>
        /// Uploads the workbook at path; the service computes its results at once. Throws on failure.
        /// The two flags are passed by every caller as (true, false) and are not part of the request.
        /// </summary>
        public static void CallFileUpload(string path, bool flag1, string pluginversion, bool flag2)
        {
            using (var wc = Client())
            {
                wc.UploadData(Url("upload", "file", Path.GetFileName(path), "plugin", pluginversion), "POST", File.ReadAllBytes(path));
            }
        }

        /// <summary>
        /// Fetches the result workbook of the file uploaded as fileName; null on any failure.
        /// </summary>
        public static Stream GetResultsHttpTask(string path, string fileName, string revitversion, string pluginversion)
        {
            try
            {
                using (var wc = Client())
                {
                    return new MemoryStream(wc.DownloadData(Url("results", "file", fileName, "revit", revitversion, "plugin", pluginversion)));
                }
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Uploads the workbook at path for the web calculation and returns the project's web address; null on failure.
        /// </summary>
        public static string startHttpTask(string path, string fileName, string revitversion, string pluginversion)
        {
            try
            {
                using (var wc = Client())
                {
                    var answer = wc.UploadData(Url("web", "file", fileName, "revit", revitversion, "plugin", pluginversion), "POST", File.ReadAllBytes(path));
                    return Encoding.UTF8.GetString(answer).Trim();
                }
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Logs in; null when the service refuses or cannot be reached.
        /// </summary>
        public static User Login(string username, string password)
        {
            try
            {
                using (var wc = Client())
                {
                    var answer = wc.UploadValues(Url("login"), "POST", new NameValueCollection { { "username", username }, { "password", password } });
                    var json = JObject.Parse(Encoding.UTF8.GetString(answer));
                    return new User
                    {
                        Token = (string)json["token"],
                        ExpiredDateTime = ((DateTime)json["expires"]).ToLocalTime()
                    };
                }
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Downloads the resource library to tempPath: 0 = failed, 1 = same as filePath, 2 = different, filePath replaced.
        /// </summary>
        public static int GetResourceLibrary(string filePath, string tempPath)
        {
            try
            {
                using (var wc = Client())
                {
                    wc.DownloadFile(Url("resources"), tempPath);
                }
            }
            catch
            {
                return 0;
            }
            if (File.Exists(filePath) && File.ReadAllBytes(filePath).SequenceEqual(File.ReadAllBytes(tempPath)))
            {
                return 1;
            }
            File.Copy(tempPath, filePath, true);
            return 2;
        }

        public static bool RefreshMaterials(string filePath) => Download(Url("resources"), filePath);

        public static bool RefreshBenchmarks(string filePath) => Download(Url("benchmarks"), filePath);

        public static bool RefreshBenchmarks2(string filePath) => Download(Url("benchmarks", "version", "2"), filePath);

        /// <summary>
        /// Returns the address of the resource's profile page; null for an unknown id or on failure.
        /// </summary>
        public static string GetMaterialLink(string matid, string pluginversion)
        {
            try
            {
                using (var wc = Client())
                {
                    return wc.DownloadString(Url("link", "id", matid, "plugin", pluginversion)).Trim();
                }
            }
            catch
            {
                return null;
            }
        }

        private static bool Download(string url, string filePath)
        {
            try
            {
                using (var wc = Client())
                {
                    wc.DownloadFile(url, filePath);
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        private static WebClient Client()
        {
            var wc = new WebClient { Encoding = Encoding.UTF8 };
            var bearer = string.IsNullOrEmpty(Settings.Default.key) ? token : Settings.Default.key;
            if (!string.IsNullOrEmpty(bearer))
            {
                wc.Headers[HttpRequestHeader.Authorization] = "Bearer " + bearer;
            }
            return wc;
        }

        /// <summary>
        /// Builds ServiceUrl + path, with the given name/value pairs as the query string.
        /// </summary>
        private static string Url(string path, params string[] query)
        {
            var url = new StringBuilder(new Uri(new Uri(Settings.Default.ServiceUrl), path).ToString());
            for (var i = 0; i < query.Length; i += 2)
            {
                url.Append(i == 0 ? '?' : '&').Append(query[i]).Append('=').Append(Uri.EscapeDataString(query[i + 1] ?? string.Empty));
            }
            return url.ToString();
        }
    }
}

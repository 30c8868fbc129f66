// Tests of Seltator.Interface against the LCA service replacement.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using Newtonsoft.Json.Linq;
using NPOI.XSSF.UserModel;
using Seltator.Properties;
using Xunit;

namespace Seltator.Tests
{
    /// <summary>
    /// xUnit runs the tests of one collection one after another, and these tests share
    /// Settings.Default and the files under the fixture's root, so they must not run in parallel.
    /// </summary>
    [Collection("service")]
    public class InterfaceTests
    {
        private readonly ServiceFixture fx;

        public InterfaceTests(ServiceFixture fx)
        {
            this.fx = fx;
        }

        /// <summary>
        /// Every call sends the same materials and options, and only bypassCache varies, so the
        /// cached and fresh paths can be compared row by row.
        /// </summary>
        private IEnumerable<CalculationResult> Start(Interface i, bool bypassCache) =>
            i.StartCalculationRequest("LCA", ServiceFixture.Materials(), "2021", "v3.0.0", new List<string> { "Mark" }, 250, UnitTypes.Metric, "YOUR_SECURITY_TOKEN", "Revit", bypassCache);

        [Fact]
        public void Calculation_UploadsThenAnswersFromCache()
        {
            fx.LogIn();
            // Clearing the cache first makes the next request upload instead of answering from
            // entries left by an earlier run.
            new Interface().ResetCache(ServiceFixture.CachePath);

            var first = new Interface();
            // A request that has to upload returns null, and the rows come later from
            // GetCalculationResult.
            Assert.Null(Start(first, false));
            Assert.True(File.Exists(fx.Upload));
            var fresh = first.GetCalculationResult("LCA", "2021", "v3.0.0", "YOUR_SECURITY_TOKEN").ToList();
            Assert.Equal(new[] { "101", "102", "", "104" }, fresh.Select(r => r.IdData));
            Assert.Equal(new[] { 2700, 48, 0, 150.0 }, fresh.Select(r => r.ResultAbsolute));
            Assert.Equal("IGNORED", fresh[2].ResultStatus);
            Assert.Equal(4, new Interface().TestGetCache(ServiceFixture.CachePath).Count);

            File.Delete(fx.Upload);
            // With the upload file deleted and the cache filled, a second request must answer from
            // the cache without writing the workbook again.
            var cached = Start(new Interface(), false).ToList();
            Assert.False(File.Exists(fx.Upload));
            Assert.Equal(new[] { 2700, 48, 0, 150.0 }, cached.Select(r => r.ResultAbsolute));
            // Shares of the total 2700 + 48 + 0 + 150 = 2898, rounded to one decimal: 2700 / 2898
            // gives 93.2, 48 / 2898 gives 1.7 and 150 / 2898 gives 5.2.
            Assert.Equal(new[] { 93.2, 1.7, 0, 5.2 }, cached.Select(r => r.PercentOfTotal));
            // The largest result ranks in quintile 1 and the smallest OK row in quintile 5, while
            // the ignored row gets 0.
            Assert.Equal(new[] { 1, 5, 0, 3 }, cached.Select(r => r.AbsoluteShareQuintile));
            Assert.Equal(fresh.Select(r => r.IntensityQuintile), cached.Select(r => r.IntensityQuintile));
            Assert.Equal(new[] { "m3", "m2", "m3", "unit" }, cached.Select(r => r.Unit));
            Assert.Equal(fresh.Select(r => r.DataLabel), cached.Select(r => r.DataLabel));

            // Bypassing the cache forces a fresh upload even though matching entries exist.
            Assert.Null(Start(new Interface(), true));
            Assert.True(File.Exists(fx.Upload));
        }

        [Fact]
        public void StartCalculationOnWeb_ReturnsProjectAddress()
        {
            fx.LogIn();
            var url = new Interface().StartCalculationOnWeb("LCA", ServiceFixture.Materials(), "2021", "v3.0.0", new List<string>(), 250, UnitTypes.Imperial, "YOUR_SECURITY_TOKEN", "Revit");
            Assert.StartsWith(fx.BaseUrl + "projects/", url);
            Assert.Contains("Concrete C30/37", new WebClient().DownloadString(url));
        }

        [Fact]
        public void ApiLoginAndLogout_KeepOrClearTheSavedKey()
        {
            // This test logs in by itself instead of through the fixture, since the login call is
            // what it checks.
            var i = new Interface();
            var user = i.ApiLogin(ServiceFixture.UserName, ServiceFixture.Password);
            Assert.False(string.IsNullOrEmpty(user.Token));
            Assert.Equal(user.Token, Settings.Default.key);
            var loaded = new User();
            loaded.Load();
            Assert.Equal(user.ExpiredDateTime, loaded.ExpiredDateTime);

            // A failed login returns null and also clears the saved key, so an earlier valid token
            // does not survive it.
            Assert.Null(i.ApiLogin(ServiceFixture.UserName, "wrong"));
            Assert.Equal("", Settings.Default.key);

            fx.LogIn();
            // Logout returns null and clears the key too.
            Assert.Null(i.ApiLogout());
            Assert.Equal("", Settings.Default.key);
        }

        [Fact]
        public void Updates_WriteTheirFiles()
        {
            var i = new Interface();
            var lib = Path.Combine(fx.Root, "resource_dump.json");
            var temp = Path.Combine(fx.Root, "temp.json");
            Assert.Equal(2, i.UpdateResourceLibrary(lib, temp, "t"));
            Assert.Equal(1, i.UpdateResourceLibrary(lib, temp, "t"));
            // Deleting the library first makes the following check see a file that UpdateMaterials
            // wrote, not one left by the calls above.
            File.Delete(lib);
            Assert.True(i.UpdateMaterials(lib, "t"));
            Assert.NotEmpty(JObject.Parse(File.ReadAllText(lib))["resources"]);

            foreach (var update in new System.Func<string, string, bool>[] { i.UpdateBenchmarks, i.UpdateBenchmarks2 })
            {
                var bench = Path.Combine(fx.Root, "benchmarks.xlsx");
                // Each variant starts without the workbook, so the second cannot pass on the first
                // one's output, and both must put benchmarkId in cell A1 of the first sheet.
                File.Delete(bench);
                Assert.True(update(bench, "t"));
                using (var s = File.OpenRead(bench))
                {
                    Assert.Equal("benchmarkId", new XSSFWorkbook(s).GetSheetAt(0).GetRow(0).GetCell(0).StringCellValue);
                }
            }
        }

        [Fact]
        public void TestLcaProfile_ReturnsLinkOrNull()
        {
            var i = new Interface();
            var url = i.TestLcaProfile("2cad988e9e96f7509ea2a536", "v3.0.0");
            Assert.Equal(fx.BaseUrl + "resources/2cad988e9e96f7509ea2a536", url);
            Assert.Contains("Concrete C30/37", new WebClient().DownloadString(url));
            // An unknown id yields null instead of an address.
            Assert.Null(i.TestLcaProfile("no-such-id", "v3.0.0"));
        }

        [Fact]
        public void TestWriteExcelAndWriteAll_SaveTheResultWorkbook()
        {
            fx.LogIn();
            // FillSheet writes the upload workbook at fx.Upload, which the two export calls then
            // read.
            new ExcelExport().FillSheet("LCA", ServiceFixture.Materials(), "2021", new List<string>(), 250, UnitTypes.Metric);
            // Results land in a folder named from the calculation type and year, under the
            // fixture's appdata path.
            var dir = fx.Appdata + @"\Seltator\LCA2021\";
            new Interface().TestWriteExcel(fx.Upload, "2021", "v3.0.0");
            new Interface().TestWriteAll(fx.Upload, "2021", "v3.0.0");
            foreach (var name in new[] { "results.xls", "resultsall.xls" })
            {
                using (var s = File.OpenRead(dir + name))
                {
                    // Each workbook must read back as the four material rows, the ignored row
                    // included.
                    Assert.Equal(4, new ExcelImport().GetCalculationResults(s).Count);
                }
            }
        }

        [Fact]
        public void TestGetResults_ReturnsTheRows()
        {
            fx.LogIn();
            new ExcelExport().FillSheet("LCA", ServiceFixture.Materials(), "2021", new List<string>(), 250, UnitTypes.Metric);
            // TestGetResults adds ".xlsx" to the uploaded file's name when it asks for the results,
            // so the file is uploaded without an extension here.
            var upload = fx.Upload.Substring(0, fx.Upload.Length - ".xlsx".Length);
            // Overwriting lets the test rerun while a copy from an earlier run is still there.
            File.Copy(fx.Upload, upload, true);
            var results = new Interface().TestGetResults(upload, "2021", "v3.0.0").ToList();
            Assert.Equal(new[] { "OK", "OK", "IGNORED", "OK" }, results.Select(r => r.ResultStatus));
            Assert.Equal("Concrete C30/37, ready-mix", results[0].DataLabel);
            Assert.Equal(200, results[0].Thickness);
        }
    }
}

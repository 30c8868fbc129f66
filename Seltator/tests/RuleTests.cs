// Tests of the cache keys, unit-code quantity selection and quintile assignment.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Seltator.Tests
{
    /// <summary>
    /// Joining the "service" collection makes xUnit run these tests one after another with the
    /// collection's other tests. That matters because each test overwrites the same cache file at
    /// ServiceFixture.CachePath.
    /// </summary>
    [Collection("service")]
    public class RuleTests
    {
        /// <summary>
        /// Overwrites the cache file with a JSON array that has one object per tuple. Every row
        /// gets Category "Walls", Class "Wall" and Type "T", with Id and Label built from the name.
        /// The tuple supplies Name, Unit, Thickness, Value and ResultStatus.
        /// </summary>
        private static void WriteCache(params (string name, string unit, double thickness, double value, string status)[] entries)
        {
            File.WriteAllText(ServiceFixture.CachePath, new JArray(entries.Select(e => new JObject
            {
                ["Category"] = "Walls", ["Class"] = "Wall", ["Name"] = e.name, ["Type"] = "T", ["Unit"] = e.unit,
                ["Thickness"] = e.thickness, ["Id"] = "id-" + e.name, ["Label"] = "label-" + e.name, ["Value"] = e.value,
                ["UserClassification"] = "", ["ResultStatus"] = e.status, ["Warning"] = ""
            })).ToString());
        }

        /// <summary>
        /// Uses the same fixed Category, Class and Type as WriteCache, so only the name, unit and
        /// thickness tell the rows apart; the caller sets the quantities.
        /// </summary>
        private static MaterialInfo Mat(string name, string unit, double thickness = 0) =>
            new MaterialInfo(1, 1) { Category = "Walls", Class = "Wall", Type = "T", Material = name, Unit = unit, Thickness = thickness };

        /// <summary>
        /// The tests check its results against the values written with WriteCache. ToList runs the
        /// returned sequence once, in input order.
        /// </summary>
        private static List<CalculationResult> FromCache(List<MaterialInfo> materials) =>
            new Interface().StartCalculationRequest("LCA", materials, "2021", "v", new List<string>(), 0, UnitTypes.Metric, "t", "", false).ToList();

        [Fact]
        public void CacheKeys_EqualFieldsShareAnEntry_LastEntryWins_ResetEmpties()
        {
            // The first two rows agree on every key field, the third differs only in thickness and
            // the fourth only in unit, which leaves three distinct keys.
            WriteCache(("A", "M3", 200, 1, "OK"), ("A", "M3", 200, 3, "OK"), ("A", "M3", 250, 5, "OK"), ("A", "M2", 200, 7, "OK"));
            var i = new Interface();
            var cache = i.TestGetCache(ServiceFixture.CachePath);
            Assert.Equal(3, cache.Count);
            // Item3 is 3, from the second row, so the later of two rows with equal keys replaces
            // the earlier one.
            Assert.Equal(3, cache[new CacheKey("Walls", "Wall", "A", "T", "M3", 200)].Item3);

            var m = Mat("A", "M3", 200);
            m.Volume = 2;
            // Volume 2 times the stored value 3 gives 6.
            Assert.Equal(6, FromCache(new List<MaterialInfo> { m }).Single().ResultAbsolute);

            // Two identical rows: the quintile keys must stay apart, or the second Add would fail.
            var q = new Dictionary<QuintileKey, double>
            {
                { new QuintileKey("Walls", "Wall", "A", "T", "m3", 200, 6), 6 },
                { new QuintileKey("Walls", "Wall", "A", "T", "m3", 200, 6), 6 }
            };
            Assert.Equal(2, q.Count);

            // A reset leaves an empty JSON array rather than deleting the file, so reading it back
            // gives an empty cache. A path that does not exist gives null instead.
            i.ResetCache(ServiceFixture.CachePath);
            Assert.Equal("[]", File.ReadAllText(ServiceFixture.CachePath));
            Assert.Empty(i.TestGetCache(ServiceFixture.CachePath));
            Assert.Null(i.TestGetCache(ServiceFixture.CachePath + ".missing"));
        }

        [Fact]
        public void UpdateResults_TakesTheQuantityOfTheUnitCode()
        {
            var units = new[] { "M3", "M2", "M", "KG", "UNIT", "FT", "SQ FT", "CU FT", "CU YD" };
            WriteCache(units.Select(u => ("X", u, 0.0, 2.0, "OK")).ToArray());
            var materials = units.Select(u =>
            {
                var m = Mat("X", u);
                // Each quantity field holds a different number, so a result shows which one the
                // unit code picked: M3 takes Volume 1, M2 takes Area 2, and so on up to CU YD,
                // which takes VolumeCuYd 9.
                m.Volume = 1; m.Area = 2; m.Length = 3; m.Mass = 4; m.Pcs = 5;
                m.LengthFt = 6; m.AreaSqFt = 7; m.VolumeCuFt = 8; m.VolumeCuYd = 9;
                return m;
            }).ToList();

            var results = FromCache(materials);
            // Each result is the stored value 2 times the quantity its unit selects, in input
            // order. For example, SQ FT gives 2 × 7 = 14.
            Assert.Equal(new[] { 2, 4, 6, 8, 10, 12, 14, 16, 18.0 }, results.Select(r => r.ResultAbsolute));
            Assert.Equal(units.Select(u => u.ToLower()), results.Select(r => r.Unit));
            // The results add up to 90, and 2 / 90 × 100 is about 2.22, so the test expects the
            // percentage rounded to one decimal.
            Assert.Equal(2.2, results[0].PercentOfTotal);
        }

        [Fact]
        public void UpdateResults_AssignsQuintilesByRank_IgnoredRowsLeftOut()
        {
            // Per-unit values 1..7 with volumes chosen so the absolute result falls as the value rises.
            WriteCache(Enumerable.Range(1, 7).Select(v => ("M" + v, "M3", 0.0, (double)v, "OK"))
                .Concat(new[] { ("Ignored", "M3", 0.0, 0.0, "IGNORED") }).ToArray());
            var materials = Enumerable.Range(1, 7).Select(v =>
            {
                var m = Mat("M" + v, "M3");
                // The absolute result is v × 420 / v², which is 420 / v: 420, 210, 140, 105, 84,
                // 70 and 60 for v from 1 to 7.
                m.Volume = 420.0 / v / v;
                return m;
            }).ToList();
            var ignored = Mat("Ignored", "M3");
            ignored.Volume = 1;
            materials.Add(ignored);

            var results = FromCache(materials);
            // The largest absolute result gets quintile 1, and seven ranked rows form groups of 1,
            // 2, 1, 2 and 1. The IGNORED row gets 0 and does not count as one of the seven.
            Assert.Equal(new[] { 1, 2, 2, 3, 4, 4, 5, 0 }, results.Select(r => r.AbsoluteShareQuintile));
            // The intensity ranks follow the per-unit value, so they run the other way: M7, with
            // value 7, gets quintile 1.
            Assert.Equal(new[] { 5, 4, 4, 3, 2, 2, 1, 0 }, results.Select(r => r.IntensityQuintile));
        }
    }
}

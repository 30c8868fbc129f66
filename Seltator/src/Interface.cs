/*
 * Connects a Revit plugin to a remote life-cycle assessment service and keeps a local cache of
 * per-material results. A calculation request is answered straight from the cache when every
 * material already has an entry; otherwise the materials go into a spreadsheet, which is uploaded,
 * and the caller must later call GetCalculationResult. That call downloads the results, rebuilds
 * the cache from the materials remembered by the request, and writes it as JSON next to the
 * assembly. Cached values are turned into absolute results, percentage shares and quintile
 * rankings. The remaining members set the security token and pass login, library refresh and test
 * calls through to Http.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Cryptography;
using System.Windows.Forms;
using Seltator.Properties;
using Newtonsoft.Json.Linq;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;

namespace Seltator
{
    public class Interface
    {
        /// <summary>
        /// Cache of service results. The key holds category, class, name, type, unit and thickness.
        /// The tuple holds Id, Label, per-unit Value, UserClassification, ResultStatus and Warning,
        /// in that order, matching the field names used by WriteCacheFile.
        /// </summary>
        private Dictionary<CacheKey, Tuple<string, string, double, string, string, string>> dictApiCache;
        /// <summary>
        /// Materials from the last upload in StartCalculationRequest. GetCalculationResult on the
        /// same instance reads them to decide which downloaded results go into the cache, so the
        /// request must come before the fetch.
        /// </summary>
        private List<MaterialInfo> apimaterials;

        /// <summary>
        /// Returns computed results when the cache covers every material. Otherwise it uploads the
        /// material sheet and returns null, and results are then collected through
        /// GetCalculationResult.
        /// </summary>
        public IEnumerable<CalculationResult> StartCalculationRequest(string fileName, List<MaterialInfo> materials, string revitversion, string pluginversion, List<string> addPropnames, double grossArea, UnitTypes thicknessUnits, string securitytoken, string originatingsystem, bool bypassCache)
        {

            Http.getSecurityToken(securitytoken, originatingsystem);

            var dataPopulated = false;

            // Loads the cache from disk first. When no cache file exists, the field keeps whatever
            // it held before, which is null on a new instance; the check below replaces null with
            // an empty dictionary.
            this.DeserializeCache();
            if (this.dictApiCache == null)
            {
                this.dictApiCache = new Dictionary<CacheKey, Tuple<string, string, double, string, string, string>>();
            }
            if (materials.Count > 0)
            {
                foreach (var mi in materials)
                {
                    // A material counts as cached only if all six key parts match exactly,
                    // thickness included. A single uncached material forces a new upload for the
                    // whole list.
                    var exists =
                        dictApiCache.Keys.Any(
                            p => p.Category == mi.Category && p.Class == mi.Class && p.Name == mi.Material && p.Type == mi.Type && p.Unit == mi.Unit && p.Thickness == mi.Thickness);
                    if (!exists)
                    {
                        dataPopulated = true;
                    }
                }
            }

            // bypassCache forces an upload even when every material is cached.
            if (bypassCache)
            {
                dataPopulated = true;
            }

            // With an empty material list and no bypass, nothing forces an upload, so
            // UpdateResults runs on the empty list and returns an empty sequence.
            if (!dataPopulated)
            {
                return UpdateResults(materials);
            }
            else
            {
                var ee = new ExcelExport();
                try
                {
                    ee.FillSheet(fileName, materials, revitversion, addPropnames, grossArea, thicknessUnits);
                    // Sheet location built from the Revit version and file name, for example
                    // version "22" and name "Model" give %Appdata%\Seltator\LCA22\Model.xlsx. It
                    // has to match where FillSheet wrote the sheet, because that file is what gets
                    // uploaded.
                    var path = Environment.ExpandEnvironmentVariables("%Appdata%") + @"\Seltator\LCA" + revitversion + @"\" + fileName + ".xlsx";
                    fileName = Path.GetFileName(path);
                    Http.CallFileUpload(path, true, pluginversion, false);

                    // Kept only after the upload call returns; if FillSheet or the upload throws,
                    // apimaterials keeps its earlier value.
                    apimaterials = materials;
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message, "StartCalculationRequest");
                }

                // Null means "results pending", both after an upload and after a failure that was
                // shown in a message box.
                return null;
            }
        }

        /// <summary>
        /// Builds results from cached per-unit values in three passes: a total of all absolute
        /// results, one result per material, then percentage shares and two quintile rankings. Any
        /// exception, including a material with no cache entry, is shown in a message box and gives
        /// null.
        /// </summary>
        private IEnumerable<CalculationResult> UpdateResults(List<MaterialInfo> materials)
        {
            var quantity = 0.0;
            double valuePerUnit;
            string dataUUID, dataLabel, resultStatus, warning;
            var dictAbsoluteShareQuintile = new Dictionary<QuintileKey, double>();
            var dictIntensityQuintile = new Dictionary<QuintileKey, double>();
            var totalResultAbsolute = 0.0;
            try
            {
                var results = new List<CalculationResult>();
                dictAbsoluteShareQuintile = new Dictionary<QuintileKey, double>();
                dictIntensityQuintile = new Dictionary<QuintileKey, double>();

                // First pass only sums valuePerUnit times quantity, because the percentage shares
                // later need the grand total before any single result can be scaled.
                foreach (var mat in materials)
                {
                    var centry = dictApiCache.FirstOrDefault(
                            p =>
                            p.Key.Category == mat.Category && p.Key.Class == mat.Class && p.Key.Name == mat.Material &&
                            p.Key.Type == mat.Type && p.Key.Unit == mat.Unit && p.Key.Thickness == mat.Thickness);

                    valuePerUnit = centry.Value.Item3;
                    // Picks the quantity whose unit matches the cached per-unit value. Units not
                    // listed leave quantity as set for the previous material, or 0 before the
                    // first.
                    switch (mat.Unit)
                    {
                        case "M3":
                            quantity = mat.Volume;
                            break;
                        case "M2":
                            quantity = mat.Area;
                            break;
                        case "M":
                            quantity = mat.Length;
                            break;
                        case "KG":
                            quantity = mat.Mass;
                            break;
                        case "UNIT":
                            quantity = mat.Pcs;
                            break;
                        case "FT":
                            quantity = mat.LengthFt;
                            break;
                        case "SQ FT":
                            quantity = mat.AreaSqFt;
                            break;
                        case "CU FT":
                            quantity = mat.VolumeCuFt;
                            break;
                        case "CU YD":
                            quantity = mat.VolumeCuYd;
                            break;
                    }

                    var resultAbsolute = valuePerUnit * quantity;
                    totalResultAbsolute += resultAbsolute;
                }

                // Second pass repeats the lookup and quantity choice, and also copies id, label,
                // status and warning into a CalculationResult.
                foreach (var mat in materials)
                {
                    var qentry = dictApiCache.FirstOrDefault(
                            p =>
                            p.Key.Category == mat.Category && p.Key.Class == mat.Class && p.Key.Name == mat.Material &&
                            p.Key.Type == mat.Type && p.Key.Unit == mat.Unit && p.Key.Thickness == mat.Thickness);

                    dataUUID = qentry.Value.Item1;
                    dataLabel = qentry.Value.Item2;
                    valuePerUnit = qentry.Value.Item3;
                    resultStatus = qentry.Value.Item5;
                    warning = qentry.Value.Item6;

                    switch (mat.Unit)
                    {
                        case "M3":
                            quantity = mat.Volume;
                            break;
                        case "M2":
                            quantity = mat.Area;
                            break;
                        case "M":
                            quantity = mat.Length;
                            break;
                        case "KG":
                            quantity = mat.Mass;
                            break;
                        case "UNIT":
                            quantity = mat.Pcs;
                            break;
                        case "FT":
                            quantity = mat.LengthFt;
                            break;
                        case "SQ FT":
                            quantity = mat.AreaSqFt;
                            break;
                        case "CU FT":
                            quantity = mat.VolumeCuFt;
                            break;
                        case "CU YD":
                            quantity = mat.VolumeCuYd;
                            break;
                    }

                    var matname = mat.Material;
                    var categoryName = mat.Category;
                    var typeName = mat.Type;
                    var className = mat.Class;
                    // Lower-cased here, and the quintile keys use the same lower-cased unit, so
                    // the matching further down compares like with like.
                    var unit = mat.Unit.ToLower();
                    var thickness = mat.Thickness;
                    var resultbyvolume = valuePerUnit;

                    var resultAbsolute = valuePerUnit * quantity;
                    var thicknessvalid = mat.IsValidThickness;

                    // Percentage and both quintiles start at 0; they are filled in only after all
                    // results exist. IGNORED results keep quintile 0.
                    var resultPercentOfTotal = 0.0;
                    var intensityQuintile = 0;
                    var absoluteQuintile = 0;
                    var userclassification = mat.UserClassification;

                    //IGNORED resources are left out of the quintiles
                    if (resultStatus != "IGNORED")
                    {
                        // The absolute-share dictionary is ranked by the absolute result and the
                        // intensity dictionary by the per-unit value. Both use the same key.
                        dictAbsoluteShareQuintile.Add(new QuintileKey(categoryName, className, matname, typeName, unit, thickness, resultAbsolute), resultAbsolute);
                        // The absolute result is part of the key so that the ranking loops below
                        // can find the matching CalculationResult again.
                        dictIntensityQuintile.Add(new QuintileKey(categoryName, className, matname, typeName, unit, thickness, resultAbsolute), resultbyvolume);
                    }

                    var res = new CalculationResult
                    {
                        Category = categoryName,
                        Class = className,
                        Type = typeName,
                        Unit = unit,
                        IFCMaterial = matname,
                        ResultStatus = resultStatus,
                        ResultAbsolute = resultAbsolute,
                        ResultByVolume = resultbyvolume,
                        IdData = dataUUID,
                        DataLabel = dataLabel,
                        PercentOfTotal = resultPercentOfTotal,
                        IntensityQuintile = intensityQuintile,
                        AbsoluteShareQuintile = absoluteQuintile,
                        Warning = warning,
                        IsValidThickness = thicknessvalid,
                        Thickness = thickness,
                        UserClassification = userclassification
                    };
                    results.Add(res);
                }

                //percentage of total absolute result
                foreach (var res in results)
                {
                    // Share of the grand total, rounded to one decimal: an absolute result of 25
                    // out of a total of 200 gives 12.5.
                    res.PercentOfTotal = Math.Round((res.ResultAbsolute / totalResultAbsolute) * 100, 1);
                }

                // Sorted by descending absolute result and rebuilt as a dictionary, so the
                // enumeration below visits the largest contributor first.
                dictAbsoluteShareQuintile = dictAbsoluteShareQuintile.OrderByDescending(x => x.Value).ToDictionary(x => x.Key, x => x.Value);

                //RVT-285 quintiles result coloring
                var location = 1;
                // cut is the number of entries per fifth. Its multiples are rounded as decimals
                // with banker's rounding to get rank limits: for 7 entries cut = 1.4 and the
                // limits are 1, 3, 4 and 6, so ranks 1..7 get quintiles 1, 2, 2, 3, 4, 4, 5.
                var cut = dictAbsoluteShareQuintile.Count / 5d;
                foreach (var uniquema in dictAbsoluteShareQuintile)
                {
                    // Matches on class, material, type, unit and absolute result, but not on
                    // category or thickness. The first result that matches takes the quintile.
                    var match = results.FirstOrDefault(p =>
                            p.Class == uniquema.Key.Class && p.IFCMaterial == uniquema.Key.Name && p.Type == uniquema.Key.Type &&
                            p.Unit == uniquema.Key.Unit && p.ResultAbsolute == uniquema.Key.Absolute);
                    if (match != null)
                    {
                        // With few entries some quintiles are skipped. For 3 entries cut = 0.6 and
                        // the limits round to 1, 1, 2 and 2, so the three ranks get quintiles 1, 3
                        // and 5.
                        if (location <= Math.Round((decimal)(cut)))
                        {
                            match.AbsoluteShareQuintile = 1;
                        }
                        else if (location > Math.Round((decimal)(cut)) && location <= Math.Round((decimal)(2 * cut)))
                        {
                            match.AbsoluteShareQuintile = 2;
                        }
                        else if (location > Math.Round((decimal)(2 * cut)) && location <= Math.Round((decimal)(3 * cut)))
                        {
                            match.AbsoluteShareQuintile = 3;
                        }
                        else if (location > Math.Round((decimal)(3 * cut)) && location <= Math.Round((decimal)(4 * cut)))
                        {
                            match.AbsoluteShareQuintile = 4;
                        }
                        else
                        {
                            match.AbsoluteShareQuintile = 5;
                        }
                    }
                    // The rank advances even when no result matched, so gaps still count toward
                    // the limits.
                    location++;
                }

                // Same ranking again, this time by the per-unit value, so a material with a high
                // intensity but a small quantity can still rank near the top.
                dictIntensityQuintile = dictIntensityQuintile.OrderByDescending(x => x.Value).ToDictionary(x => x.Key, x => x.Value);

                //RVT-285 quintiles result coloring
                location = 1;
                // The intensity dictionary contains the same entries as the absolute one, so cut
                // and the limits have the same values; only the order differs.
                cut = dictIntensityQuintile.Count / 5d;
                foreach (var uniquema in dictIntensityQuintile)
                {
                    var match = results.FirstOrDefault(p =>
                            p.Class == uniquema.Key.Class && p.IFCMaterial == uniquema.Key.Name && p.Type == uniquema.Key.Type &&
                            p.Unit == uniquema.Key.Unit && p.ResultAbsolute == uniquema.Key.Absolute);
                    if (match != null)
                    {
                        if (location <= Math.Round((decimal)(cut)))
                        {
                            match.IntensityQuintile = 1;
                        }
                        else if (location > Math.Round((decimal)(cut)) && location <= Math.Round((decimal)(2 * cut)))
                        {
                            match.IntensityQuintile = 2;
                        }
                        else if (location > Math.Round((decimal)(2 * cut)) && location <= Math.Round((decimal)(3 * cut)))
                        {
                            match.IntensityQuintile = 3;
                        }
                        else if (location > Math.Round((decimal)(3 * cut)) && location <= Math.Round((decimal)(4 * cut)))
                        {
                            match.IntensityQuintile = 4;
                        }
                        else
                        {
                            match.IntensityQuintile = 5;
                        }
                    }
                    location++;
                }

                return results;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "UpdateResultFromCache");
                return null;
            }
        }

        /// <summary>
        /// Downloads the results of an earlier upload and parses them. It then rebuilds the cache
        /// from them and returns the parsed results. Null means the download gave no stream.
        /// </summary>
        public IEnumerable<CalculationResult> GetCalculationResult(string fileName, string revitversion, string pluginversion, string securitytoken)
        {
            Http.getSecurityToken(securitytoken, "");

            // Must be the same path that StartCalculationRequest built for this file name and
            // Revit version.
            var path = Environment.ExpandEnvironmentVariables("%Appdata%") + @"\Seltator\LCA" + revitversion + @"\" + fileName + ".xlsx";
            fileName = Path.GetFileName(path);

            //result stream
            var excelstream = Http.GetResultsHttpTask(path, fileName, revitversion, pluginversion);
            if (excelstream != null)
            {
                var eip = new ExcelImport();
                var results = eip.GetCalculationResults(excelstream);

                // The in-memory cache is replaced rather than merged. When apimaterials is null it
                // stays empty and nothing is written to disk.
                this.dictApiCache = new Dictionary<CacheKey, Tuple<string, string, double, string, string, string>>();
                if (apimaterials != null)
                {
                    var filteredmatlist = new List<Tuple<string, string, double>>();
                    foreach (var material in apimaterials)
                    {
                        // Materials are deduplicated by class, name and thickness, so each such
                        // combination is searched in the results only once.
                        var added = filteredmatlist.Any(m => m.Item1 == material.Class && m.Item2 == material.Material && m.Item3 == material.Thickness);

                        if (!added)
                        {
                            filteredmatlist.Add(new Tuple<string, string, double>(material.Class, material.Material, material.Thickness));

                            // Material and class are compared ignoring case, and thickness must be
                            // exactly equal.
                            var matresults = results.Where(r => r.IFCMaterial.Equals(material.Material, StringComparison.InvariantCultureIgnoreCase) && r.Class.Equals(material.Class, StringComparison.InvariantCultureIgnoreCase) && r.Thickness == material.Thickness);

                            foreach (var matres in matresults)
                            {
                                var category = matres.Category;
                                var matclass = material.Class;
                                var matname = material.Material;
                                var mattype = matres.Type;
                                // Upper-cased to match the unit spelling used in MaterialInfo
                                // lookups, for example the "SQ FT" and "CU YD" cases in
                                // UpdateResults.
                                var mattunit = matres.Unit.ToUpper();
                                var matthickness = matres.Thickness;
                                var resultbyvolume = matres.ResultByVolume;
                                var label = matres.DataLabel;
                                var uuid = matres.IdData;
                                var userclassification = matres.UserClassification;
                                var resultStatus = matres.ResultStatus;
                                var warning = matres.Warning;

                                //RVT-871 Added ResultStatus to cache

                                if (resultStatus == "IGNORED") {
                                    // IGNORED entries are checked for duplicates without category,
                                    // so only one entry is stored for the same class, name, type,
                                    // unit and thickness across all categories.
                                    var ckey = new CacheKey(category, matclass, matname, mattype, mattunit, matthickness);
                                    if (!dictApiCache.Keys.Any(p => p.Class == matclass && p.Name == matname && p.Type == mattype && p.Unit == mattunit && p.Thickness == matthickness))
                                    {
                                        // Placeholder entry: a per-unit value of 0 makes its
                                        // absolute result 0 in UpdateResults, and the new GUID and
                                        // "none" label mark it as having no data record.
                                        var quantityvalue = (double)0;
                                        var dummyuuid = Guid.NewGuid().ToString();
                                        var dummylabel = "none";
                                        dictApiCache.Add(ckey,
                                            new Tuple<string, string, double, string, string, string>(dummyuuid, dummylabel, quantityvalue, "", resultStatus, warning));
                                    }
                                }
                                else
                                {
                                    var ckey = new CacheKey(category, matclass, matname, mattype, mattunit, matthickness);
                                    // Non-ignored entries are checked for duplicates with the
                                    // category as well, so the same material may be cached once
                                    // per category.
                                    if (!dictApiCache.Keys.Any(p => p.Category == category && p.Class == matclass && p.Name == matname && p.Type == mattype && p.Unit == mattunit && p.Thickness == matthickness))
                                    {
                                        // A blank id means the service matched no data record, so
                                        // a zero-valued placeholder is cached instead of the
                                        // returned value.
                                        if (uuid.Trim() != "")
                                        {
                                            dictApiCache.Add(ckey, new Tuple<string, string, double, string, string, string>(uuid, label, resultbyvolume, userclassification, resultStatus, warning));
                                        }
                                        else
                                        {
                                            var quantityvalue = (double)0;
                                            var dummyuuid = Guid.NewGuid().ToString();
                                            var dummylabel = "none";

                                            //the api didn't return a uuid and this quantity wasn't ignored
                                            dictApiCache.Add(ckey,
                                                new Tuple<string, string, double, string, string, string>(dummyuuid, dummylabel, quantityvalue, "", resultStatus, warning));

                                        }
                                    }
                                }
                            }
                        }
                    }

                    // Written only after the whole list is processed, so the file reflects this
                    // download alone.
                    this.SerializeCache();
                }
                // The parsed results are returned as downloaded; the cache built above is used
                // only by later calls to StartCalculationRequest.
                return results;
            }

            return null;
        }

        /// <summary>
        /// Kept for callers that still use it; always returns null.
        /// </summary>
        [Obsolete]
        public string GetLicense()
        {
            return null;
        }

        /// <summary>
        /// Kept for callers that still use it; does nothing.
        /// </summary>
        [Obsolete]
        public void ReleaseLicense()
        {
        }

        /// <summary>
        /// Writes the cache to cache.bin in the folder of the executing assembly. Any failure, such
        /// as a folder that cannot be written, is swallowed, leaving the earlier file as it was.
        /// </summary>
        private void SerializeCache()
        {
            try
            {
                // The handler resolves an assembly by simple name to one that is already loaded,
                // ignoring version and key. It is added once for the whole application domain.
                AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(CurrentDomain_AssemblyResolve);
                AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);

                var pathdir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

                WriteCacheFile(Path.Combine(pathdir, "cache.bin"), this.dictApiCache);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Loads cache.bin from the assembly folder when it exists. If reading or parsing fails,
        /// the exception is swallowed.
        /// </summary>
        private void DeserializeCache()
        {
            try
            {
                // Same remove-then-add pattern as in SerializeCache, so calling either method
                // repeatedly leaves one handler registered.
                AppDomain.CurrentDomain.AssemblyResolve -= new ResolveEventHandler(CurrentDomain_AssemblyResolve);
                AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(CurrentDomain_AssemblyResolve);

                var pathdir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                var cachePath = Path.Combine(pathdir, "cache.bin");
                if (File.Exists(cachePath))
                {
                    // Set to empty before reading, so a parse failure leaves an empty cache rather
                    // than the earlier one.
                    dictApiCache = new Dictionary<CacheKey, Tuple<string, string, double, string, string, string>>();
                    dictApiCache = ReadCacheFile(cachePath);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Loads the cache from the given path into this instance and returns it, replacing the
        /// current cache. Returns null, with the current cache unchanged, when the file is missing.
        /// </summary>
        public Dictionary<CacheKey, Tuple<string, string, double, string, string, string>> TestGetCache(string path)
        {
            if (File.Exists(path))
            {
                dictApiCache = new Dictionary<CacheKey, Tuple<string, string, double, string, string, string>>();
                dictApiCache = ReadCacheFile(path);

                return dictApiCache;
            }

            return null;
        }

        /// <summary>
        /// Clears the in-memory cache and writes an empty JSON array to the given path.
        /// </summary>
        public void ResetCache(string path)
        {
            this.dictApiCache = new Dictionary<CacheKey, Tuple<string, string, double, string, string, string>>();
            WriteCacheFile(path, this.dictApiCache);
        }

        /// <summary>
        /// Writes one JSON object per entry, with key fields and tuple fields under fixed names;
        /// ReadCacheFile reads the same names. A null cache writes an empty array. An existing file
        /// is overwritten.
        /// </summary>
        private static void WriteCacheFile(string path, Dictionary<CacheKey, Tuple<string, string, double, string, string, string>> cache)
        {
            var entries = new JArray();
            if (cache != null)
            {
                foreach (var entry in cache)
                {
                    entries.Add(new JObject
                    {
                        ["Category"] = entry.Key.Category,
                        ["Class"] = entry.Key.Class,
                        ["Name"] = entry.Key.Name,
                        ["Type"] = entry.Key.Type,
                        ["Unit"] = entry.Key.Unit,
                        ["Thickness"] = entry.Key.Thickness,
                        ["Id"] = entry.Value.Item1,
                        ["Label"] = entry.Value.Item2,
                        ["Value"] = entry.Value.Item3,
                        ["UserClassification"] = entry.Value.Item4,
                        ["ResultStatus"] = entry.Value.Item5,
                        ["Warning"] = entry.Value.Item6
                    });
                }
            }
            File.WriteAllText(path, entries.ToString());
        }

        /// <summary>
        /// Parses the JSON array written by WriteCacheFile. Because the indexer is used, a later
        /// entry with an equal key replaces an earlier one instead of throwing. A missing Thickness
        /// or Value field makes the double cast throw.
        /// </summary>
        private static Dictionary<CacheKey, Tuple<string, string, double, string, string, string>> ReadCacheFile(string path)
        {
            var cache = new Dictionary<CacheKey, Tuple<string, string, double, string, string, string>>();
            foreach (var entry in JArray.Parse(File.ReadAllText(path)))
            {
                var key = new CacheKey((string)entry["Category"], (string)entry["Class"], (string)entry["Name"], (string)entry["Type"], (string)entry["Unit"], (double)entry["Thickness"]);
                cache[key] = new Tuple<string, string, double, string, string, string>(
                    (string)entry["Id"], (string)entry["Label"], (double)entry["Value"],
                    (string)entry["UserClassification"], (string)entry["ResultStatus"], (string)entry["Warning"]);
            }
            return cache;
        }

        /// <summary>
        /// Exports and uploads the material sheet like StartCalculationRequest, but returns the
        /// string from Http.startHttpTask and does not touch the cache or apimaterials. On failure
        /// it shows a message box and returns "error".
        /// </summary>
        public String StartCalculationOnWeb(string fileName, List<MaterialInfo> materials, string revitversion, string pluginversion, List<string> addPropnames, double grossArea, UnitTypes thicknessUnits, string securitytoken, string originatingsystem)
        {

            Http.getSecurityToken(securitytoken, originatingsystem);

            var ee = new ExcelExport();
            try
            {

                ee.FillSheet(fileName, materials, revitversion, addPropnames, grossArea, thicknessUnits);
                var path = Environment.ExpandEnvironmentVariables("%Appdata%") + @"\Seltator\LCA" + revitversion + @"\" + fileName + ".xlsx";
                fileName = Path.GetFileName(path);
                return Http.startHttpTask(path, fileName, revitversion, pluginversion);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Cloud");
                return "error";
            }
        }

      
        /// <summary>
        /// Test helper: uploads the given file and downloads the results for the same path. If a
        /// stream comes back, it is written to results.xls in the same folder.
        /// </summary>
        public void TestWriteExcel(string filePath, string revitVersion, string pluginVersion)
        {
            var fileName = Path.GetFileName(filePath);
            Http.CallFileUpload(filePath, true, pluginVersion, false);

            var excelstream = Http.GetResultsHttpTask(filePath, fileName, revitVersion, pluginVersion);
            if (excelstream != null)
            {
                filePath = Path.GetDirectoryName(filePath) + @"\results.xls";
                var eip = new ExcelImport();
                eip.WriteExcel(excelstream, filePath);
            }
        }

        /// <summary>
        /// Test helper: uploads the given file, but downloads using the AppData path built from its
        /// file name plus ".xlsx". It returns the parsed results, or null when no stream comes
        /// back.
        /// </summary>
        public IEnumerable<CalculationResult> TestGetResults(string filePath, string revitversion, string pluginversion)
        {
            var fileName = Path.GetFileName(filePath);
            Http.CallFileUpload(filePath, true, pluginversion, false);

            filePath = Environment.ExpandEnvironmentVariables("%Appdata%") + @"\Seltator\LCA" + revitversion + @"\" + fileName + ".xlsx";
            fileName = Path.GetFileName(filePath);

            var excelstream = Http.GetResultsHttpTask(filePath, fileName, revitversion, pluginversion);
            if (excelstream != null)
            {
                var eip = new ExcelImport();
                var results = eip.GetCalculationResults(excelstream);
                return results;
            }

            return null;
        }

        /// <summary>
        /// On a failed login the stored key is cleared and its expiry reset to DateTime.MinValue,
        /// so no earlier session stays usable. On success the user saves itself.
        /// </summary>
        public User ApiLogin(string username, string password)
        {
            var user = Http.Login(username, password);

            if (user == null)
            {
                Settings.Default.key = string.Empty;
                Settings.Default.expired = DateTime.MinValue;
                Settings.Default.Save();
                return null;
            }

            user.Save();
            return user;
        }

        /// <summary>
        /// Calls Login with empty credentials and ignores what it returns. It then clears the
        /// stored key and expiry, and always returns null.
        /// </summary>
        public User ApiLogout()
        {
            Http.Login(string.Empty, string.Empty);

            Settings.Default.key = string.Empty;
            Settings.Default.expired = DateTime.MinValue;
            Settings.Default.Save();

            return null;
        }

        /// <summary>
        /// Sets the token with an empty originating system, then returns whatever count
        /// Http.GetResourceLibrary reports.
        /// </summary>
        public int UpdateResourceLibrary(string filePath, string tempPath, string securitytoken)
        {
            Http.getSecurityToken(securitytoken, "");
            return Http.GetResourceLibrary(filePath, tempPath);
        }

        /// <summary>
        /// Each refresh method sets the token first, because the Http call that follows relies on
        /// it.
        /// </summary>
        public bool UpdateMaterials(string filePath, string securitytoken)
        {
            Http.getSecurityToken(securitytoken, "");
            return Http.RefreshMaterials(filePath);
        }

        public bool UpdateBenchmarks(string filePath, string securitytoken)
        {
            Http.getSecurityToken(securitytoken, "");
            return Http.RefreshBenchmarks(filePath);
        }

        public bool UpdateBenchmarks2(string filePath, string securitytoken)
        {
            Http.getSecurityToken(securitytoken, "");
            return Http.RefreshBenchmarks2(filePath);
        }

        /// <summary>
        /// Test helper: gets the material link without setting a token.
        /// </summary>
        public string TestLcaProfile(string matid, string pluginversion)
        {
            return Http.GetMaterialLink(matid, pluginversion);
        }

        /// <summary>
        /// Same as TestWriteExcel, but writes the downloaded results to resultsall.xls.
        /// </summary>
        public void TestWriteAll(string filePath, string revitVersion, string pluginVersion)
        {
            var fileName = Path.GetFileName(filePath);
            Http.CallFileUpload(filePath, true, pluginVersion, false);

            var excelstream = Http.GetResultsHttpTask(filePath, fileName, revitVersion, pluginVersion);
            if (excelstream != null)
            {
                filePath = Path.GetDirectoryName(filePath) + @"\resultsall.xls";
                var eip = new ExcelImport();
                eip.WriteExcel(excelstream, filePath);
            }
        }

        /// <summary>
        /// Compares only the simple name, the text before the first comma, so any loaded assembly
        /// with that name is returned whatever its version, culture or key. It returns null when
        /// none is loaded, and the runtime's resolution then fails.
        /// </summary>
        private static Assembly CurrentDomain_AssemblyResolve(object sender, ResolveEventArgs args)
        {
            Assembly tryAssembly = null;
            var assemblyname = args.Name.Split(',')[0];
            // Look at existing assembly
            foreach (var assy in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (assemblyname == assy.FullName.Split(',')[0])
                {
                    tryAssembly = assy;
                    break;
                }
            }

            return tryAssembly;
        }
    }
}

// One row of the result workbook.
namespace Seltator
{
    /// <summary>
    /// One result row. ExcelImport fills it from the "Results" sheet, and UpdateResults builds it
    /// from the cache, setting PercentOfTotal and the quintiles after the row is created.
    /// </summary>
    public class CalculationResult
    {
        public string Category { get; set; }
        public string Class { get; set; }
        public string Type { get; set; }
        public string Unit { get; set; }
        public string IFCMaterial { get; set; }
        public string ResultStatus { get; set; }
        public double ResultAbsolute { get; set; }
        public double ResultByVolume { get; set; }
        public string IdData { get; set; }
        public string DataLabel { get; set; }
        public double PercentOfTotal { get; set; }
        /// <summary>
        /// UpdateResults sets this to a group from 1 to 5, where 1 holds the largest values;
        /// entries with status IGNORED keep 0.
        /// </summary>
        public int IntensityQuintile { get; set; }
        public int AbsoluteShareQuintile { get; set; }
        public string Warning { get; set; }
        public bool IsValidThickness { get; set; }
        public double Thickness { get; set; }
        public string UserClassification { get; set; }
    }
}

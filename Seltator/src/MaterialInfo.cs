// One material row of the upload workbook.
using System.Collections.Generic;

namespace Seltator
{
    /// <summary>
    /// Plain data holder: apart from the two identifiers, every property has a public setter, so
    /// values are filled in after construction and nothing checks them against each other.
    /// </summary>
    public class MaterialInfo
    {
        /// <summary>
        /// Id and CategoryId can be given only here; they have no setters, so a row keeps both for
        /// its whole life.
        /// </summary>
        public MaterialInfo(int id, int categoryId)
        {
            Id = id;
            CategoryId = categoryId;
        }

        public int Id { get; }
        public int CategoryId { get; }
        public string Category { get; set; }
        public string Family { get; set; }
        public string Type { get; set; }
        public string Class { get; set; }
        public string Material { get; set; }
        public string MaterialGroup { get; set; }
        public string ResourceId { get; set; }
        public string UserClassification { get; set; }
        public string Comment { get; set; }
        public double UnitCost { get; set; }
        public double Quantity { get; set; }
        public string Unit { get; set; }
        public double Volume { get; set; }
        public double Area { get; set; }
        public double Length { get; set; }
        public double Mass { get; set; }
        public double Pcs { get; set; }
        public double LengthFt { get; set; }
        public double AreaSqFt { get; set; }
        public double VolumeCuFt { get; set; }
        public double VolumeCuYd { get; set; }
        public double Thickness { get; set; }
        public double ThicknessIn { get; set; }
        public bool IsValidThickness { get; set; }
        public bool Structural { get; set; }
        public bool Composite { get; set; }
        /// <summary>
        /// Starts as an empty dictionary so entries can be added without a null check, but the
        /// public setter lets a caller replace it, null included.
        /// </summary>
        public Dictionary<string, string> ExtraInfo { get; set; } = new Dictionary<string, string>();
    }
}

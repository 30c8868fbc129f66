// Writes the upload workbook that the LCA service calculates.
using System;
using System.Collections.Generic;
using System.IO;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace Seltator
{
    /// <summary>
    /// Builds an XSSF workbook with a "Materials" sheet holding one row per material and a
    /// "Project" sheet, then writes it to the AppData path that Interface later rebuilds for the
    /// upload.
    /// </summary>
    public class ExcelExport
    {
        /// <summary>
        /// Cells are placed by index, so the values array in FillSheet must list the MaterialInfo
        /// fields in exactly this order; both hold 28 entries.
        /// </summary>
        private static readonly string[] Headers =
        {
            "Id", "CategoryId", "Category", "Family", "Type", "Class", "Material", "MaterialGroup", "ResourceId",
            "UserClassification", "Comment", "UnitCost", "Quantity", "Unit", "Volume", "Area", "Length", "Mass", "Pcs",
            "LengthFt", "AreaSqFt", "VolumeCuFt", "VolumeCuYd", "Thickness", "ThicknessIn", "IsValidThickness",
            "Structural", "Composite"
        };

        /// <summary>
        /// Writes the upload workbook to %Appdata%\Seltator\LCA{revitversion}\{fileName}.xlsx.
        /// </summary>
        public void FillSheet(string fileName, List<MaterialInfo> materials, string revitversion, List<string> addPropnames, double grossArea, UnitTypes thicknessUnits)
        {
            // Interface builds the same expression from revitversion and fileName to find this
            // file, so the two must stay in step.
            var path = Environment.ExpandEnvironmentVariables("%Appdata%") + @"\Seltator\LCA" + revitversion + @"\" + fileName + ".xlsx";

            var wb = new XSSFWorkbook();
            var sheet = wb.CreateSheet("Materials");
            var header = sheet.CreateRow(0);
            var col = 0;
            foreach (var h in Headers)
            {
                header.CreateCell(col++).SetCellValue(h);
            }
            // Extra property columns follow the fixed ones in addPropnames order, and each data
            // row walks the same list, so headers and values line up.
            foreach (var name in addPropnames)
            {
                header.CreateCell(col++).SetCellValue(name);
            }

            var r = 1;
            foreach (var m in materials)
            {
                var row = sheet.CreateRow(r++);
                var values = new object[]
                {
                    m.Id, m.CategoryId, m.Category, m.Family, m.Type, m.Class, m.Material, m.MaterialGroup, m.ResourceId,
                    m.UserClassification, m.Comment, m.UnitCost, m.Quantity, m.Unit, m.Volume, m.Area, m.Length, m.Mass, m.Pcs,
                    m.LengthFt, m.AreaSqFt, m.VolumeCuFt, m.VolumeCuYd, m.Thickness, m.ThicknessIn, m.IsValidThickness,
                    m.Structural, m.Composite
                };
                for (var c = 0; c < values.Length; c++)
                {
                    SetCell(row, c, values[c]);
                }
                // Resets to the first extra column, 28 here; the col left over from the header row
                // is not used again.
                col = values.Length;
                foreach (var name in addPropnames)
                {
                    // A material without ExtraInfo, or without this name, gets no cell, but col
                    // still advances so later columns keep their place.
                    if (m.ExtraInfo != null && m.ExtraInfo.TryGetValue(name, out var extra))
                    {
                        SetCell(row, col, extra);
                    }
                    col++;
                }
            }

            // The "Project" sheet holds three label/value rows.
            var project = wb.CreateSheet("Project");
            var p0 = project.CreateRow(0);
            p0.CreateCell(0).SetCellValue("RevitVersion");
            p0.CreateCell(1).SetCellValue(revitversion);
            var p1 = project.CreateRow(1);
            p1.CreateCell(0).SetCellValue("GrossArea");
            p1.CreateCell(1).SetCellValue(grossArea);
            var p2 = project.CreateRow(2);
            p2.CreateCell(0).SetCellValue("ThicknessUnits");
            p2.CreateCell(1).SetCellValue(thicknessUnits.ToString());

            // Creates any missing folders and does nothing when they already exist.
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            // FileMode.Create overwrites an earlier workbook with the same name.
            using (var fs = new FileStream(path, FileMode.Create, FileAccess.Write))
            {
                wb.Write(fs);
            }
        }

        private static void SetCell(IRow row, int col, object value)
        {
            // Bool, int and double become native cell values. Other types, such as strings, enums,
            // long or decimal, are written as ToString text, and null creates no cell at all.
            switch (value)
            {
                case null:
                    break;
                case bool b:
                    row.CreateCell(col).SetCellValue(b);
                    break;
                case int i:
                    row.CreateCell(col).SetCellValue(i);
                    break;
                case double d:
                    row.CreateCell(col).SetCellValue(d);
                    break;
                default:
                    row.CreateCell(col).SetCellValue(value.ToString());
                    break;
            }
        }
    }
}

// Reads the result workbook that the LCA service sends back.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;

namespace Seltator
{
    /// <summary>
    /// Turns the downloaded result workbook into CalculationResult rows and can also save the raw
    /// stream to disk.
    /// </summary>
    public class ExcelImport
    {
        /// <summary>
        /// Reads the "Results" sheet: row 0 holds the headers, every further row is one result.
        /// </summary>
        public List<CalculationResult> GetCalculationResults(Stream stream)
        {
            var sheet = new XSSFWorkbook(stream).GetSheet("Results");
            // Maps header text to a column index, so fields are read by name and a reordered or
            // extra column still works; a repeated header name keeps its last column.
            var cols = new Dictionary<string, int>();
            var header = sheet.GetRow(0);
            // LastCellNum is one past the last cell index, so < visits every header cell.
            for (var c = 0; c < header.LastCellNum; c++)
            {
                var name = header.GetCell(c)?.StringCellValue;
                if (!string.IsNullOrEmpty(name))
                {
                    cols[name] = c;
                }
            }

            var results = new List<CalculationResult>();
            // LastRowNum is the index of the last row itself, hence <=; rows that were never
            // created come back null and are skipped.
            for (var r = 1; r <= sheet.LastRowNum; r++)
            {
                var row = sheet.GetRow(r);
                if (row == null)
                {
                    continue;
                }
                // The local functions capture the current row; a column absent from the header
                // gives a null cell, which the readers turn into "", 0 or false.
                ICell Cell(string name) => cols.TryGetValue(name, out var c) ? row.GetCell(c) : null;
                string Text(string name) => ReadText(Cell(name));
                double Number(string name) => ReadNumber(Cell(name));

                // The quintiles are cast from double by truncation, so 2.9 becomes 2.
                results.Add(new CalculationResult
                {
                    Category = Text("Category"),
                    Class = Text("Class"),
                    Type = Text("Type"),
                    Unit = Text("Unit"),
                    IFCMaterial = Text("IFCMaterial"),
                    ResultStatus = Text("ResultStatus"),
                    ResultAbsolute = Number("ResultAbsolute"),
                    ResultByVolume = Number("ResultByVolume"),
                    IdData = Text("IdData"),
                    DataLabel = Text("DataLabel"),
                    PercentOfTotal = Number("PercentOfTotal"),
                    IntensityQuintile = (int)Number("IntensityQuintile"),
                    AbsoluteShareQuintile = (int)Number("AbsoluteShareQuintile"),
                    Warning = Text("Warning"),
                    IsValidThickness = ReadBool(Cell("IsValidThickness")),
                    Thickness = Number("Thickness"),
                    UserClassification = Text("UserClassification")
                });
            }
            return results;
        }

        /// <summary>
        /// Writes the stream's bytes to filePath.
        /// </summary>
        public void WriteExcel(Stream stream, string filePath)
        {
            // FileMode.Create replaces an existing file, and CopyTo copies from the stream's
            // current position to its end.
            using (var fs = new FileStream(filePath, FileMode.Create, FileAccess.Write))
            {
                stream.CopyTo(fs);
            }
        }

        private static string ReadText(ICell cell)
        {
            if (cell == null)
            {
                return string.Empty;
            }
            // Formula, blank and error cells give "". Numbers use the invariant culture, so 2.5
            // becomes "2.5" on any system locale.
            switch (cell.CellType)
            {
                case CellType.String:
                    return cell.StringCellValue;
                case CellType.Numeric:
                    return cell.NumericCellValue.ToString(CultureInfo.InvariantCulture);
                case CellType.Boolean:
                    return cell.BooleanCellValue.ToString();
                default:
                    return string.Empty;
            }
        }

        private static double ReadNumber(ICell cell)
        {
            if (cell == null)
            {
                return 0;
            }
            // Text is parsed with NumberStyles.Float and the invariant culture, so "2.5" gives 2.5
            // but "2,5" fails and gives 0; formula cells also give 0.
            switch (cell.CellType)
            {
                case CellType.Numeric:
                    return cell.NumericCellValue;
                case CellType.String:
                    return double.TryParse(cell.StringCellValue, NumberStyles.Float, CultureInfo.InvariantCulture, out var d) ? d : 0;
                default:
                    return 0;
            }
        }

        private static bool ReadBool(ICell cell)
        {
            if (cell == null)
            {
                return false;
            }
            // For text, only "true" in any letter case counts as true, so "1" or "yes" give false,
            // and numeric cells always give false.
            switch (cell.CellType)
            {
                case CellType.Boolean:
                    return cell.BooleanCellValue;
                case CellType.String:
                    return string.Equals(cell.StringCellValue, "true", StringComparison.OrdinalIgnoreCase);
                default:
                    return false;
            }
        }
    }
}

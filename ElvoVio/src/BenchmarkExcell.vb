' Loads benchmark records from the first sheet of the workbook at benchmarksPath into the shared
' Benchmarks list, then copies their names into colBenchmarks. The constructor empties Benchmarks.
' CollectBenchmarksFromExcel maps header names to column indexes through RememberIds and turns
' each qualifying row into a Benchmark with GetFilledBenchmark. Cell values pass through
' GetResult, dates through GetDate and the A to G index grades through Fix. Errors appear in a
' TaskDialog instead of being thrown, so a failed row or file leaves a partial list.
Imports System.IO
Imports Autodesk.Revit.UI
Imports NPOI.SS.UserModel
Imports NPOI.XSSF.UserModel

Class BenchmarkExcell
    ''' <summary>
    ''' Column indexes taken from the header row, rebuilt on every CollectBenchmarksFromExcel call
    ''' and read by GetFilledBenchmark.
    ''' </summary>
    Private BenchIds As BenchmarkID
    Private Workbook As XSSFWorkbook
    Dim countrylist As List(Of String)
    Dim buildingtypelist As List(Of String)
    Sub New()

        ' Benchmarks is emptied only here, so calling CollectBenchmarksFromExcel twice on one
        ' instance appends every row again.
        Benchmarks = New List(Of Benchmark)

    End Sub

    Public Sub CollectBenchmarksFromExcel()
        Try
            ' The file is opened read-only, and the Using block closes it once the workbook has
            ' been loaded, while Workbook stays in the field.
            Using stream = New FileStream(benchmarksPath, FileMode.Open, FileAccess.Read)
                Workbook = New XSSFWorkbook(stream)
                Dim sheet As ISheet = Workbook.GetSheetAt(0)
                Dim firstRow = sheet.GetRow(0)

                BenchIds = New BenchmarkID()
                ' This must run before the loop, because every GetCell call below uses the indexes
                ' it stores.
                RememberIds(firstRow)


                ' Row 0 is the header. LastRowNum is the zero-based index of the last row, so the
                ' loop includes that row; GetRow gives Nothing for rows with no stored data.
                For rowNo = 1 To sheet.LastRowNum
                    Dim row = sheet.GetRow(rowNo)

                    ' Column ids are positions in the header's Cells list, and each row's cells are
                    ' read by that column, so an empty cell reads as empty text. Rows with an empty
                    ' id are skipped, and so is a row that GetFilledBenchmark could not read.
                    If row IsNot Nothing AndAlso GetResult(row.GetCell(BenchIds.BenchmarkId)).ToString() <> String.Empty AndAlso row.FirstCellNum <= 0 Then
                        Dim bm = GetFilledBenchmark(row)
                        If bm IsNot Nothing Then Benchmarks.Add(bm)
                    End If
                Next

            End Using
            ' The list of names is rebuilt from the whole list after the file closes, in row order
            ' and with duplicate names kept; an exception before this point leaves the old
            ' colBenchmarks in place.
            colBenchmarks = New Collection
            For Each ben As Benchmark In Benchmarks
                colBenchmarks.Add(ben.BenchmarkName)
            Next

        Catch ex As Exception
            ' A missing or unreadable file ends here, leaving Benchmarks with any rows added
            ' before the error.
            TaskDialog.Show("CollectBenchmarksFromExcel", ex.Message)
        End Try
    End Sub

    Private Function GetFilledBenchmark(ByVal row As IRow) As Benchmark
        Try
            If row Is Nothing OrElse BenchIds Is Nothing Then Return Nothing
            ' Each text field is GetResult's value turned to text, so a numeric cell holding 2
            ' gives "2" and a missing cell gives empty text. A date that GetDate cannot parse
            ' throws into the catch, so the whole row becomes Nothing.
            Return New Benchmark With {
                .BenchmarkID = GetResult(row.GetCell(BenchIds.BenchmarkId)).ToString(),
                .Areas = GetResult(row.GetCell(BenchIds.Areas)).ToString(),
                .BuildingTypes = GetResult(row.GetCell(BenchIds.BuildingTypes)).ToString(),
                .IndicatorIDs = GetResult(row.GetCell(BenchIds.IndicatorIds)).ToString(),
                .AppliedDenominator = GetResult(row.GetCell(BenchIds.AppliedDenominator)).ToString(),
                .BenchmarkName = GetResult(row.GetCell(BenchIds.BenchmarkName)).ToString(),
                .BenchmarkDate = GetDate(row.GetCell(BenchIds.BenchmarkDate)),
                .BenchmarkType = GetResult(row.GetCell(BenchIds.BenchmarkType)).ToString(),
                .IndexMin = GetResult(row.GetCell(BenchIds.IndexMin)).ToString(),
                .Index = New Dictionary(Of String, String) From {
                    {"A", Fix(GetResult(row.GetCell(BenchIds.IndexA)).ToString())},
                    {"B", Fix(GetResult(row.GetCell(BenchIds.IndexB)).ToString())},
                    {"C", Fix(GetResult(row.GetCell(BenchIds.IndexC)).ToString())},
                    {"D", Fix(GetResult(row.GetCell(BenchIds.IndexD)).ToString())},
                    {"E", Fix(GetResult(row.GetCell(BenchIds.IndexE)).ToString())},
                    {"F", Fix(GetResult(row.GetCell(BenchIds.IndexF)).ToString())},
                    {"G", Fix(GetResult(row.GetCell(BenchIds.IndexG)).ToString())}},
                .BenchmarkSourceInformation = GetResult(row.GetCell(BenchIds.BenchmarkSourceInformation)).ToString()
}
        Catch ex As Exception
            TaskDialog.Show("GetFilledBenchmark", ex.Message)
            ' Nothing tells the caller to skip this row, and the dialog appears once for each
            ' failed row.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Cuts text at its first dot, so "12.5" becomes "12" and "12" stays as it is. A Nothing
    ''' argument makes IndexOf throw, and the catch hands Nothing back.
    ''' </summary>
    Function Fix(ByVal str As String) As String
        Try
            Dim ind As Integer
            ind = str.IndexOf(".")
            If ind > -1 Then
                str = (str.Substring(0, ind))
            End If
            Return str
        Catch ex As Exception
            Return str
        End Try
    End Function

    Private Sub RememberIds(ByVal firstRow As IRow)
        Try
            If BenchIds Is Nothing Then Return
            ' Header matching ignores case, so "BenchmarkID" also matches. FindIndex returns the
            ' first match, or -1 when no header cell has that name.
            BenchIds.BenchmarkId = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "benchmarkId", StringComparison.OrdinalIgnoreCase))
            BenchIds.Areas = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "areas", StringComparison.OrdinalIgnoreCase))
            BenchIds.BuildingTypes = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "buildingTypes", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndicatorIds = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indicatorIds", StringComparison.OrdinalIgnoreCase))
            BenchIds.AppliedDenominator = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "appliedDenominator", StringComparison.OrdinalIgnoreCase))
            BenchIds.BenchmarkName = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "benchmarkName", StringComparison.OrdinalIgnoreCase))
            BenchIds.BenchmarkDate = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "benchmarkDate", StringComparison.OrdinalIgnoreCase))
            BenchIds.BenchmarkType = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "benchmarkType", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndexMin = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indexMin", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndexA = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indexA", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndexB = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indexB", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndexC = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indexC", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndexD = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indexD", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndexE = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indexE", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndexF = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indexF", StringComparison.OrdinalIgnoreCase))
            BenchIds.IndexG = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "indexG", StringComparison.OrdinalIgnoreCase))
            BenchIds.BenchmarkSourceInformation = firstRow.Cells.FindIndex(Function(c) String.Equals(c.StringCellValue, "benchmarkSourceInformation", StringComparison.OrdinalIgnoreCase))

        Catch ex As Exception
            ' If reading a header cell throws, the dialog shows and the ids after that line keep
            ' the values the new BenchmarkID had.
            TaskDialog.Show("RememberIds", ex.Message)
        End Try
    End Sub

    Private Function GetDate(ByVal cell As ICell) As DateTime
        ' A spreadsheet date is a numeric cell holding the date's serial number; text reads as yyyy-MM-dd.
        If cell IsNot Nothing AndAlso cell.CellType = CellType.Numeric Then Return cell.DateCellValue.Value
        ' Text, blank and missing cells go through ParseExact, so empty text or any other layout
        ' throws a FormatException, which GetFilledBenchmark catches.
        Return DateTime.ParseExact(GetResult(cell).ToString(), "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Formula cells return empty text, so their cached results are never read. A Nothing cell,
    ''' one missing from its row, is empty text too.
    ''' </summary>
    Public Shared Function GetResult(ByVal cell As ICell) As Object
        If cell Is Nothing Then Return String.Empty
        Select Case cell.CellType
            Case CellType.Unknown
                Return String.Empty
            Case CellType.Numeric
                ' A numeric cell comes back as a boxed Double and a boolean cell as a Boolean;
                ' every caller in this class turns the result into text with ToString.
                Return cell.NumericCellValue
            Case CellType.String
                Return cell.StringCellValue
            Case CellType.Formula
                Return String.Empty
            Case CellType.Blank
                Return String.Empty
            Case CellType.Boolean
                Return cell.BooleanCellValue
            Case CellType.Error
                Return String.Empty
            Case Else
                Return String.Empty
        End Select
    End Function

End Class

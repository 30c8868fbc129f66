' Grades a building's carbon result against a benchmark. The module-level total is divided by the
' gross area and scaled by 1000, then compared with either a single pass level or the ascending A
' to F thresholds of a Benchmark. When no benchmark is stored yet, SelectProperBenchmark picks
' one. It matches on country and building type and prefers names containing "global". It then
' falls back to a named country or 2019 global entry, and finally to the newest date. The choice
' is written to ModPublic.selectedBenchmark and ProjectInfo.BenchmarkName. The bmCountry flag is
' shared state between GetGlobal and SelectProperBenchmark, and the other classes carry benchmark
' data or feed names to a dropdown.
Imports System.ComponentModel
Imports Autodesk.Revit.UI
Imports Newtonsoft.Json
Imports SeltaDexAPI

Friend Class BenchmarkManager
    Public Shared Property MaterialsProcessedPercent As Double
    ''' <summary>
    ''' Set to True only by GetGlobal, when no candidate's Areas contains the selected country;
    ''' SelectProperBenchmark resets it each call and reads it to decide whether to try the named
    ''' country and 2019 global benchmarks.
    ''' </summary>
    Private bmCountry As Boolean

    ''' <summary>
    ''' Returns the grade's enum name as text, for example "B", "NA" or "NC". The two-argument If
    ''' only calls SelectProperBenchmark when no benchmark is stored, so later calls reuse the
    ''' stored choice.
    ''' </summary>
    Public Function CalculateBenchmark(benchmarks As IEnumerable(Of Benchmark), bypass As Boolean) As String
        Dim valueToCompare As Double = CalculateValueToCompare()
        Dim benchmark As Benchmark = If(selectedBenchmark, SelectProperBenchmark(benchmarks))
        ' With bypass, the benchmark whose name exactly equals selectedBenchmarkName overrides the
        ' choice and is stored. If several names match, the last one wins; if none match, the
        ' earlier choice is kept.
        If bypass Then
            For Each bench As Benchmark In benchmarks
                If bench.BenchmarkName = selectedBenchmarkName Then
                    selectedBenchmark = bench
                    benchmark = selectedBenchmark
                End If
            Next
        End If
        Return CalculateGrade(valueToCompare, benchmark).ToString
    End Function

    Private Function CalculateValueToCompare() As Double
        ' Example: a total of 250,000 over a gross area of 2,000 gives 125,000. A zero area gives
        ' infinity, or NaN with a zero total too, which CalculateGrade turns into NA.
        Return GetGlobalWarmingPotential() / GetGrossArea() * 1000
    End Function

    Private Function GetGlobalWarmingPotential() As Double
        Return total
    End Function

    Private Function GetGrossArea() As Double
        Return grossArea
    End Function

    ''' <summary>
    ''' Returns a fresh result holding grade NA with zero value and zero percentage.
    ''' </summary>
    Public Function GetStoredBenchmark() As BenchmarkResult
        Return New BenchmarkResult
    End Function

    ''' <summary>
    ''' Returns NC when there is no benchmark, and NA for values that cannot be graded or for any
    ''' failure. Failures include a missing threshold key or threshold text that Double.Parse
    ''' rejects under the current culture; the message is also shown in a Revit TaskDialog.
    ''' </summary>
    Private Function CalculateGrade(valueToCompare As Double, benchmarkToCompare As Benchmark) As BenchResult
        Try
            If benchmarkToCompare Is Nothing Then Return BenchResult.NC
            ' Zero, negative, infinite and NaN values cannot be graded, so NA is returned before any
            ' threshold is read.
            If valueToCompare <= 0 OrElse Double.IsInfinity(valueToCompare) OrElse Double.IsNaN(valueToCompare) Then Return BenchResult.NA
            ' The benchmark type is compared ignoring case; a pass/fail benchmark passes only when
            ' the value is strictly below PassLevel, so a value equal to it fails.
            If String.Equals(benchmarkToCompare.BenchmarkType, "passfail", StringComparison.CurrentCultureIgnoreCase) Then
                Return If(valueToCompare < Double.Parse(benchmarkToCompare.PassLevel), BenchResult.PASS, BenchResult.FAIL)
            End If
            ' Thresholds are read from A to F, and the first one the value is strictly below gives
            ' the grade. Example with A=100, B=200, C=300: 150 gives B, exactly 200 gives C, and a
            ' value at or above the F threshold gives G.
            Return If(valueToCompare < Double.Parse(benchmarkToCompare.Index("A")), BenchResult.A,
                      If(valueToCompare < Double.Parse(benchmarkToCompare.Index("B")), BenchResult.B,
                         If(valueToCompare < Double.Parse(benchmarkToCompare.Index("C")), BenchResult.C,
                            If(valueToCompare < Double.Parse(benchmarkToCompare.Index("D")), BenchResult.D,
                               If(valueToCompare < Double.Parse(benchmarkToCompare.Index("E")), BenchResult.E,
                                  If(valueToCompare < Double.Parse(benchmarkToCompare.Index("F")), BenchResult.F,
                                     BenchResult.G))))))
        Catch ex As Exception
            TaskDialog.Show(ex.Message, ex.Message)
            Return BenchResult.NA
        End Try
    End Function

    ''' <summary>
    ''' Prefers benchmarks matching both country and building type, then country alone, then type
    ''' alone; one benchmark can sit in several lists. With no match at all it returns Nothing,
    ''' clears ModPublic.selectedBenchmark and leaves ProjectInfo.BenchmarkName unchanged.
    ''' </summary>
    Friend Function SelectProperBenchmark(benchmarks As IEnumerable(Of Benchmark)) As Benchmark
        Dim selectedCollection As New List(Of Benchmark)
        Dim perfectMatchList As New List(Of Benchmark)
        Dim matchingCountry As New List(Of Benchmark)
        Dim matchingType As New List(Of Benchmark)
        Dim allBenchmarks As New List(Of Benchmark)
        ' Reset here because GetGlobal only ever sets it to True, so a value left from an earlier
        ' call would otherwise steer the fallback below.
        bmCountry = False
        For Each bm As Benchmark In benchmarks
            If RuleToCollectCountryAndType(bm) Then perfectMatchList.Add(bm)
            If RuleToCollectCountry(bm) Then matchingCountry.Add(bm)
            If RuleToCollectType(bm) Then matchingType.Add(bm)
            allBenchmarks.Add(bm)
        Next

        If perfectMatchList.Count > 0 Then
            selectedCollection = perfectMatchList
        ElseIf matchingCountry.Count > 0 Then
            selectedCollection = matchingCountry
        ElseIf matchingType.Count > 0 Then
            selectedCollection = matchingType
        End If

        Dim selectedBenchmark As Benchmark

        If selectedCollection.Count > 0 Then
            selectedBenchmark = GetGlobal(selectedCollection)
            ' Runs only when GetGlobal found no country match in the collection and no "global"
            ' name. These lookups search the full input rather than only the selected collection.
            If selectedBenchmark Is Nothing AndAlso bmCountry Then
                selectedBenchmark = GetCountry(benchmarks)
                If selectedBenchmark Is Nothing Then selectedBenchmark = GetGlobal2019(benchmarks)
            End If
            ' Last resort is the newest BenchmarkDate within the selected collection; that
            ' collection is non-empty here, so the result exists before its name is read.
            If selectedBenchmark Is Nothing Then selectedBenchmark = ChooseBenchWithLatestDate(selectedCollection)
            ProjectInfo.BenchmarkName = selectedBenchmark.BenchmarkName
        Else
            selectedBenchmark = Nothing

        End If
        ModPublic.selectedBenchmark = selectedBenchmark

        Return selectedBenchmark
    End Function

    ''' <summary>
    ''' Returns Nothing if any candidate's Areas contains the selected country, using a
    ''' case-sensitive substring test unlike the Rule functions. Otherwise it sets bmCountry and
    ''' returns the first candidate whose name contains "global" in any case. An exception, for
    ''' example from a Nothing Areas, returns Nothing with bmCountry left unchanged.
    ''' </summary>
    Private Function GetGlobal(selectedCollection As IEnumerable(Of Benchmark)) As Benchmark
        Dim bMatch As Boolean = False
        Try
            For Each bm As Benchmark In selectedCollection
                If bm.Areas.Contains(selectedCountry) Then bMatch = True
            Next
            If bMatch Then Return Nothing

            bmCountry = True

            Return selectedCollection.FirstOrDefault(Function(x) x.BenchmarkName.ToLower.Contains("global"))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Finds the first benchmark whose lower-cased name contains "ch q1 2020 " followed by the
    ''' lower-cased selected country; any exception, such as a Nothing name, gives Nothing.
    ''' </summary>
    Private Function GetCountry(bms As IEnumerable(Of Benchmark)) As Benchmark
        Try
            Return bms.FirstOrDefault(Function(x) x.BenchmarkName.ToLower.Contains("ch q1 2020 " + selectedCountry.ToLower))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Function GetArea(bms As IEnumerable(Of Benchmark)) As Benchmark
        Try
            Return bms.FirstOrDefault(Function(x) x.BenchmarkName.ToLower.Contains("ch q1 2020 " + selectedCountry.ToLower))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Exact name match made case-insensitive by lower-casing; returns Nothing when no benchmark
    ''' carries that name.
    ''' </summary>
    Private Function GetGlobal2019(bms As IEnumerable(Of Benchmark)) As Benchmark
        Try
            Return bms.FirstOrDefault(Function(x) x.BenchmarkName.ToLower.Equals("ch q1 2019 global"))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' OrderByDescending is stable, so among equal dates the one earliest in input order is
    ''' returned; an empty input gives Nothing.
    ''' </summary>
    Private Function ChooseBenchWithLatestDate(selectedCollection As IEnumerable(Of Benchmark), Optional includeName As Boolean = False) As Benchmark
        Return selectedCollection.OrderByDescending(Function(x) x.BenchmarkDate).FirstOrDefault()
    End Function
    Private Function RuleToAccept(benchmark As Benchmark) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Accepts when either the selected country or the selected building type appears in the
    ''' benchmark's lists, ignoring case; both selections empty or both lists empty rejects.
    ''' </summary>
    Private Function RuleToCollect(benchmark As Benchmark) As Boolean
        Dim country As String = selectedCountry
        Dim bt As String = selectedBuildingType

        If String.IsNullOrEmpty(country) AndAlso String.IsNullOrEmpty(bt) Then Return False
        If String.IsNullOrEmpty(benchmark.Areas) AndAlso String.IsNullOrEmpty(benchmark.BuildingTypes) Then Return False

        If benchmark.Areas.ToUpper.Contains(country.ToUpper) OrElse
           benchmark.BuildingTypes.ToUpper.Contains(bt.ToUpper) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Both selections must be set, and both must appear as substrings, ignoring case, in Areas and
    ''' BuildingTypes respectively; for example country "ch" matches Areas "CH;DE".
    ''' </summary>
    Private Function RuleToCollectCountryAndType(benchmark As Benchmark) As Boolean
        Dim country As String = selectedCountry
        Dim bt As String = selectedBuildingType

        If String.IsNullOrEmpty(country) OrElse String.IsNullOrEmpty(bt) Then Return False
        If String.IsNullOrEmpty(benchmark.Areas) OrElse String.IsNullOrEmpty(benchmark.BuildingTypes) Then Return False

        If benchmark.Areas.ToUpper.Contains(country.ToUpper) AndAlso
           benchmark.BuildingTypes.ToUpper.Contains(bt.ToUpper) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Same substring test, applied to Areas only; an empty selected country or empty Areas
    ''' rejects.
    ''' </summary>
    Private Function RuleToCollectCountry(benchmark As Benchmark) As Boolean
        Dim country As String = selectedCountry
        If String.IsNullOrEmpty(country) Then Return False
        If String.IsNullOrEmpty(benchmark.Areas) Then Return False
        If benchmark.Areas.ToUpper.Contains(country.ToUpper) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Same substring test, applied to BuildingTypes only; an empty selected type or empty
    ''' BuildingTypes rejects.
    ''' </summary>
    Private Function RuleToCollectType(benchmark As Benchmark) As Boolean
        Dim bt As String = selectedBuildingType
        If String.IsNullOrEmpty(bt) Then Return False
        If String.IsNullOrEmpty(benchmark.BuildingTypes) Then Return False
        If benchmark.BuildingTypes.ToUpper.Contains(bt.ToUpper) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns the text N/A whatever result is passed in.
    ''' </summary>
    Public Function FormatedCarbonAmountString(benchmarkResult As BenchmarkResult) As String

        Try
            Return "N/A"
        Catch e As Exception
            Return String.Empty
        End Try

    End Function

End Class


''' <summary>
''' Offers colBenchmarks as the values for a string property editor; because
''' GetStandardValuesExclusive returns True, only those values can be picked.
''' </summary>
Public Class BenchmarkNames
    Inherits StringConverter

    Public Overrides Function GetStandardValues(ByVal context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection
        Return New TypeConverter.StandardValuesCollection(MyList)
    End Function

    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Private Function MyList() As System.Collections.IList
        Return colBenchmarks
    End Function

End Class

''' <summary>
''' Defaults to grade NA with zero value and zero percentage until the three-argument constructor
''' sets them.
''' </summary>
Public Class BenchmarkResult
    Public ResultGrade As BenchResult = BenchResult.NA
    Public ResultValue As Double = 0
    Public MaterialsDetectedPercent As Double = 0

    Public Sub New()
    End Sub

    Public Sub New(resultGrade As BenchResult, resultValue As Double, materialsDetectedPercent As Double)
        Me.ResultGrade = resultGrade
        Me.ResultValue = resultValue
        Me.MaterialsDetectedPercent = materialsDetectedPercent
    End Sub
End Class

''' <summary>
''' Thresholds are stored as text: PassLevel for pass/fail types and Index entries keyed "A" to "F"
''' for graded types, all parsed when CalculateGrade runs. ToString returns the name so lists and
''' dropdowns show it.
''' </summary>
Public Class Benchmark
    Public BenchmarkID As String
    Public Areas As String
    Public BuildingTypes As String
    Public IndicatorIDs As String
    Public AppliedDenominator As String
    Public BenchmarkName As String
    Public BenchmarkDate As Date
    Public BenchmarkType As String
    Public PassLevel As String
    Public ActualIndexMin As String
    Public IndexMin As String
    Public Index As New Dictionary(Of String, String)
    Public BenchmarkSourceInformation As String
    Public Comments As String


    Public Overrides Function ToString() As String
        Return BenchmarkName
    End Function
End Class

''' <summary>
''' Holds one Integer for each Benchmark field, with the Index dictionary spread over IndexA to
''' IndexG.
''' </summary>
Friend Class BenchmarkID
    Public BenchmarkId As Integer
    Public Areas As Integer
    Public BuildingTypes As Integer
    Public IndicatorIds As Integer
    Public AppliedDenominator As Integer
    Public BenchmarkName As Integer
    Public BenchmarkDate As Integer
    Public BenchmarkType As Integer
    Public PassLevel As Integer
    Public ActualIndexMin As Integer
    Public IndexMin As Integer
    Public IndexA As Integer
    Public IndexB As Integer
    Public IndexC As Integer
    Public IndexD As Integer
    Public IndexE As Integer
    Public IndexF As Integer
    Public IndexG As Integer
    Public BenchmarkSourceInformation As Integer
    Public Comments As Integer

End Class

' Gives each row of a Syncfusion data grid its own list of unit choices, read from the ini setting
' AvailableUnits looked up by the row's Id. CategoryUnitSelector serves CategoryInfo rows, and
' FamilyUnitSelector serves FamilyInfo rows with the same logic.
Imports System.Collections.ObjectModel
Imports Syncfusion.WinForms.DataGrid

Public Class CategoryUnitSelector
    Implements IDataSourceSelector

    ''' <summary>
    ''' The record must be a CategoryInfo, because TryCast gives Nothing for other types and reading
    ''' Id then throws. Units are found by lower-case substring and added in the fixed order Volume,
    ''' Area, Length, Pieces; for example "count,area" yields Area then Pieces. A missing setting
    ''' yields Volume alone, while a setting naming none of the four yields an empty list.
    ''' </summary>
    Private Function GetDataSource(record As Object, dataSource As Object) As IEnumerable Implements IDataSourceSelector.GetDataSource
        If record Is Nothing Then Return Nothing

        Dim currentCollection As New ObservableCollection(Of UnitInfo)

        Dim currentId As Integer = TryCast(record, CategoryInfo).Id

        If ini.GetKeyValue(currentId.ToString, "AvailableUnits") IsNot Nothing Then
            Dim availableUnits As String = ini.GetKeyValue(currentId.ToString, "AvailableUnits")

            If availableUnits.Contains("volume") Then currentCollection.Add(New UnitInfo("Volume"))
            If availableUnits.Contains("area") Then currentCollection.Add(New UnitInfo("Area"))
            If availableUnits.Contains("length") Then currentCollection.Add(New UnitInfo("Length"))
            If availableUnits.Contains("count") Then currentCollection.Add(New UnitInfo("Pieces"))
        Else

            currentCollection.Add(New UnitInfo("Volume"))

        End If

        Return currentCollection
    End Function

End Class
Public Class FamilyUnitSelector
    Implements IDataSourceSelector

    ''' <summary>
    ''' Follows the same rules as the category selector, except that the record must be a
    ''' FamilyInfo.
    ''' </summary>
    Private Function GetDataSource(record As Object, dataSource As Object) As IEnumerable Implements IDataSourceSelector.GetDataSource
        If record Is Nothing Then Return Nothing

        Dim currentCollection As New ObservableCollection(Of UnitInfo)

        Dim currentId As Integer = TryCast(record, FamilyInfo).Id

        If ini.GetKeyValue(currentId.ToString, "AvailableUnits") IsNot Nothing Then
            Dim availableUnits As String = ini.GetKeyValue(currentId.ToString, "AvailableUnits")

            If availableUnits.Contains("volume") Then currentCollection.Add(New UnitInfo("Volume"))
            If availableUnits.Contains("area") Then currentCollection.Add(New UnitInfo("Area"))
            If availableUnits.Contains("length") Then currentCollection.Add(New UnitInfo("Length"))
            If availableUnits.Contains("count") Then currentCollection.Add(New UnitInfo("Pieces"))
        Else

            currentCollection.Add(New UnitInfo("Volume"))

        End If

        Return currentCollection
    End Function

End Class

' Two small conversion helpers: one turns a date into Unix seconds as text, and the other turns a
' parameter value into text chosen by its storage type.
Imports Autodesk.Revit.DB

Module ModFunctions

    Friend Function TimeToUnix(ByVal dteDate As Date) As String
        ' No time-zone adjustment is made, so the date is counted as given; 1970-01-02 00:00 gives
        ' "86400".
        Return CStr(DateDiff(DateInterval.Second, New Date(1970, 1, 1), dteDate))
    End Function

    Friend Function GetParameterValue(param As Parameter) As String

        Select Case param.StorageType
            Case StorageType.Double
                Return param.AsValueString()
            Case StorageType.ElementId
                ' Element id parameters give the raw integer id. Double, integer and untyped
                ' parameters instead give Revit's formatted display text.
                Return param.AsElementId().IntegerValue.ToString()
            Case StorageType.Integer
                Return param.AsValueString()
            Case StorageType.None
                Return param.AsValueString()
            Case StorageType.String
                Return param.AsString()
            Case Else
                Return ""
        End Select

    End Function


End Module

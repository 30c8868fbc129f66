Imports System.Linq

Module EnumHelper
    ''' <summary>
    ''' Each listed case has an empty body, so every Units value, skip included, reaches the final
    ''' return and gives an empty string; LoadedData fills QuantityUnits and MaterialUnits from
    ''' this.
    ''' </summary>
    Public Function GetName(enumValue As Units) As String
        Select Case enumValue
            Case Units.area

            Case Units.volume

            Case Units.length

            Case Units.skip

        End Select
        Return String.Empty
    End Function
    ''' <summary>
    ''' Area has no body either, so every RequeredProperties value returns an empty string, which
    ''' LoadedData stores in RequeredParameters.
    ''' </summary>
    Public Function GetName(enumValue As RequeredProperties) As String

        Select Case enumValue
            Case RequeredProperties.Area

        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' Material gives "Material", Element "Instance", ElementType "Type"; None and any undeclared
    ''' value give an empty string.
    ''' </summary>
    Public Function GetName(enumValue As ParameterTypes) As String
        Select Case enumValue
            Case ParameterTypes.None

                Return String.Empty
            Case ParameterTypes.Material
                Return "Material"
            Case ParameterTypes.Element
                Return "Instance"
            Case ParameterTypes.ElementType
                Return "Type"
            Case Else
                Return String.Empty
        End Select
    End Function
End Module

' Supplies the building type list held in colBuildingTypes as the fixed choices for a string
' property in a TypeConverter-driven editor such as a property grid. Because
' GetStandardValuesExclusive returns True, only listed values can be chosen.
Imports System.ComponentModel

Public Class BuildingTypes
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
        Return colBuildingTypes
    End Function

End Class

''' <summary>
''' Shared enumerations for parameter kinds, units of measure, material categories, result codes,
''' quantity kinds and required properties; LoadedData builds name lookups from Units and
''' RequeredProperties.
''' </summary>
Public Enum ParameterTypes
    None = 0
    Material = 1
    Element = 2
    ElementType = 3
End Enum
Public Enum UnitTypes

    MM = 0
    [In] = 1
End Enum

Public Enum MaterialType
    Unknown
    Steel
    Concrete
    Rebar
    Timber

End Enum

Public Enum BenchResult
    NA
    NC
    A
    B
    C
    D
    E
    F
    G
    PASS
    FAIL
End Enum
Public Enum Units As Byte
    area
    volume
    length
    skip
End Enum
Public Enum RequeredProperties
    Area
    Thickness
End Enum

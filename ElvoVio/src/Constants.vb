' Centralises the add-in's fixed names and file locations. Each data file name is combined twice:
' once under the user's roaming application-data folder plus FOLDER, and once beside the executing
' assembly as a default copy. The Shared ReadOnly paths are built once, when the class is first
' used, so later changes to the environment are not picked up.
Imports System.Collections.Generic
Imports System.IO
Imports System.Reflection
Imports Autodesk.Revit.DB

Class Constants
    ' parameters

    Public Const FOLDER As String = "Seltator\OneClick LCA\2019"
    Public Const RESOURCE_DUMP As String = "resource_dump.json"
    Public Const SPECIAL_RULES As String = "additionalSpecifications.json"

    ' extensions
    Public Const TXT_EXTENSION As String = ".txt"

    ' paths
    Public Shared ReadOnly FILE_PATH_RESOURCE_DUMP As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), FOLDER, RESOURCE_DUMP)
    ''' <summary>
    ''' Default paths resolve against the directory of the running assembly, so they follow the
    ''' install location rather than the user profile.
    ''' </summary>
    Public Shared ReadOnly FILE_PATH_DEFAULT_RESOURCE_DUMP As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), RESOURCE_DUMP)
    Public Shared ReadOnly FILE_PATH_SPECIAL_RULES As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), FOLDER, SPECIAL_RULES)
    Public Shared ReadOnly FILE_PATH_DEFAULT_SPECIAL_RULES As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), SPECIAL_RULES)
    ''' <summary>
    ''' These four categories are the ones whose Revit types carry layered compound structures.
    ''' </summary>
    Public Shared ReadOnly CATEGORIES_WITH_LAYERS As IEnumerable(Of BuiltInCategory) = New List(Of BuiltInCategory)() From {BuiltInCategory.OST_Walls, BuiltInCategory.OST_Floors, BuiltInCategory.OST_Roofs, BuiltInCategory.OST_Ceilings}
    ''' <summary>
    ''' These are the characters Windows forbids in file names, and CHARACTER_REPLACE_RESERVED is
    ''' the substitute declared for them.
    ''' </summary>
    Public Shared ReadOnly RESERVED_CHARACTERS As Char() = New Char() {"<"c, ">"c, ":"c, """"c, "\"c, "/"c, "|"c, "?"c, "*"c}
    ''' <summary>
    ''' Windows line break, carriage return followed by line feed.
    ''' </summary>
    Public Const ENTER As String = vbCr + vbLf
    Public Const COLON As String = ":"

    ' Character replace for reserved characters
    Public Const CHARACTER_REPLACE_RESERVED As Char = "_"c
    Public Const INI_FILE As String = "Settings.ini"
    Public Const DEFAULT_INI_FILE As String = "DefaultSettings.ini"
    ''' <summary>
    ''' Unlike the other pairs, the user copy and the default copy here have different file names.
    ''' </summary>
    Public Shared ReadOnly INI_FILE_PATH As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), FOLDER, INI_FILE)
    Public Shared ReadOnly INI_FILE_PATH_DEFAULT_SETTINGS As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), DEFAULT_INI_FILE)


    Public Const PARAMETERS_GROUP As String = "One Click LCA - parameters"
    Public Const PARAMETERS_DESC As String = "One Click LCA - custom parameter"

    ' URL Params
    Public Const HELP_MATERIALS As String = "materials_help"
    Public Const HELP_COST_DATA As String = "cost_data_help"

    ' Benchmark Dump
    Public Const BENCHMARK_DUMP As String = "benchmarks.xlsx"
    Public Shared ReadOnly FILE_PATH_BENCHMARK_DUMP As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), FOLDER, BENCHMARK_DUMP)
    Public Shared ReadOnly FILE_PATH_DEFAULT_BENCHMARK_DUMP As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), BENCHMARK_DUMP)

End Class

''' <summary>
''' A plain ini file: "[section]" lines, each followed by "key=value" lines. Lines starting with
''' ";" or "#" are comments. Section and key names are matched without regard to case and keep
''' the order in which they were read or added.
''' </summary>
Public Class IniFile

    Private _sections As New List(Of IniSection)

    Public ReadOnly Property Sections As IEnumerable(Of IniSection)
        Get
            Return _sections
        End Get
    End Property

    ''' <summary>
    ''' Reads the file at path. With merge False the sections already held are dropped first; with
    ''' merge True the file's keys are added to them, a key read twice keeping the last value. A
    ''' missing file throws.
    ''' </summary>
    Public Sub Load(path As String, merge As Boolean)
        If Not merge Then _sections.Clear()

        Dim section As IniSection = Nothing
        For Each rawLine In IO.File.ReadAllLines(path)
            Dim line = rawLine.Trim
            If line = "" OrElse line.StartsWith(";") OrElse line.StartsWith("#") Then Continue For

            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                section = AddSection(line.Substring(1, line.Length - 2).Trim)
            ElseIf section IsNot Nothing Then
                ' Only the first "=" splits, so a value may hold "=" itself. A line without "="
                ' is a key with an empty value. Keys before the first section are skipped.
                Dim pos = line.IndexOf("="c)
                If pos < 0 Then
                    section.AddKey(line).Value = ""
                Else
                    section.AddKey(line.Substring(0, pos).Trim).Value = line.Substring(pos + 1).Trim
                End If
            End If
        Next
    End Sub

    Public Sub Save(path As String)
        Dim lines As New List(Of String)
        For Each section In _sections
            If lines.Count > 0 Then lines.Add("")
            lines.Add("[" & section.Name & "]")
            For Each key In section.Keys
                lines.Add(key.Name & "=" & key.Value)
            Next
        Next
        IO.File.WriteAllLines(path, lines)
    End Sub

    ''' <summary>
    ''' Returns the section of that name, adding it first when there is none.
    ''' </summary>
    Public Function AddSection(name As String) As IniSection
        Dim section = GetSection(name)
        If section Is Nothing Then
            section = New IniSection(name)
            _sections.Add(section)
        End If
        Return section
    End Function

    Private Function GetSection(name As String) As IniSection
        Return _sections.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The value of the key in the section, or Nothing when either is missing.
    ''' </summary>
    Public Function GetKeyValue(sectionName As String, keyName As String) As String
        Dim section = GetSection(sectionName)
        If section Is Nothing Then Return Nothing
        Dim key = section.GetKey(keyName)
        If key Is Nothing Then Return Nothing
        Return key.Value
    End Function

    Public Class IniSection

        Private _name As String
        Private _keys As New List(Of IniKey)

        Public Sub New(name As String)
            _name = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Keys As IEnumerable(Of IniKey)
            Get
                Return _keys
            End Get
        End Property

        ''' <summary>
        ''' Returns the key of that name, adding it with an empty value when there is none.
        ''' </summary>
        Public Function AddKey(name As String) As IniKey
            Dim key = GetKey(name)
            If key Is Nothing Then
                key = New IniKey(name)
                _keys.Add(key)
            End If
            Return key
        End Function

        Friend Function GetKey(name As String) As IniKey
            Return _keys.FirstOrDefault(Function(k) String.Equals(k.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Class IniKey

            Private _name As String
            Private _value As String = ""

            Public Sub New(name As String)
                _name = name
            End Sub

            Public ReadOnly Property Name As String
                Get
                    Return _name
                End Get
            End Property

            Public Property Value As String
                Get
                    Return _value
                End Get
                Set(value As String)
                    _value = value
                End Set
            End Property

        End Class

    End Class

End Class

' Shared helpers: GetResourceLibrary always reports True, and ToQueryString turns name-value pairs
' into an escaped query string.
Imports System.IO

Public Class Http

    Public Shared Function GetResourceLibrary(path As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Each value of a key becomes its own pair, for example a=[1,2] and b=[x y] give
    ''' ?a=1&amp;a=2&amp;b=x%20y; an empty collection gives just "?".
    ''' </summary>
    Public Shared Function ToQueryString(nvc As System.Collections.Specialized.NameValueCollection) As String
        Dim sb As New System.Text.StringBuilder("?")

        Dim first As Boolean = True
        For Each key As String In nvc.AllKeys
            For Each value As String In nvc.GetValues(key)
                If Not first Then
                    sb.Append("&")
                End If

                sb.AppendFormat("{0}={1}", System.Uri.EscapeDataString(key), System.Uri.EscapeDataString(value))

                first = False
            Next
        Next
        Return sb.ToString()
    End Function

End Class

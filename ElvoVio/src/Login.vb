' Holds the credentials shown in a property grid under the Authenticate category. The
' PropertySorter converter on the class orders UserName before Password through their
' PropertyOrder values of 1 and 2.
#Region "Namespaces"
Imports System
Imports System.Data.SqlClient
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports NPOI.XSSF.UserModel
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util
Imports System.ComponentModel
#End Region

<TypeConverter(GetType(PropertySorter))>
Public Class Login

    Private _username As String
    Private _password As String

    <Category("Authenticate"), PropertyOrder(1), DisplayName("One Click LCA username")> Public Property UserName As String
        Get
            Return _username
        End Get
        Set(value As String)
            _username = value
        End Set
    End Property

    ''' <summary>
    ''' PasswordPropertyText only makes the grid mask the value on screen; the getter returns the
    ''' stored text unchanged.
    ''' </summary>
    <Category("Authenticate"), PropertyOrder(2), PasswordPropertyText(True), DisplayName("Password")> Public Property Password As String
        Get
            Return _password
        End Get
        Set(value As String)
            _password = value
        End Set
    End Property

End Class

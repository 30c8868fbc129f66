' Two small bindable wrappers, each holding one string that a bound view can display. Every set
' stores the value and raises PropertyChanged with the property name, even when the value is
' unchanged.
Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Public Class GroupInfo
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _groupitem As String

    Private Sub RaisePropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Public Property GroupItem As String
        Get
            Return _groupitem
        End Get
        Set(value As String)
            _groupitem = value
            ' The name passed must match the property name exactly, or bindings listening for it
            ' will not refresh.
            RaisePropertyChanged("GroupItem")
        End Set
    End Property

    Public Sub New(groupitem As String)
        ' Assigning through the property raises PropertyChanged, but no handler can be attached
        ' yet inside the constructor, so the event reaches nobody.
        Me.GroupItem = groupitem
    End Sub
End Class

Public Class UnitInfo
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _unititem As String

    Private Sub RaisePropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Public Property UnitItem As String
        Get
            Return _unititem
        End Get
        Set(value As String)
            _unititem = value
            RaisePropertyChanged("UnitItem")
        End Set
    End Property

    Public Sub New(unititem As String)
        Me.UnitItem = unititem
    End Sub
End Class

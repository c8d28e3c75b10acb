Imports System.ComponentModel

''' <summary>
''' Change-notifying base of every model and view model. It uses no WPF type, so the models load
''' without WPF.
''' </summary>
Public MustInherit Class mBase
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub
End Class

' Base for classes that raise PropertyChanged. NotifyOfPropertyChange takes its name from the
' calling member through CallerMemberName, so property setters can call it without arguments.
Imports System.ComponentModel

Namespace Utils
Public MustInherit Class PropertyChangedBase
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub NotifyOfPropertyChange(<Runtime.CompilerServices.CallerMemberName> Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
End Namespace

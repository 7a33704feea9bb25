' Extends the WPF DataGrid with a bindable SelectedItemsList dependency property, since the
' built-in SelectedItems cannot be the target of a binding. The grid pushes its current selection
' into that property on every selection change.
Imports System.Windows
Imports System.Windows.Controls

Namespace Models

    Public Class CustomDataGrid
        Inherits DataGrid

        Public Shared ReadOnly SelectedItemsListProperty As DependencyProperty = DependencyProperty.Register("SelectedItemsList", GetType(IList), GetType(CustomDataGrid), New PropertyMetadata(Nothing))

        Private Sub CustomDataGrid_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Me.SelectionChanged
            ' Writing through the dependency property lets a TwoWay or OneWayToSource binding
            ' carry the selection out to its source.
            Me.SelectedItemsList = Me.SelectedItems
        End Sub

        Public Property SelectedItemsList As IList
            Get
                Return CType(GetValue(SelectedItemsListProperty), IList)
            End Get
            Set(value As IList)
                SetValue(SelectedItemsListProperty, value)
            End Set
        End Property

    End Class
End Namespace

' Pulls the SelectedItems collection out of a bound DataGrid for one-way bindings. Any other
' source gives Nothing.
Imports System.Globalization
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data

Namespace Converter

    Public Class SelectedItemsConverter
        Implements IValueConverter

        Public Function Convert(ByVal obj As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' Hands back the grid's own SelectedItems collection; TryCast plus ?. return Nothing
            ' rather than throwing for a non-grid source.
            Return TryCast(obj, DataGrid)?.SelectedItems
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace

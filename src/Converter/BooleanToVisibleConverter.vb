' Converts a Boolean to Visibility for WPF bindings, treating Nothing as False. A parameter of
' "Reverse", in any letter case, swaps the mapping. ConvertBack turns Hidden and Collapsed into
' False and everything else into True, and it ignores the parameter.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Converter

    Public Class BooleanToVisibleConverter
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            ' CBool throws on a value that cannot become a Boolean; a Nothing value short-circuits
            ' into the False branch below.
            If value IsNot Nothing AndAlso CBool(value) Then
                If (parameter IsNot Nothing) AndAlso (parameter.ToString().Equals("Reverse", StringComparison.InvariantCultureIgnoreCase) = True) Then
                    Return Visibility.Collapsed
                End If

                Return Visibility.Visible
            End If

            ' Reached for False or Nothing. With "Reverse" the element is shown; otherwise it is
            ' collapsed and takes no layout space.
            If (parameter IsNot Nothing) AndAlso (parameter.ToString().Equals("Reverse", StringComparison.InvariantCultureIgnoreCase) = True) Then
                Return Visibility.Visible
            End If

            Return Visibility.Collapsed
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

            If value Is Nothing Then
                Return False
            End If

            ' DirectCast needs a boxed Visibility; a value of any other type throws
            ' InvalidCastException.
            Select Case DirectCast(value, Visibility)
                Case Visibility.Hidden, Visibility.Collapsed
                    Return False
            End Select

            Return True
        End Function

    End Class
End Namespace

' Maps a Boolean binding value to one of two numbers carried in the converter parameter as
' "trueValue|falseValue". It falls back to 0 when the value or parameter is missing or malformed.
Imports System.Globalization
Imports System.Windows.Data

Namespace Converter

    Public Class BooleanToDoubleConverter
        Implements IValueConverter

        Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
            Const param_AssertVal As Boolean = True

            If value IsNot Nothing AndAlso parameter IsNot Nothing Then
                ' Example: parameter "1|0.4" gives 1.0 for True and 0.4 for False, while "1|0.4|0"
                ' has three parts and gives 0.
                Dim thresholds = parameter.ToString().Split("|"c)

                If thresholds.Length = 2 Then
                    Dim clp0, clp1 As Double

                    If Double.TryParse(thresholds(0), clp0) AndAlso Double.TryParse(thresholds(1), clp1) Then
                        ' CBool throws if the value cannot be converted to Boolean; both parts
                        ' were already checked as numbers, so CDbl here succeeds.
                        If CBool(value) = param_AssertVal Then Return CDbl(thresholds(0))
                        Return CDbl(thresholds(1))
                    End If
                End If
            End If

            ' This fallback is a boxed Integer 0, not a Double.
            Return 0
        End Function

        Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace

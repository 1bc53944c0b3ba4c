' Multiplies a bound Double or Integer by the number given as the converter parameter and keeps
' the value's type. Any other value type gives UnsetValue, so the binding falls back. ConvertBack
' returns Nothing, so the binding works one way only.
Imports System.Windows

Friend Class ConverterScaleValue
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim result As Object

        If TypeOf (value) Is Double Then
            Dim ScalingFactor As Double
            Dim unscaledSize As Double

            unscaledSize = CType(value, Double)
            ' For example, a value of 20.5 with a parameter of 2 yields 41.0.
            ScalingFactor = System.Convert.ToDouble(parameter)

            result = unscaledSize * (ScalingFactor)
            Return result
        End If

        If TypeOf (value) Is Integer Then
            Dim ScalingFactor As Integer
            Dim unscaledSize As Integer

            unscaledSize = CType(value, Integer)
            ' Here the parameter must convert to a whole number: 10 with "3" yields 30, while the
            ' string "1.5" would make Convert.ToInt32 throw.
            ScalingFactor = System.Convert.ToInt32(parameter)

            result = unscaledSize * (ScalingFactor)

            Return result
        End If

        Return DependencyProperty.UnsetValue
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

' Converts a length in meters, held as a Double, into a millimeter string for display, and
' converts it back. Convert multiplies by 1000 and formats with two decimals. ConvertBack accepts
' a comma or a period as the decimal mark, parses invariantly and divides by 1000. Any failure or
' wrong input type gives the zero value for that direction.
Imports System.Globalization

Friend Class ConverterMeterToMillimeterString
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is Double Then
            Try
                Dim valueInMeter As Double = value
                ' For example, 0.01234 m gives 12.34 mm.
                Dim valueInMM As Double = 1000 * valueInMeter

                Dim valueString As String = String.Format("{0:0.00}", valueInMM)
                valueString.Replace(".", ",")

                Return valueString
            Catch ex As Exception
                Return "0,00"
            End Try
        End If

        Return "0,00"
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        If TypeOf value Is String Then
            Try
                Dim ValueString As String = value
                ' Turning commas into periods lets the invariant parse accept either mark: "12,5"
                ' becomes "12.5", which is 12.5 mm and is returned as 0.0125 m.
                ValueString = ValueString.Replace(",", ".")
                Dim ValueMillimeter As Double = System.Convert.ToDouble(ValueString, CultureInfo.InvariantCulture)

                ValueMillimeter /= 1000
                Return ValueMillimeter

            Catch ex As Exception
                Return 0.0
            End Try
        End If


        Return 0.0
    End Function
End Class

Imports System.Windows.Controls

Public Class DoubleInputValidator
    Inherits ValidationRule

    Public Overrides Function Validate(value As Object, cultureInfo As System.Globalization.CultureInfo) As ValidationResult
        Dim TestResult As New ValidationResult(True, Nothing)

        Try
            Dim DoubleValue As Double = System.Convert.ToDouble(value)

        Catch ex As Exception
            ' Any conversion exception, such as a format or overflow error, marks the input
            ' invalid with no error content.
            TestResult = New ValidationResult(False, Nothing)
        End Try

        Return TestResult
    End Function

End Class

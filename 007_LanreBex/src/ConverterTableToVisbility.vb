' Decides whether a table preview element is shown. The bound value is the selected table form,
' and the converter parameter is a group number. Group 0 is visible for any table form. Groups 1
' to 4 are visible only for the forms whose case lists them. Everything else is Collapsed,
' including a value that is not a TableForm.
Imports System.Windows

Friend Class ConverterTableToVisbility
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf (value) Is TolTablePreferences.TableForm Then
            Dim GroupNumber As Integer
            Dim TableTypeNumber As TolTablePreferences.TableForm
            ' The parameter may be a string such as "3"; it must convert to an integer, or Convert
            ' throws.
            GroupNumber = System.Convert.ToInt32(parameter)
            TableTypeNumber = value

            If GroupNumber = 0 Then Return Visibility.Visible

            Select Case TableTypeNumber
                Case TolTablePreferences.TableForm.Tolerances
                    If GroupNumber = 1 Then Return Visibility.Visible

                Case TolTablePreferences.TableForm.Limits
                    If GroupNumber = 2 Then Return Visibility.Visible

                Case TolTablePreferences.TableForm.TolerancesLimits
                    If GroupNumber = 2 Or GroupNumber = 1 Then
                        Return Visibility.Visible
                    End If

                ' For example, ToleranceUpperLower with group 3 is Visible, while UpperLower with
                ' group 1 falls through to Collapsed.
                Case TolTablePreferences.TableForm.ToleranceUpperLower
                    If GroupNumber = 3 Or GroupNumber = 4 Or GroupNumber = 1 Then
                        Return Visibility.Visible
                    End If

                Case TolTablePreferences.TableForm.UpperLower
                    If GroupNumber = 3 Or GroupNumber = 4 Then
                        Return Visibility.Visible
                    End If
            End Select
        End If

        Return Visibility.Collapsed
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

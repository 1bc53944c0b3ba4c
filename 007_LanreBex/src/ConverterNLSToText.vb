' Looks up a localized text for a binding: the bound value is an NLS object, and the converter
' parameter is the key passed to its GetNLString. The binding works one way only, since
' ConvertBack returns Nothing.
Imports System.Windows

Friend Class ConverterNLSToText
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf (value) Is VALRETIA.Framework.Text.NLS And TypeOf (parameter) Is String Then
            Dim NLSToTxt As VALRETIA.Framework.Text.NLS
            Dim KeyNLSToTxt As String
            ' This is never assigned, so GetNLString always receives 0 here.
            Dim TextDef As Integer

            KeyNLSToTxt = parameter
            NLSToTxt = CType(value, VALRETIA.Framework.Text.NLS)

            Return NLSToTxt.GetNLString(KeyNLSToTxt, TextDef)
        End If

        ' UnsetValue tells the binding to use its FallbackValue or the property default.
        Return DependencyProperty.UnsetValue
    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

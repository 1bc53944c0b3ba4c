' Turns a bound NLS text object into the localized string whose key is passed as the converter
' parameter, for one-way WPF bindings.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class ConverterNlsToString
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim Key As String
        Dim Texts As VALRETIA.Framework.Text.NLS
        Dim RC As Integer

        ' Both the value and the parameter must have the right type; otherwise UnsetValue lets the
        ' binding use its fallback or default value.
        If TypeOf value Is VALRETIA.Framework.Text.NLS And TypeOf parameter Is String Then
            Key = DirectCast(parameter, String)
            Texts = DirectCast(value, VALRETIA.Framework.Text.NLS)
            ' The return code in RC is not checked.
            Return Texts.GetNLString(Key, RC)
        End If

        Return DependencyProperty.UnsetValue
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

End Class

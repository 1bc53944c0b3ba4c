' Bridges WPF bindings and view-model values in both directions. One converter picks an item out
' of a collection by a position given as the binding's string parameter. Two converters map an
' integer selection to a radio-button check state and write the button's parameter back as a
' TolTablePreferences enum value. Another maps a string to Visibility. Each converter that reads
' the parameter expects a string holding an integer.
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization
Imports Preferences = LanreBex.TolTablePreferences

''' <summary>
''' Convert a collection to a particular item, index-number must be passed to source-binding
''' </summary>
''' <remarks></remarks>
Friend Class ConverterCollectionItem
    Implements IValueConverter

    ''' <summary>
    ''' Example: parameter "2" on a three-item list gives the third item; an index outside the
    ''' collection, negative or too large, gives Nothing through ElementAtOrDefault.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is ICollection And Not parameter Is Nothing Then
            Dim param As String = DirectCast(parameter, String)
            Dim index As Integer = System.Convert.ToInt32(param)
            Dim collect As ICollection = CType(value, ICollection)

            Return collect.Cast(Of Object).ElementAtOrDefault(index)
        End If
        ' A non-collection value or a missing parameter returns UnsetValue, so the binding falls
        ' back to its FallbackValue or the property default.
        Return DependencyProperty.UnsetValue
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

''' <summary>
''' Converts the RB-corner options to an enum.
''' </summary>
''' <remarks></remarks>
Friend Class ConverterCornerSelection
    Implements IValueConverter

    ''' <summary>
    ''' The parameter is the index that a radio button stands for, and the value is the currently
    ''' selected position.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, _
                            ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim index As Integer = System.Convert.ToInt32(DirectCast(parameter, String))
        Dim selection As Integer = DirectCast(value, Integer)

        ' Example: parameter "2" and value 2 give True, so only the matching button shows as
        ' checked.
        If selection = index Then Return True
        Return False

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, _
                                ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Only a checked button writes back; its parameter is cast to
        ' TablePosition.
        If Not True.Equals(value) Then Return Binding.DoNothing
        Dim index As Integer = System.Convert.ToInt32(DirectCast(parameter, String))
        ' A checked button with parameter "3" writes enum value 3 back to the source.
        Return CType(index, Preferences.TablePosition)

    End Function

End Class

''' <summary>
''' Converts the filter options to an enum.
''' </summary>
''' <remarks></remarks>
Friend Class ConverterFilterToBool
    Implements IValueConverter

    ''' <summary>
    ''' The same index comparison as the corner converter, applied to the dimension-filter
    ''' selection.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, _
                            ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim index As Integer = System.Convert.ToInt32(DirectCast(parameter, String))
        Dim selection As Integer = DirectCast(value, Integer)

        If selection = index Then Return True
        Return False

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, _
                                ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Only a checked button writes back; its parameter is cast to DimFilterConstants.
        If Not True.Equals(value) Then Return Binding.DoNothing
        Dim index As Integer = System.Convert.ToInt32(DirectCast(parameter, String))
        ' The integer is cast without a range check, so any number in the parameter becomes an
        ' enum value.
        Return CType(index, Preferences.DimFilterConstants)

    End Function

End Class

''' <summary>
''' Show element, if value > empty. NOT USED HERE!
''' </summary>
''' <remarks></remarks>
Friend Class ConverterHasStrValueToVisibility
    Implements IValueConverter

    ''' <summary>
    ''' Nothing, an empty string and any non-string value all collapse the element, and only a
    ''' non-empty string shows it.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is String Then
            Dim val As String = CType(value, String)
            If String.IsNullOrEmpty(val) Then
                Return Visibility.Collapsed
            Else
                Return Visibility.Visible
            End If
        Else
            Return Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

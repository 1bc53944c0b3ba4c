''' <summary>
''' Decides whether a column's input is editable. It combines several bound values with the column's
''' own table position, which is given as the converter parameter. Convert takes the last Boolean
''' among the values as the selection flag and the last TablePosition as the current position.
''' </summary>
Friend Class MConverterEditDistance
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(values() As Object, targetType As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        ' Starts as True, so when values hold no Boolean the result is always False.
        Dim IsSelected As Boolean = True
        ' Stays at its default of 0 when no TablePosition is bound, so a column whose parameter is
        ' 0 then matches.
        Dim ActTablePosition As TolTablePreferences.TablePosition
        Dim ColumnTablePosition As TolTablePreferences.TablePosition
        ColumnTablePosition = System.Convert.ToInt32(parameter)

        For Each objectvalue In values
            If TypeOf objectvalue Is Boolean Then IsSelected = objectvalue
            If TypeOf objectvalue Is TolTablePreferences.TablePosition Then ActTablePosition = CType(objectvalue, TolTablePreferences.TablePosition)
        Next


        ' Wenn Nicht selektiert und aktuelle Position gleich der Spaltenposition ist, dann Eingabe möglich
        If ColumnTablePosition = ActTablePosition And IsSelected = False Then
            Return True
        Else '(auch in lesezugriff oder Position der Spalte besetzt)
            Return False
        End If
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As System.Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
        Return Nothing
    End Function
End Class

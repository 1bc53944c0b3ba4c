Imports System.ComponentModel

''' <summary>
''' Base for models bound in WPF. Derived classes pass the exact property name so bindings
''' refresh.
''' </summary>
Friend Class BaseModel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Occurs when a property value changes.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Notify UI on property changed.
    ''' </summary>
    ''' <param name="strPropertyName"></param>
    ''' <remarks></remarks>
    Protected Sub OnPropertyChanged(ByVal strPropertyName As String)
        ' Nothing while no binding listens.
        If PropertyChangedEvent IsNot Nothing Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(strPropertyName))
        End If
    End Sub

End Class

Imports System.Reflection
Imports System.Windows.Forms

''' <summary>Closes each modal window (MsgBox) the tool opens and keeps its text, so that no test hangs.</summary>
Public Class DialogCloser
    Implements IDisposable
    Private WithEvents _timer As New Timer With {.Interval = 50}
    Public ReadOnly Property Shown As New List(Of String)

    Public Sub New()
        _timer.Start()
    End Sub

    Private Sub Tick() Handles _timer.Tick
        For Each f As Form In Application.OpenForms
            If f.Modal Then
                Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Shown.Add(If(fi IsNot Nothing, CStr(fi.GetValue(f)), f.Text))
                f.Close()
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class

Imports System.Reflection

''' <summary>
''' Closes the message boxes the tool shows during a test (polled on the thread's message loop, which the modal
''' box runs) and keeps their texts as "caption: text".
''' </summary>
Public Class DialogCloser
    Implements IDisposable
    Private WithEvents _timer As New System.Windows.Forms.Timer With {.Interval = 50}
    Public ReadOnly Property Shown As New List(Of String)

    Public Sub New()
        _timer.Start()
    End Sub

    Private Sub Tick() Handles _timer.Tick
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
            If f.Modal Then
                Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Shown.Add(f.Text & ": " & If(fi IsNot Nothing, CStr(fi.GetValue(f)), f.GetType().Name))
                f.Close()
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class

Friend NotInheritable Class WindowsForms
    ''' <summary>
    ''' Return false if nothing has changed, true if any of the information had to be changed
    ''' </summary>
    ''' <param name="TheForm"></param>
    ''' <param name="Top"></param>
    ''' <param name="Left"></param>
    ''' <param name="Width"></param>
    ''' <param name="Height"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function CorrectWindowPositions(ByVal TheForm As System.Windows.Forms.Form, ByRef Top As Integer, ByRef Left As Integer, ByRef Width As Integer, ByRef Height As Integer) As Boolean
        Dim ScreenData = My.Computer.Screen
        Dim ScreenLeft As Integer = 0
        Dim ScreenRight As Integer = 1
        Dim ScreenTop As Integer = 0
        Dim ScreenBottom As Integer = 1
        Dim ChangesNecessary As Boolean = False


        ' Combines the working areas of all screens into one bounding rectangle. This rectangle
        ' excludes the taskbar.
        For i As Integer = 0 To System.Windows.Forms.Screen.AllScreens.Count - 1
            With System.Windows.Forms.Screen.AllScreens(i)
                If i = 0 Then
                    ScreenLeft = .WorkingArea.Left
                    ScreenRight = .WorkingArea.Right
                    ScreenTop = .WorkingArea.Top
                    ScreenBottom = .WorkingArea.Bottom
                Else
                    If ScreenLeft > .WorkingArea.Left Then ScreenLeft = .WorkingArea.Left
                    If ScreenRight < .WorkingArea.Right Then ScreenRight = .WorkingArea.Right
                    If ScreenTop > .WorkingArea.Top Then ScreenTop = .WorkingArea.Top
                    If ScreenBottom < .WorkingArea.Bottom Then ScreenBottom = .WorkingArea.Bottom
                End If
            End With
        Next i

        ' An oversized window shrinks to 50 px less than the bounds. For example, a bounds height
        ' of 1040 turns a stored 1200 into 990.
        If Height > ScreenBottom - ScreenTop Then
            Height = ScreenBottom - ScreenTop - 50
            ChangesNecessary = True
        End If
        If Width > ScreenRight - ScreenLeft Then
            Width = ScreenRight - ScreenLeft - 50
            ChangesNecessary = True
        End If

        If Top < ScreenTop Then
            Top = ScreenTop
            ChangesNecessary = True
        ElseIf Top >= ScreenBottom - 50 Then
            Top = ScreenBottom - 50
            ChangesNecessary = True
        End If

        If Left < ScreenLeft Then
            Left = ScreenLeft
            ChangesNecessary = True
        ElseIf Left >= ScreenRight - 50 Then
            Left = ScreenRight - 50
            ChangesNecessary = True
        End If
        Return ChangesNecessary
    End Function
End Class

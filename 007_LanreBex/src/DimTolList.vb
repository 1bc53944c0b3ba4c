' Collects dimension tolerance entries without duplicates, ordered by nominal value. Add builds a
' text key from the value, the style name, and either the tolerance strings or the class, and
' keeps only the first entry for each key in a SortedList.
Imports System.Collections.Generic
Imports VALRETIA.SolidEdge.Basic

Class DimTolList
    Friend TolList As SortedList(Of String, SEDimTolInfoEx)
    Friend Sub New()
        TolList = New SortedList(Of String, SEDimTolInfoEx)
    End Sub
    Friend Sub Add(ByRef TolInfo As SEDimTolInfoEx)
        If TolInfo IsNot Nothing Then

            With TolInfo
                Dim key As String = ""
                ' Scaled by 1000 and padded to ten integer digits and four decimals so that the
                ' keys sort like the numbers; 0.025 becomes 0000000025.0000.
                Dim value As Single = CSng(.Value * 1000)

                If .HasTolerance Then
                    key = Format(value, "0000000000.0000") & ":" & .StyleName & ":" & .UpperTolString & ":" & .LowerTolString
                ElseIf .HasClass Then
                    key = Format(value, "0000000000.0000") & ":" & .StyleName & ":" & .Class
                End If
                If Not TolList.ContainsKey(key) Then
                    TolList.Add(key, TolInfo)
                Else
                    ' A duplicate is reported back through ByRef by setting the caller's variable
                    ' to Nothing.
                    TolInfo = Nothing
                End If

            End With
        End If
    End Sub
End Class

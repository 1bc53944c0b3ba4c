Namespace VALRETIA.Framework.Math

    ''' <summary>
    ''' Comparisons of doubles with a tolerance, as the geometry code of the tools uses them.
    ''' </summary>
    Public NotInheritable Class MathExt

        Private Sub New()
        End Sub

        ''' <summary>True when a and b differ by no more than Tolerance (0 means exactly equal).</summary>
        Public Shared Function EqualWithTolerance(ByVal a As Double, ByVal b As Double, ByVal Tolerance As Double) As Boolean
            Return System.Math.Abs(a - b) <= System.Math.Abs(Tolerance)
        End Function

        ''' <summary>True when Value lies between Min and Max, each bound widened by Tolerance.</summary>
        Public Shared Function IsInIntervall(ByVal Value As Double, ByVal Min As Double, ByVal Max As Double, ByVal Tolerance As Double) As Boolean
            Return Value >= Min - System.Math.Abs(Tolerance) AndAlso Value <= Max + System.Math.Abs(Tolerance)
        End Function

    End Class

End Namespace

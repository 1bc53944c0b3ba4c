Namespace VALRETIA.Framework.Geometry

    ''' <summary>
    ''' Common ground of the 2D geometry classes: the tolerance every comparison of coordinates uses.
    ''' It is shared state; callers set it around a test and put it back.
    ''' </summary>
    Public MustInherit Class GeometryBase

        Private Shared _CompTolerance As Double = 0.000001

        Public Shared Property CompTolerance As Double
            Get
                Return _CompTolerance
            End Get
            Set(ByVal value As Double)
                _CompTolerance = value
            End Set
        End Property

    End Class

End Namespace

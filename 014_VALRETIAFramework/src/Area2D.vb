Namespace VALRETIA.Framework.Geometry

    ''' <summary>
    ''' An axis-aligned bounding box that grows with each point or area added. A new box holds no
    ''' point and is not valid until the first one is added. The tests between boxes use
    ''' GeometryBase.CompTolerance: edges that touch or overlap by no more than it count as apart.
    ''' </summary>
    Public Class Area2D
        Inherits GeometryBase

        Private _valid As Boolean
        Private _xmin, _ymin, _xmax, _ymax As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal a As Area2D)
            AddArea(a)
        End Sub

        Public Sub New(ByVal xmin As Double, ByVal ymin As Double, ByVal xmax As Double, ByVal ymax As Double)
            AddPoint(xmin, ymin)
            AddPoint(xmax, ymax)
        End Sub

        Public ReadOnly Property IsValidArea As Boolean
            Get
                Return _valid
            End Get
        End Property

        Public ReadOnly Property XMin As Double
            Get
                Return _xmin
            End Get
        End Property

        Public ReadOnly Property YMin As Double
            Get
                Return _ymin
            End Get
        End Property

        Public ReadOnly Property XMax As Double
            Get
                Return _xmax
            End Get
        End Property

        Public ReadOnly Property YMax As Double
            Get
                Return _ymax
            End Get
        End Property

        Public ReadOnly Property Width As Double
            Get
                Return _xmax - _xmin
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return _ymax - _ymin
            End Get
        End Property

        Public ReadOnly Property Area As Double
            Get
                Return Width * Height
            End Get
        End Property

        Public Sub AddPoint(ByVal x As Double, ByVal y As Double)
            If Not _valid Then
                _xmin = x : _xmax = x : _ymin = y : _ymax = y
                _valid = True
            Else
                _xmin = System.Math.Min(_xmin, x)
                _xmax = System.Math.Max(_xmax, x)
                _ymin = System.Math.Min(_ymin, y)
                _ymax = System.Math.Max(_ymax, y)
            End If
        End Sub

        ''' <summary>Grows the box to hold a; an invalid area adds nothing.</summary>
        Public Sub AddArea(ByVal a As Area2D)
            If a Is Nothing OrElse Not a.IsValidArea Then Return
            AddPoint(a.XMin, a.YMin)
            AddPoint(a.XMax, a.YMax)
        End Sub

        Public Sub Move(ByVal dx As Double, ByVal dy As Double)
            _xmin += dx : _xmax += dx
            _ymin += dy : _ymax += dy
        End Sub

        ''' <summary>True when a lies wholly inside this box (its edges may stick out by CompTolerance).</summary>
        Public Function IsAreaInside(ByVal a As Area2D) As Boolean
            Dim t As Double = CompTolerance
            Return _valid AndAlso a.IsValidArea AndAlso
                a.XMin >= _xmin - t AndAlso a.XMax <= _xmax + t AndAlso a.YMin >= _ymin - t AndAlso a.YMax <= _ymax + t
        End Function

        ''' <summary>True when a and this box do not overlap by more than CompTolerance.</summary>
        Public Function IsAreaOutside(ByVal a As Area2D) As Boolean
            Dim t As Double = CompTolerance
            Return a.XMin >= _xmax - t OrElse a.XMax <= _xmin + t OrElse a.YMin >= _ymax - t OrElse a.YMax <= _ymin + t
        End Function

        Public Function AreaIntersects(ByVal a As Area2D) As Boolean
            Return _valid AndAlso a.IsValidArea AndAlso Not IsAreaOutside(a)
        End Function

    End Class

End Namespace

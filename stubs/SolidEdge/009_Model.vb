' Stand-in: coordinate systems of Solid Edge's Part interop, occurrences and 3D relations of its Assembly
' interop, and the edges, faces and curves of its Geometry interop, as the helper library 009 calls them.
' Not Solid Edge; no COM. A coordinate system is an origin with three axes (edges) and three planes (faces);
' AddByGeometry places one at the centre of a circular edge, the relations are recorded in Relations3d.
Namespace SolidEdgeGeometry_VALRETIA

    Public Enum GNTTypePropertyConstants
        igLineType = 1
        igCircleType = 2
        igPlaneType = 3
        igCylinderType = 4
        igTorusType = 5
    End Enum

    ''' <summary>A curve or surface of the geometry: its kind, a point (centre or origin) and a direction.</summary>
    Public Class GeometryObject
        Public Sub New(ByVal Type As GNTTypePropertyConstants, ByVal Point As Double(), ByVal Direction As Double(), Optional ByVal Radius As Double = 0)
            Me.Type = Type
            Me.Point = Point
            Me.Direction = Direction
            Me.Radius = Radius
        End Sub

        Public ReadOnly Property Type As GNTTypePropertyConstants
        Public ReadOnly Property Point As Double()
        Public ReadOnly Property Direction As Double()
        Public ReadOnly Property Radius As Double
    End Class

    Public Class Circle
        Inherits GeometryObject

        Public Sub New(ByVal Center As Double(), ByVal Axis As Double(), ByVal Radius As Double)
            MyBase.New(GNTTypePropertyConstants.igCircleType, Center, Axis, Radius)
        End Sub

        Public Sub GetCircleData(ByRef Center As Array, ByRef Axis As Array, ByRef Radius As Double)
            Center = CType(Point.Clone(), Double())
            Axis = CType(Direction.Clone(), Double())
            Radius = Me.Radius
        End Sub
    End Class

    ''' <summary>A face; a planar face spans U and V (unit vectors) from its origin over the parameter range 0..1.</summary>
    Public Class Face
        Public Sub New(ByVal Geometry As Object, Optional ByVal U As Double() = Nothing, Optional ByVal V As Double() = Nothing)
            Me.Geometry = Geometry
            Me.U = U
            Me.V = V
        End Sub

        Public ReadOnly Property Geometry As Object
        Public ReadOnly Property U As Double()
        Public ReadOnly Property V As Double()

        Public Sub GetParamRange(ByRef MinParam As Array, ByRef MaxParam As Array)
            MinParam = New Double() {0, 0}
            MaxParam = New Double() {1, 1}
        End Sub

        ''' <summary>Points (x,y,z each) at NumParams (u,v) pairs.</summary>
        Public Sub GetPointAtParam(ByVal NumParams As Integer, ByRef Params As Array, ByRef Points As Array)
            Dim o As Double() = CType(Geometry, GeometryObject).Point
            Dim pts(NumParams * 3 - 1) As Double
            For n As Integer = 0 To NumParams - 1
                Dim u As Double = CDbl(Params.GetValue(2 * n)), v As Double = CDbl(Params.GetValue(2 * n + 1))
                For k As Integer = 0 To 2
                    pts(3 * n + k) = o(k) + u * Me.U(k) + v * Me.V(k)
                Next
            Next
            Points = pts
        End Sub
    End Class

    ''' <summary>An edge: its curve and the faces it bounds.</summary>
    Public Class Edge
        Private _faces As Face()

        Public Sub New(ByVal Geometry As GeometryObject, ParamArray Faces As Face())
            Me.Geometry = Geometry
            _faces = Faces
        End Sub

        Public ReadOnly Property Geometry As Object

        Public ReadOnly Property Type As GNTTypePropertyConstants
            Get
                Return CType(Geometry, GeometryObject).Type
            End Get
        End Property

        Public Sub GetFaces(ByRef NumFaces As Integer, ByRef Faces As Array)
            NumFaces = _faces.Length
            Faces = CType(_faces.Clone(), Face())
        End Sub
    End Class

End Namespace

Namespace SolidEdgePart_VALRETIA

    Public Enum CoordinateSystemFeatureConstants
        seCoordinateSystemOrgFeaturePoint = 1
        seCoordinateSystemXAxisFeatureEdge = 2
        seCoordinateSystemYAxisFeatureEdge = 3
        seCoordinateSystemXYFeaturePlane = 4
        seCoordinateSystemYZFeaturePlane = 5
        seCoordinateSystemZXFeaturePlane = 6
    End Enum

    Public Enum FeaturePropertyConstants
        seFeaturePropertyCenterPoint = 1
        seFeaturePropertyUDirection = 2
    End Enum

    Public Enum ModelingModeConstants
        seModelingModeSynchronous = 1
        seModelingModeOrdered = 2
    End Enum

    ''' <summary>A coordinate system: origin, X/Y/Z axes (edges 1 to 3) and the XY (4), YZ (5) and ZX (6) planes.</summary>
    Public Class CoordinateSystem
        Private _axes(2) As SolidEdgeGeometry_VALRETIA.Edge
        Private _planes(2) As SolidEdgeGeometry_VALRETIA.Face

        Public Sub New(ByVal Name As String, ByVal Origin As Double(), ByVal XAxis As Double(), ByVal YAxis As Double())
            Me.Name = Name
            Me.Origin = Origin
            Dim z As Double() = {XAxis(1) * YAxis(2) - XAxis(2) * YAxis(1), XAxis(2) * YAxis(0) - XAxis(0) * YAxis(2), XAxis(0) * YAxis(1) - XAxis(1) * YAxis(0)}
            Dim dirs As Double()() = {XAxis, YAxis, z}
            For i As Integer = 0 To 2
                _axes(i) = New SolidEdgeGeometry_VALRETIA.Edge(New SolidEdgeGeometry_VALRETIA.GeometryObject(SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants.igLineType, Origin, dirs(i)))
            Next
            ' XY has the normal Z, YZ the normal X, ZX the normal Y.
            _planes(0) = New SolidEdgeGeometry_VALRETIA.Face(New SolidEdgeGeometry_VALRETIA.GeometryObject(SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants.igPlaneType, Origin, z), XAxis, YAxis)
            _planes(1) = New SolidEdgeGeometry_VALRETIA.Face(New SolidEdgeGeometry_VALRETIA.GeometryObject(SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants.igPlaneType, Origin, XAxis), YAxis, z)
            _planes(2) = New SolidEdgeGeometry_VALRETIA.Face(New SolidEdgeGeometry_VALRETIA.GeometryObject(SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants.igPlaneType, Origin, YAxis), z, XAxis)
        End Sub

        Public Property Name As String
        Public ReadOnly Property Origin As Double()

        ''' <summary>1 = X, 2 = Y, 3 = Z.</summary>
        Public Function Axis(ByVal Index As Integer) As Object
            Return _axes(Index - 1)
        End Function

        Public Function Plane(ByVal Index As CoordinateSystemFeatureConstants) As Object
            Return _planes(Index - CoordinateSystemFeatureConstants.seCoordinateSystemXYFeaturePlane)
        End Function
    End Class

    Public Class CoordinateSystems
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of CoordinateSystem)

        ''' <summary>
        ''' Places a coordinate system at the key point of KeyPointObject (the centre of a circular edge for
        ''' igArcCenter); Z is the circle's axis, X the axis' perpendicular in the XY plane of the part.
        ''' </summary>
        Public Function AddByGeometry(ByVal OriginMode As CoordinateSystemFeatureConstants, ByVal OriginGeometry As Object, ByVal OriginProperty As FeaturePropertyConstants,
                                      ByVal AxisMode As CoordinateSystemFeatureConstants, ByVal AxisGeometry As Object, ByVal AxisProperty As FeaturePropertyConstants,
                                      ByVal KeyPointObject As Object, ByVal KeyPointType As SolidEdgeFramework_VALRETIA.KeyPointType,
                                      ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As CoordinateSystem
            Dim g As SolidEdgeGeometry_VALRETIA.GeometryObject = CType(CType(KeyPointObject, SolidEdgeGeometry_VALRETIA.Edge).Geometry, SolidEdgeGeometry_VALRETIA.GeometryObject)
            Dim zAxis As Double() = g.Direction
            Dim xAxis As Double() = If(Math.Abs(zAxis(2)) < 0.999, New Double() {-zAxis(1), zAxis(0), 0}, New Double() {1, 0, 0})
            Dim n As Double = Math.Sqrt(xAxis(0) ^ 2 + xAxis(1) ^ 2 + xAxis(2) ^ 2)
            xAxis = {xAxis(0) / n, xAxis(1) / n, xAxis(2) / n}
            Dim yAxis As Double() = {zAxis(1) * xAxis(2) - zAxis(2) * xAxis(1), zAxis(2) * xAxis(0) - zAxis(0) * xAxis(2), zAxis(0) * xAxis(1) - zAxis(1) * xAxis(0)}
            Dim cs As New CoordinateSystem("Coordinate System " & (Count + 1), {g.Point(0) + X, g.Point(1) + Y, g.Point(2) + Z}, xAxis, yAxis)
            Add(cs)
            Return cs
        End Function
    End Class

    Partial Public Class PartDocument
        Public ReadOnly Property CoordinateSystems As New CoordinateSystems
        Public Property ModelingMode As ModelingModeConstants = ModelingModeConstants.seModelingModeOrdered
    End Class

End Namespace

Namespace SolidEdgeAssembly_VALRETIA

    Public Class Occurrence
        Public Property Subassembly As Boolean
        Public Property OccurrenceDocument As Object
        ''' <summary>Set True to activate the occurrence (load its geometry).</summary>
        Public Property Activate As Boolean
    End Class

    ''' <summary>An entity (face, edge) of a part as seen through one occurrence of the assembly.</summary>
    Public Class Reference
        Public Sub New(ByVal Occurrence As Occurrence, ByVal Entity As Object)
            Me.Occurrence = Occurrence
            Me.Entity = Entity
        End Sub

        Public ReadOnly Property Occurrence As Occurrence
        Public ReadOnly Property Entity As Object
    End Class

    ''' <summary>A 3D relation: its kind ("Planar", "Axial", "Angular") and the references it binds.</summary>
    Public Class Relation3d
        Public Property Kind As String
        Public Property Reference1 As Object
        Public Property Reference2 As Object
        Public Property NormalsAligned As Boolean
    End Class

    Public Class AngularRelation3d
        Inherits Relation3d
        Public Property Reference3 As Object
        Public Property Reference4 As Object
        ''' <summary>Radians.</summary>
        Public Property Angle As Double
    End Class

    Public Class Relations3d
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of Relation3d)

        Public Function AddPlanar(ByVal Reference1 As Object, ByVal Reference2 As Object, ByVal NormalsAligned As Boolean, ByVal ConstrainingPoint1 As Array, ByVal ConstrainingPoint2 As Array) As Relation3d
            Dim r As New Relation3d With {.Kind = "Planar", .Reference1 = Reference1, .Reference2 = Reference2, .NormalsAligned = NormalsAligned}
            Add(r)
            Return r
        End Function

        Public Function AddAxial(ByVal Reference1 As Object, ByVal Reference2 As Object, ByVal NormalsAligned As Boolean) As Relation3d
            Dim r As New Relation3d With {.Kind = "Axial", .Reference1 = Reference1, .Reference2 = Reference2, .NormalsAligned = NormalsAligned}
            Add(r)
            Return r
        End Function

        Public Function AddAngular(ByVal Reference1 As Object, ByVal Reference2 As Object, ByVal UseDefinitionPlane As Boolean, ByVal Flip As Boolean,
                                   ByVal Reference3 As Object, ByVal Reference4 As Object, ByVal Angle As Double,
                                   ByVal Fix1 As Boolean, ByVal Fix2 As Boolean, ByVal Fix3 As Boolean) As AngularRelation3d
            Dim r As New AngularRelation3d With {.Kind = "Angular", .Reference1 = Reference1, .Reference2 = Reference2, .Reference3 = Reference3, .Reference4 = Reference4, .Angle = Angle}
            Add(r)
            Return r
        End Function
    End Class

    Partial Public Class AssemblyDocument
        Public ReadOnly Property Relations3d As New Relations3d

        Public Function CreateReference(ByVal Occurrence As Occurrence, ByVal Entity As Object) As Object
            Return New Reference(Occurrence, Entity)
        End Function
    End Class

End Namespace

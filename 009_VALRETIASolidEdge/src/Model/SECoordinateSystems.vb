' Finds, creates and links Solid Edge coordinate systems: it looks one up by name in a part or a
' part occurrence, builds one centred on a circular edge, and constrains two assembly occurrences
' so their coordinate systems coincide or share an axis at a set angle. The join methods read
' planes and axes from both coordinate systems, wrap each in an assembly reference, and add
' planar, axial or angular relations to the assembly. Every method fetches COM objects as it goes
' and hands each one to ReleaseCOM once the lookup or relation no longer needs it. A coordinate
' system returned by a lookup is not released here and is left to the caller.
#region "Imports"

Imports System.Runtime.InteropServices
Imports SolidEdgeConstants = SolidEdgeConstant_VALRETIA

#End Region

Namespace Model

Public NotInheritable Class SECoordinateSystems
  ''' <summary>
  ''' The private constructor blocks instances, since every member is Shared.
  ''' </summary>
  Private Sub New()
  End Sub

#Region "Get"
  ''' <summary>
  ''' Works only for part occurrences: it casts the occurrence's document to a part document and
  ''' delegates the name search, then releases that document while the caller keeps the coordinate
  ''' system it found.
  ''' </summary>
  Public Shared Function GetPartOccCoordSystemByName(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal CoorSystemName As String) As SolidEdgePart_VALRETIA.CoordinateSystem
    ' A subassembly's document is not a part document, so the cast below would fail; Nothing is
    ' returned instead.
    If Occ.Subassembly Then Return Nothing
    Dim oDoc = DirectCast(Occ.OccurrenceDocument, SolidEdgePart_VALRETIA.PartDocument)
    Dim oCoord As SolidEdgePart_VALRETIA.CoordinateSystem = Nothing
    oCoord = GetPartCoordSystemByName(oDoc, CoorSystemName)
    ReleaseCOM(oDoc)
    Return oCoord
  End Function

  ' Part to Pipe: returns the coordinate systems "Alignment" and "Centerline"
  Public Shared Function GetPartCoordSystemByName(ByVal Doc As SolidEdgePart_VALRETIA.PartDocument, ByVal CoorSystemName As String) As SolidEdgePart_VALRETIA.CoordinateSystem
    ' Both locals start as Nothing so the release calls after the loop are harmless when the
    ' collection was never read.
    Dim oCoorSystems As SolidEdgePart_VALRETIA.CoordinateSystems = Nothing
    Dim oCoorSystem As SolidEdgePart_VALRETIA.CoordinateSystem = Nothing
    Try
      oCoorSystems = Doc.CoordinateSystems
      ' The COM collection is 1-based; when Count is 0 the loop does not run and Nothing is
      ' returned.
      For i As Integer = 1 To oCoorSystems.Count
        oCoorSystem = oCoorSystems.Item(i)
        ' Names are compared in lower case, so a request for "ALIGNMENT" matches a system named
        ' "Alignment"; the first match in index order wins.
        If oCoorSystem.Name.ToLower = CoorSystemName.ToLower Then
          ' Only the collection is released here; the match goes back to the caller alive.
          ReleaseCOM(oCoorSystems)
          Return oCoorSystem
        End If
      Next
    Catch ex As Exception

    End Try
    ' Reached when no name matched or a call in the loop threw, since the exception is swallowed;
    ' both cases give Nothing, so callers cannot tell a missing name from a failure.
    ReleaseCOM(oCoorSystem)
    ReleaseCOM(oCoorSystems)
    Return Nothing
  End Function
#End Region

  ''' <summary>
  ''' Returns True only when the edge is a circle and AddByGeometry completes. The origin comes from
  ''' the centre point of the torus-side face, the Y axis from the other face's U direction, and the
  ''' edge is passed with the arc-centre key point.
  ''' </summary>
  Public Shared Function CreateCoordSystemAtCircle(ByRef oDoc As SolidEdgePart_VALRETIA.PartDocument, ByRef TargetEdge As SolidEdgeGeometry_VALRETIA.Edge) As Boolean
    Dim radius As Double
    Dim NumFaces As Integer
    Dim CenterCoords As Array = Array.CreateInstance(GetType(Double), 3)
    Dim AxisVector As Array = Array.CreateInstance(GetType(Double), 3)
    Dim objCoordinateSystems As SolidEdgePart_VALRETIA.CoordinateSystems
    Dim retVal As SolidEdgePart_VALRETIA.CoordinateSystem
    Dim oCircle As SolidEdgeGeometry_VALRETIA.Circle = Nothing
    Dim oFaces As Array
    ' Two slots hold the faces on either side of the edge; GetFaces fills them and sets NumFaces.
    oFaces = Array.CreateInstance(GetType(SolidEdgeGeometry_VALRETIA.Face), 2)
    Dim Face1 As SolidEdgeGeometry_VALRETIA.Face = Nothing
    Dim Face2 As SolidEdgeGeometry_VALRETIA.Face = Nothing
    Dim Face3 As SolidEdgeGeometry_VALRETIA.Face
    Dim Face4 As SolidEdgeGeometry_VALRETIA.Face
    Dim tangentialFace As Object = Nothing
    objCoordinateSystems = Nothing
    retVal = Nothing
    ' The geometry type is read late-bound through reflection, because Type is read from the COM
    ' edge object and not through a typed call.
    Dim type As SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants = CType(TargetEdge.GetType().InvokeMember("Type", System.Reflection.BindingFlags.GetProperty, Nothing, TargetEdge, Nothing), SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants)
    If type = SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants.igCircleType Then
      Try
        oCircle = CType(TargetEdge.Geometry, SolidEdgeGeometry_VALRETIA.Circle)
        oCircle.GetCircleData(CenterCoords, AxisVector, radius)
        ' The code expects two faces and reads both slots; with only one face, the second slot
        ' stays empty and the later cast or property read throws, giving False.
        TargetEdge.GetFaces(NumFaces, oFaces)
        Face1 = CType(oFaces.GetValue(0), SolidEdgeGeometry_VALRETIA.Face)
        Face2 = CType(oFaces.GetValue(1), SolidEdgeGeometry_VALRETIA.Face)
        tangentialFace = Face1.Geometry
        type = CType(tangentialFace.GetType().InvokeMember("Type", System.Reflection.BindingFlags.GetProperty, Nothing, tangentialFace, Nothing), SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants)
        ' Whichever face is a torus becomes Face3, the origin source; if Face1 is not a torus,
        ' Face2 takes that role without being checked.
        If type = SolidEdgeGeometry_VALRETIA.GNTTypePropertyConstants.igTorusType Then
          Face3 = Face1
          Face4 = Face2
        Else
          Face3 = Face2
          Face4 = Face1
        End If
        objCoordinateSystems = oDoc.CoordinateSystems
        ' A synchronous part is switched to ordered mode before the feature is added, and the
        ' switch is not undone, so the document stays ordered afterwards.
        If oDoc.ModelingMode = SolidEdgePart_VALRETIA.ModelingModeConstants.seModelingModeSynchronous Then
          oDoc.ModelingMode = SolidEdgePart_VALRETIA.ModelingModeConstants.seModelingModeOrdered
        End If
        retVal = objCoordinateSystems.AddByGeometry(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemOrgFeaturePoint, Face3, SolidEdgePart_VALRETIA.FeaturePropertyConstants.seFeaturePropertyCenterPoint, SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemYAxisFeatureEdge, Face4, SolidEdgePart_VALRETIA.FeaturePropertyConstants.seFeaturePropertyUDirection, TargetEdge, SolidEdgeFramework_VALRETIA.KeyPointType.igArcCenter, 0, 0, 0)
        ' Finally still runs before this True reaches the caller.
        Return True
      Catch ex As Exception
        Return False
      Finally
        ' Face3 and Face4 are aliases of Face1 and Face2, so releasing those two covers all four
        ' variables.
        ReleaseCOM(retVal)
        ReleaseCOM(objCoordinateSystems)
        ReleaseCOM(Face1)
        ReleaseCOM(Face2)
        ReleaseCOM(oCircle)
      End Try
    End If
    ' Any edge whose type is not a circle ends here.
    Return False
  End Function

#Region "Join"
  ''' <summary>
  ''' Adds three planar relations between matching plane pairs of the two coordinate systems, in the
  ''' order XY, YZ and ZX. Each pair gets a selection point at the parametric middle of each face.
  ''' The occurrences stay activated after the call.
  ''' </summary>
  Public Shared Sub JoinCoordSystems(ByVal oDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument, ByVal Occurrence1 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord1 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal Occurrence2 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord2 As SolidEdgePart_VALRETIA.CoordinateSystem)
    Dim oFaceSrc As SolidEdgeGeometry_VALRETIA.Face
    Dim oFaceDest As SolidEdgeGeometry_VALRETIA.Face
    Dim oRef1 As Object
    Dim oRef2 As Object
    Dim oParamRanges As Array = Array.CreateInstance(GetType(Double), 2)
    Dim oMaxParams As Array = Array.CreateInstance(GetType(Double), 2)
    Dim oParams As Array = Array.CreateInstance(GetType(Double), 4)
    Dim oPoint As Array = Array.CreateInstance(GetType(Double), 6)
    Dim oPoint2 As Array = Array.CreateInstance(GetType(Double), 6)

    ' Both occurrences are activated before any of their coordinate-system geometry is read.
    Occurrence1.Activate = True
    Occurrence2.Activate = True

    ' A failed XY plane fetch is tried once more in Catch; a second failure propagates. The
    ' destination plane is fetched in Finally, so it runs on either path.
    Try
      oFaceSrc = CType(Coord1.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemXYFeaturePlane), SolidEdgeGeometry_VALRETIA.Face)
    Catch ex As Exception
      oFaceSrc = CType(Coord1.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemXYFeaturePlane), SolidEdgeGeometry_VALRETIA.Face)
    Finally
      oFaceDest = CType(Coord2.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemXYFeaturePlane), SolidEdgeGeometry_VALRETIA.Face)
    End Try

    oFaceSrc.GetParamRange(oParamRanges, oMaxParams)


    ' Each parameter becomes the midpoint of its range: if the first array holds (0, -2) and the
    ' second (10, 2), oParams starts (5, 0). Only the first two of the four slots are set.
    For i As Integer = 0 To 1
      oParams.SetValue((CType(oParamRanges.GetValue(i), Double) + CType(oMaxParams.GetValue(i), Double)) / 2, i)
    Next

    ' The point at the face's parametric middle is passed to AddPlanar as the selection point for
    ' that face.
    oFaceSrc.GetPointAtParam(1, oParams, oPoint)
    oRef1 = oDoc.CreateReference(Occurrence1, oFaceSrc)
    oFaceDest.GetParamRange(oParamRanges, oMaxParams)

    For i As Integer = 0 To 1
      oParams.SetValue((CType(oParamRanges.GetValue(i), Double) + CType(oMaxParams.GetValue(i), Double)) / 2, i)
    Next

    oFaceDest.GetPointAtParam(1, oParams, oPoint2)
    oRef2 = oDoc.CreateReference(Occurrence2, oFaceDest)

    ' The point and parameter arrays are reused for every pair, so each AddPlanar call gets
    ' freshly computed points.
    oDoc.Relations3d.AddPlanar(oRef1, oRef2, False, oPoint, oPoint2)

    ReleaseCOM(oFaceSrc)
    ReleaseCOM(oFaceDest)
    ReleaseCOM(oRef1)
    ReleaseCOM(oRef2)

    ' The second pair, YZ, repeats the same midpoint and reference steps.
    oFaceSrc = CType(Coord1.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemYZFeaturePlane), SolidEdgeGeometry_VALRETIA.Face)
    oFaceDest = CType(Coord2.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemYZFeaturePlane), SolidEdgeGeometry_VALRETIA.Face)

    oFaceSrc.GetParamRange(oParamRanges, oMaxParams)

    For i As Integer = 0 To 1
      oParams.SetValue((CType(oParamRanges.GetValue(i), Double) + CType(oMaxParams.GetValue(i), Double)) / 2, i)
    Next

    oFaceSrc.GetPointAtParam(1, oParams, oPoint)
    oRef1 = oDoc.CreateReference(Occurrence1, oFaceSrc)
    oFaceDest.GetParamRange(oParamRanges, oMaxParams)

    For i As Integer = 0 To 1
      oParams.SetValue((CType(oParamRanges.GetValue(i), Double) + CType(oMaxParams.GetValue(i), Double)) / 2, i)
    Next

    oFaceDest.GetPointAtParam(1, oParams, oPoint2)
    oRef2 = oDoc.CreateReference(Occurrence2, oFaceDest)

    oDoc.Relations3d.AddPlanar(oRef1, oRef2, False, oPoint, oPoint2)

    ReleaseCOM(oFaceSrc)
    ReleaseCOM(oFaceDest)
    ReleaseCOM(oRef1)
    ReleaseCOM(oRef2)

    ' The third pair is ZX; after this call all three plane pairs are tied.
    oFaceSrc = CType(Coord1.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemZXFeaturePlane), SolidEdgeGeometry_VALRETIA.Face)
    oFaceDest = CType(Coord2.Plane(SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemZXFeaturePlane), SolidEdgeGeometry_VALRETIA.Face)

    oFaceSrc.GetParamRange(oParamRanges, oMaxParams)

    For i As Integer = 0 To 1
      oParams.SetValue((CType(oParamRanges.GetValue(i), Double) + CType(oMaxParams.GetValue(i), Double)) / 2, i)
    Next

    oFaceSrc.GetPointAtParam(1, oParams, oPoint)
    oRef1 = oDoc.CreateReference(Occurrence1, oFaceSrc)
    oFaceDest.GetParamRange(oParamRanges, oMaxParams)

    For i As Integer = 0 To 1
      oParams.SetValue((CType(oParamRanges.GetValue(i), Double) + CType(oMaxParams.GetValue(i), Double)) / 2, i)
    Next

    oFaceDest.GetPointAtParam(1, oParams, oPoint2)
    oRef2 = oDoc.CreateReference(Occurrence2, oFaceDest)

    oDoc.Relations3d.AddPlanar(oRef1, oRef2, False, oPoint, oPoint2)

    ReleaseCOM(oFaceSrc)
    ReleaseCOM(oFaceDest)
    ReleaseCOM(oRef1)
    ReleaseCOM(oRef2)
  End Sub

  ''' <summary>
  ''' Fixes the axis to 1 and takes the angle in degrees.
  ''' </summary>
  Public Shared Sub JoinCoordSystemsByXAxisAndAngle(ByVal oDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument, ByVal Occurrence1 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord1 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal Occurrence2 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord2 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal RotAngle As Double)
    JoinCoordSystemsByAxisAndAngle(oDoc, Occurrence1, Coord1, Occurrence2, Coord2, 1, RotAngle)
  End Sub
  ''' <summary>
  ''' Adds three relations: planar between the planes chosen for Axis, axial between the two Axis
  ''' edges, and angular between a second plane pair. Axis 1 maps to YZ and 4, 2 to ZX and 5, and 3
  ''' to XY and 6. Any other value leaves NormalPlane and PlaneToCheck at zero.
  ''' </summary>
  Public Shared Sub JoinCoordSystemsByAxisAndAngle(ByVal oDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument, ByVal Occurrence1 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord1 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal Occurrence2 As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Coord2 As SolidEdgePart_VALRETIA.CoordinateSystem, ByVal Axis As Integer, ByVal RotAngle As Double)
    Dim i As Integer
    Dim NormalPlane As SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants
    Dim PlaneToCheck As Integer
    Dim oFaceSrc As SolidEdgeGeometry_VALRETIA.Face
    Dim oFaceDest As SolidEdgeGeometry_VALRETIA.Face
    Dim PlaneSrc As SolidEdgeGeometry_VALRETIA.Face
    Dim PlaneDest As SolidEdgeGeometry_VALRETIA.Face
    Dim oRef1 As Object
    Dim oRef2 As Object
    Dim oRef3 As Object
    Dim oRef4 As Object
    Dim oAngular As SolidEdgeAssembly_VALRETIA.AngularRelation3d
    Dim oParamRanges As Array = Array.CreateInstance(GetType(Double), 2)
    Dim oMaxParams As Array = Array.CreateInstance(GetType(Double), 2)
    Dim oParams As Array = Array.CreateInstance(GetType(Double), 4)
    Dim oPoint As Array = Array.CreateInstance(GetType(Double), 6)
    Dim oPoint2 As Array = Array.CreateInstance(GetType(Double), 6)

    Select Case Axis
      Case 1
        NormalPlane = SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemYZFeaturePlane
        PlaneToCheck = 4
      Case 2
        NormalPlane = SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemZXFeaturePlane
        PlaneToCheck = 5
      Case 3
        NormalPlane = SolidEdgePart_VALRETIA.CoordinateSystemFeatureConstants.seCoordinateSystemXYFeaturePlane
        PlaneToCheck = 6
    End Select

    ' The plane numbers in PlaneToCheck are passed straight to Coord.Plane in the angular step
    ' below.
    Dim oAxisEntitySrc As Object = CType(Coord1.Axis(Axis), SolidEdgeGeometry_VALRETIA.Edge)
    oFaceSrc = CType(Coord1.Plane(NormalPlane), SolidEdgeGeometry_VALRETIA.Face)
    Dim oAxisEntityDest As Object = CType(Coord1.Axis(Axis), SolidEdgeGeometry_VALRETIA.Edge)
    oFaceDest = CType(Coord2.Plane(NormalPlane), SolidEdgeGeometry_VALRETIA.Face)
    oFaceSrc = CType(Coord1.Plane(NormalPlane), SolidEdgeGeometry_VALRETIA.Face)
    oFaceDest = CType(Coord2.Plane(NormalPlane), SolidEdgeGeometry_VALRETIA.Face)

    oFaceSrc.GetParamRange(oParamRanges, oMaxParams)

    ' The same midpoint rule as JoinCoordSystems gives the selection point on each normal plane.
    For i = 0 To 1
      oParams.SetValue((CType(oParamRanges.GetValue(i), Double) + CType(oMaxParams.GetValue(i), Double)) / 2, i)
    Next

    oFaceSrc.GetPointAtParam(1, oParams, oPoint)
    oRef1 = oDoc.CreateReference(Occurrence1, oFaceSrc)
    oFaceDest.GetParamRange(oParamRanges, oMaxParams)

    For i = 0 To 1
      oParams.SetValue((CType(oParamRanges.GetValue(i), Double) + CType(oMaxParams.GetValue(i), Double)) / 2, i)
    Next

    oFaceDest.GetPointAtParam(1, oParams, oPoint2)
    oRef2 = oDoc.CreateReference(Occurrence2, oFaceDest)

    ' This planar call passes True where JoinCoordSystems passes False.
    oDoc.Relations3d.AddPlanar(oRef1, oRef2, True, oPoint, oPoint2)
    ReleaseCOM(oFaceSrc)
    ReleaseCOM(oFaceDest)
    ReleaseCOM(oRef1)
    ReleaseCOM(oRef2)

    ' The axis objects are read again from each coordinate system just before the axial relation
    ' is built from them.
    oAxisEntitySrc = Coord1.Axis(Axis)
    oAxisEntityDest = Coord2.Axis(Axis)

    oRef1 = oDoc.CreateReference(Occurrence1, oAxisEntitySrc)
    oRef2 = oDoc.CreateReference(Occurrence2, oAxisEntityDest)

    ' The axial relation lines up the two chosen axes.
    oDoc.Relations3d.AddAxial(oRef1, oRef2, False)

    ReleaseCOM(oAxisEntitySrc)
    ReleaseCOM(oAxisEntityDest)
    ReleaseCOM(oRef1)
    ReleaseCOM(oRef2)

    oFaceSrc = CType(Coord1.Plane(PlaneToCheck), SolidEdgeGeometry_VALRETIA.Face)
    oFaceDest = CType(Coord2.Plane(PlaneToCheck), SolidEdgeGeometry_VALRETIA.Face)
    PlaneSrc = CType(Coord1.Plane(NormalPlane), SolidEdgeGeometry_VALRETIA.Face)
    PlaneDest = CType(Coord2.Plane(NormalPlane), SolidEdgeGeometry_VALRETIA.Face)

    oRef1 = oDoc.CreateReference(Occurrence1, oFaceSrc)
    oRef2 = oDoc.CreateReference(Occurrence2, oFaceDest)
    oRef3 = oDoc.CreateReference(Occurrence1, PlaneSrc)
    oRef4 = oDoc.CreateReference(Occurrence2, PlaneDest)
    ' The angle is measured between the PlaneToCheck planes. The NormalPlane planes are passed as the
    ' reference planes.
    oAngular = oDoc.Relations3d.AddAngular(oRef1, oRef2, True, False, oRef3, oRef4, 0, False, False, False)

    ' AddAngular is created with 0, and the angle is then set in radians: RotAngle 90 gives 90 /
    ' 180 * π ≈ 1.5708.
    oAngular.Angle = RotAngle / 180 * Math.PI

    ReleaseCOM(oFaceSrc)
    ReleaseCOM(oFaceDest)
    ReleaseCOM(PlaneSrc)
    ReleaseCOM(PlaneDest)
    ReleaseCOM(oAxisEntitySrc)
    ReleaseCOM(oAxisEntityDest)
    ReleaseCOM(oRef1)
    ReleaseCOM(oRef2)
    ReleaseCOM(oRef3)
    ReleaseCOM(oRef4)

  End Sub
#End Region

  ''' <summary>
  ''' Skips Nothing and non-COM values, so it can be called on unset variables; otherwise it
  ''' releases one runtime-callable-wrapper reference per call.
  ''' </summary>
  Private Shared Sub ReleaseCOM(ByVal comObject As Object)
    If comObject IsNot Nothing AndAlso Marshal.IsComObject(comObject) Then
      Marshal.ReleaseComObject(comObject)
    End If
  End Sub
End Class

End Namespace

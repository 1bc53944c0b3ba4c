' Lets the user pick two lines in a Solid Edge draft, highlights them, and then draws two helper
' lines from an end of each pick to the point where the two lines would meet, in a separate
' thinner line style. Each pick comes from one of three sources: a plain sheet line, a 2D line
' inside a drawing view, or a drawing-view edge reached through a reference. Module fields carry
' the state between calls: the pick mode, the selected objects, the owning view, the endpoints and
' the derived infinite lines. The expected order is InitEnvironment, StartHighlight, then
' GetSelectedObject for the start, first-line and second-line steps, then DrawTangents,
' RestoreEnvironment and ReleaseSEObjects. DrawTangents needs the endpoints and lines stored by
' both picks and the sheet captured by InitEnvironment.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Module SE_Draw

    'Zeichenmodul für die Solid Edge-Tatsächlichen Aufrufe:
    Public Enum LineMode
        ''' <summary>
        ''' Records where the first pick came from. DrawTangents uses it to choose which stored line
        ''' objects get the key-point and colinear relations, and whether the owning view must be
        ''' updated afterwards.
        ''' </summary>
        LineOnSheet = 0
        Line3DInView = 1
        Line2DInView = 2
    End Enum

    ' das Informationsfeld zur Selektierten Linie
    Public SelectedLineMode As LineMode
    ''' <summary>
    ''' Name of the style that InitLineStyle reuses, or creates as a half-width copy of the standard
    ''' style.
    ''' </summary>
    Public Const TANGENT_LINE_STYLE As String = "Rundungstangente"
    ''' <summary>
    ''' InitEnvironment tries this German name first, then the English one below, and otherwise
    ''' keeps whichever style was active.
    ''' </summary>
    Public Const STD_LINE_STYLE As String = "Sichtbar"
    Public Const STD_LINE_STYLE_ENG As String = "Visible"

    ''' <summary>
    ''' Captured by InitEnvironment. DrawTangents activates it again after drawing.
    ''' </summary>
    Public oDrawingSheet As Sheet
    ''' <summary>
    ''' Filled by reference from the application's connect highlight colour in InitEnvironment.
    ''' </summary>
    Public lHighlightColor As Integer
    Public sLineName1 As String
    Public sLineName2 As String
    ''' <summary>
    ''' Only one pair of the four line fields is used per pick mode: the Line2d pair for sheet and
    ''' 2D-in-view picks, the DVLine2d pair for view-edge picks.
    ''' </summary>
    Private oSelectedLine1 As Line2d
    Private oSelectedLine2 As Line2d
    Private oSelectedDVLine1 As DVLine2d
    Private oSelectedDVLine2 As DVLine2d
    Private oHighlight As HighlightSet
    ''' <summary>
    ''' Style that was active before the tool ran. RestoreEnvironment makes it active again.
    ''' </summary>
    Private sOldLinearStyle As String
    ''' <summary>
    ''' Base style whose width is halved for the tangent style.
    ''' </summary>
    Private sStandardLineStyle As String
    Public oSelectedView As DrawingView 'Für 3D->2D
    ''' <summary>
    ''' Endpoints read at each pick. DrawTangents uses one endpoint of each line as the free end of
    ''' the new line.
    ''' </summary>
    Private pStart1 As Point2, pStart2 As Point2, pEnd1 As Point2, pEnd2 As Point2
    ''' <summary>
    ''' Infinite lines through each pair of endpoints. DrawTangents intersects them.
    ''' </summary>
    Private Line2d_1 As Line2, Line2d_2 As Line2

    ''' <summary>
    ''' Releases both picks, then the sheet. ReleaseSELine1 also ends highlighting.
    ''' </summary>
    Public Sub ReleaseSEObjects()
        Call ReleaseSELine1()
        Call ReleaseSELine2()
        Call ReleaseCOM(oDrawingSheet)
        oDrawingSheet = Nothing
    End Sub

    ''' <summary>
    ''' Owns everything that belongs to the first pick, including the highlight and the view it
    ''' fixed. Clearing it therefore resets the view check used by the second pick.
    ''' </summary>
    Public Sub ReleaseSELine1()
        Call StopHighlight()
        Call ReleaseCOM(oSelectedLine1)
        oSelectedLine1 = Nothing
        Call ReleaseCOM(oSelectedDVLine1)
        oSelectedDVLine1 = Nothing
        Call ReleaseCOM(oSelectedView)
        oSelectedView = Nothing
    End Sub

    Public Sub ReleaseSELine2()
        Call ReleaseCOM(oSelectedLine2)
        oSelectedLine2 = Nothing
        Call ReleaseCOM(oSelectedDVLine2)
        oSelectedDVLine2 = Nothing
    End Sub

    ''' <summary>
    ''' The first block captures the document state and the current style. The second block makes a
    ''' standard style active, falling back from German to English to the previous style. Errors in
    ''' the first block are swallowed.
    ''' </summary>
    Public Sub InitEnvironment(ByRef oAppl As Application)
        Dim oDoc As DraftDocument
        oDoc = Nothing
        Dim oLineStyles As LinearStyles
        oLineStyles = Nothing
        Try
            oDoc = oAppl.ActiveDocument
            oLineStyles = oDoc.LinearStyles
            oAppl.GetGlobalParameter(ApplicationGlobalConstants.seConnectHighlightColor, lHighlightColor)
            sOldLinearStyle = oLineStyles.Active
            ' Starts out equal to the old style, so it stays valid if both standard names fail.
            sStandardLineStyle = sOldLinearStyle
            oDrawingSheet = oDoc.ActiveSheet
        Catch ex As Exception
        End Try
        Try
            sStandardLineStyle = STD_LINE_STYLE
            oLineStyles.Active = STD_LINE_STYLE
        Catch ex As Exception
            'LineStyle finden:
            Try
                oLineStyles.Active = STD_LINE_STYLE_ENG
                sStandardLineStyle = STD_LINE_STYLE_ENG
            Catch ex2 As Exception
                ' Neither standard name exists, so the style that was already active stays the
                ' base.
                oLineStyles.Active = sOldLinearStyle
                sStandardLineStyle = sOldLinearStyle
            End Try
        End Try
        Call ReleaseCOM(oLineStyles)
    End Sub

    ''' <summary>
    ''' Errors are swallowed, so a closed document leaves the styles untouched.
    ''' </summary>
    Public Sub RestoreEnvironment(ByRef oAppl As Application)
        Dim oDoc As DraftDocument
        oDoc = Nothing
        Dim oLineStyles As LinearStyles
        oLineStyles = Nothing
        Try
            oDoc = oAppl.ActiveDocument
            oLineStyles = oDoc.LinearStyles
            oLineStyles.Active = sOldLinearStyle
        Catch ex As Exception

        End Try
        Call ReleaseCOM(oLineStyles)
    End Sub

    ''' <summary>
    ''' Reuses an existing tangent style, or else adds one based on the standard style and sets its
    ''' width to half. For example, a standard width of 0.5 gives 0.25. In both cases the tangent
    ''' style then becomes active, so every line drawn afterwards uses it.
    ''' </summary>
    Public Sub InitLineStyle(ByRef oDoc As DraftDocument)
        Dim oLineStyles As LinearStyles = Nothing
        Dim oLineStyle As LinearStyle
        oLineStyle = Nothing
        Dim dWidth As Object

        Try
            oLineStyles = oDoc.LinearStyles
            If ContainsLineStyle(oLineStyles, TANGENT_LINE_STYLE) Then
                oLineStyle = oLineStyles.Item(TANGENT_LINE_STYLE)
            Else
                Try
                    'LineStyle finden:
                    oLineStyle = oLineStyles.Item(sStandardLineStyle)
                    oLineStyles.Add(TANGENT_LINE_STYLE, sStandardLineStyle)
                    ' The width is read before the base style object is released, and is applied
                    ' to the freshly fetched new style.
                    dWidth = oLineStyle.Width
                    Call ReleaseCOM(oLineStyle)
                    oLineStyle = oLineStyles.Item(TANGENT_LINE_STYLE)
                    oLineStyle.Width = dWidth / 2
                Catch ex As Exception
                End Try
            End If
            oLineStyles.Active = TANGENT_LINE_STYLE
        Catch ex As Exception
        End Try
        Call ReleaseCOM(oLineStyle)
        Call ReleaseCOM(oLineStyles)

    End Sub

    ''' <summary>
    ''' Scans the style collection with 1-based indices and compares names exactly. An empty
    ''' collection returns False.
    ''' </summary>
    Private Function ContainsLineStyle(ByVal ThisLineStyles As LinearStyles, ByVal StyleName As String) As Boolean
        Dim i As Integer
        For i = 1 To ThisLineStyles.Count
            If ThisLineStyles.Item(i).Name = StyleName Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reads the late-bound Type property of the picked object and dispatches to one of three save
    ''' routines. Unmatched types and any exception yield False. The start step first releases every
    ''' earlier selection.
    ''' </summary>
    Public Function GetSelectedObject(ByRef oObject As Object, ByVal CmdStep As RndTan.CommandStep) As Boolean
        GetSelectedObject = False
        If CmdStep = RndTan.CommandStep.STEP_START Then
            Call ReleaseSEObjects()
        End If
        Try
            Dim oRes As ObjectType = oObject.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, oObject, Nothing)
            Select Case oRes
                Case ObjectType.igLine2d
                    GetSelectedObject = SaveAndHighlightLine(oObject, CmdStep)
                Case ObjectType.igReference3d
                    ' For a reference, the parent must be a drawing view. The sheet section of
                    ' that view decides whether the pick is a 2D view line or a view edge.
                    Dim oRef As Reference = oObject
                    If GetSEObjectType(oRef.Parent) = ObjectType.igDrawingView Then
                        Dim oDView As DrawingView = oRef.Parent
                        Select Case DirectCast(oDView.Sheet, Sheet).SectionType
                            Case SheetSectionTypeConstants.igSheetSectionModelSpace
                                ' Reads the type of the object behind the reference, not of the
                                ' reference itself.
                                oRes = oObject.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, oObject.object, Nothing)
                                If oRes = ObjectType.igLine2d Then
                                    GetSelectedObject = SaveAndHighlight2DLine(oObject, CmdStep)
                                End If
                            Case SheetSectionTypeConstants.igSheetSectionDrawingView
                                'Referenz auf DVLine2d hat seine Tücken
                                oRes = oObject.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, oObject.object, Nothing)
                                ' The edge is accepted only when the referenced type equals this
                                ' fixed numeric code.
                                If oRes = 877758166 Then	 'ObjectType.seUnknown bzw. ObjectType.igDrawingViewDVLine2d Aus irgendeinem Grund
                                    'ist diese Typkonstante in den DIL nicht sauber definiert?
                                    GetSelectedObject = SaveAndHighlightDVLine(oObject, CmdStep)
                                End If
                        End Select
                    End If
            End Select
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Reads Type through reflection, so the call works on any COM object that exposes such a
    ''' property.
    ''' </summary>
    Private Function GetSEObjectType(ByVal ComObject As Object) As ObjectType
        Return ComObject.GetType.InvokeMember("Type", Reflection.BindingFlags.GetProperty, Nothing, ComObject, Nothing)
    End Function

    ''' <summary>
    ''' Intersects the two stored lines, rejects parallel lines and intersections that lie on either
    ''' segment, then draws one new line per pick from an endpoint to the intersection. The new
    ''' lines are joined at the intersection, pinned to the picked lines and made colinear with
    ''' them. Returns True once both lines exist.
    ''' </summary>
    Public Function DrawTangents(ByVal oDraftDoc As DraftDocument, ByVal oSheet As Sheet) As Boolean
        Dim oLns As Lines2d
        Dim oRels As Relations2d
        Dim oNewLn As Line2d = Nothing
        Dim oNewLn2 As Line2d = Nothing
        oLns = Nothing
        oRels = Nothing
        DrawTangents = False
        Call InitLineStyle(oDraftDoc)
        Dim IntersectionPoint As Point2
        ' A False result means no intersection point exists, which leads to the parallel message.
        If V2PointOfIntersectionLineLine(Line2d_1, Line2d_2, IntersectionPoint) = True Then
            Dim Par_1 As Double = V2ParameterOfPointOnLineFromPointToPoint(IntersectionPoint, pStart1, pEnd1)
            Dim Par_2 As Double = V2ParameterOfPointOnLineFromPointToPoint(IntersectionPoint, pStart2, pEnd2)
            ' Drawing continues only when both parameters are negative, meaning the intersection
            ' lies outside both segments.
            If Par_1 >= 0.0 Or Par_2 >= 0.0 Then
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgIntersectOnLine", 0), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
            Else
                oLns = oSheet.Lines2d
                ' A parameter of exactly -1.0 anchors the new line at the start point, and any
                ' other negative value anchors it at the end point. For example, -1.0 gives
                ' start-to-intersection, while -2.5 gives end-to-intersection.
                If Par_1 = -1.0 Then
                    oNewLn = oLns.AddBy2Points(pStart1.x, pStart1.y, IntersectionPoint.x, IntersectionPoint.y)
                Else
                    oNewLn = oLns.AddBy2Points(pEnd1.x, pEnd1.y, IntersectionPoint.x, IntersectionPoint.y)
                End If
                If Par_2 = -1.0 Then
                    oNewLn2 = oLns.AddBy2Points(pStart2.x, pStart2.y, IntersectionPoint.x, IntersectionPoint.y)
                Else
                    oNewLn2 = oLns.AddBy2Points(pEnd2.x, pEnd2.y, IntersectionPoint.x, IntersectionPoint.y)
                End If
                oRels = oSheet.Relations2d
                ' Key point 1, the intersection end of each new line, ties the two new lines
                ' together.
                oRels.AddKeypoint(oNewLn, 1, oNewLn2, 1)
                DrawTangents = True
                'Colinearität NICHT Prüfen!
                If Not SelectedLineMode = LineMode.LineOnSheet Then
                    'Schlüsselpunkte auf die Kanten einpassen:
                    Dim oLine1 As Object
                    Dim oLine2 As Object
                    ' A view-edge pick uses the DVLine2d pair. A 2D-in-view pick uses the Line2d
                    ' pair, which is also the pair the sheet branch uses.
                    If SelectedLineMode = LineMode.Line3DInView Then
                        oLine1 = oSelectedDVLine1
                        oLine2 = oSelectedDVLine2
                    Else
                        oLine1 = oSelectedLine1
                        oLine2 = oSelectedLine2
                    End If
                    ' The chosen key point on the picked line matches the endpoint used above: 0
                    ' for the start and 1 for the end.
                    If Par_1 = -1.0 Then
                        oRels.AddKeypoint(oNewLn, 0, oLine1, 0)
                    Else
                        oRels.AddKeypoint(oNewLn, 0, oLine1, 1)
                    End If
                    If Par_2 = -1.0 Then
                        oRels.AddKeypoint(oNewLn2, 0, oLine2, 0)
                    Else
                        oRels.AddKeypoint(oNewLn2, 0, oLine2, 1)
                    End If
                    'Kolinearität NICHT prüfen, sonst kommt Dialog!
                    oRels.AddColinear(oLine1, oNewLn)
                    oRels.AddColinear(oLine2, oNewLn2)
                    oLine1 = Nothing
                    oLine2 = Nothing
                    oSelectedView.Update() 'Nötig, sonst bleiben DVs markiert!
                Else
                    If Par_1 = -1.0 Then
                        oRels.AddKeypoint(oNewLn, 0, oSelectedLine1, 0)
                    Else
                        oRels.AddKeypoint(oNewLn, 0, oSelectedLine1, 1)
                    End If
                    If Par_2 = -1.0 Then
                        oRels.AddKeypoint(oNewLn2, 0, oSelectedLine2, 0)
                    Else
                        oRels.AddKeypoint(oNewLn2, 0, oSelectedLine2, 1)
                    End If
                    'Kolinearität NICHT prüfen, sonst kommt Dialog!
                    oRels.AddColinear(oSelectedLine1, oNewLn)
                    oRels.AddColinear(oSelectedLine2, oNewLn2)
                End If
            End If
        Else
            MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgParallel", 0), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
        End If
        ' Runs whether or not anything was drawn.
        oDrawingSheet.Activate()
        Call ReleaseCOM(oLns)
        Call ReleaseCOM(oRels)
        Call ReleaseCOM(oNewLn)
        Call ReleaseCOM(oNewLn2)
    End Function

    ''' <summary>
    ''' Creates the highlight set once, reusing the document's first set if one exists, and applies
    ''' the colour. Later calls only clear and redraw the set, so the colour is set just on
    ''' creation.
    ''' </summary>
    Public Sub StartHighlight(ByRef oAppl As Application, ByVal Color As Long)
        Dim oHighlights As HighlightSets
        Dim oDoc As SolidEdgeDocument = Nothing
        oHighlights = Nothing
        If oHighlight Is Nothing Then
            Try
                oDoc = oAppl.ActiveDocument
                oHighlights = oDoc.HighlightSets
                If oHighlights.Count = 0 Then
                    oHighlight = oHighlights.Add()
                Else
                    oHighlight = oHighlights.Item(1)
                    oHighlight.RemoveAll()
                End If
                oHighlight.Color = Color
                ReleaseCOM(oHighlights)
            Catch ex As Exception

            End Try
        Else
            oHighlight.RemoveAll()
            oHighlight.Draw()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the set from the document before releasing it. Errors from the delete are ignored.
    ''' </summary>
    Public Sub StopHighlight()
        If Not oHighlight Is Nothing Then
            Try
                oHighlight.Delete()
            Catch
            End Try
        End If
        Call ReleaseCOM(oHighlight)
        oHighlight = Nothing
    End Sub

    ''' <summary>
    ''' Both branches add the object the same way. Passing Nothing clears and redraws the set
    ''' instead.
    ''' </summary>
    Public Sub Do2DHighlight(ByRef oObject As Object, ByVal IsInView As Boolean)
        If Not oObject Is Nothing Then
            If IsInView = True Then
                oHighlight.AddItem(oObject)
            Else
                oHighlight.AddItem(oObject)
            End If
            oHighlight.Draw()
        Else
            Try
                oHighlight.RemoveAll()
                oHighlight.Draw()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' On the first step, stores the view, the edge, its endpoints and its infinite line, and
    ''' highlights the reference. On the second step, a first pick of a sheet line or a different
    ''' view, compared by name, shows a message and returns False. Otherwise the second edge is
    ''' stored without being highlighted.
    ''' </summary>
    Private Function SaveAndHighlightDVLine(ByRef oLineRef As Reference, ByVal CmdStep As RndTan.CommandStep) As Boolean
        Dim oParentView As DrawingView = Nothing
        SaveAndHighlightDVLine = False
        If CmdStep = RndTan.CommandStep.STEP_FIRST_LINE Then
            SelectedLineMode = LineMode.Line3DInView
            oSelectedView = oLineRef.ImmediateParent
            oSelectedDVLine1 = oLineRef.Object
            sLineName1 = oSelectedDVLine1.Name
            Call Do2DHighlight(oLineRef, True)
            SaveAndHighlightDVLine = True
            oSelectedDVLine1.GetStartPoint(pStart1.x, pStart1.y)
            oSelectedDVLine1.GetEndPoint(pEnd1.x, pEnd1.y)
            Line2d_1 = V2LineThroughTwoPoints(pStart1, pEnd1)
        ElseIf CmdStep = RndTan.CommandStep.STEP_SECOND_LINE Then
            If SelectedLineMode = LineMode.LineOnSheet Then
                'Nicht erlaubt
                'Nur nötig wenn alleine DVLine.Object als DVLine3d detektiert wird!
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgNoViewAllowed", 0), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
            Else
                oParentView = oLineRef.ImmediateParent
                ' Both lines must lie in the same view, because the relations and the view update
                ' in DrawTangents refer to that single view.
                If Not oParentView.Name = oSelectedView.Name Then
                    MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgWrongView", 0), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
                Else
                    oSelectedDVLine2 = oLineRef.Object
                    sLineName2 = oSelectedDVLine2.Name
                    SaveAndHighlightDVLine = True
                    oSelectedDVLine2.GetStartPoint(pStart2.x, pStart2.y)
                    oSelectedDVLine2.GetEndPoint(pEnd2.x, pEnd2.y)
                    Line2d_2 = V2LineThroughTwoPoints(pStart2, pEnd2)
                End If
            End If
        End If
        Call ReleaseCOM(oParentView)
    End Function

    ''' <summary>
    ''' Does the same as the view-edge routine, but stores Line2d objects and sets the 2D-in-view
    ''' mode.
    ''' </summary>
    Private Function SaveAndHighlight2DLine(ByRef oLineRef As Reference, ByVal CmdStep As RndTan.CommandStep) As Boolean
        Dim oParentView As DrawingView = Nothing
        SaveAndHighlight2DLine = False
        If CmdStep = RndTan.CommandStep.STEP_FIRST_LINE Then
            SelectedLineMode = LineMode.Line2DInView
            oSelectedView = oLineRef.ImmediateParent
            oSelectedLine1 = oLineRef.Object
            sLineName1 = oSelectedLine1.Name
            Call Do2DHighlight(oLineRef, True)
            SaveAndHighlight2DLine = True
            oSelectedLine1.GetStartPoint(pStart1.x, pStart1.y)
            oSelectedLine1.GetEndPoint(pEnd1.x, pEnd1.y)
            Line2d_1 = V2LineThroughTwoPoints(pStart1, pEnd1)
        ElseIf CmdStep = RndTan.CommandStep.STEP_SECOND_LINE Then
            If SelectedLineMode = LineMode.LineOnSheet Then
                'Nicht erlaubt
                'Nur nötig wenn alleine DVLine.Object als DVLine3d detektiert wird!
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgNoViewAllowed", 0), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
            Else
                oParentView = oLineRef.ImmediateParent
                If Not oParentView.Name = oSelectedView.Name Then
                    MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgWrongView", 0), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
                Else
                    oSelectedLine2 = oLineRef.Object
                    sLineName2 = oSelectedLine2.Name
                    SaveAndHighlight2DLine = True
                    oSelectedLine2.GetStartPoint(pStart2.x, pStart2.y)
                    oSelectedLine2.GetEndPoint(pEnd2.x, pEnd2.y)
                    Line2d_2 = V2LineThroughTwoPoints(pStart2, pEnd2)
                End If
            End If
        End If
        Call ReleaseCOM(oParentView)
    End Function

    ''' <summary>
    ''' Handles lines picked directly on the sheet. These lines are stored and highlighted
    ''' themselves, not through a reference. A second sheet line is refused if the first pick came
    ''' from a view.
    ''' </summary>
    Private Function SaveAndHighlightLine(ByRef oLine As Line2d, ByVal CmdStep As RndTan.CommandStep) As Boolean
        SaveAndHighlightLine = False
        If CmdStep = RndTan.CommandStep.STEP_FIRST_LINE Then
            SelectedLineMode = LineMode.LineOnSheet
            oSelectedLine1 = oLine
            sLineName1 = oSelectedLine1.Name
            Call Do2DHighlight(oSelectedLine1, False)
            SaveAndHighlightLine = True
            oSelectedLine1.GetStartPoint(pStart1.x, pStart1.y)
            oSelectedLine1.GetEndPoint(pEnd1.x, pEnd1.y)
            Line2d_1 = V2LineThroughTwoPoints(pStart1, pEnd1)
        ElseIf CmdStep = RndTan.CommandStep.STEP_SECOND_LINE Then
            If Not SelectedLineMode = LineMode.LineOnSheet Then
                'Nicht erlaubt
                MsgBox(RndTan.gCmdNLS.GetNLString("Cmd1.MsgWrongView", 0), MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, RndTan.gsLocalToolName)
            Else
                oSelectedLine2 = oLine
                sLineName2 = oSelectedLine2.Name
                SaveAndHighlightLine = True
                oSelectedLine2.GetStartPoint(pStart2.x, pStart2.y)
                oSelectedLine2.GetEndPoint(pEnd2.x, pEnd2.y)
                Line2d_2 = V2LineThroughTwoPoints(pStart2, pEnd2)
            End If
        End If
    End Function

End Module

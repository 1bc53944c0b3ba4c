' Finds the drawing frame and the title block rectangle on the background of a Solid Edge draft
' sheet. GetFrame tries the background's loose lines and line strings first, then its groups, then
' its block occurrences. Each source passes its lines to GetDrawingFrameFromLines, which sorts
' long axis-aligned lines into bottom, top, left and right sets and takes the innermost line of
' each. The frame found by GetFrame is then passed to GetTitleArea, which looks for a block
' occurrence, then a group, lying near the frame's bottom edge, and otherwise unions small
' elements in the frame's lower half. The frame carries GroupIndex or BlockOccIndex so the title
' search can skip the object that formed the frame, and every COM object fetched along the way is
' handed to ReleaseCOM.
Option Explicit On

Imports System.Collections.Generic
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Math
Imports VALRETIA.Framework.Geometry
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeConstants_VALRETIA
Imports System.Runtime.InteropServices

Namespace Geometry
Public Module DraftBoundary

    Private LENGTH_BORDER_THRESHOLD As Double = 0.8

    ''' <summary>
    ''' find the drawing frame on the sheet background from two horizontal lines and two vertical lines,
    ''' from groups or from block occurrences
    ''' </summary>
    Public Function GetFrame(ByVal workSheet As Sheet, ByRef FrameRect As SE_2dArea) As Boolean
        Dim oSheetSetup As SheetSetup = Nothing
        Dim orgSheet As Sheet = Nothing
        Dim lines As Lines2d = Nothing
        Dim lineStrings As LineStrings2d = Nothing
        Dim blocks As BlockOccurrences = Nothing
        Dim oGroups As Groups = Nothing
        ' Later sources are consulted only when the earlier ones gave no frame.
        GetFrame = False
        oSheetSetup = workSheet.SheetSetup
        If workSheet.BackgroundVisible Then
            orgSheet = workSheet.Background
            lines = orgSheet.Lines2d
            lineStrings = orgSheet.LineStrings2d

            FrameRect = GetDrawingFrameFromLines(lines, lineStrings, oSheetSetup.SheetWidth, oSheetSetup.SheetHeight)
            GetFrame = Not (FrameRect Is Nothing)
            ' A frame equal to the sheet size within 0.0001 is taken to be the sheet edge rather
            ' than a drawing frame, so it is rejected and the group and block searches still run.
            If GetFrame AndAlso (MathExt.EqualWithTolerance(FrameRect.Width, oSheetSetup.SheetWidth, 0.0001) And MathExt.EqualWithTolerance(FrameRect.Height, oSheetSetup.SheetHeight, 0.0001)) Then
                GetFrame = False
            End If
            ReleaseCOM(lines)
            ReleaseCOM(lineStrings)
            If Not GetFrame Then
                ' A frame found in a group is tagged with that group's index so GetTitleArea can
                ' skip it.
                oGroups = orgSheet.Groups
                FrameRect = GetDrawingFrameFromGroups(oGroups, oSheetSetup.SheetWidth, oSheetSetup.SheetHeight)
                GetFrame = Not (FrameRect Is Nothing)
                ReleaseCOM(oGroups)
            End If
            If Not GetFrame Then
                blocks = orgSheet.BlockOccurrences
                FrameRect = GetDrawingFrameFromBlockOccs(blocks, oSheetSetup.SheetWidth, oSheetSetup.SheetHeight)
                GetFrame = Not (FrameRect Is Nothing)
                ReleaseCOM(blocks)
            End If
        Else
            ' With the background hidden there is nothing to search; the caller gets the whole
            ' sheet as the rectangle, but the False result marks it as not found.
            FrameRect = New SE_2dArea(0, 0, oSheetSetup.SheetWidth, oSheetSetup.SheetHeight)
            GetFrame = False
        End If
        ' orgSheet is still Nothing when the background is hidden, and ReleaseCOM ignores Nothing.
        ReleaseCOM(orgSheet)
        ReleaseCOM(oSheetSetup)
        Return GetFrame
    End Function

    ''' <summary>
    ''' find the title block area next to the drawing frame
    ''' please call method GetFrame first to get FrameArea, then call method GetTitleArea
    ''' </summary>
    Public Function GetTitleArea(ByVal workSheet As Sheet, _
                        ByVal FrameArea As SE_2dArea, _
                        ByVal ClearanceTolerance As Double, _
                        ByVal OverlapTolerance As Double, _
                        ByRef TitleRect As SE_2dArea) As Boolean
        Dim oSheetSetup As SheetSetup = Nothing
        Dim orgSheet As Sheet = Nothing
        Dim GetTitle As Boolean = False
        ' When the background is hidden, TitleRect is left untouched and the result is False.
        GetTitleArea = False
        oSheetSetup = workSheet.SheetSetup
        If workSheet.BackgroundVisible Then
            orgSheet = workSheet.Background
            ' SE_2dArea is a reference type, so these tolerances are written onto the caller's
            ' frame object and stay set after the call, before the nearness tests run on it.
            FrameArea.ClearanceTolerance = ClearanceTolerance
            FrameArea.OverlapTolerance = OverlapTolerance
            If Not GetTitle Then
                Dim blocks As BlockOccurrences = orgSheet.BlockOccurrences
                ' Block occurrences are searched first, so a block hit wins even if a group would
                ' also fit.
                TitleRect = GetTitleRectFromBlockOccs(blocks, FrameArea)
                GetTitle = Not (TitleRect Is Nothing)
                ReleaseCOM(blocks)
            End If
            If Not GetTitle Then
                Dim lstGroup As Groups = orgSheet.Groups
                TitleRect = GetTitleRectFromGroups(lstGroup, FrameArea)
                GetTitle = Not (TitleRect Is Nothing)
                ReleaseCOM(lstGroup)
            End If
            If Not GetTitle Then
                ' Last resort: search the lower half of the frame, starting 0.005 in from its left
                ' edge. A frame from x 0.01 to 0.41 and y 0.01 to 0.287 gives a search area of x
                ' 0.015 to 0.41 and y 0.01 to 0.1485. GetTitleRectElements never returns Nothing,
                ' so this step always reports success.
                Dim justArea As SE_2dArea = New SE_2dArea(FrameArea.XMin + 0.005, FrameArea.YMin, FrameArea.XMax, FrameArea.YMin + FrameArea.Height / 2)
                TitleRect = GetTitleRectElements(orgSheet, justArea)
                GetTitle = Not (TitleRect Is Nothing)
            End If
        End If
        ReleaseCOM(orgSheet)
        ReleaseCOM(oSheetSetup)
        GetTitleArea = GetTitle
    End Function

    ''' <summary>
    ''' Builds a frame from the innermost long horizontal and vertical line on each side of the page
    ''' centre, and returns Nothing unless all four sides have at least one candidate.
    ''' </summary>
    Private Function GetDrawingFrameFromLines(ByVal lines As Lines2d, ByVal lineStrings As LineStrings2d, ByVal PageWidth As Double, ByVal PageHeight As Double) As SE_2dArea
        If (lines Is Nothing And lineStrings Is Nothing) Then Return Nothing
        ' An empty source yields no frame rather than a degenerate rectangle.
        If lines.Count = 0 And lineStrings.Count = 0 Then Return Nothing
        Dim bottomLines As New List(Of SELine2D)
        Dim topLines As List(Of SELine2D)
        Dim leftLines As New List(Of SELine2D)
        topLines = New List(Of SELine2D)
        Dim rightLines As New List(Of SELine2D)
        Dim allLines As New List(Of SELine2D)
        Dim x, y As Double
        ' Solid Edge collections are 1-based. Plain lines and line string segments are both copied
        ' into SELine2D so they are treated alike below.
        For i As Integer = 1 To lines.Count
            allLines.Add(New SELine2D(lines.Item(i)))
        Next
        For i As Integer = 1 To lineStrings.Count
            allLines.AddRange(LinesFromLinestring(lineStrings.Item(i)))
        Next

        Dim VerticalOnly, HorizontalOnly As Boolean
        For t As Integer = 0 To allLines.Count - 1
            ' Diagonal and zero-length lines set neither flag and are ignored.
            LineVerticalOrHorizontal(allLines(t), HorizontalOnly, VerticalOnly)
            If VerticalOnly Then
                If allLines(t).Length >= PageHeight * LENGTH_BORDER_THRESHOLD Then
                    allLines(t).GetStartPoint(x, y)
                    ' The side is chosen by the start point only. On a 0.42 wide page, a vertical
                    ' line starting at x 0.01 goes to the left set and one at x 0.41 goes to the
                    ' right set.
                    If x < PageWidth / 2 Then
                        'vertical line in left-half-page
                        leftLines.Add(allLines(t))
                    Else
                        'vertical line in right-half-page
                        rightLines.Add(allLines(t))
                    End If
                End If
            ElseIf HorizontalOnly Then
                If allLines(t).Length >= PageWidth * LENGTH_BORDER_THRESHOLD Then
                    allLines(t).GetStartPoint(x, y)
                    If y < PageHeight / 2 Then
                        'horizontal line in bottom-half-page
                        bottomLines.Add(allLines(t))
                    Else
                        'horizontal line in top-half-page
                        topLines.Add(allLines(t))
                    End If
                End If
            End If
        Next
        ' All four sides are required; a missing side gives no frame.
        If bottomLines.Count = 0 Or topLines.Count = 0 Or leftLines.Count = 0 Or rightLines.Count = 0 Then Return Nothing
        ' The ascending sort by start Y (or X) lets the innermost line be picked: the last bottom
        ' line, first top line, last left line and first right line lie closest to the centre.
        ' With bottom lines at y 0 and y 0.01, the one at 0.01 is used.
        bottomLines.Sort(AddressOf CompareHorizontalList)
        topLines.Sort(AddressOf CompareHorizontalList)
        leftLines.Sort(AddressOf CompareVerticalList)
        rightLines.Sort(AddressOf CompareVerticalList)
        Dim FrameArea As SE_2dArea = New SE_2dArea()
        FrameArea.UseAreaInside = True
        Dim outline As Area2D = Nothing
        ' The page centre seeds the area. Each later AddPoint reuses a current coordinate of the
        ' area, so only one edge moves per side.
        FrameArea.AddPoint(PageWidth / 2, PageHeight / 2)
        If bottomLines.Count > 0 Then
            With bottomLines.Last
                outline = New Area2D()
                ' Both endpoints are added, so YMin is the lower end of the chosen line even when
                ' it is only level within tolerance.
                outline.AddPoint(.StartX, .StartY)
                outline.AddPoint(.EndX, .EndY)
            End With
            FrameArea.AddPoint(FrameArea.XMin, outline.YMin)
        Else
            FrameArea.AddPoint(FrameArea.XMin, 0)
        End If
        If topLines.Count > 0 Then
            With topLines.First
                outline = New SE_2dArea()
                outline.AddPoint(.StartX, .StartY)
                outline.AddPoint(.EndX, .EndY)
            End With
            ' The upper Y of the chosen top line becomes the frame's top edge.
            FrameArea.AddPoint(FrameArea.XMax, outline.YMax)
        Else
            FrameArea.AddPoint(FrameArea.XMin, PageHeight)
        End If
        If leftLines.Count > 0 Then
            With leftLines.Last
                outline = New SE_2dArea()
                outline.AddPoint(.StartX, .StartY)
                outline.AddPoint(.EndX, .EndY)
            End With
            ' The smaller X of the chosen left line becomes the left edge, and at the right side
            ' the larger X becomes the right edge.
            FrameArea.AddPoint(outline.XMin, FrameArea.YMin)
        Else
            FrameArea.AddPoint(0, FrameArea.YMin)
        End If
        If rightLines.Count > 0 Then
            With rightLines.First
                outline = New SE_2dArea()
                outline.AddPoint(.StartX, .StartY)
                outline.AddPoint(.EndX, .EndY)
            End With
            FrameArea.AddPoint(outline.XMax, FrameArea.YMin)
        Else
            FrameArea.AddPoint(PageWidth, FrameArea.YMin)
        End If
        Return FrameArea
    End Function

    ''' <summary>
    ''' Splits a polyline into consecutive segments. GetVertices fills a flat x,y array, so vertex k
    ''' sits at 2k and 2k+1. For 3 vertices (6 values) t runs 0 and 2, giving two segments; fewer
    ''' than 2 vertices give none.
    ''' </summary>
    Private Function LinesFromLinestring(ByVal LString As LineString2d) As List(Of SELine2D)
        Dim vertices As Array = Array.CreateInstance(GetType(Double), 0)
        Dim numvertices As Integer
        Dim lines As New List(Of SELine2D)
        LString.GetVertices(numvertices, vertices)
        For t As Integer = 0 To (numvertices * 2 - 4) Step 2
            lines.Add(New SELine2D(vertices(t), vertices(t + 1), vertices(t + 2), vertices(t + 3)))
        Next
        Return lines
    End Function

    ''' <summary>
    ''' Returns the first group whose range covers at least the threshold share of the sheet in both
    ''' directions and whose own lines form a frame, tagged with its 1-based GroupIndex. Returns
    ''' Nothing if no group qualifies.
    ''' </summary>
    Private Function GetDrawingFrameFromGroups(ByVal groups As Groups, ByVal width As Double, ByVal height As Double) As SE_2dArea
        If groups Is Nothing Then Return Nothing
        If groups.Count = 0 Then Return Nothing
        Dim grp As Group = Nothing
        Dim lines As Lines2d = Nothing
        Dim lineStrings As LineStrings2d = Nothing
        Dim bgRect As SE_2dArea = Nothing
        For i As Integer = 1 To groups.Count
            grp = groups.Item(i)
            Dim xmin, xmax, ymin, ymax As Double
            ' The extent is checked before the group's lines are read, so small groups are skipped
            ' without scanning them.
            grp.Range(xmin, ymin, xmax, ymax)
            If xmax - xmin >= width * LENGTH_BORDER_THRESHOLD And ymax - ymin >= height * LENGTH_BORDER_THRESHOLD Then
                lines = grp.Lines2d
                lineStrings = grp.LineStrings2d
                bgRect = GetDrawingFrameFromLines(lines, lineStrings, width, height)
                ReleaseCOM(lines)
                ReleaseCOM(lineStrings)
                If Not bgRect Is Nothing Then
                    bgRect.GroupIndex = i
                    Exit For
                End If
            End If
            ReleaseCOM(grp)
        Next
        ' Releases the group still held when the loop exits early on a match.
        ReleaseCOM(grp)
        Return bgRect
    End Function

    ''' <summary>
    ''' Same search as for groups, applied to block occurrences; the frame comes from the lines in
    ''' the block's view and is tagged with BlockOccIndex.
    ''' </summary>
    Private Function GetDrawingFrameFromBlockOccs(ByVal blocks As BlockOccurrences, ByVal width As Double, ByVal height As Double) As SE_2dArea
        If blocks Is Nothing Then Return Nothing
        If blocks.Count = 0 Then Return Nothing
        Dim block As BlockOccurrence = Nothing
        Dim lines As Lines2d = Nothing
        Dim lineStrings As LineStrings2d = Nothing
        Dim bgRect As SE_2dArea = Nothing
        For i As Integer = 1 To blocks.Count
            block = blocks.Item(i)
            Dim thisBlockOccArea As SE_2dArea = New SE_2dArea(block)
            If thisBlockOccArea.Width >= width * LENGTH_BORDER_THRESHOLD And thisBlockOccArea.Height >= height * LENGTH_BORDER_THRESHOLD Then
                lines = block.BlockView.Lines2d
                lineStrings = block.BlockView.LineStrings2d
                bgRect = GetDrawingFrameFromLines(lines, lineStrings, width, height)
                ReleaseCOM(lines)
                ReleaseCOM(lineStrings)
                If Not bgRect Is Nothing Then
                    ' BlockOccIndex lets GetTitleRectFromBlockOccs skip this block when it looks
                    ' for the title block.
                    bgRect.BlockOccIndex = i
                    Exit For
                End If
            End If
            ReleaseCOM(block)
        Next
        ReleaseCOM(block)
        Return bgRect
    End Function

#Region "compare routines"
    ''' <summary>
    ''' If lineA > lineB then return >0,
    ''' if lineA = lineB then return 0
    ''' if lineA &lt; lineB then return &lt;0
    ''' </summary>
    Private Function CompareHorizontalList(ByVal lineA As SELine2D, ByVal lineB As SELine2D) As Integer
        ' Sorting by start Y is enough because only horizontal lines are sorted here, so both ends
        ' share Y within tolerance.
        CompareHorizontalList = 0
        'We compare between Y-coordinate only
        CompareHorizontalList = lineA.StartY.CompareTo(lineB.StartY)
    End Function

    Private Function CompareVerticalList(ByVal lineA As SELine2D, ByVal lineB As SELine2D) As Integer
        CompareVerticalList = 0
        'We compare between X-coordinate only
        CompareVerticalList = lineA.StartX.CompareTo(lineB.StartX)
    End Function

    ''' <summary>
    ''' Line2d overload with the same ordering, reading start points through the COM interface; the
    ''' X values are fetched but not compared.
    ''' </summary>
    Private Function CompareHorizontalList(ByVal lineA As Line2d, ByVal lineB As Line2d) As Integer
        CompareHorizontalList = 0
        'We compare between Y-coordinate only
        Dim start_X, end_X, start_Y, end_Y As Double
        lineA.GetStartPoint(start_X, start_Y)
        lineB.GetStartPoint(end_X, end_Y)
        CompareHorizontalList = start_Y.CompareTo(end_Y)
    End Function

    Private Function CompareVerticalList(ByVal lineA As Line2d, ByVal lineB As Line2d) As Integer
        CompareVerticalList = 0
        'We compare between X-coordinate only
        Dim start_X, end_X, start_Y, end_Y As Double
        lineA.GetStartPoint(start_X, start_Y)
        lineB.GetStartPoint(end_X, end_Y)
        CompareVerticalList = start_X.CompareTo(end_X)
    End Function

#End Region

    ''' <summary>
    ''' Bounds the text boxes, simple balloons and axis-aligned lines on the sheet that lie inside
    ''' SearchArea, and returns their union.
    ''' </summary>
    Private Function GetTitleRectElements(ByVal thisSheet As Sheet, ByVal SearchArea As SE_2dArea) As SE_2dArea
        Dim IsHorizontal As Boolean
        Dim IsVertical As Boolean
        Dim oBalloon As Balloon
        Dim oBalloons As Balloons
        Dim singleLine As Line2d
        Dim allLines As Lines2d
        Dim oSEArea As New SE_2dArea()
        ' Seeding with the search area's bottom-right corner means the result always includes that
        ' corner and is never Nothing, even when no element is found.
        oSEArea.AddPoint(SearchArea.XMax, SearchArea.YMin)
        Dim TitleBlockRect As SE_2dArea = Nothing
        'Get from TextBoxes collection
        Dim allTextBoxes As TextBoxes = thisSheet.TextBoxes
        If allTextBoxes.Count > 0 Then
            For t As Integer = 1 To allTextBoxes.Count
                TitleBlockRect = New SE_2dArea(allTextBoxes.Item(t))
                If SearchArea.IsAreaInside(TitleBlockRect) Then
                    oSEArea.AddArea(TitleBlockRect)
                End If
            Next
        End If
        ReleaseCOM(allTextBoxes)
        'Get from Balloons collection
        oBalloons = thisSheet.Balloons
        oBalloon = Nothing
        If oBalloons.Count > 0 Then
            For thisItem As Integer = 1 To oBalloons.Count
                oBalloon = oBalloons.Item(thisItem)
                ' Only balloons with Callout 1, no leader and zero rotation are considered.
                If oBalloon.Callout = 1 And Not oBalloon.Leader And oBalloon.RotationAngle = 0 Then
                    TitleBlockRect = New SE_2dArea(oBalloon)
                    If SearchArea.IsAreaInside(TitleBlockRect) Then
                        oSEArea.AddArea(TitleBlockRect)
                    End If
                End If
                ReleaseCOM(oBalloon)
            Next
        End If
        ReleaseCOM(oBalloon)
        ReleaseCOM(oBalloons)
        'Get from Line2d collection
        allLines = thisSheet.Lines2d
        singleLine = Nothing
        If allLines.Count > 0 Then
            For thisItem As Integer = 1 To allLines.Count
                singleLine = allLines.Item(thisItem)
                ' Only axis-aligned lines are collected.
                LineVerticalOrHorizontal(singleLine, IsHorizontal, IsVertical)
                If IsHorizontal = True Or IsVertical = True Then
                    TitleBlockRect = New SE_2dArea(singleLine)
                    If SearchArea.IsAreaInside(TitleBlockRect) Then
                        oSEArea.AddArea(TitleBlockRect)
                    End If
                End If
                ReleaseCOM(singleLine)
            Next
        End If
        ReleaseCOM(singleLine)
        ReleaseCOM(allLines)
        Return oSEArea
    End Function

    ''' <summary>
    ''' Among the block occurrences near the frame, picks the one with the largest area.
    ''' </summary>
    Private Function GetTitleRectFromBlockOccs(ByVal BlockOccOnSheet As BlockOccurrences, ByVal FrameArea As SE_2dArea) As SE_2dArea
        If BlockOccOnSheet Is Nothing Then Return Nothing
        If BlockOccOnSheet.Count = 0 Then Return Nothing
        Dim SingleOcc As BlockOccurrence = Nothing
        Dim SingleArea As SE_2dArea
        Dim AllNearBlocks As List(Of SE_2dArea) = New List(Of SE_2dArea)
        Dim LargestBlock As SE_2dArea = Nothing
        For thisOcc As Integer = 1 To BlockOccOnSheet.Count
            ' Skips the block that GetFrame used as the frame; a BlockOccIndex of 0 means the
            ' frame did not come from a block.
            If FrameArea.BlockOccIndex > 0 And FrameArea.BlockOccIndex = thisOcc Then
                Continue For
            End If
            SingleOcc = BlockOccOnSheet.Item(thisOcc)
            SingleArea = New SE_2dArea(SingleOcc)
            If SingleArea.IsValidArea Then
                Dim DX, DY As Double
                Dim vNear As SE_2dArea.VerticalNear
                Dim hNear2 As SE_2dArea.HorizontalNear
                FrameArea.IsVerticalNear(SingleArea, DX, vNear)
                FrameArea.IsHorizontalNear(SingleArea, DY, hNear2)
                ' A candidate either sits by the frame's bottom-right corner, or lies along the
                ' bottom-left and matches the frame width within 0.001, which makes it a strip
                ' across the full bottom.
                If vNear = SE_2dArea.VerticalNear.RightNear And hNear2 = SE_2dArea.HorizontalNear.BottomNear Then
                    SingleArea.BlockOccIndex = thisOcc
                    AllNearBlocks.Add(SingleArea)
                ElseIf hNear2 = SE_2dArea.HorizontalNear.BottomNear And vNear = SE_2dArea.VerticalNear.LeftNear Then
                    If MathExt.EqualWithTolerance(SingleArea.Width, FrameArea.Width, 0.001) Then
                        SingleArea.BlockOccIndex = thisOcc
                        AllNearBlocks.Add(SingleArea)
                    End If
                End If
            End If
            ReleaseCOM(SingleOcc)
        Next
        ReleaseCOM(SingleOcc)
        ' A strict greater-than starting from 0 keeps the first of equal-sized candidates and
        ' ignores zero-area ones. No candidate gives Nothing.
        Dim areaSize As Double = 0.0
        For Each thisArea As SE_2dArea In AllNearBlocks
            If thisArea.Area > areaSize Then
                areaSize = thisArea.Area
                LargestBlock = thisArea
            End If
        Next
        Return LargestBlock
    End Function

    ''' <summary>
    ''' Same selection as for block occurrences, but only groups by the frame's bottom-right corner
    ''' qualify.
    ''' </summary>
    Private Function GetTitleRectFromGroups(ByVal GroupsOnSheet As Groups, ByVal FrameArea As SE_2dArea) As SE_2dArea
        If GroupsOnSheet Is Nothing Then Return Nothing
        If GroupsOnSheet.Count = 0 Then Return Nothing
        Dim SingleOcc As Group = Nothing
        Dim SingleArea As SE_2dArea
        Dim AllNearGroups As List(Of SE_2dArea) = New List(Of SE_2dArea)
        Dim LargestGroup As SE_2dArea = Nothing
        For thisOcc As Integer = 1 To GroupsOnSheet.Count
            ' A GroupIndex of 0 means the frame did not come from a group.
            If FrameArea.GroupIndex > 0 And FrameArea.GroupIndex = thisOcc Then
                Continue For
            End If
            SingleOcc = GroupsOnSheet.Item(thisOcc)
            Dim xmin, ymin, xmax, ymax As Double
            SingleOcc.Range(xmin, ymin, xmax, ymax)
            SingleArea = New SE_2dArea(xmin, ymin, xmax, ymax)
            If SingleArea.IsValidArea Then
                Dim DX, DY As Double
                Dim vNear As SE_2dArea.VerticalNear
                Dim hNear2 As SE_2dArea.HorizontalNear
                FrameArea.IsVerticalNear(SingleArea, DX, vNear)
                FrameArea.IsHorizontalNear(SingleArea, DY, hNear2)
                If vNear = SE_2dArea.VerticalNear.RightNear And hNear2 = SE_2dArea.HorizontalNear.BottomNear Then
                    SingleArea.GroupIndex = thisOcc
                    AllNearGroups.Add(SingleArea)
                End If
            End If
            ReleaseCOM(SingleOcc)
        Next
        ReleaseCOM(SingleOcc)
        Dim Size As Double = 0.0
        For Each thisArea As SE_2dArea In AllNearGroups
            If thisArea.Area > Size Then
                Size = thisArea.Area
                LargestGroup = thisArea
            End If
        Next
        Return LargestGroup
    End Function

#Region "GeneralMethods"
    ''' <summary>
    ''' Releases the runtime callable wrapper of a COM object and ignores Nothing or managed
    ''' objects. Assigning Nothing here clears only the ByVal parameter; the caller's variable keeps
    ''' its reference and must not be used afterwards.
    ''' </summary>
    Private Sub ReleaseCOM(ByVal this As Object)
        If Not this Is Nothing AndAlso Marshal.IsComObject(this) Then
            Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Classifies a line as vertical or horizontal by comparing its end coordinates within
    ''' GeometryBase.CompTolerance. A line that passes both tests, i.e. a point, is reported as
    ''' neither.
    ''' </summary>
    Private Sub LineVerticalOrHorizontal(ByVal line As Line2d, ByRef IsHorizontal As Boolean, ByRef IsVertical As Boolean)
        IsHorizontal = False
        IsVertical = False
        Dim x1, y1, x2, y2 As Double
        line.GetStartPoint(x1, y1)
        line.GetEndPoint(x2, y2)
        IsVertical = MathExt.EqualWithTolerance(x1, x2, GeometryBase.CompTolerance)
        IsHorizontal = MathExt.EqualWithTolerance(y1, y2, GeometryBase.CompTolerance)
        If IsHorizontal And IsVertical Then
            IsHorizontal = False
            IsVertical = False
        End If
    End Sub

    ''' <summary>
    ''' The same test applied to SELine2D copies.
    ''' </summary>
    Private Sub LineVerticalOrHorizontal(ByVal line As SELine2D, ByRef IsHorizontal As Boolean, ByRef IsVertical As Boolean)
        IsHorizontal = False
        IsVertical = False
        Dim x1, y1, x2, y2 As Double
        line.GetStartPoint(x1, y1)
        line.GetEndPoint(x2, y2)
        IsVertical = MathExt.EqualWithTolerance(x1, x2, GeometryBase.CompTolerance)
        IsHorizontal = MathExt.EqualWithTolerance(y1, y2, GeometryBase.CompTolerance)
        If IsHorizontal And IsVertical Then
            IsHorizontal = False
            IsVertical = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Plain copy of a segment's endpoints and length, so Line2d objects and line string segments
    ''' can be classified and sorted without further COM calls.
    ''' </summary>
    Friend Class SELine2D
        Private x1 As Double
        Private y1 As Double
        Private x2 As Double
        Private y2 As Double
        Private l As Double

        Friend Sub New(ByVal StartX As Double, ByVal StartY As Double, ByVal EndX As Double, ByVal EndY As Double)
            x1 = StartX
            y1 = StartY
            x2 = EndX
            y2 = EndY
            ' Line string segments have no Solid Edge length, so the length is computed from the
            ' endpoints.
            l = New Point2D(x1, y1).DistanceBetweenPoints(New Point2D(x2, y2))
        End Sub

        Friend Sub New(ByVal SELine As Line2d)
            SELine.GetStartPoint(x1, y1)
            SELine.GetEndPoint(x2, y2)
            ' Length is read once from Solid Edge, and the endpoints are copied so the COM line is
            ' not needed later.
            l = SELine.Length
        End Sub

        Public Sub GetStartPoint(ByRef x As Double, ByRef y As Double)
            x = x1
            y = y1
        End Sub

        Public Sub GetEndPoint(ByRef x As Double, ByRef y As Double)
            x = x2
            y = y2
        End Sub

        Public ReadOnly Property StartX() As Double
            Get
                Return x1
            End Get
        End Property

        Public ReadOnly Property StartY() As Double
            Get
                Return y1
            End Get
        End Property

        Public ReadOnly Property EndX() As Double
            Get
                Return x2
            End Get
        End Property

        Public ReadOnly Property EndY() As Double
            Get
                Return y2
            End Get
        End Property

        Public ReadOnly Property Length() As Double
            Get
                Return l
            End Get
        End Property

        ''' <summary>
        ''' Declared Shadows rather than Overrides, so this text is used only when called through an
        ''' SELine2D reference, not through Object.
        ''' </summary>
        Public Shadows Function ToString() As String
            Return String.Format("Line from {0:0.000},{1:0.000} to {2:0.000},{3:0.000}", x1, y1, x2, y2)
        End Function
    End Class

End Module
End Namespace

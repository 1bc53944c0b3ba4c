' Tests DraftBoundary.GetFrame and GetTitleArea on hand-built sheets, and the areas and near tests
' of SE_2dArea. Each case starts from a fresh NewSheet and fills its background with lines, line
' strings, groups, block occurrences, text boxes or balloons. The expected boxes are then compared
' to nine decimals. Coordinates are in metres on a 0.42 by 0.297 sheet, so a box at the sheet edge
' is 0, 0, 0.42, 0.297.
Imports Xunit
Imports VALRETIA.SolidEdge.Geometry
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

Public Class DraftBoundaryTests

    ''' <summary>An A3 working sheet showing its background sheet.</summary>
    Private Shared Function NewSheet() As Sheet
        ' GetFrame works on the background's objects, so setting BackgroundVisible to False (see
        ' the hidden case below) makes the same border unusable.
        Return New Sheet With {.Background = New Sheet, .BackgroundVisible = True}
    End Function

    ''' <summary>The four sides of the box as lines.</summary>
    Private Shared Sub AddBox(ByVal lines As Lines2d, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        ' The sides are added as bottom, top, left, right, and (x1, y1) is the lower-left corner.
        lines.AddBy2Points(x1, y1, x2, y1)
        lines.AddBy2Points(x1, y2, x2, y2)
        lines.AddBy2Points(x1, y1, x1, y2)
        lines.AddBy2Points(x2, y1, x2, y2)
    End Sub

    Private Shared Sub AssertBox(ByVal area As SE_2dArea, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        ' Nine decimals absorb floating-point drift, for example in the expected left edge 0.26 -
        ' 0.005 - 0.00175.
        Assert.Equal(x1, area.XMin, 9)
        Assert.Equal(y1, area.YMin, 9)
        Assert.Equal(x2, area.XMax, 9)
        Assert.Equal(y2, area.YMax, 9)
    End Sub

    <Fact>
    Public Sub Frame_FoundFromInnerBorderLinesOfTheBackground()
        Dim sheet = NewSheet()
        ' The outer box lies on the sheet edge, so the inner box is the one expected as frame.
        AddBox(sheet.Background.Lines2d, 0, 0, 0.42, 0.297)
        AddBox(sheet.Background.Lines2d, 0.02, 0.01, 0.41, 0.287)
        Dim frame As SE_2dArea = Nothing
        Assert.True(DraftBoundary.GetFrame(sheet, frame))
        AssertBox(frame, 0.02, 0.01, 0.41, 0.287)
    End Sub

    <Fact>
    Public Sub Frame_FoundFromLineStringThenGroupsThenBlockOccurrences()
        Dim frame As SE_2dArea = Nothing
        Dim sheet = NewSheet()
        ' Five points, with the last equal to the first, close the rectangle.
        sheet.Background.LineStrings2d.Add(5, New Double() {0.02, 0.01, 0.41, 0.01, 0.41, 0.287, 0.02, 0.287, 0.02, 0.01})
        Assert.True(DraftBoundary.GetFrame(sheet, frame))
        AssertBox(frame, 0.02, 0.01, 0.41, 0.287)

        ' Lines along the sheet edge alone are no frame; the group's lines are.
        sheet = NewSheet()
        ' The border group is added second, and GroupIndex 2 shows that it was picked over the
        ' small group; together with GroupIndex 1 for a single group further on, the index counts
        ' from 1.
        AddBox(sheet.Background.Lines2d, 0, 0, 0.42, 0.297)
        Dim small As New Group
        AddBox(small.Lines2d, 0.3, 0.01, 0.41, 0.05)
        Dim border As New Group
        AddBox(border.Lines2d, 0.025, 0.01, 0.41, 0.287)
        sheet.Background.Groups.Add(small)
        sheet.Background.Groups.Add(border)
        Assert.True(DraftBoundary.GetFrame(sheet, frame))
        AssertBox(frame, 0.025, 0.01, 0.41, 0.287)
        Assert.Equal(2, frame.GroupIndex)

        sheet = NewSheet()
        ' The block's own extent covers the whole sheet, yet the frame is expected from the lines
        ' in its BlockView.
        Dim block As New BlockOccurrence With {.XMin = 0.0, .YMin = 0.0, .XMax = 0.42, .YMax = 0.297}
        AddBox(block.BlockView.Lines2d, 0.02, 0.01, 0.41, 0.287)
        sheet.Background.BlockOccurrences.Add(New BlockOccurrence With {.XMin = 0.3, .YMin = 0.01, .XMax = 0.41, .YMax = 0.05})
        sheet.Background.BlockOccurrences.Add(block)
        Assert.True(DraftBoundary.GetFrame(sheet, frame))
        AssertBox(frame, 0.02, 0.01, 0.41, 0.287)
        Assert.Equal(2, frame.BlockOccIndex)
    End Sub

    <Fact>
    Public Sub NoFrame_WhenBackgroundHiddenOrWithoutBorder()
        Dim frame As SE_2dArea = Nothing
        Dim sheet = NewSheet()
        AddBox(sheet.Background.Lines2d, 0.02, 0.01, 0.41, 0.287)
        ' The border is valid but hidden: GetFrame returns False and still yields the full sheet
        ' box, and GetTitleArea on that box fails and leaves title Nothing.
        sheet.BackgroundVisible = False
        Assert.False(DraftBoundary.GetFrame(sheet, frame))
        AssertBox(frame, 0, 0, 0.42, 0.297)
        Dim title As SE_2dArea = Nothing
        Assert.False(DraftBoundary.GetTitleArea(sheet, frame, 0.001, 0.001, title))
        Assert.Null(title)

        sheet = NewSheet()
        AddBox(sheet.Background.Lines2d, 0, 0, 0.42, 0.297)
        ' A single segment inside the edge box is no border; here frame stays Nothing, unlike the
        ' hidden case.
        sheet.Background.Lines2d.AddBy2Points(0.02, 0.01, 0.1, 0.01)
        Assert.False(DraftBoundary.GetFrame(sheet, frame))
        Assert.Null(frame)
    End Sub

    <Fact>
    Public Sub TitleArea_FoundFromBlockAtBottomRightOfFrame()
        Dim sheet = NewSheet()
        AddBox(sheet.Background.Lines2d, 0.02, 0.01, 0.41, 0.287)
        ' The top-left block is passed over, and the one whose corner meets the frame at (0.41,
        ' 0.01) is expected, with BlockOccIndex 2.
        sheet.Background.BlockOccurrences.Add(New BlockOccurrence With {.XMin = 0.02, .YMin = 0.25, .XMax = 0.1, .YMax = 0.287})
        sheet.Background.BlockOccurrences.Add(New BlockOccurrence With {.XMin = 0.23, .YMin = 0.01, .XMax = 0.41, .YMax = 0.07})
        Dim frame As SE_2dArea = Nothing, title As SE_2dArea = Nothing
        DraftBoundary.GetFrame(sheet, frame)
        Assert.True(DraftBoundary.GetTitleArea(sheet, frame, 0.001, 0.001, title))
        AssertBox(title, 0.23, 0.01, 0.41, 0.07)
        Assert.Equal(2, title.BlockOccIndex)
    End Sub

    <Fact>
    Public Sub TitleArea_FromGroupsThenFromTextsAndLinesInTheLowerHalf()
        Dim sheet = NewSheet()
        AddBox(sheet.Background.Lines2d, 0.02, 0.01, 0.41, 0.287)
        Dim titleGroup As New Group
        AddBox(titleGroup.Lines2d, 0.25, 0.01, 0.41, 0.06)
        sheet.Background.Groups.Add(titleGroup)
        Dim frame As SE_2dArea = Nothing, title As SE_2dArea = Nothing
        DraftBoundary.GetFrame(sheet, frame)
        Assert.True(DraftBoundary.GetTitleArea(sheet, frame, 0.001, 0.001, title))
        AssertBox(title, 0.25, 0.01, 0.41, 0.06)
        Assert.Equal(1, title.GroupIndex)

        ' Without blocks and groups: text boxes, balloons and lines inside the lower half, grown from the frame's corner.
        sheet = NewSheet()
        AddBox(sheet.Background.Lines2d, 0.02, 0.01, 0.41, 0.287)
        ' The frame's middle height is (0.01 + 0.287) / 2 = 0.1485. The text at Y 0.25 lies above
        ' it and is left out, while the one at Y 0.05 sets the top of 0.05.
        sheet.Background.TextBoxes.Add(New TextBox With {.X = 0.3, .Y = 0.05, .Width = 0.05, .Height = 0.005})
        sheet.Background.TextBoxes.Add(New TextBox With {.X = 0.3, .Y = 0.25, .Width = 0.05, .Height = 0.005})
        ' This balloon sets the left edge: 0.26 - 0.00675 = 0.25325. The leader balloon at 0.2
        ' would reach about 0.193 and is not taken in.
        sheet.Background.Balloons.Add(New Balloon With {.X = 0.26, .Y = 0.04, .CalloutTextWidth = 0.01})
        sheet.Background.Balloons.Add(New Balloon With {.X = 0.2, .Y = 0.02, .CalloutTextWidth = 0.01, .Leader = True})
        sheet.Background.Lines2d.AddBy2Points(0.28, 0.03, 0.41, 0.03)
        DraftBoundary.GetFrame(sheet, frame)
        Assert.True(DraftBoundary.GetTitleArea(sheet, frame, 0.001, 0.001, title))
        AssertBox(title, 0.26 - 0.005 - 0.00175, 0.01, 0.41, 0.05)
    End Sub

    <Fact>
    Public Sub Area_OfSheetObjects_AndNearTestsOutsideAndInside()
        ' A text box spans X to X + Width and Y - Height to Y, so Y is its top: 0.2 - 0.01 = 0.19.
        AssertBox(New SE_2dArea(New TextBox With {.X = 0.1, .Y = 0.2, .Width = 0.05, .Height = 0.01}), 0.1, 0.19, 0.15, 0.2)
        ' With CalloutTextWidth 0.01, the balloon reaches 0.00675 to each side of X and 0.0035
        ' above and below Y.
        AssertBox(New SE_2dArea(New Balloon With {.X = 0.3, .Y = 0.3, .CalloutTextWidth = 0.01}), 0.29325, 0.2965, 0.30675, 0.3035)
        ' The end points may come in any order; the area takes their minimum and maximum.
        AssertBox(New SE_2dArea(New Line2d(0.2, 0.1, 0.1, 0.3)), 0.1, 0.1, 0.2, 0.3)
        AssertBox(New SE_2dArea(New BlockOccurrence With {.XMin = 1, .YMin = 2, .XMax = 3, .YMax = 4}), 1, 2, 3, 4)

        Dim box As New SE_2dArea(0, 0, 10, 10)
        Dim dx, dy As Double
        Dim vNear As SE_2dArea.VerticalNear, hNear As SE_2dArea.HorizontalNear
        ' The box lies 0.0005 right of x = 10, so the result is Right with dx 0.0005. Horizontally
        ' the same box gives BottomNear with dy 2, the gap between the bottoms 2 and 0.
        Assert.True(box.IsVerticalNear(New SE_2dArea(10.0005, 2, 12, 4), dx, vNear))
        Assert.Equal(SE_2dArea.VerticalNear.Right, vNear)
        Assert.Equal(0.0005, dx, 9)
        Assert.True(box.IsHorizontalNear(New SE_2dArea(10.0005, 2, 12, 4), dy, hNear))
        Assert.Equal(SE_2dArea.HorizontalNear.BottomNear, hNear)
        Assert.Equal(2, dy, 9)
        Assert.True(box.IsHorizontalNear(New SE_2dArea(1, 10.0002, 3, 11), dy, hNear))
        Assert.Equal(SE_2dArea.HorizontalNear.Above, hNear)
        ' A box inside the area is no neighbour: False, reported as Overlap.
        Assert.False(box.IsVerticalNear(New SE_2dArea(5, 5, 6, 6), dx, vNear))
        Assert.Equal(SE_2dArea.VerticalNear.Overlap, vNear)

        ' With UseAreaInside, nearness is measured to the inner sides, so a box 0.0005 inside the
        ' left side is LeftNear. One in the middle is NotNear, and one across the top-right corner
        ' is Overlap.
        box.UseAreaInside = True
        Assert.True(box.IsVerticalNear(New SE_2dArea(0.0005, 5, 2, 6), dx, vNear))
        Assert.Equal(SE_2dArea.VerticalNear.LeftNear, vNear)
        Assert.False(box.IsHorizontalNear(New SE_2dArea(4, 4, 5, 5), dy, hNear))
        Assert.Equal(SE_2dArea.HorizontalNear.NotNear, hNear)
        Assert.False(box.IsHorizontalNear(New SE_2dArea(9, 9, 12, 12), dy, hNear))
        Assert.Equal(SE_2dArea.HorizontalNear.Overlap, hNear)
    End Sub

End Class

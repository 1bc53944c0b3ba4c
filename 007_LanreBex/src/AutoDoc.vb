' Chooses where a tolerance table of a given width and height goes on a drawing sheet, in one of
' four corners picked in the table properties. GetAutoDockPosition looks for a drawing frame on
' the visible background sheet through GetDrawingRect: first among the background's own lines,
' then inside each group, then inside block occurrences that cover most of the sheet. When a frame
' is found, the blocks, text boxes, balloons and frame-collection lines lying in it are collected
' as reserved areas, and GetStartPosition slides the table away from the chosen corner until it
' clears them. Without a frame, the whole sheet is the area and nothing is reserved. The resulting
' corner is returned and also written back into the properties as offsets from the sheet edges.
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA


Module AutoDoc
    ''' <summary>
    ''' xStart and yStart receive the table's anchor corner, meaning the left or right edge and the
    ''' bottom or top edge that match the chosen position. COM objects fetched here are passed to
    ''' ToolBase.ReleaseCOM once they are no longer needed, so any new lookup added here needs a
    ''' matching release.
    ''' </summary>
    Public Sub GetAutoDockPosition(ByVal workSheet As Sheet, ByVal properties As TolTableProperties, ByRef xStart As Double, ByRef yStart As Double, ByVal tblHeight As Double, ByVal tblWidth As Double)
        Dim Sheet As Sheet = Nothing
        Dim SheetSetup As SheetSetup = Nothing
        Dim BlockOccurrences As BlockOccurrences = Nothing
        Dim Balloons As Balloons = Nothing
        Dim Lines2d As Lines2d = Nothing
        Dim Texts As TextBoxes = Nothing

        ' The corner chosen in the properties decides which case runs at the end and in which
        ' directions the table is pushed away from obstacles.
        Dim defaultPos As TolTablePreferences.TablePosition = properties.SelectPosWPF
        Dim backgroundUsed As Boolean = False
        Dim backgroundGroup As Integer = 0
        ' Stays 0 unless the frame came from a block occurrence; since block indexes start at 1,
        ' the value 0 skips no block when reserved blocks are collected.
        Dim backgroundBlockOcc As Integer = 0

        ' Areas the table must not overlap; filled only when a frame was found.
        Dim rectList As New List(Of MyRectangle)
        Dim backgroundRect As MyRectangle = Nothing

        ' Only a visible background sheet is searched for a frame; otherwise the whole working
        ' sheet is used.
        If workSheet.BackgroundVisible Then
            Sheet = workSheet.Background
            Lines2d = Sheet.Lines2d
            SheetSetup = Sheet.SheetSetup

            ' First try: the background's own loose lines.
            If Lines2d.Count > 0 Then
                backgroundRect = GetDrawingRect(Lines2d, SheetSetup.SheetWidth, SheetSetup.SheetHeight)
            End If
            ' No frame among the loose lines, so each group of the background is searched next.
            If (backgroundRect Is Nothing) Then
                Call ToolBase.ReleaseCOM(Lines2d)
                Lines2d = Nothing

                Dim Groups As Groups = Sheet.Groups
                Dim Group As Group = Nothing
                For i As Integer = 1 To Groups.Count Step 1
                    Group = Groups.Item(i)
                    Lines2d = Group.Lines2d
                    If Lines2d.Count > 0 Then
                        backgroundRect = GetDrawingRect(Lines2d, SheetSetup.SheetWidth, SheetSetup.SheetHeight)
                        backgroundUsed = backgroundRect IsNot Nothing
                        If backgroundUsed Then
                            backgroundGroup = i
                            ' Leaving the loop here keeps Lines2d pointing at this group's lines,
                            ' which are scanned as obstacles later.
                            Exit For
                        End If
                    End If

                    Call ToolBase.ReleaseCOM(Lines2d)
                    Lines2d = Nothing

                    Call ToolBase.ReleaseCOM(Group)
                Next
                Call ToolBase.ReleaseCOM(Group)
                Call ToolBase.ReleaseCOM(Groups)

                ' Last try: block occurrences at least 80% of the sheet in both directions; on a
                ' 0.42 by 0.297 sheet a block must be at least 0.336 wide and 0.2376 high.
                If Not backgroundUsed Then
                    BlockOccurrences = Sheet.BlockOccurrences
                    Dim blockOcc As BlockOccurrence = Nothing
                    Dim minPercent As Double = 0.8
                    Dim blcokRect As MyRectangle

                    For b = 1 To BlockOccurrences.Count Step 1
                        blockOcc = BlockOccurrences.Item(b)
                        blcokRect = New MyRectangle(blockOcc)
                        If blcokRect.Width >= SheetSetup.SheetWidth * minPercent And _
                            blcokRect.Height >= SheetSetup.SheetHeight * minPercent Then
                            ' The frame is looked for in the lines of the block's view.
                            Lines2d = blockOcc.BlockView.Lines2d

                            backgroundRect = GetDrawingRect(Lines2d, SheetSetup.SheetWidth, SheetSetup.SheetHeight)
                            backgroundUsed = (backgroundRect IsNot Nothing)
                            If backgroundUsed Then
                                backgroundBlockOcc = b
                                Exit For
                            Else
                                Call ToolBase.ReleaseCOM(Lines2d)
                                Lines2d = Nothing

                            End If
                        End If
                        Call ToolBase.ReleaseCOM(blockOcc)
                    Next
                    ' Lines2d is cleared here even when a block supplied the frame, so the later
                    ' line scan only runs for frames found among sheet or group lines.
                    Call ToolBase.ReleaseCOM(Lines2d)
                    Lines2d = Nothing
                    Call ToolBase.ReleaseCOM(blockOcc)
                End If
            Else
                ' The background's own lines formed a frame; Lines2d keeps that collection for the
                ' obstacle scan.
                backgroundUsed = True
            End If
        End If

        If backgroundUsed Then
            ' Ermittelt werden alle Massobjekete die sich im Bereich des Hintergundes befinden
            BlockOccurrences = Sheet.BlockOccurrences
            Dim blockOcc As BlockOccurrence
            Dim blockRect As MyRectangle
            For b = 1 To BlockOccurrences.Count Step 1
                ' The block that supplies the frame is skipped so that it is not reserved against
                ' itself; each other block is reserved unless backgroundRect.IsAreaOutside reports
                ' it outside.
                If b <> backgroundBlockOcc Then
                    blockOcc = BlockOccurrences.Item(b)
                    blockRect = New MyRectangle(blockOcc)
                    If Not backgroundRect.IsAreaOutside(blockRect) Then
                        rectList.Add(blockRect)
                    End If
                    Call ToolBase.ReleaseCOM(blockOcc)
                End If
            Next
            ' Text boxes go through the same test against the frame.
            Texts = Sheet.TextBoxes
            Dim Text As TextBox
            Dim textRect As MyRectangle
            For Each Text In Texts
                textRect = New MyRectangle(Text)
                If Not backgroundRect.IsAreaOutside(textRect) Then
                    rectList.Add(textRect)
                End If
                Call ToolBase.ReleaseCOM(Text)
            Next

            Dim myLine As Line2d
            Dim lineRect As MyRectangle
            ' Lines2d holds the collection the frame lines came from, or Nothing after a block
            ' search.
            If Lines2d IsNot Nothing Then
                For Each myLine In Lines2d
                    lineRect = New MyRectangle(myLine)
                    If Not backgroundRect.IsAreaOutside(lineRect) Then
                        rectList.Add(lineRect)
                    End If
                    Call ToolBase.ReleaseCOM(myLine)
                Next
            End If
            'Beschriftungshänger der Vorderansicht
            Balloons = Sheet.Balloons
            If Balloons IsNot Nothing Then
                Dim Ballon As Balloon
                Dim BalnRect As MyRectangle
                For Each Ballon In Balloons
                    ' Balloons count as obstacles only when Callout is 1 and they have no leader.
                    If Ballon.Callout = 1 And Not Ballon.Leader Then
                        BalnRect = New MyRectangle(Ballon)
                        If Not backgroundRect.IsAreaOutside(BalnRect) Then
                            rectList.Add(BalnRect)
                        End If
                    End If
                    Call ToolBase.ReleaseCOM(Ballon)
                Next
            End If

        Else

            ' No frame: the table goes against the corner of the working sheet, and with rectList
            ' empty GetStartPosition returns the corner unchanged.
            SheetSetup = workSheet.SheetSetup
            backgroundRect = New MyRectangle(0, 0, SheetSetup.SheetWidth, SheetSetup.SheetHeight)
        End If

        Dim startRect As MyRectangle
        Dim tblRect As MyRectangle

        ' Each case puts a table-sized rectangle in the chosen frame corner, pushes it away from
        ' that corner horizontally and vertically, and reports the corner of the result on those
        ' edges. Right and top offsets are stored as distances from the sheet's right and top
        ' edges; with a sheet width of 0.42 and xStart of 0.41, RightBWPF becomes 0.01. Any other
        ' position leaves xStart, yStart and the properties unchanged.
        Select Case defaultPos
            Case TolTablePreferences.TablePosition.BottomLeft
                tblRect = New MyRectangle(backgroundRect.XMin, backgroundRect.YMin, backgroundRect.XMin + tblWidth, backgroundRect.YMin + tblHeight)
                startRect = GetStartPosition(True, True, backgroundRect, tblRect, rectList, properties.TablePreferences.LineWidth)
                xStart = startRect.XMin
                yStart = startRect.YMin

                properties.LeftBWPF = xStart
                properties.BottomLWPF = yStart
            Case TolTablePreferences.TablePosition.BottomRight
                tblRect = New MyRectangle(backgroundRect.XMax - tblWidth, backgroundRect.YMin, backgroundRect.XMax, backgroundRect.YMin + tblHeight)
                startRect = GetStartPosition(False, True, backgroundRect, tblRect, rectList, properties.TablePreferences.LineWidth)
                xStart = startRect.XMax
                yStart = startRect.YMin

                properties.RightBWPF = SheetSetup.SheetWidth - xStart
                properties.BottomRWPF = yStart
            Case TolTablePreferences.TablePosition.TopLeft
                tblRect = New MyRectangle(backgroundRect.XMin, backgroundRect.YMax - tblHeight, backgroundRect.XMin + tblWidth, backgroundRect.YMax)
                startRect = GetStartPosition(True, False, backgroundRect, tblRect, rectList, properties.TablePreferences.LineWidth)
                xStart = startRect.XMin
                yStart = startRect.YMax

                properties.LeftTWPF = xStart
                properties.TopLWPF = SheetSetup.SheetHeight - yStart
            Case TolTablePreferences.TablePosition.TopRight
                tblRect = New MyRectangle(backgroundRect.XMax - tblWidth, backgroundRect.YMax - tblHeight, backgroundRect.XMax, backgroundRect.YMax)
                startRect = GetStartPosition(False, False, backgroundRect, tblRect, rectList, properties.TablePreferences.LineWidth)
                xStart = startRect.XMax
                yStart = startRect.YMax

                properties.RightTWPF = SheetSetup.SheetWidth - xStart
                properties.TopRWPF = SheetSetup.SheetHeight - yStart
        End Select

        ' The shared references are released here, whichever branch set them.
        ToolBase.ReleaseCOM(Sheet)
        ToolBase.ReleaseCOM(SheetSetup)
        ToolBase.ReleaseCOM(Texts)
        ToolBase.ReleaseCOM(Lines2d)
        ToolBase.ReleaseCOM(BlockOccurrences)
        ToolBase.ReleaseCOM(Balloons)
    End Sub


    ''' <summary>
    ''' Searches row by row for a free place for WishedArea inside DrawingArea. The candidate is
    ''' pushed sideways past each obstacle it hits, in the MoveRight direction. When that leaves the
    ''' drawing area, the row moves past the obstacle vertically in the MoveUp direction and
    ''' restarts at the wished x position. The search ends when nothing intersects, or when a new
    ''' row would also leave the area, and the last tried position is returned.
    ''' </summary>
    Private Function GetStartPosition(ByVal MoveRight As Boolean, ByVal MoveUp As Boolean, ByVal DrawingArea As MyRectangle, ByVal WishedArea As MyRectangle, ByVal ReservedAreaList As List(Of MyRectangle), ByVal lineWidth As Double) As MyRectangle
        Dim isAreaReserved As Boolean = False
        Dim isLineStart As Boolean = False
        Dim bIsFree As Boolean

        Dim MoveXDone As Boolean = False
        Dim MoveYDone As Boolean = False
        Dim newArea As MyRectangle
        Dim startArea As MyRectangle
        Dim startPos As Double


        ' newArea tracks the current row at the original x position; startArea is the candidate
        ' moved along that row.
        newArea = New MyRectangle(WishedArea)
        startArea = New MyRectangle(newArea)

        bIsFree = True
        While bIsFree
            isAreaReserved = False
            For Each ReservedArea In ReservedAreaList
                If ReservedArea.AreaIntersects(startArea) Then
                    isAreaReserved = True
                    If MoveRight Then
                        ' Moving right with an obstacle XMax of 0.1, a candidate XMin of 0.02 and
                        ' a lineWidth of 0.0005 gives a shift of 0.0805, so the left edge lands at
                        ' 0.1005, one line width past the obstacle.
                        startPos = ReservedArea.XMax - startArea.XMin + lineWidth
                    Else
                        startPos = ReservedArea.XMin - startArea.XMax - lineWidth
                    End If
                    startArea.Move(startPos, 0)

                    ' Leaving the drawing area sideways means the row is full, so the row itself
                    ' moves past this obstacle vertically by the same rule.
                    If Not DrawingArea.IsAreaInside(startArea) Then
                        If MoveUp Then
                            startPos = ReservedArea.YMax - newArea.YMin + lineWidth
                        Else
                            startPos = ReservedArea.YMin - newArea.YMax - lineWidth
                        End If
                        newArea.Move(0, startPos)

                        startArea = New MyRectangle(newArea)

                        ' isLineStart ends the While once the remaining reserved areas have been
                        ' checked, and the out-of-area candidate is kept.
                        If Not DrawingArea.IsAreaInside(startArea) Then
                            isLineStart = True 'Stop: Neue Startposition muss bei StartX / StartY beginnen
                        Else
                            ' The sideways flag is cleared because the candidate was reset to the
                            ' row start.
                            MoveXDone = False
                            MoveYDone = True 'Neue Startposition kann oberen Bereich belegen
                            Exit For
                        End If
                    Else
                        ' Restarting the For checks the shifted candidate against all reserved
                        ' areas again, since it may now hit one that was already passed.
                        MoveXDone = True
                        Exit For
                    End If
                End If
            Next
            ' bIsFree never changes, so this is the only way out of the loop.
            If isLineStart Or Not isAreaReserved Then
                Exit While
            End If
        End While

        ' The last shift of each kind is taken back by one line width, so the table edge ends on
        ' the edge of the obstacle it was pushed past. MoveYDone, once set, stays set even if
        ' later shifts were sideways.
        If MoveXDone Then
            If MoveRight Then
                startArea.Move(-lineWidth, 0)
            Else
                startArea.Move(lineWidth, 0)
            End If
        End If
        If MoveYDone Then
            If MoveUp Then
                startArea.Move(0, -lineWidth)
            Else
                startArea.Move(0, lineWidth)
            End If
        End If

        GetStartPosition = startArea
    End Function


    ''' <summary>
    ''' Finds a drawing frame among lines. Long horizontal and vertical lines are sorted to the
    ''' sheet side they start on, and the innermost line on each side bounds the result. Nothing is
    ''' returned unless all four sides have at least one such line.
    ''' </summary>
    Public Function GetDrawingRect(ByVal lines As Lines2d, ByVal width As Double, ByVal height As Double) As MyRectangle
        ' Horizontal lines shorter than 80% of the width and vertical lines shorter than 80% of
        ' the height are not frame candidates.
        Dim minObjInPer As Double = 0.8
        Dim boundLowerList As New List(Of Line2d)
        Dim boundUpperList As New List(Of Line2d)
        Dim boundLeftList As New List(Of Line2d)
        Dim boundRigthList As New List(Of Line2d)
        Dim angl As Integer
        For i As Integer = 1 To lines.Count Step 1
            Dim line As Line2d = lines.Item(i)
            ' The angle is turned into absolute whole degrees, so a line at -π/2 radians gives 90
            ' and counts as vertical; slanted lines fall through to Case Else and are released.
            angl = Math.Truncate(Math.Round(Math.Abs(line.Angle * 180 / Math.PI)))

            Dim pt1_x As Double
            Dim pt1_y As Double
            line.GetStartPoint(pt1_x, pt1_y)

            Select Case angl
                Case 90, 270
                    If line.Length >= height * minObjInPer Then

                        ' The side is decided by comparing the start point with the sheet's centre
                        ' line.
                        If pt1_x < width / 2 Then
                            boundLeftList.Add(line)
                        Else
                            boundRigthList.Add(line)
                        End If
                    Else
                        ToolBase.ReleaseCOM(line)
                    End If
                Case 0, 180, 360
                    If line.Length >= width * minObjInPer Then
                        If pt1_y < height / 2 Then
                            boundLowerList.Add(line)
                        Else
                            boundUpperList.Add(line)
                        End If
                    Else
                        ToolBase.ReleaseCOM(line)
                    End If
                Case Else
                    ToolBase.ReleaseCOM(line)
            End Select

        Next


        ' Ascending order puts the innermost line last in the lower and left lists and first in
        ' the upper and right lists, which is what is taken below; with bottom lines at y 0.005
        ' and 0.01, the one at 0.01 is used.
        boundLowerList.Sort(AddressOf CompareHorizontalList)
        boundUpperList.Sort(AddressOf CompareHorizontalList)

        boundLeftList.Sort(AddressOf CompareVerticalList)
        boundRigthList.Sort(AddressOf CompareVerticalList)

        Dim boundRect As New MyRectangle
        ' Starting from the sheet centre lets each AddLine extend the rectangle toward one side
        ' only.
        boundRect.AddPoint(width / 2, height / 2)
        If boundLowerList.Count > 0 Then
            boundRect.AddLine(boundLowerList.Last, True)

            ' All candidates on this side are released once the chosen one has been measured.
            For Each hLine As Line2d In boundLowerList
                ToolBase.ReleaseCOM(hLine)
            Next hLine
        End If
        If boundUpperList.Count > 0 Then
            boundRect.AddLine(boundUpperList.First, True)

            For Each hLine As Line2d In boundUpperList
                ToolBase.ReleaseCOM(hLine)
            Next hLine
        End If

        If boundLeftList.Count > 0 Then
            boundRect.AddLine(boundLeftList.Last, False)

            For Each vLine As Line2d In boundLeftList
                ToolBase.ReleaseCOM(vLine)
            Next vLine
        End If
        If boundRigthList.Count > 0 Then
            boundRect.AddLine(boundRigthList.First, False)

            For Each vLine As Line2d In boundRigthList
                ToolBase.ReleaseCOM(vLine)
            Next vLine
        End If


        ' A missing side discards the partly built rectangle.
        If boundLowerList.Count = 0 Or boundUpperList.Count = 0 Or boundLeftList.Count = 0 Or boundRigthList.Count = 0 Then
            Return Nothing
        Else
            GetDrawingRect = boundRect
        End If

    End Function

    ''' <summary>
    ''' Orders horizontal lines by the y of their start point.
    ''' </summary>
    Private Function CompareHorizontalList(ByVal lineA As Line2d, ByVal lineB As Line2d) As Integer
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        lineA.GetStartPoint(x1, y1)
        lineB.GetStartPoint(x2, y2)

        Return y1.CompareTo(y2)
    End Function

    ''' <summary>
    ''' Orders vertical lines by the x of their start point.
    ''' </summary>
    Private Function CompareVerticalList(ByVal lineA As Line2d, ByVal lineB As Line2d) As Integer
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        lineA.GetStartPoint(x1, y1)
        lineB.GetStartPoint(x2, y2)

        Return x1.CompareTo(x2)
    End Function

End Module

Imports Xunit
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA_Tool_RoundTangent

''' <summary>
''' The tool as 012 calls it after the licence check, on a stand-in draft; clicks as Solid Edge raises them.
''' </summary>
Public Class RndTanTests
    Private app As Application
    Private doc As DraftDocument
    Private tool As IPBUTool

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test starts with its own application,
    ''' draft, sheet and initialized tool.
    ''' </summary>
    Public Sub New()
        ' An Application built with 110 is accepted by InitializeToolEx. The last test shows that
        ' 109 is refused.
        app = New Application(110)
        ' Solid Edge's state: a highlight colour, a drawing with a sheet and the style "Visible"
        app.SetGlobalParameter(ApplicationGlobalConstants.seConnectHighlightColor, &HFF00)
        doc = app.Documents.AddDocument(New DraftDocument())
        doc.AddSheet("Sheet1")
        ' The first test checks that this width stays 0.0005, so the tangents must use their own
        ' style rather than changing "Visible".
        doc.LinearStyles.Add("Visible", "Normal").Width = 0.0005
        ' The tool gets the culture that info actually applied after SetLanguage("en-US"). The
        ' English message texts asserted below depend on it.
        Dim info As IPBUToolInfo = New VALRETIAToolInfo()
        info.SetLanguage("en-US")
        tool = New VALRETIA_Tool_RoundTangent.VALRETIATool()
        ' Asserted in the constructor, so a failed initialization stops every test here.
        Assert.True(tool.InitializeToolEx(info.GetLanguage(), app, ""))
    End Sub

    ''' <summary>
    ''' The mouse can only be fetched after StartCommand, because ActiveCommand exists only then. A
    ''' sheet line is passed as the line itself; a view line is passed as Reference(view, line).
    ''' </summary>
    Private Sub StartAndPick(ByVal ParamArray picks() As Object)
        tool.StartCommand(0, doc)
        Dim mouse As Mouse = app.ActiveCommand.Mouse
        For Each p As Object In picks
            mouse.FireClick(0, 0, 0, p)
        Next
    End Sub

    ''' <summary>Runs the action, closing each message box it shows; returns their texts.</summary>
    Private Function Messages(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' MsgBox blocks the action, but the modal box pumps messages. The timer therefore ticks
        ' every 50 ms, reads the box text through reflection and closes it, collecting texts in
        ' the order the boxes appear.
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                                   If f.GetType().Name = "MessageBoxForm" Then
                                       texts.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                       f.Close()
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return texts
    End Function

    Private Shared Sub AssertLine(ByVal ln As Line2d, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Dim ax, ay, bx, by As Double
        ln.GetStartPoint(ax, ay)
        ln.GetEndPoint(bx, by)
        ' Compares start and end in order to nine decimals, so a line drawn in the opposite
        ' direction fails.
        Assert.Equal(x1, ax, 9) : Assert.Equal(y1, ay, 9) : Assert.Equal(x2, bx, 9) : Assert.Equal(y2, by, 9)
    End Sub

    ''' <summary>The sheet's relations, each element named by its position in Elements.</summary>
    Private Shared Function Rels(ByVal sheet As Sheet, ByVal ParamArray Elements() As Object) As List(Of String)
        Dim l As New List(Of String)
        For Each r As Relation2d In sheet.Relations2d
            ' Gives entries such as "Keypoint:2/0-0/1": keypoint 0 of element 2 tied to keypoint 1
            ' of element 0. An object missing from Elements shows as -1.
            l.Add(r.Kind.ToString() & ":" & Array.IndexOf(Elements, r.Object1) & "/" & r.Keypoint1 & "-" & Array.IndexOf(Elements, r.Object2) & "/" & r.Keypoint2)
        Next
        Return l
    End Function

    Private Function AddView(ByVal Name As String, ByVal Section As SheetSectionTypeConstants) As DrawingView
        ' The view is placed on the active sheet and gets its own new sheet with the given section
        ' type.
        Dim view As DrawingView = doc.ActiveSheet.DrawingViews.AddDrawingView(Nothing)
        view.Name = Name
        view.Sheet = doc.AddSheet(Name, Section)
        Return view
    End Function

    <Fact>
    Public Sub TwoSheetLinesGetTangentsToTheIntersectionOfTheirExtensions()
        Dim sheet As Sheet = doc.ActiveSheet
        ' intersection (0.2, 0): beyond the end of the first line, beyond the start of the second
        Dim l1 As Line2d = sheet.Lines2d.AddBy2Points(0, 0, 0.1, 0)
        ' l1 lies on y = 0 and l2 on x = 0.2, so they meet at (0.2, 0). On l1 that is parameter 2,
        ' past its end. On l2 it is (-0.1·0.1)/0.01 = -1, before its start.
        Dim l2 As Line2d = sheet.Lines2d.AddBy2Points(0.2, 0.1, 0.2, 0.2)
        ' The tool offers one command, and for the environment key shown it lists that command as
        ' index 0.
        Assert.Equal(1, tool.GetCommandCount())
        Assert.Equal(0, tool.GetEnvironmentCommands("{08244193-B78D-11D2-9216-00C04F79BE98}")(0))

        Assert.Empty(Messages(Sub() StartAndPick(l1, l2)))

        ' The two tangents are appended as Items 3 and 4, after the two picked lines.
        Assert.Equal(4, sheet.Lines2d.Count)
        Dim n1 As Line2d = sheet.Lines2d.Item(3), n2 As Line2d = sheet.Lines2d.Item(4)
        ' Each tangent runs from the nearer end of its picked line to the intersection: n1 from
        ' l1's end (0.1, 0), n2 from l2's start (0.2, 0.1).
        AssertLine(n1, 0.1, 0, 0.2, 0)
        AssertLine(n2, 0.2, 0.1, 0.2, 0)
        ' The tangents' ends meet at (0.2, 0). n1's start is tied to l1's end, n2's start to l2's
        ' start, and each tangent is colinear with its line.
        Assert.Equal({"Keypoint:2/1-3/1", "Keypoint:2/0-0/1", "Keypoint:3/0-1/0",
                      "Colinear:0/0-2/0", "Colinear:1/0-3/0"}, Rels(sheet, l1, l2, n1, n2))
        ' The tool creates "Rundungstangente" with width 0.00025 when the style is missing.
        Assert.Equal(0.00025, doc.LinearStyles.Item("Rundungstangente").Width, 12)
        Assert.Equal(0.0005, doc.LinearStyles.Item("Visible").Width, 12)
        ' the command ended: style, highlight and status bar are back
        Assert.Null(app.ActiveCommand)
        Assert.Equal("Normal", doc.LinearStyles.Active)
        Assert.Equal(0, doc.HighlightSets.Count)
        Assert.Equal("", app.StatusBar)
    End Sub

    <Fact>
    Public Sub TwoLinesOfADrawingViewGetTangentsTiedToTheViewLines()
        ' The style exists before the command, so its 0.0001 width must survive.
        doc.LinearStyles.Add("Rundungstangente", "Normal").Width = 0.0001
        Dim view As DrawingView = AddView("A", SheetSectionTypeConstants.igSheetSectionDrawingView)
        Dim d1 As DVLine2d = view.AddDVLine2d(0.05, 0, 0, 0)
        Dim d2 As DVLine2d = view.AddDVLine2d(0.1, 0.05, 0.1, 0.1)
        ' The tangents must go to the view's own sheet, and this sheet must be active again
        ' afterwards.
        Dim working As Sheet = doc.ActiveSheet

        tool.StartCommand(0, doc)
        Dim mouse As Mouse = app.ActiveCommand.Mouse
        mouse.FireClick(0, 0, 0, New Reference(view, d1))
        ' After the first pick the status bar prompts for the second line, and the picked line is
        ' the only drawn item highlighted.
        Assert.Equal("Select the second line", app.StatusBar)
        Assert.Single(doc.HighlightSets.Item(1).Drawn)
        mouse.FireClick(0, 0, 0, New Reference(view, d2))

        Dim vs As Sheet = view.Sheet
        Assert.Equal(2, vs.Lines2d.Count)
        Assert.Equal(0, working.Lines2d.Count)
        ' d1 runs from (0.05, 0) to (0, 0), so the intersection (0.1, 0) lies before its start.
        ' The tangent therefore starts at d1's keypoint 0, giving "2/0-0/0" below.
        AssertLine(vs.Lines2d.Item(1), 0.05, 0, 0.1, 0)
        AssertLine(vs.Lines2d.Item(2), 0.1, 0.05, 0.1, 0)
        Assert.Equal({"Keypoint:2/1-3/1", "Keypoint:2/0-0/0", "Keypoint:3/0-1/0",
                      "Colinear:0/0-2/0", "Colinear:1/0-3/0"}, Rels(vs, d1, d2, vs.Lines2d.Item(1), vs.Lines2d.Item(2)))
        ' an existing tangent style is used as it is
        Assert.Equal(0.0001, doc.LinearStyles.Item("Rundungstangente").Width, 12)
        ' The view is updated exactly once after the tangents are drawn.
        Assert.Equal(1, view.UpdateCount)
        Assert.Same(working, doc.ActiveSheet)
    End Sub

    <Fact>
    Public Sub ParallelLinesOrAnIntersectionOnAPickedLineDrawNothing()
        Dim sheet As Sheet = doc.ActiveSheet
        Dim l1 As Line2d = sheet.Lines2d.AddBy2Points(0, 0, 0.1, 0)
        Dim l2 As Line2d = sheet.Lines2d.AddBy2Points(0, 0.1, 0.1, 0.1)
        Dim l3 As Line2d = sheet.Lines2d.AddBy2Points(0.05, 0.1, 0.05, 0.2)

        ' l1 and l2 are both horizontal, so they are parallel. l3 lies on x = 0.05 and meets l1's
        ' line at (0.05, 0), which is inside l1. Each message ends the command, so the second
        ' StartAndPick can start again.
        Assert.Equal({"The lines are parallel and do not intersect."}, Messages(Sub() StartAndPick(l1, l2)))
        Assert.Equal({"The intersection point lies on one of the selected lines."}, Messages(Sub() StartAndPick(l1, l3)))

        Assert.Equal(3, sheet.Lines2d.Count)
        Assert.Equal(0, sheet.Relations2d.Count)
        Assert.Null(app.ActiveCommand)
        Assert.Equal("Normal", doc.LinearStyles.Active)
    End Sub

    <Fact>
    Public Sub ASecondPickInAnotherViewOrOffTheSheetIsRefusedAndTheCommandWaits()
        ' m1 and m2 repeat the geometry of the first test inside view A.
        Dim view As DrawingView = AddView("A", SheetSectionTypeConstants.igSheetSectionModelSpace)
        Dim other As DrawingView = AddView("B", SheetSectionTypeConstants.igSheetSectionModelSpace)
        Dim vs As Sheet = view.Sheet
        Dim m1 As Line2d = vs.Lines2d.AddBy2Points(0, 0, 0.1, 0)
        Dim m2 As Line2d = vs.Lines2d.AddBy2Points(0.2, 0.1, 0.2, 0.2)
        Dim o1 As Line2d = other.Sheet.Lines2d.AddBy2Points(0.2, 0.1, 0.2, 0.2)
        Dim s1 As Line2d = doc.ActiveSheet.Lines2d.AddBy2Points(0.2, 0.1, 0.2, 0.2)

        tool.StartCommand(0, doc)
        Dim mouse As Mouse = app.ActiveCommand.Mouse
        ' After this pick, a line of view B and a plain sheet line are each refused with one
        ' message. The command and its mouse stay as they were.
        mouse.FireClick(0, 0, 0, New Reference(view, m1))
        Dim msgs As List(Of String) = Messages(Sub()
                                                   mouse.FireClick(0, 0, 0, New Reference(other, o1))
                                                   mouse.FireClick(0, 0, 0, s1)
                                               End Sub)
        Assert.Equal({"Both lines must lie in the same drawing view, or both on the sheet.",
                      "Both lines must lie in the same drawing view, or both on the sheet."}, msgs)
        Assert.Equal(2, vs.Lines2d.Count)
        Assert.Same(app.ActiveCommand.Mouse, mouse)

        ' a line of the first view is still taken as the second pick
        mouse.FireClick(0, 0, 0, New Reference(view, m2))
        ' The later pick in view A completes the pair: two tangents, five relations and one view
        ' update.
        Assert.Equal(4, vs.Lines2d.Count)
        Assert.Equal(5, vs.Relations2d.Count)
        Assert.Equal(1, view.UpdateCount)
    End Sub

    <Fact>
    Public Sub AViewLineAfterASheetLineIsRefused()
        ' The sheet line is picked first, then a line of a drawing view. The refusal leaves the
        ' command active and draws nothing.
        Dim view As DrawingView = AddView("A", SheetSectionTypeConstants.igSheetSectionDrawingView)
        Dim l1 As Line2d = doc.ActiveSheet.Lines2d.AddBy2Points(0, 0, 0.1, 0)
        Dim d1 As DVLine2d = view.AddDVLine2d(0.2, 0.1, 0.2, 0.2)
        Assert.Equal({"A line in a drawing view cannot be combined with a line on the sheet."},
                     Messages(Sub() StartAndPick(l1, New Reference(view, d1))))
        Assert.Equal(1, doc.ActiveSheet.Lines2d.Count)
        Assert.NotNull(app.ActiveCommand)
    End Sub

    <Fact>
    Public Sub OtherSolidEdgeVersionOrDocumentStartsNothing()
        ' A part document gets one message, and no command starts.
        Assert.Equal({"Keine Referenz auf SE Dokument"}, Messages(Sub() tool.StartCommand(0, New SolidEdgePart_VALRETIA.PartDocument())))
        Assert.Null(app.ActiveCommand)

        ' Initializing with an Application built with 109 returns False. After that,
        ' GetUpdatedUICommand returns 0 and StartCommand starts a command in neither application.
        Dim old As New Application(109)
        Assert.False(tool.InitializeToolEx("en-US", old, ""))
        Assert.Equal(0, tool.GetUpdatedUICommand(0))
        tool.StartCommand(0, doc)
        Assert.Null(old.ActiveCommand)
        Assert.Null(app.ActiveCommand)
    End Sub
End Class

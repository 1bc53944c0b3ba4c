' Applies formatting commands to one selected dimension. SetDim takes a DimFunctions code and, for
' the tolerance codes, a sub-choice; it rewrites the dimension's style, terminators, text
' additions, display type or tolerances, and returns False when the command does not fit. Commands
' that place arrows, points or the value first read the two terminator positions, then classify
' their direction with CalcVectorDirection or Calc3dVectorDirection. Repeat-count commands read
' module-level counts and format patterns, so GenerateCountStrings must fill those first.
' GetSpecialToolTip builds parameterised tips for the two variable-count buttons.
Option Explicit On
Option Strict On
Imports System.Globalization
Public Module DimEdFunctions

#Region " Public Enums: "

''' <summary>
''' Command codes handed to SetDim, grouped by hundreds: arrows, points, radial options, value
''' placement, prefixes, reference and inspection marks, suffixes, multipliers, resets and tolerance
''' display. GetSpecialToolTip formats the numeric value as four digits to build a resource key, so
''' MultiplyXn = 1202 looks up "ToolTips.Button1202". Renumbering a member therefore changes its
''' tool-tip key. NoFunction (-1) makes SetDim return False without touching the dimension.
''' </summary>
Public Enum DimFunctions As Integer
    NoFunction = -1

    LineArrowLeft = 0
    LineArrowRight = 1
    LineArrowBoth = 2
    LineArrowNone = 3
    LineArrowsInside = 100
    LineArrowsOutside = 101
    PointRight = 200
    PointLeft = 201
    PointBoth = 202

    DiameterBent = 300
    DiameterNotBent = 301

    RadiusLineNotConnect = 400
    RadiusLineConnect = 401
    RadiusLineConnInside = 402

    ValueCenter = 500
    ValueRight = 501
    ValueLeft = 502
    ValueBackground = 503

    PrefixDiameter = 600
    PrefixDiamOff = 601
    PrefixSquare = 602
    PrefixWidthFlats = 603

    PrefixTilde = 700
    PrefixSystem = 701

    PrefixSphereDiameter = 702
    PrefixSphereRadius = 703

    PrefixArcLength = 800
    PrefixDevelopedLength = 801
    ReferenceDim = 802
    BaseSizeDim = 803

    InspectionDim = 900
    Equal = 901
    ReferenceEqual = 902
    HoleCallout = 903

    PostX2 = 1000
    PostX4 = 1001
    PostXn = 1002
    BaseDim = 1003

    MinDim = 1100
    MaxDim = 1101
    D1102 = 1102
    X45Deg = 1103

    MultiplyX2 = 1200
    MultiplyX4 = 1201
    MultiplyXn = 1202
    MultiplyXnFullCircle = 1203

    ResetPrefix = 1300
    ResetDim = 1301
    ResetPostfix = 1302
    ResetAll = 1303

    DimValueNominal = 1400
    DimValueTolerance = 1401
    DimValueTolClass = 1402
    DimValueHoleShaft = 1403

End Enum

''' <summary>
''' groups for the tool-option 'DimGroupString'
''' </summary>
Public Enum NavGroups As Integer
    NGFavorites = 0
    NGLinesAndSymbols = 1
    NGArrows = 2
    NGPosition = 3
    NGPrefix = 4
    NGSpecial = 5
    NGReset = 6
    NGDimType = 7
End Enum

#End Region ' Public Enums:

#Region " API: "
    ''' <summary>
    ''' Handles are passed as 32-bit Integer. GetDC with a window handle of zero returns the device
    ''' context of the entire screen, which GetDisplayResolution relies on.
    ''' </summary>
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' Index values accepted by GetDeviceCaps; of the two, only LOGPIXELSX is read in this module.
    ''' </summary>
    Private Const LOGPIXELSX = 88  '  Horizontal dpi
    Private Const LOGPIXELSY = 90  '  Vertical dpi

#End Region 'API

#Region " Public Variables: "

Public RepeatCount As Integer
''' <summary>
''' Count used by the MultiplyX2, MultiplyX4, MultiplyXn and PostXn commands. GenerateCountStrings
''' stores it when called with IsFullCircle False.
''' </summary>
Public CurrentRepeatCount As Integer
''' <summary>
''' Count for MultiplyXnFullCircle, which divides 360 by it. GenerateCountStrings stores it when
''' called with IsFullCircle True.
''' </summary>
Public RepeatCount360 As Integer
''' <summary>
''' Prefix is plain "n x" text, e.g. "3 x", used as-is for radial and diameter multipliers.
''' PrefixFormat and PrefixFormatAng are String.Format patterns taking {0} as the count and {1} as
''' the per-item value, for linear and angular dimensions respectively.
''' </summary>
Public Prefix As String
Public PrefixFormat As String
Public PrefixFormatAng As String
''' <summary>
''' Written after the value to close the text opened by the patterns, e.g. ")" or "( = 360° )"; it
''' is empty when DoSum is False.
''' </summary>
Public Suffix As String
Public SuffixFormat As String
''' <summary>
''' When True, multiplier prefixes also show the per-item value and an equals sign, so the dimension
''' reads as a sum; when False only "n x" is shown. It is read only inside GenerateCountStrings, so
''' a change takes effect at the next call.
''' </summary>
Public DoSum As Boolean = True
#End Region ' Public Variables:

#Region " Public Functions: "

    ''' <summary>
    ''' Stores Count in either RepeatCount360 or CurrentRepeatCount and rebuilds every prefix and
    ''' suffix pattern. It must run before SetDim handles a multiplier command, with IsFullCircle
    ''' matching that command, because the full-circle and partial patterns overwrite each other.
    ''' Example with DoSum True, Count 4, IsFullCircle False: Prefix "4 x", PrefixFormat "{0} x
    ''' {1:0.#} ( =", PrefixFormatAng "{0} x {1:0.#}° ( =", Suffix ")".
    ''' </summary>
    Public Sub GenerateCountStrings(ByVal Count As Integer, ByVal IsFullCircle As Boolean)
        If IsFullCircle Then
            RepeatCount360 = Count
        Else
            CurrentRepeatCount = Count
        End If

        ' Prefix is rebuilt from Count on both paths, so a full-circle call also replaces the
        ' prefix used by the radial and diameter multipliers.
        Prefix = Count.ToString & " x"
        PrefixFormat = "{0} x"
        PrefixFormatAng = ""
        Suffix = ""

        If DoSum = True Then
            ' Full circle changes only the angular pattern, and the suffix states the total. For
            ' example, Count 8 gives "8 x 45°" followed by "( = 360° )". PrefixFormat keeps the
            ' "{0} x" value set above.
            If IsFullCircle Then
                PrefixFormatAng = "{0} x {1:0.#}°"
                Suffix = "( = 360° )"
            Else
                PrefixFormat = "{0} x {1:0.#} ( ="
                PrefixFormatAng = "{0} x {1:0.#}° ( ="
                Suffix = ")"
            End If
        Else
            ' Without summing, neither pattern has a {1} placeholder, so String.Format ignores the
            ' per-item value it is given and the suffix is empty.
            PrefixFormat = "{0} x"
            PrefixFormatAng = "{0} x"
            Suffix = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns the screen's horizontal pixels per logical inch, for example 96 at default scaling.
    ''' hwnd is never assigned and stays 0, which makes GetDC return the whole-screen device
    ''' context.
    ''' </summary>
    Public Function GetDisplayResolution() As Integer
        Dim hdcScreen As Integer
        Dim hwnd As Integer

        hdcScreen = GetDC(hwnd)
        Return GetDeviceCaps(hdcScreen, LOGPIXELSX)

    End Function

    ''' <summary>
    ''' Applies one command to SelectedDim and returns True when the command was applicable. False
    ''' signals an unsuitable dimension type, an unsuitable display type or missing tolerance data,
    ''' and the tolerance branches also beep. Some branches change nothing yet still return True,
    ''' e.g. PrefixDiameter on an angular dimension or a tolerance SubFunction outside the handled
    ''' range. Only the three DimValue commands read SubFunction. Multiplier commands read
    ''' CurrentRepeatCount, RepeatCount360 and the pattern fields, so GenerateCountStrings must have
    ''' run for the matching count.
    ''' </summary>
    Public Function SetDim(ByVal FunctionNumber As DimFunctions, ByVal SubFunction As Integer, _
                      ByRef SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension) As Boolean
        Dim dimType As SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants
        Dim termType As SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants
        ' Outputs of GetTerminatorAtIndex. x1, y1, z1 and x2, y2, z2 are the two terminator
        ' positions; the remaining values are filled but never read by the direction logic.
        Dim x1, y1, z1, x2, y2, z2, d2, h2, d1, h1, d3, h3, t1 As Double
        Dim DispData As SolidEdgeFrameworkSupport_VALRETIA.DisplayData
        Dim TermVisible As Boolean
        Dim TermPosition As Boolean
        Dim Is3d As Boolean
        Dim res As Boolean = True
        Dim arrowDir As Short
        Dim height As Double

        ' Any active document type other than a draft counts as 3D. Its terminator coordinates go
        ' through Calc3dVectorDirection, which falls back to the 2D classification only when both
        ' Z values are within 1e-7 of zero.
        Is3d = Not (VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument)

        ' Stays True unless a branch rejects the command; it is the function's result.
        Dim ValidButton As Boolean = True

        With SelectedDim
            'Get the dimension type for this dimension
            dimType = .DimensionType

            ' Each branch checks the dimension type or display type itself and there is no shared
            ' validation, so a new command needs its own checks here.
            Select Case FunctionNumber
                Case DimFunctions.NoFunction

                    ValidButton = False

                ' LineArrowLeft, for linear and circular-diameter dimensions: first restore
                ' arrowheads and projection lines at both ends, then read the two terminators and
                ' classify their direction. Codes 3-6 (second terminator left of, or straight
                ' below, the first) select origin-only display; codes 0, 1, 2 and 7 select
                ' extension-only display. Example: terminators at (0,0) and (0.05,0) give code 0,
                ' so the extension display is chosen.
                Case DimFunctions.LineArrowLeft

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead

                        DispData = .GetDisplayData
                        ' With fewer than two terminators no direction can be tested, and the
                        ' style stays at arrowheads on both ends.
                        If DispData.GetTerminatorCount >= 2 Then

                            DispData.GetTerminatorAtIndex(0, termType, TermVisible, _
                                                          x1, y1, z1, d1, h1, t1, _
                                                          d2, h2, d3, h3)
                            DispData.GetTerminatorAtIndex(1, termType, TermVisible, _
                                                                               x2, y2, z2, d1, h1, d3, _
                                                                               d2, h2, d3, h3)
                            'Check if x2 < x1
                            If Is3d Then
                                arrowDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                            Else
                                arrowDir = CalcVectorDirection(x1, y1, x2, y2)
                            End If

                            ' Code -1, meaning both terminators sit at the same point, matches
                            ' neither case and also leaves both ends displayed.
                            Select Case arrowDir
                                Case 3, 4, 5, 6                                                       'x2 < x1
                                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayOrigin
                                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjOrigin
                                Case 0, 1, 2, 7
                                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayExtension
                                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjExtension
                            End Select

                        End If
                    Else

                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayExtension             'this tool pack function sets arrows to the right and left: arrows not displayed left and displayed right
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjExtension

                    End If

                ' Mirrors LineArrowLeft with the origin and extension displays swapped; other
                ' dimension types get origin-only display without a direction test.
                Case DimFunctions.LineArrowRight

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead

                        DispData = .GetDisplayData
                        If DispData.GetTerminatorCount >= 2 Then

                            DispData.GetTerminatorAtIndex(0, termType, TermVisible, _
                                                          x1, y1, z1, d1, h1, t1, _
                                                          d2, h2, d3, h3)
                            DispData.GetTerminatorAtIndex(1, termType, TermVisible, _
                                                                               x2, y2, z2, d1, h1, d3, _
                                                                               d2, h2, d3, h3)
                            'Check if x2 < x1
                            If Is3d Then
                                arrowDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                            Else
                                arrowDir = CalcVectorDirection(x1, y1, x2, y2)
                            End If

                            Select Case arrowDir
                                Case 3, 4, 5, 6                                                       'x2 < x1
                                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayExtension
                                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjExtension
                                Case 0, 1, 2, 7
                                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayOrigin
                                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjOrigin
                            End Select

                        End If
                    Else

                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayOrigin             'this tool pack function sets arrows to the right and left: arrows displayed left and not displayed right
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjOrigin

                    End If

                ' LineArrowBoth and LineArrowNone set arrowheads at both ends for any dimension
                ' type. None differs only by hiding the projection lines, and neither touches
                ' TerminatorPosition.
                Case DimFunctions.LineArrowBoth

                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead

                Case DimFunctions.LineArrowNone

                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjNone
                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead

                ' LineArrowsInside and LineArrowsOutside restore the both-ends arrow style, then
                ' set TerminatorPosition False or True respectively. The radial commands below use
                ' the same property.
                Case DimFunctions.LineArrowsInside

                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .TerminatorPosition = False

                Case DimFunctions.LineArrowsOutside

                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .TerminatorPosition = True


                ' PointRight: TerminatorPosition is saved first and written back at the end of the
                ' two-terminator path. Arrowheads are reset on both ends, then the direction code
                ' decides which end becomes a point: codes 3-6 change the origin terminator, codes
                ' 0, 1, 2 and 7 the other one. For types other than linear and circular diameter
                ' no direction is tested, and the non-origin end becomes the point.
                Case DimFunctions.PointRight

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        TermPosition = .TerminatorPosition

                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead

                        DispData = .GetDisplayData
                        If DispData.GetTerminatorCount >= 2 Then

                            DispData.GetTerminatorAtIndex(0, termType, TermVisible, _
                                                          x1, y1, z1, d1, h1, t1, _
                                                          d2, h2, d3, h3)
                            DispData.GetTerminatorAtIndex(1, termType, TermVisible, _
                                                                               x2, y2, z2, d1, h1, d3, _
                                                                               d2, h2, d3, h3)
                            'Check if x2 < x1
                            If Is3d Then
                                arrowDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                            Else
                                arrowDir = CalcVectorDirection(x1, y1, x2, y2)
                            End If

                            Select Case arrowDir
                                Case 3, 4, 5, 6                                                       'x2 < x1
                                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorPoint
                                Case 0, 1, 2, 7
                                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorPoint            'this tool pack function sets arrows to the right and left: point displayed left and arrow displayed right
                                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                            End Select
                            .TerminatorPosition = TermPosition
                        End If

                    Else

                        TermPosition = .TerminatorPosition
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorPoint            'this tool pack function sets arrows to the right and left: point displayed left and arrow displayed right
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                        .TerminatorPosition = TermPosition

                    End If

                ' Mirrors PointRight with the ends swapped. Here TerminatorPosition is also forced
                ' False before the display data is read, so the coordinates are taken with that
                ' setting in effect; the saved value is written back once two terminators were
                ' found.
                Case DimFunctions.PointLeft


                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then
                        TermPosition = .TerminatorPosition

                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead

                        .TerminatorPosition = False


                        DispData = .GetDisplayData
                        If DispData.GetTerminatorCount >= 2 Then

                            DispData.GetTerminatorAtIndex(0, termType, TermVisible, _
                                                          x1, y1, z1, d1, h1, t1, _
                                                          d2, h2, d3, h3)
                            DispData.GetTerminatorAtIndex(1, termType, TermVisible, _
                                                                               x2, y2, z2, d1, h1, t1, _
                                                                               d2, h2, d3, h3)

                            'Check if x2 < x1
                            If Is3d Then
                                arrowDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                            Else
                                arrowDir = CalcVectorDirection(x1, y1, x2, y2)
                            End If

                            Select Case arrowDir
                                Case 3, 4, 5, 6                                                       'x2 < x1
                                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorPoint            'this tool pack function sets arrows to the right and left: point displayed left and arrow displayed right
                                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                                Case 0, 1, 2, 7
                                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorPoint
                            End Select
                            .TerminatorPosition = TermPosition
                        End If
                    Else
                        TermPosition = .TerminatorPosition
                        .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorPoint
                        .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead            'this tool pack function sets arrows to the right and left: point displayed left and arrow displayed right
                        .TerminatorPosition = TermPosition
                    End If


                ' Works for every dimension type: points on both ends, both terminators and
                ' projection lines displayed, and TerminatorPosition preserved around the style
                ' writes.
                Case DimFunctions.PointBoth

                    TermPosition = .TerminatorPosition

                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorPoint            'this tool pack function sets arrows to the right and left: point displayed left and arrow displayed right
                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorPoint
                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                    .TerminatorPosition = TermPosition

                ' DiameterBent and DiameterNotBent switch the text orientation between bent and
                ' horizontal, only for radial-diameter and radial dimensions; any other type
                ' returns False.
                Case DimFunctions.DiameterBent

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then
                        .Style.TextOrientation = SolidEdgeFrameworkSupport_VALRETIA.DimTextOrientationConstants.seDimTextBent
                    Else
                        ValidButton = False
                    End If

                Case DimFunctions.DiameterNotBent

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then
                        .Style.TextOrientation = SolidEdgeFrameworkSupport_VALRETIA.DimTextOrientationConstants.seDimTextHorizontal
                    Else
                        ValidButton = False
                    End If


                ' The three radius-line commands apply only to radial dimensions. NotConnect and
                ' Connect set LineConnect False or True and both force TerminatorPosition False.
                ' ConnInside only sets TerminatorPosition True and leaves LineConnect as it was.
                Case DimFunctions.RadiusLineNotConnect

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then
                        .Style.LineConnect = False
                        .TerminatorPosition = False
                    Else
                        ValidButton = False
                    End If


                Case DimFunctions.RadiusLineConnect

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then
                        .Style.LineConnect = True
                        .TerminatorPosition = False
                    Else
                        ValidButton = False
                    End If


                Case DimFunctions.RadiusLineConnInside
                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then
                        .TerminatorPosition = True
                    Else
                        ValidButton = False
                    End If

                ' Places the break as a fraction of the dimension line; 0.5 is the midpoint.
                Case DimFunctions.ValueCenter

                    .BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.sePrecentage
                    .BreakDistance = 0.5

                ' ValueRight: arrowDir starts at -1, so an unsupported type, fewer than two
                ' terminators or coincident terminators change nothing. Radial dimensions skip the
                ' terminator test and are treated as code 0. Codes 3-6 put the break after the
                ' value and codes 0, 1, 2 and 7 before it, each with a break distance of one
                ' thousandth of the style's text height; for example, height 0.0035 gives
                ' 0.0000035.
                Case DimFunctions.ValueRight

                    'we want to move the value to the outside end of the two arrows
                    'we need to check if the arrows go to the right or the left
                    arrowDir = -1

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        ' Both terminators and projection lines are switched on before the display
                        ' data is read. Unlike the arrow commands, the terminator types are left
                        ' unchanged.
                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth

                        DispData = .GetDisplayData
                        If DispData.GetTerminatorCount >= 2 Then

                            DispData.GetTerminatorAtIndex(0, termType, TermVisible, _
                                                          x1, y1, z1, d1, h1, t1, _
                                                          d2, h2, d3, h3)
                            DispData.GetTerminatorAtIndex(1, termType, TermVisible, _
                                                                               x2, y2, z2, d1, h1, t1, _
                                                                               d2, h2, d3, h3)
                            'Check if x2 < x1
                            If Is3d Then
                                arrowDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                            Else
                                arrowDir = CalcVectorDirection(x1, y1, x2, y2)
                            End If
                        End If

                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then
                        arrowDir = 0
                    End If


                    Select Case arrowDir
                        Case -1

                        Case 3, 4, 5, 6
                            .BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.seDimBreakPositionAfter
                            height = .Style.Height
                            .BreakDistance = height / 1000

                        Case 0, 1, 2, 7
                            .BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.seDimBreakPositionBefore
                            height = .Style.Height
                            .BreakDistance = height / 1000

                    End Select

                ' Same test as ValueRight with the Before and After positions swapped.
                Case DimFunctions.ValueLeft

                    'we want to move the value to the outside end of the two arrows
                    'we need to check if the arrows go to the right or the left
                    arrowDir = -1

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth

                        DispData = .GetDisplayData
                        If DispData.GetTerminatorCount >= 2 Then

                            DispData.GetTerminatorAtIndex(0, termType, TermVisible, _
                                                          x1, y1, z1, d1, h1, t1, _
                                                          d2, h2, d3, h3)
                            DispData.GetTerminatorAtIndex(1, termType, TermVisible, _
                                                                               x2, y2, z2, d1, h1, t1, _
                                                                               d2, h2, d3, h3)
                            'Check if x2 < x1
                            If Is3d Then
                                arrowDir = Calc3dVectorDirection(x1, y1, z1, x2, y2, z2)
                            Else
                                arrowDir = CalcVectorDirection(x1, y1, x2, y2)
                            End If
                        End If

                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then
                        arrowDir = 0
                    End If


                    Select Case arrowDir
                        Case -1

                        Case 3, 4, 5, 6
                            .BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.seDimBreakPositionBefore
                            height = .Style.Height
                            .BreakDistance = height / 1000

                        Case 0, 1, 2, 7
                            .BreakPosition = SolidEdgeFrameworkSupport_VALRETIA.DimBreakPositionConstants.seDimBreakPositionAfter
                            height = .Style.Height
                            .BreakDistance = height / 1000

                    End Select

                ' Toggles the text background fill and brings the dimension to the front, so
                ' repeated use alternates the fill on and off.
                Case DimFunctions.ValueBackground

                    .Style.TextAutoFillBackground = Not .Style.TextAutoFillBackground
                    .BringToFront()

                ' Linear dimensions toggle the prefix between empty and "%DI"; any other existing
                ' prefix is left untouched. Radial, radial-diameter and circular-diameter
                ' dimensions toggle AutoSuppressDiameter instead, and symmetric diameters toggle
                ' their symbol suppression. Other types change nothing but still return True.
                Case DimFunctions.PrefixDiameter

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Then

                        If .PrefixString = "" Then
                            .PrefixString = "%DI"
                        ElseIf .PrefixString = "%DI" Then
                            .PrefixString = ""
                        End If

                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then
                        .Style.AutoSuppressDiameter = Not .Style.AutoSuppressDiameter
                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeSymmetricDiameter Then
                        .Style.SuppressSymmetricDiameterSymbol = Not .Style.SuppressSymmetricDiameterSymbol
                    End If


                ' Unlike PrefixDiameter this only switches the symbol off. It empties the linear
                ' prefix whatever it holds, and it sets the suppression flags True rather than
                ' toggling them.
                Case DimFunctions.PrefixDiamOff

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Then

                        .PrefixString = ""

                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        .Style.AutoSuppressDiameter = True

                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeSymmetricDiameter Then
                        .Style.SuppressSymmetricDiameterSymbol = True
                    End If

                ' Linear dimensions always get this prefix. Symmetric diameters get it only when
                ' the style places the symbol before the text; every other type returns False.
                Case DimFunctions.PrefixSquare

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Then
                        .PrefixString = "%SQ"
                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeSymmetricDiameter _
                        And .Style.SymbolPosition = SolidEdgeFrameworkSupport_VALRETIA.DimSymbolPositionConstants.seDimSymbolBeforeText Then
                        .PrefixString = "%SQ"
                    Else
                        ValidButton = False
                    End If

                Case DimFunctions.PrefixWidthFlats

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Then
                        .PrefixString = "SW"
                    Else
                        ValidButton = False
                    End If

                ' The tilde and "Sys" prefixes replace any existing prefix on every dimension
                ' type, with no type check.
                Case DimFunctions.PrefixTilde

                    .PrefixString = "~"

                Case DimFunctions.PrefixSystem

                    .PrefixString = "Sys"

                ' The sphere-diameter prefix accepts linear and all three diameter types, the
                ' sphere-radius prefix radial only; both overwrite the existing prefix.
                Case DimFunctions.PrefixSphereDiameter

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeSymmetricDiameter Then

                        .PrefixString = "S%DI"

                    Else
                        ValidButton = False
                    End If

                Case DimFunctions.PrefixSphereRadius

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then

                        .PrefixString = "S"

                    Else
                        ValidButton = False
                    End If

                ' The arc-length and developed-length prefixes each require one dimension type:
                ' arc length and linear respectively.
                Case DimFunctions.PrefixArcLength

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeArcLength Then
                        .PrefixString = "%AL"
                    Else
                        ValidButton = False
                    End If

                Case DimFunctions.PrefixDevelopedLength

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Then

                        .PrefixString = "%IL"

                    Else
                        ValidButton = False
                    End If

                ' Toggles between the reference display and the plain no-parenthesis display. Any
                ' display type other than the reference one, such as base or a tolerance display,
                ' is replaced by the reference type.
                Case DimFunctions.ReferenceDim

                    If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeRefNoParen Then
                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    Else
                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeRefNoParen
                    End If

                ' Toggles square brackets around the value. The dimension counts as bracketed only
                ' when the prefix is exactly "[" and the suffix exactly "]". Inspection is cleared
                ' and the display reset to plain on both paths, so this command does not leave
                ' brackets combined with inspection.
                Case DimFunctions.BaseSizeDim

                    If .PrefixString = "[" And .SuffixString = "]" Then
                        .PrefixString = ""
                        .SuffixString = ""
                    Else
                        .PrefixString = "["
                        .SuffixString = "]"
                    End If
                    .Inspection = False
                    .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen

                ' First removes the base display and the bracket pair that BaseSizeDim adds, then
                ' flips the Inspection flag. After turning inspection on, the result therefore
                ' carries neither of those.
                Case DimFunctions.InspectionDim

                    If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeBaseNoParen Then
                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    End If

                    If .PrefixString = "[" And .SuffixString = "]" Then
                        .PrefixString = ""
                        .SuffixString = ""
                    End If
                    .Inspection = Not .Inspection

                ' Clears all four text additions and inspection, then toggles the base display.
                ' The cleared strings are not restored when the base display is toggled off again.
                Case DimFunctions.BaseDim

                    .SuperfixString = ""
                    .SubfixString = ""
                    .PrefixString = ""
                    .SuffixString = ""
                    .Inspection = False

                    If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeBaseNoParen Then
                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    Else
                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeBaseNoParen
                    End If

                ' Replaces the shown value with "=" through the override text, after clearing all
                ' four text additions and the NTS symbol. It accepts linear, angular, arc-length,
                ' coordinate and circular-diameter dimensions. ReferenceEqual does the same with
                ' "(=)" but does not accept circular diameters.
                Case DimFunctions.Equal

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeAngular Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeArcLength Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCoordinate Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        .SuperfixString = ""
                        .SubfixString = ""
                        .PrefixString = ""
                        .SuffixString = ""
                        .OverrideString = "="
                        .Style.NTSSymbol = SolidEdgeFrameworkSupport_VALRETIA.DimNTSTypeConstants.seDimNTSNoSymbol

                    Else
                        ValidButton = False
                    End If

                Case DimFunctions.ReferenceEqual
                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeAngular Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeArcLength Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCoordinate Then

                        .SuperfixString = ""
                        .SubfixString = ""
                        .PrefixString = ""
                        .SuffixString = ""
                        .OverrideString = "(=)"
                        .Style.NTSSymbol = SolidEdgeFrameworkSupport_VALRETIA.DimNTSTypeConstants.seDimNTSNoSymbol

                    Else
                        ValidButton = False
                    End If
                ' Removes a "%TS" prefix if present and switches to the NoParenSS display type.
                ' Only radial-diameter, circular-diameter, linear and radial dimensions qualify.
                Case DimFunctions.HoleCallout
                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Or _
                        dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Then

                        If .PrefixString = "%TS" Then .PrefixString = ""
                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispTypeNoParenSS
                    Else
                        ValidButton = False
                    End If
                ' The repeat suffixes overwrite any existing suffix on every dimension type. The
                ' 2x and 4x forms are fixed text, while PostXn uses CurrentRepeatCount as it
                ' stands; for example, 6 gives "(6x)".
                Case DimFunctions.PostX2

                    .SuffixString = "(2x)"

                Case DimFunctions.PostX4

                    .SuffixString = "(4x)"

                Case DimFunctions.PostXn

                    .SuffixString = "(" & CurrentRepeatCount & "x)"

                ' Min, max and x45° likewise replace the whole suffix.
                Case DimFunctions.MinDim

                    .SuffixString = "min"

                Case DimFunctions.MaxDim

                    .SuffixString = "max"

                Case DimFunctions.X45Deg

                    .SuffixString = "x45°"

                ' All three multipliers format with CurrentRepeatCount, so the count and patterns
                ' from GenerateCountStrings decide the text. Angular: the per-item angle is the
                ' value in radians divided by the count, times 180/π, e.g. π/2 over 3 gives "3 x
                ' 30° ( =". Linear: the value is scaled by 1000 before dividing, e.g. 0.1 over 4
                ' gives "4 x 25 ( =". Radial and diameter types get the plain Prefix and keep
                ' their own suffix.
                Case DimFunctions.MultiplyX2

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeAngular Then
                        .PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, .Value / CurrentRepeatCount * 180 / Math.PI)
                        .SuffixString = Suffix
                        ' A projected display, which MultiplyXnFullCircle sets, is turned back to
                        ' plain so a partial-count multiplier does not keep it.
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Then
                        ' / is floating-point division here, so a CurrentRepeatCount of 0 puts an
                        ' infinite or NaN value into the text rather than raising an exception.
                        .PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, .Value * 1000 / CurrentRepeatCount)
                        .SuffixString = Suffix
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Or _
                            dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or _
                            dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        .PrefixString = Prefix
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    Else
                        ValidButton = False
                    End If

                ' MultiplyX4 and MultiplyXn repeat the MultiplyX2 logic line for line.
                Case DimFunctions.MultiplyX4

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeAngular Then
                        .PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, .Value / CurrentRepeatCount * 180 / Math.PI)
                        .SuffixString = Suffix
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Then
                        .PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, .Value * 1000 / CurrentRepeatCount)
                        .SuffixString = Suffix
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Or _
                            dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or _
                            dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        .PrefixString = Prefix
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    Else
                        ValidButton = False
                    End If

                Case DimFunctions.MultiplyXn

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeAngular Then
                        .PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, .Value / CurrentRepeatCount * 180 / Math.PI)
                        .SuffixString = Suffix
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeLinear Then
                        .PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, .Value * 1000 / CurrentRepeatCount)
                        .SuffixString = Suffix
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    ElseIf dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadial Or _
                            dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeRadialDiameter Or _
                            dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeCircularDiameter Then

                        .PrefixString = Prefix
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    Else
                        ValidButton = False
                    End If

                ' Angular only. The per-item angle is 360 divided by RepeatCount360, and
                ' String.Format rounds it to one decimal, e.g. 8 gives "8 x 45°" and 7 gives "7 x
                ' 51.4°". The "( = 360° )" suffix appears only when GenerateCountStrings last ran
                ' with IsFullCircle True and DoSum True. The command also switches to the
                ' projected display and keeps only the extension terminator and projection line.
                Case DimFunctions.MultiplyXnFullCircle

                    If dimType = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTypeAngular Then
                        .PrefixString = String.Format(PrefixFormatAng, RepeatCount360, 360 / RepeatCount360)
                        .SuffixString = Suffix
                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispProjectedAndNoParen
                        .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayExtension
                        .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjExtension
                    Else
                        ValidButton = False
                    End If

                ' ResetPrefix, ResetDim and ResetPostfix each clear one aspect. ResetDim resets
                ' the display type, background fill and override text but leaves the prefix and
                ' suffix.
                Case DimFunctions.ResetPrefix

                    .PrefixString = ""

                Case DimFunctions.ResetDim

                    .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    .Style.TextAutoFillBackground = False
                    .OverrideString = ""

                Case DimFunctions.ResetPostfix

                    .SuffixString = ""

                ' Returns the dimension to plain text with arrowheads on both ends. It clears
                ' every text addition including SubfixString2, plus inspection, the override text,
                ' the NTS symbol, the tolerance strings and the background fill. It also resets
                ' the symbol position to automatic and sets TerminatorPosition False.
                Case DimFunctions.ResetAll

                    .SuperfixString = ""
                    .SubfixString = ""
                    .SubfixString2 = ""
                    .PrefixString = ""
                    .SuffixString = ""
                    .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    .Inspection = False
                    .OverrideString = ""
                    .Style.NTSSymbol = SolidEdgeFrameworkSupport_VALRETIA.DimNTSTypeConstants.seDimNTSNoSymbol
                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .Style.TerminatorDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimTermDisplayTypeConstants.seDimTermDisplayBoth
                    .Style.ProjectionLineDisplay = SolidEdgeFrameworkSupport_VALRETIA.DimProjDisplayTypeConstants.seDimProjBoth
                    .Style.OriginTerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .Style.TerminatorType = SolidEdgeFrameworkSupport_VALRETIA.DimTermTypeConstants.igTerminatorArrowHead
                    .Style.SymbolPosition = SolidEdgeFrameworkSupport_VALRETIA.DimSymbolPositionConstants.seDimSymbolAutomatic
                    .Style.TextAutoFillBackground = False
                    .TerminatorPosition = False
                    .PrimaryUpperTolerance = ""
                    .PrimaryToleranceSymbol = ""
                    .PrimaryLowerTolerance = ""

                ' Sets the plain display and removes a bracket pair added by BaseSizeDim; any
                ' other prefix and suffix are kept.
                Case DimFunctions.DimValueNominal
                    .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen
                    If .PrefixString = "[" And .SuffixString = "]" Then
                        .PrefixString = ""
                        .SuffixString = ""
                    End If

                ' First the current display type must be one that can carry tolerances; the two
                ' alpha types count only when SolidEdgeMPack exceeds 1. Then at least one of the
                ' upper and lower tolerances must be non-empty. SubFunction 0 selects the plain ±
                ' form, 1 the alpha form and 2 the alpha ± form; other values change nothing yet
                ' return True. Failure at any check or conversion beeps and returns False.
                Case DimFunctions.DimValueTolerance
                    If VALRETIATool.SolidEdgeMPack > 1 Then
                        res = (.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen Or _
                               .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin Or _
                               .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlpha Or _
                               .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlphaPlusMinus)
                    Else
                        res = (.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen Or _
                               .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin)
                    End If

                    If res Then
                        'the dimension can support tolerances check if there are tolerances
                        res = Not (String.IsNullOrEmpty(SelectedDim.PrimaryUpperTolerance) And _
                               String.IsNullOrEmpty(SelectedDim.PrimaryLowerTolerance))
                    End If

                    If res Then
                        Select Case SubFunction
                            ' From an alpha display, UnitToAlphaTol strips a leading ± and sets
                            ' the plain ± display. From any other type, RemoveAlphaTolSigns drops
                            ' a leading + on the upper value and a leading - on the lower before
                            ' the display switches, e.g. "+0.1" and "-0.05" become "0.1" and
                            ' "0.05".
                            Case 0  'Unilateral
                                Select Case .DisplayType
                                    Case SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin
                                        Exit Select
                                    Case SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlpha, SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlphaPlusMinus
                                        UnitToAlphaTol(SelectedDim)
                                    Case Else
                                        RemoveAlphaTolSigns(SelectedDim)
                                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin
                                End Select
                            ' From the alpha ± display only the type changes. Otherwise
                            ' AlphaToUnitTol rewrites both tolerances with explicit signs and sets
                            ' the alpha display. If either value fails to parse, it returns False
                            ' and nothing is written.
                            Case 1  'Add Tol (alpha)
                                Select Case .DisplayType
                                    Case SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlpha
                                        Exit Select
                                    Case SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlphaPlusMinus
                                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlpha
                                    Case Else
                                        If Not AlphaToUnitTol(SelectedDim) Then
                                            ValidButton = False
                                            Beep()
                                        End If

                                End Select
                            ' As in case 1, but after a successful conversion the display becomes
                            ' the ± variant, replacing the alpha type that AlphaToUnitTol wrote.
                            Case 2  'Add Tol (Alpha ±)
                                Select Case .DisplayType
                                    Case SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlphaPlusMinus
                                        Exit Select
                                    Case SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlpha
                                        .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlphaPlusMinus
                                    Case Else
                                        If AlphaToUnitTol(SelectedDim) Then
                                            .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlphaPlusMinus
                                        Else
                                            ValidButton = False
                                            Beep()
                                        End If
                                End Select
                            Case Else 'ignore

                        End Select
                    Else
                        ValidButton = False
                        Beep()
                    End If

                ' Accepted start types are plain, ±, the two class types and the alpha class type.
                ' From plain, a tolerance symbol and at least one of the shaft or hole class
                ' strings are required, and UseStandardLimitAndFitTolerance is set True even when
                ' that test fails. From any other accepted type the flag must already be True.
                ' SubFunction 0 to 3 then picks the no-paren class, ±, class or alpha class
                ' display.
                Case DimFunctions.DimValueTolClass

                    res = (.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen Or _
                           .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin Or _
                           .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenClass Or _
                           .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeClass Or _
                           .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispDimAndClassTolAlpha)

                    If res Then
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen Then
                            'the dimension can support tolerances check if there are tolerances or classes
                            res = Not (.PrimaryToleranceSymbol = "") And _
                                  (Not (.ShaftClassString = "") Or Not (.HoleClassString = ""))
                            .UseStandardLimitAndFitTolerance = True
                        ElseIf .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin Then
                            res = .UseStandardLimitAndFitTolerance
                        Else
                            res = .UseStandardLimitAndFitTolerance
                        End If
                    End If

                    If res Then
                        Select Case SubFunction
                            Case 0
                                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenClass
                            Case 1
                                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin
                            Case 2
                                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeClass
                            Case 3
                                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispDimAndClassTolAlpha
                            Case Else

                        End Select
                    Else
                        ValidButton = False
                        Beep()
                    End If

                ' Works like DimValueTolClass, but from plain it requires the tolerance symbol and
                ' both class strings. SubFunction 0 to 2 selects DimNP, DimPlusMin or
                ' HoleShaftNoParenDimPlusMin.
                Case DimFunctions.DimValueHoleShaft

                    res = (.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen Or _
                           .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeDimNP Or _
                           .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeDimPlusMin Or _
                           .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeHoleShaftNoParenDimPlusMin)

                    If res Then
                        If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParen Then
                            'the dimension can support tolerances check if there are tolerances or classes
                            res = Not (.PrimaryToleranceSymbol = "") And _
                                  Not (.ShaftClassString = "") And _
                                  Not (.HoleClassString = "")
                            .UseStandardLimitAndFitTolerance = True
                        Else
                            res = .UseStandardLimitAndFitTolerance
                        End If
                    End If

                    If res Then
                        Select Case SubFunction
                            Case 0
                                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeDimNP
                            Case 1
                                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeDimPlusMin
                            Case 2
                                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeHoleShaftNoParenDimPlusMin
                            Case Else

                        End Select
                    Else
                        ValidButton = False
                        Beep()
                    End If

                ' Any code without its own branch shows a message box and returns False.
                Case Else
                    ValidButton = False
                    MsgBox("Wat is?")


            End Select

        End With

        Return ValidButton

    End Function

    ''' <summary>
    ''' Only MultiplyXn and MultiplyXnFullCircle get a generated tip. The count stored in the tool's
    ''' private options is passed as the single parameter of the localized string whose key ends in
    ''' the four-digit code, e.g. 1203 gives "ToolTips.Button1203". Every other code returns an
    ''' empty string.
    ''' </summary>
    Public Function GetSpecialToolTip(ByVal Func As DimFunctions, ByVal TNls As VALRETIA.Framework.Text.NLS) As String
        Dim NLID As Integer
        Dim RepeatNumber As String
        Dim RepeatNumber360 As String
        Dim StringParams() As String


        If Func = DimEdFunctions.DimFunctions.MultiplyXn Then
            ' The count shown is read from the stored tool options, not from the module's
            ' CurrentRepeatCount.
            RepeatNumber = DirectCast(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties).DimCountNumber

            ' New String(0) {...} creates a one-element array holding the count text.
            StringParams = New String(0) {RepeatNumber}
            Return VALRETIATool.ToolNls.GetNLString("ToolTips.Button" & Format(CInt(Func), "0000"), NLID, StringParams)
        End If

        If Func = DimEdFunctions.DimFunctions.MultiplyXnFullCircle Then
            RepeatNumber360 = DirectCast(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties).DimCount360Number

            StringParams = New String(0) {RepeatNumber360}
            Return VALRETIATool.ToolNls.GetNLString("ToolTips.Button" & Format(CInt(Func), "0000"), NLID, StringParams)
        End If

        Return ""
    End Function

#End Region ' Public Functions

#Region " Private Methods: "

    ''' <summary>
    ''' Converts the plain tolerances into signed text and applies the alpha display. Each non-empty
    ''' value is parsed first with the current culture, then with the invariant culture. If either
    ''' value fails, nothing is written and False is returned. Empty values stay empty.
    ''' </summary>
    Private Function AlphaToUnitTol(ByVal SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension) As Boolean
        Dim utux As String = ""
        Dim utxl As String = ""
        Dim Upper As Double
        Dim InvalidUpper As Boolean = False
        Dim InvalidLower As Boolean = False
        Dim Lower As Double
        Dim Sign1 As String = ""
        Dim Sign2 As String = ""

        If String.IsNullOrEmpty(SelectedDim.PrimaryUpperTolerance) Then
            utux = ""
        Else
            Try

                ' An unparsable value sets InvalidUpper and leaves Upper at 0; the formatting
                ' below still runs, but its result is discarded by the check further down.
                Upper = CDbl(SelectedDim.PrimaryUpperTolerance)
            Catch ex As Exception
                Try
                    Upper = Double.Parse(SelectedDim.PrimaryUpperTolerance, Globalization.CultureInfo.InvariantCulture)
                Catch ex2 As Exception
                    InvalidUpper = True
                End Try
            End Try
            ' The sign comes from the original text, not the parsed number. A first character
            ' other than + or - defaults to + for the upper value, so "0.1" becomes "+0.1". A
            ' negative number already gets its minus from Format, so "-0.1" stays "-0.1".
            Sign1 = SelectedDim.PrimaryUpperTolerance.Substring(0, 1)
            If Not (Sign1 = "+" Or Sign1 = "-") Then Sign1 = "+"
            If Upper < 0 Then
                ' "#0.0##" keeps between one and three decimals, e.g. 0.1234 becomes "0.123" and
                ' 0.05 stays "0.05".
                utux = Format(Upper, "#0.0##")
            Else
                utux = Sign1 & Format(Upper, "#0.0##")
            End If
        End If

        If String.IsNullOrEmpty(SelectedDim.PrimaryLowerTolerance) Then
            utxl = ""
        Else
            Try

                Lower = CDbl(SelectedDim.PrimaryLowerTolerance)
            Catch ex As Exception
                Try

                    Lower = Double.Parse(SelectedDim.PrimaryLowerTolerance, Globalization.CultureInfo.InvariantCulture)
                Catch ex2 As Exception
                    InvalidLower = True
                End Try
            End Try
            ' For the lower value a missing sign defaults to -, so "0.2" becomes "-0.2", while an
            ' explicit "+0.1" keeps its plus.
            Sign2 = SelectedDim.PrimaryLowerTolerance.Substring(0, 1)
            If Not (Sign2 = "+" Or Sign2 = "-") Then Sign2 = "-"

            If Lower < 0 Then
                utxl = Format(Lower, "0.0##")
            Else
                utxl = Sign2 & Format(Lower, "#0.0##")
            End If
        End If

        ' Checked only after both strings have been examined, so a failing upper value does not
        ' skip the lower one, but neither value is written back.
        If InvalidUpper Or InvalidLower Then Return False

        ' The alpha display type is set before the new strings are stored. Callers such as
        ' SubFunction 2 may replace it afterwards.
        SelectedDim.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlpha
        SelectedDim.PrimaryUpperTolerance = utux
        SelectedDim.PrimaryLowerTolerance = utxl

        Return True

    End Function

    ''' <summary>
    ''' Takes an alpha-form dimension back to the plain ± display. A leading ± is removed from each
    ''' tolerance, e.g. "±0.1" becomes "0.1", and all other text is kept. Any exception while
    ''' reading or writing the dimension is caught and ignored, so this call never reports failure.
    ''' </summary>
    Private Sub UnitToAlphaTol(ByVal SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension)

        Dim utux As String
        Dim utxl As String

        Try
            With SelectedDim
                ' The ± variant is reduced to the plain alpha type before the tolerances are read.
                If .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlphaPlusMinus Then .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.seDimDispAddTolAlpha
                utux = .PrimaryUpperTolerance
                utxl = .PrimaryLowerTolerance
                If Not String.IsNullOrEmpty(utux) AndAlso utux.Substring(0, 1) = "±" Then utux = utux.Substring(1)
                If Not String.IsNullOrEmpty(utxl) AndAlso utxl.Substring(0, 1) = "±" Then utxl = utxl.Substring(1)
                .DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin
                .PrimaryUpperTolerance = utux
                .PrimaryLowerTolerance = utxl
            End With
        Catch ex As Exception
            'the selected item is not a dimension
        End Try

    End Sub

    ''' <summary>
    ''' Removes exactly one leading + from the upper tolerance and one leading - from the lower,
    ''' e.g. "+0.1" and "-0.05" become "0.1" and "0.05". Values without those signs, and empty
    ''' values, are left alone. The display type is not changed here; the caller sets it.
    ''' </summary>
    Private Sub RemoveAlphaTolSigns(ByVal SelectedDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension)

        Dim s As String

        With SelectedDim
            'get the unilateral positive value
            s = .PrimaryUpperTolerance
            If Not String.IsNullOrEmpty(s) Then
                If s.StartsWith("+") Then
                    .PrimaryUpperTolerance = s.Substring(1)
                End If
            End If
            'get the unilateral negative value
            s = .PrimaryLowerTolerance
            If Not String.IsNullOrEmpty(s) Then
                If s.StartsWith("-") Then
                    .PrimaryLowerTolerance = s.Substring(1)
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Classifies the direction from point 1 to point 2 into eight codes, counter-clockwise from
    ''' +X: 0 right, 1 up-right, 2 up, 3 up-left, 4 left, 5 down-left, 6 down, 7 down-right.
    ''' Identical points return -1. Comparisons are exact, so the smallest Y difference moves a
    ''' horizontal line from code 0 or 4 to a diagonal code. Example: (0,0) to (-0.02,0.01) gives 3.
    ''' </summary>
    Private Function CalcVectorDirection( _
                                          ByVal X1 As Double, ByVal Y1 As Double, _
                                          ByVal X2 As Double, ByVal Y2 As Double) As Short

        Dim RetVal As Short = -1

        If Y1 = Y2 And X1 < X2 Then                                 'going from left to right

            RetVal = 0

        ElseIf Y1 < Y2 And X1 < X2 Then                             'going upwards from left to right

            RetVal = 1

        ElseIf Y1 < Y2 And X1 = X2 Then                             'going upwards and no X1 = X2

            RetVal = 2

        ElseIf Y1 < Y2 And X1 > X2 Then                             'going upwards from right to left

            RetVal = 3

        ElseIf Y1 = Y2 And X1 > X2 Then                             'going from right to left

            RetVal = 4

        ElseIf Y1 > Y2 And X1 > X2 Then                             'going downwards from right to left

            RetVal = 5

        ElseIf Y1 > Y2 And X1 = X2 Then                             'going downwards and X1 = X2

            RetVal = 6

        ElseIf Y1 > Y2 And X1 < X2 Then                             'going downwards from left to right

            RetVal = 7

        Else
            RetVal = -1


        End If

        Return RetVal

    End Function

    ''' <summary>
    ''' When both Z values are within 1e-7 of zero, the points are classified in 2D. Otherwise the
    ''' result is 1, which callers group with the codes 0, 2 and 7.
    ''' </summary>
    Private Function Calc3dVectorDirection( _
                                          ByVal X1 As Double, ByVal Y1 As Double, ByVal Z1 As Double, _
                                          ByVal X2 As Double, ByVal Y2 As Double, ByVal Z2 As Double) _
                                                                As Short

        'First make sure Z1 and Z2 are zero
        If System.Math.Abs(Z1) < 0.0000001 And _
            System.Math.Abs(Z2) < 0.0000001 Then

            Return CalcVectorDirection(X1, Y1, X2, Y2)

        End If

        Return 1

    End Function

    ''' <summary>
    ''' Line2String and Line3String join two point strings with "-", giving text such as
    ''' "(12.50,0.00)-(40.00,5.25)". Each coordinate goes through Distance2String.
    ''' </summary>
    Private Function Line2String(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As String

        Line2String = Point2String(x1, y1) & "-" & Point2String(x2, y2)

    End Function

    Private Function Line3String(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As String

        Line3String = Point3String(x1, y1, z1) & "-" & Point3String(x2, y2, z2)

    End Function


    Private Function Point2String(ByVal x1 As Double, ByVal y1 As Double) As String
        Point2String = "(" & Distance2String(x1) & "," & Distance2String(y1) & ")"
    End Function

    Private Function Point3String(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double) As String
        Point3String = "(" & Distance2String(x1) & "," & Distance2String(y1) & "," & Distance2String(z1) & ")"
    End Function

    ''' <summary>
    ''' Scales by 1000 and formats with exactly two decimals, using the current culture's decimal
    ''' separator. For example, 0.0125 gives "12.50" and -0.0004 gives "-0.40".
    ''' </summary>
    Private Function Distance2String(ByVal val As Double) As String
        Distance2String = Format(val * 1000, "0.00")
        Return Distance2String
    End Function

#End Region ' Private Methods:

End Module

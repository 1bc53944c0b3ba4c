' Stand-in: the display settings of Solid Edge's FrameworkSupport dimension (beyond those of 009_Dimension.vb)
' with its style and display data, as the Dimension Editor (008) reads and sets them. Not Solid Edge: a
' dimension holds its display settings and the points of its terminators, which a host or test gives it.
Namespace SolidEdgeFrameworkSupport_VALRETIA

    Public Enum DimTermTypeConstants
        igTerminatorArrowHead = 1
        igTerminatorPoint = 2
    End Enum

    Public Enum DimTermDisplayTypeConstants
        seDimTermDisplayBoth = 0
        seDimTermDisplayOrigin = 1
        seDimTermDisplayExtension = 2
    End Enum

    Public Enum DimProjDisplayTypeConstants
        seDimProjBoth = 0
        seDimProjOrigin = 1
        seDimProjExtension = 2
        seDimProjNone = 3
    End Enum

    Public Enum DimTextOrientationConstants
        seDimTextHorizontal = 0
        seDimTextBent = 1
    End Enum

    Public Enum DimBreakPositionConstants
        sePrecentage = 0
        seDimBreakPositionBefore = 1
        seDimBreakPositionAfter = 2
    End Enum

    Public Enum DimSymbolPositionConstants
        seDimSymbolAutomatic = 0
        seDimSymbolBeforeText = 1
    End Enum

    Public Enum DimNTSTypeConstants
        seDimNTSNoSymbol = 0
    End Enum

    Partial Public Class Dimension
        Private _terminators As New List(Of Double())

        Public Property TerminatorPosition As Boolean
        Public Property BreakPosition As DimBreakPositionConstants
        Public Property BreakDistance As Double
        Public Property PrefixString As String = ""
        Public Property SuffixString As String = ""
        Public Property SuperfixString As String = ""
        Public Property SubfixString As String = ""
        Public Property SubfixString2 As String = ""
        Public Property OverrideString As String = ""
        ''' <summary>Fit classes of the tolerance symbol, e.g. "H7" and "g6".</summary>
        Public Property HoleClassString As String = ""
        Public Property ShaftClassString As String = ""
        Public Property DisplayType As DimDispTypeConstants = DimDispTypeConstants.igDimDispTypeNoParen
        Public Property Inspection As Boolean
        Public Property UseStandardLimitAndFitTolerance As Boolean
        ''' <summary>Raised in the drawing order by BringToFront.</summary>
        Public ReadOnly Property InFront As Boolean

        Public Sub BringToFront()
            _InFront = True
        End Sub

        ''' <summary>Host side: places the terminators (origin first) at these points.</summary>
        Public Sub AddTerminator(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            _terminators.Add(New Double() {x, y, z})
        End Sub

        ''' <summary>The terminators as displayed now: origin first, then the extension end.</summary>
        Public Function GetDisplayData() As DisplayData
            Dim data As New DisplayData
            For i As Integer = 0 To _terminators.Count - 1
                Dim p As Double() = _terminators(i)
                Dim isOrigin As Boolean = (i = 0)
                Dim shown As Boolean = Style.TerminatorDisplay = DimTermDisplayTypeConstants.seDimTermDisplayBoth OrElse
                    (Style.TerminatorDisplay = DimTermDisplayTypeConstants.seDimTermDisplayOrigin) = isOrigin
                data.Add(If(isOrigin, Style.OriginTerminatorType, Style.TerminatorType), shown, p(0), p(1), p(2))
            Next
            Return data
        End Function
    End Class

    Partial Public Class DimStyle
        Public Property TerminatorDisplay As DimTermDisplayTypeConstants = DimTermDisplayTypeConstants.seDimTermDisplayBoth
        Public Property ProjectionLineDisplay As DimProjDisplayTypeConstants = DimProjDisplayTypeConstants.seDimProjBoth
        Public Property OriginTerminatorType As DimTermTypeConstants = DimTermTypeConstants.igTerminatorArrowHead
        Public Property TerminatorType As DimTermTypeConstants = DimTermTypeConstants.igTerminatorArrowHead
        Public Property TextOrientation As DimTextOrientationConstants
        Public Property SymbolPosition As DimSymbolPositionConstants
        Public Property NTSSymbol As DimNTSTypeConstants
        Public Property LineConnect As Boolean
        Public Property TextAutoFillBackground As Boolean
        Public Property AutoSuppressDiameter As Boolean
        Public Property SuppressSymmetricDiameterSymbol As Boolean
        ''' <summary>Text height in millimetres.</summary>
        Public Property Height As Double = 3.5
    End Class

    Partial Public Class DisplayData
        Private _items As New List(Of Object())

        Friend Sub Add(ByVal TermType As DimTermTypeConstants, ByVal Visible As Boolean, ByVal x As Double, ByVal y As Double, ByVal z As Double)
            _items.Add(New Object() {TermType, Visible, x, y, z})
        End Sub

        Public Function GetTerminatorCount() As Integer
            Return _items.Count
        End Function

        ''' <summary>Type, visibility and position of a terminator; the stand-in reports 0 for the
        ''' seven further values (direction and sizes).</summary>
        Public Sub GetTerminatorAtIndex(ByVal Index As Integer, ByRef TermType As DimTermTypeConstants, ByRef Visible As Boolean,
                                        ByRef x As Double, ByRef y As Double, ByRef z As Double,
                                        ByRef Value1 As Double, ByRef Value2 As Double, ByRef Value3 As Double, ByRef Value4 As Double,
                                        ByRef Value5 As Double, ByRef Value6 As Double, ByRef Value7 As Double)
            Dim t As Object() = _items(Index)
            TermType = CType(t(0), DimTermTypeConstants)
            Visible = CBool(t(1))
            x = CDbl(t(2))
            y = CDbl(t(3))
            z = CDbl(t(4))
            Value1 = 0 : Value2 = 0 : Value3 = 0 : Value4 = 0 : Value5 = 0 : Value6 = 0 : Value7 = 0
        End Sub
    End Class

End Namespace

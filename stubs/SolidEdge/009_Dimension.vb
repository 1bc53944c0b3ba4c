' Stand-in: the dimension of Solid Edge's FrameworkSupport interop as the helper library 009 reads it (value,
' type, status, tolerances, fit class, style) and exposes it as a variable. Not Solid Edge; no COM. A host (or
' a test) makes a dimension with New and adds it to a document's Variables with AddDimension.
Namespace SolidEdgeFrameworkSupport_VALRETIA

    Public Enum DimTypeConstants
        igLinearDistance = 1
        igAngle = 2
        igRadial = 3
        igDiameter = 4
        igCylindricalDiameterDistance = 5
        igDimTypeLinear = 101
        igDimTypeAngular = 102
        igDimTypeRadial = 103
        igDimTypeRadialDiameter = 104
        igDimTypeCircularDiameter = 105
        igDimTypeSymmetricDiameter = 106
        igDimTypeArcLength = 107
        igDimTypeCoordinate = 108
    End Enum

    Public Enum DimStatusConstants
        igDriving = 1
        igAssociative = 2
        igNotDriving = 3
        igFeature = 4
        igSuppressed = 5
        igOneEndDeleted = 6
    End Enum

    Public Enum DimDecimalRoundOffTypeConstants
        igDim1DN = 1
        igDim2DN = 2
        igDim3DN = 3
        igDim4DN = 4
        igDim5DN = 5
        igDim6DN = 6
        igDim7DN = 7
        igDim8DN = 8
    End Enum

    ''' <summary>igDim1DN shows no decimal, igDim2DN one, and so on.</summary>
    Partial Public Class DimStyle
        Public Property Name As String = "Normal"
        Public Property PrimaryTrailingZeros As Boolean
        Public Property PrimaryDecimalRoundOff As DimDecimalRoundOffTypeConstants = DimDecimalRoundOffTypeConstants.igDim3DN
    End Class

    ''' <summary>A dimension: value in metres (radians for angles); tolerances as the texts Solid Edge shows (mm);
    ''' the fit class as its symbol ("H7", or "H7/g6" for a hole/shaft pair).</summary>
    Partial Public Class Dimension
        Private _comment As String = ""

        Public Sub New()
        End Sub

        Public ReadOnly Property Type As SolidEdgeConstants_VALRETIA.ObjectType = SolidEdgeConstants_VALRETIA.ObjectType.igDimensionVariableObject
        Public Property Name As String = ""
        Public Property SystemName As String = ""
        Public ReadOnly Property DisplayName As String
            Get
                Return Name
            End Get
        End Property
        Public Property Value As Double
        Public Property DimensionType As DimTypeConstants = DimTypeConstants.igLinearDistance
        Public Property StatusEx As DimStatusConstants = DimStatusConstants.igDriving
        Public Property PrimaryUpperTolerance As String = ""
        Public Property PrimaryLowerTolerance As String = ""
        Public Property PrimaryToleranceSymbol As String = ""
        Public ReadOnly Property Style As New DimStyle
        Public Property Parent As Object
        Public Property ExposeName As String = ""
        Public Property Expose As Integer = SolidEdgeFramework_VALRETIA.Expose.igExposeNoExposed

        Public Function GetComment() As String
            Return _comment
        End Function

        Public Sub SetComment(ByVal Comment As String)
            _comment = Comment
        End Sub
    End Class

End Namespace

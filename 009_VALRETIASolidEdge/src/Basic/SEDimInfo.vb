Imports System.Globalization
Imports SEFrameworkSupport = SolidEdgeFrameworkSupport_VALRETIA

Namespace Basic
''' <summary>
''' What a Solid Edge dimension says about itself: name, type, status and the nominal value, as a
''' number and as text. Value is the dimension's own value (metres, radians for angles); the text
''' shows it in millimetres or degrees with ValueDecimals, DimValueDisplayed with the decimals and
''' trailing zeros of the dimension's style, as the sheet shows it.
''' </summary>
Public Class SEDimInfo

    ''' <summary>Decimals of DimValueString.</summary>
    Public Shared Property ValueDecimals As Integer = 2
    ''' <summary>False drops trailing zeros of the decimals ("25.50" gives "25.5").</summary>
    Public Shared Property ShowTrailingZeros As Boolean = False

    Private _DisplayName As String
    Private _SystemName As String
    Private _DimType As SEFrameworkSupport.DimTypeConstants
    Private _DimStatus As SEFrameworkSupport.DimStatusConstants
    Private _Value As Double
    Private _DimValueString As String = ""
    Private _DimValueDisplayed As String = ""

    Public Sub New(ByVal SEDim As SEFrameworkSupport.Dimension, ByVal DoGetDisplayValue As Boolean)
        _DisplayName = SEDim.DisplayName
        _SystemName = SEDim.SystemName
        _DimType = SEDim.DimensionType
        _DimStatus = SEDim.StatusEx
        _Value = SEDim.Value
        _DimValueString = ValuePrefix() & FormatValue(NominalValue, ValueDecimals, ShowTrailingZeros) & ValueSuffix()
        ' The style's round-off igDim1DN shows no decimal, igDim2DN one, and so on.
        If DoGetDisplayValue Then
            _DimValueDisplayed = ValuePrefix() & FormatValue(NominalValue, CInt(SEDim.Style.PrimaryDecimalRoundOff) - 1, SEDim.Style.PrimaryTrailingZeros) & ValueSuffix()
        End If
    End Sub

    Public ReadOnly Property DisplayName As String
        Get
            Return _DisplayName
        End Get
    End Property

    Public ReadOnly Property SystemName As String
        Get
            Return _SystemName
        End Get
    End Property

    Public ReadOnly Property DimType As SEFrameworkSupport.DimTypeConstants
        Get
            Return _DimType
        End Get
    End Property

    Public ReadOnly Property DimStatus As SEFrameworkSupport.DimStatusConstants
        Get
            Return _DimStatus
        End Get
    End Property

    Public ReadOnly Property IsAngular As Boolean
        Get
            Return _DimType = SEFrameworkSupport.DimTypeConstants.igAngle Or _DimType = SEFrameworkSupport.DimTypeConstants.igDimTypeAngular
        End Get
    End Property

    ''' <summary>The dimension's value in metres (radians for angles).</summary>
    Public ReadOnly Property Value As Double
        Get
            Return _Value
        End Get
    End Property

    ''' <summary>The nominal value with ValueDecimals, e.g. "Ø25.00".</summary>
    Public ReadOnly Property DimValueString As String
        Get
            Return _DimValueString
        End Get
    End Property

    ''' <summary>The nominal value as the dimension's style shows it; "" unless asked for.</summary>
    Public ReadOnly Property DimValueDisplayed As String
        Get
            Return _DimValueDisplayed
        End Get
    End Property

    ''' <summary>The value in millimetres, for angles in degrees.</summary>
    Protected ReadOnly Property NominalValue As Double
        Get
            If IsAngular Then Return _Value * 180 / System.Math.PI
            Return _Value * 1000
        End Get
    End Property

    Private Function ValuePrefix() As String
        Select Case _DimType
            Case SEFrameworkSupport.DimTypeConstants.igDiameter, SEFrameworkSupport.DimTypeConstants.igCylindricalDiameterDistance,
                 SEFrameworkSupport.DimTypeConstants.igDimTypeRadialDiameter, SEFrameworkSupport.DimTypeConstants.igDimTypeCircularDiameter,
                 SEFrameworkSupport.DimTypeConstants.igDimTypeSymmetricDiameter
                Return "Ø"
            Case SEFrameworkSupport.DimTypeConstants.igRadial, SEFrameworkSupport.DimTypeConstants.igDimTypeRadial
                Return "R"
        End Select
        Return ""
    End Function

    Private Function ValueSuffix() As String
        Return If(IsAngular, "°", "")
    End Function

    ''' <summary>The number with the decimals in the current culture, trailing zeros dropped unless kept.</summary>
    Protected Shared Function FormatValue(ByVal Number As Double, ByVal Decimals As Integer, ByVal TrailingZeros As Boolean) As String
        Dim sReturn As String = Number.ToString("F" & System.Math.Max(Decimals, 0).ToString(), CultureInfo.CurrentCulture)
        Dim sSeparator As String = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If Not TrailingZeros AndAlso sReturn.Contains(sSeparator) Then
            sReturn = sReturn.TrimEnd("0"c)
            If sReturn.EndsWith(sSeparator) Then sReturn = sReturn.Substring(0, sReturn.Length - sSeparator.Length)
        End If
        Return sReturn
    End Function

End Class
End Namespace

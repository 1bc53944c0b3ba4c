Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports log4net
Imports SEFrameworkSupport = SolidEdgeFrameworkSupport_VALRETIA

Namespace Basic
''' <summary>
''' A dimension's tolerance: either a fit class (PrimaryToleranceSymbol, e.g. "H7" or the hole/shaft
''' pair "H7/g6") whose deviations come from the class table SEClassesFile, or the upper and lower
''' tolerance values the dimension shows (read when ProcessUnitTolerances is set). Tolerances and
''' limits are in millimetres (degrees for angles), their texts use ToleranceDecimals and
''' LimitDecimals. A tolerance text that is no number gives TolError and "?" as its texts.
''' </summary>
''' <remarks>
''' The class table is a text file, one row a line: class;over;up to;upper;lower, the nominal size
''' range in millimetres (over &lt; size &lt;= up to) and the deviations in micrometres, e.g.
''' "H7;18;30;21;0". Lines starting with ";" are comments.
''' </remarks>
Public Class SEDimTolInfo
    Inherits SEDimInfo

    ''' <summary>
    ''' AllowValueAndTextName reads the first class of the symbol and accepts a class the table does
    ''' not know by its name alone (HasUsedDefinedClass); OnlyHoleShaftClasses reads the shaft class
    ''' of a hole/shaft pair and accepts it only from the table.
    ''' </summary>
    Public Enum ToleranceClassReadMode
        AllowValueAndTextName
        OnlyHoleShaftClasses
    End Enum

    Public Shared Property SEClassesFile As String = ""
    Public Shared Property ProcessUnitTolerances As Boolean = False
    Public Shared Property ToleranceDecimals As Integer = 3
    Public Shared Property LimitDecimals As Integer = 3

    Private Shared ReadOnly logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Private Shared _ClassTable As List(Of Object())
    Private Shared _ClassTableFile As String

    Private _HasClass As Boolean
    Private _HasHoleShaftClass As Boolean
    Private _HasUsedDefinedClass As Boolean
    Private _HasTolerance As Boolean
    Private _TolError As Boolean
    Private _Class As String = ""
    Private _UpperTol As Double
    Private _LowerTol As Double
    Private _UpperTolString As String = ""
    Private _LowerTolString As String = ""
    Private _UpperLimitString As String = ""
    Private _LowerLimitString As String = ""

    Public Sub New(ByVal SEDim As SEFrameworkSupport.Dimension, ByVal DoGetDisplayValue As Boolean)
        Me.New(SEDim, DoGetDisplayValue, ToleranceClassReadMode.AllowValueAndTextName)
    End Sub

    Public Sub New(ByVal SEDim As SEFrameworkSupport.Dimension, ByVal DoGetDisplayValue As Boolean, ByVal ClassReadMode As ToleranceClassReadMode)
        MyBase.New(SEDim, DoGetDisplayValue)
        Dim sSymbol As String = Trim(SEDim.PrimaryToleranceSymbol)
        Dim dUpper, dLower As Double

        If sSymbol <> "" Then
            ' A hole class is upper case, a shaft class lower case: "H7/g6", "H7 g6" or "H7g6".
            Dim oMatch As Match = Regex.Match(sSymbol, "^([A-Z]+\d+)?\s*/?\s*([a-z]+\d+)?$")
            Dim sHole As String = If(oMatch.Success, oMatch.Groups(1).Value, sSymbol)
            Dim sShaft As String = If(oMatch.Success, oMatch.Groups(2).Value, "")
            _HasHoleShaftClass = sHole <> "" And sShaft <> ""
            If ClassReadMode = ToleranceClassReadMode.OnlyHoleShaftClasses Then
                If Not _HasHoleShaftClass OrElse Not FindClassDeviations(sShaft, dUpper, dLower) Then Return
                _Class = sShaft
            Else
                _Class = If(sHole <> "", sHole, sShaft)
                If Not FindClassDeviations(_Class, dUpper, dLower) Then
                    logger.Info("Class not in class table: " + _Class)
                    _HasClass = True
                    _HasUsedDefinedClass = True
                    Return
                End If
            End If
            _HasClass = True
            SetTolerance(dUpper, dLower)

        ElseIf ProcessUnitTolerances AndAlso (Trim(SEDim.PrimaryUpperTolerance) <> "" Or Trim(SEDim.PrimaryLowerTolerance) <> "") Then
            _HasTolerance = True
            If ParseTolerance(SEDim.PrimaryUpperTolerance, dUpper) And ParseTolerance(SEDim.PrimaryLowerTolerance, dLower) Then
                SetTolerance(dUpper, dLower)
            Else
                logger.Info("Invalid tolerance: " + SEDim.PrimaryUpperTolerance + " / " + SEDim.PrimaryLowerTolerance)
                _TolError = True
                _UpperTolString = "?"
                _LowerTolString = "?"
            End If
        End If
    End Sub

#Region "Properties"

    Public ReadOnly Property HasClass As Boolean
        Get
            Return _HasClass
        End Get
    End Property

    Public ReadOnly Property HasHoleShaftClass As Boolean
        Get
            Return _HasHoleShaftClass
        End Get
    End Property

    ''' <summary>A class the class table does not hold, known by its name only.</summary>
    Public ReadOnly Property HasUsedDefinedClass As Boolean
        Get
            Return _HasUsedDefinedClass
        End Get
    End Property

    Public ReadOnly Property HasTolerance As Boolean
        Get
            Return _HasTolerance
        End Get
    End Property

    Public ReadOnly Property TolError As Boolean
        Get
            Return _TolError
        End Get
    End Property

    Public ReadOnly Property [Class] As String
        Get
            Return _Class
        End Get
    End Property

    Public ReadOnly Property UpperTol As Double
        Get
            Return _UpperTol
        End Get
    End Property

    Public ReadOnly Property LowerTol As Double
        Get
            Return _LowerTol
        End Get
    End Property

    Public ReadOnly Property UpperLimit As Double
        Get
            Return NominalValue + _UpperTol
        End Get
    End Property

    Public ReadOnly Property LowerLimit As Double
        Get
            Return NominalValue + _LowerTol
        End Get
    End Property

    Public ReadOnly Property UpperTolString As String
        Get
            Return _UpperTolString
        End Get
    End Property

    Public ReadOnly Property LowerTolString As String
        Get
            Return _LowerTolString
        End Get
    End Property

    Public ReadOnly Property UpperLimitString As String
        Get
            Return _UpperLimitString
        End Get
    End Property

    Public ReadOnly Property LowerLimitString As String
        Get
            Return _LowerLimitString
        End Get
    End Property

#End Region

    Private Sub SetTolerance(ByVal Upper As Double, ByVal Lower As Double)
        _UpperTol = Upper
        _LowerTol = Lower
        _UpperTolString = FormatTolerance(Upper)
        _LowerTolString = FormatTolerance(Lower)
        _UpperLimitString = FormatValue(UpperLimit, LimitDecimals, ShowTrailingZeros)
        _LowerLimitString = FormatValue(LowerLimit, LimitDecimals, ShowTrailingZeros)
    End Sub

    ''' <summary>"+0.021", "-0.007", a zero deviation as "0".</summary>
    Private Shared Function FormatTolerance(ByVal Tolerance As Double) As String
        If System.Math.Round(Tolerance, ToleranceDecimals) = 0 Then Return "0"
        Return If(Tolerance > 0, "+", "-") & FormatValue(System.Math.Abs(Tolerance), ToleranceDecimals, ShowTrailingZeros)
    End Function

    ''' <summary>A tolerance text as the dimension shows it ("+0.1", "-0,05", "0"); "" reads as 0.</summary>
    Private Shared Function ParseTolerance(ByVal Text As String, ByRef Tolerance As Double) As Boolean
        Text = Trim(Text).Replace(",", ".")
        Tolerance = 0
        If Text = "" Then Return True
        Return Double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, Tolerance)
    End Function

    ''' <summary>The deviations (mm) of the class at this nominal size, from the class table.</summary>
    Private Function FindClassDeviations(ByVal ClassName As String, ByRef Upper As Double, ByRef Lower As Double) As Boolean
        If ClassName = "" Or IsAngular Then Return False
        Dim dSize As Double = System.Math.Abs(NominalValue)
        For Each oRow As Object() In ClassTable()
            If CStr(oRow(0)) = ClassName AndAlso dSize > CDbl(oRow(1)) AndAlso dSize <= CDbl(oRow(2)) Then
                Upper = CDbl(oRow(3)) / 1000
                Lower = CDbl(oRow(4)) / 1000
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>The rows of SEClassesFile, read again when the file name changes; none when it cannot be read.</summary>
    Private Shared Function ClassTable() As List(Of Object())
        If _ClassTable Is Nothing OrElse _ClassTableFile <> SEClassesFile Then
            _ClassTable = New List(Of Object())
            _ClassTableFile = SEClassesFile
            Try
                For Each sLine As String In File.ReadAllLines(SEClassesFile)
                    Dim sRow As String() = sLine.Split(";"c)
                    Dim dNumbers(3) As Double
                    If sLine.StartsWith(";") Or sRow.Length < 5 Then Continue For
                    For i As Integer = 0 To 3
                        Double.TryParse(sRow(i + 1), NumberStyles.Float, CultureInfo.InvariantCulture, dNumbers(i))
                    Next
                    _ClassTable.Add(New Object() {sRow(0).Trim(), dNumbers(0), dNumbers(1), dNumbers(2), dNumbers(3)})
                Next
            Catch ex As Exception
                logger.Info("Class table not read: " + SEClassesFile + ": " + ex.Message)
            End Try
        End If
        Return _ClassTable
    End Function

End Class
End Namespace

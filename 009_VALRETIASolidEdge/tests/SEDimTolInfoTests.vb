Imports System.Globalization
Imports System.IO
Imports Xunit
Imports VALRETIA.SolidEdge.Basic
Imports SolidEdgeFrameworkSupport_VALRETIA

Public Class SEDimTolInfoTests
    Implements IDisposable

    Private ReadOnly _culture As CultureInfo = CultureInfo.CurrentCulture
    Private ReadOnly _classFile As String = Path.Combine(Path.GetTempPath(), "009_classes_" & Guid.NewGuid().ToString("N") & ".txt")

    Public Sub New()
        CultureInfo.CurrentCulture = CultureInfo.InvariantCulture
        File.WriteAllLines(_classFile, {"; class;over;up to;upper;lower (um)", "H7;18;30;21;0", "H7;30;50;25;0", "g6;18;30;-7;-20"})
        SEDimTolInfo.SEClassesFile = _classFile
        SEDimTolInfo.ProcessUnitTolerances = True
        SEDimTolInfo.ToleranceDecimals = 3
        SEDimTolInfo.LimitDecimals = 3
        SEDimInfo.ValueDecimals = 2
        SEDimInfo.ShowTrailingZeros = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CultureInfo.CurrentCulture = _culture
        File.Delete(_classFile)
    End Sub

    <Fact>
    Public Sub FitClass_ReadFromClassTable_HoleAndThenShaftOfThePair()
        Dim d As New Dimension With {.Name = "V1", .Value = 0.025, .DimensionType = DimTypeConstants.igDiameter, .PrimaryToleranceSymbol = "H7/g6"}
        d.Style.PrimaryDecimalRoundOff = DimDecimalRoundOffTypeConstants.igDim2DN
        d.Style.PrimaryTrailingZeros = True
        Dim hole As New SEDimTolInfo(d, True)
        Assert.True(hole.HasClass And hole.HasHoleShaftClass)
        Assert.False(hole.HasTolerance)
        Assert.Equal("H7", hole.Class)
        Assert.Equal("Ø25.00", hole.DimValueString)
        Assert.Equal("Ø25.0", hole.DimValueDisplayed)
        Assert.Equal({"+0.021", "0", "25.021", "25.000"}, {hole.UpperTolString, hole.LowerTolString, hole.UpperLimitString, hole.LowerLimitString})
        Assert.Equal(0.025, hole.Value)

        Dim shaft As New SEDimTolInfo(d, False, SEDimTolInfo.ToleranceClassReadMode.OnlyHoleShaftClasses)
        Assert.Equal("g6", shaft.Class)
        Assert.Equal({"-0.007", "-0.020", "24.993", "24.980"}, {shaft.UpperTolString, shaft.LowerTolString, shaft.UpperLimitString, shaft.LowerLimitString})
        Assert.Equal(24.98, shaft.LowerLimit, 9)
        Assert.Equal("", shaft.DimValueDisplayed)
    End Sub

    <Fact>
    Public Sub ValueTolerance_ReadFromDimension_OnlyWhenUnitTolerancesAreProcessed()
        SEDimInfo.ShowTrailingZeros = False
        Dim d As New Dimension With {.Value = 0.04, .PrimaryUpperTolerance = "+0,1", .PrimaryLowerTolerance = "-0.05"}
        Dim info As New SEDimTolInfo(d, False)
        Assert.True(info.HasTolerance)
        Assert.False(info.HasClass)
        Assert.Equal({"40", "+0.1", "-0.05", "40.1", "39.95"}, {info.DimValueString, info.UpperTolString, info.LowerTolString, info.UpperLimitString, info.LowerLimitString})
        Assert.Equal(-0.05, info.LowerTol, 9)
        SEDimTolInfo.ProcessUnitTolerances = False
        Assert.False(New SEDimTolInfo(d, False).HasTolerance)
    End Sub

    <Fact>
    Public Sub UnknownClassOrBadTolerance_AreMarked()
        Dim userClass As New SEDimTolInfo(New Dimension With {.Value = 0.1, .PrimaryToleranceSymbol = "H7"}, False)
        Assert.True(userClass.HasClass And userClass.HasUsedDefinedClass)
        Assert.Equal({"H7", "", ""}, {userClass.Class, userClass.UpperTolString, userClass.LowerTolString})
        Dim oneClass As New Dimension With {.Value = 0.025, .PrimaryToleranceSymbol = "H7"}
        Assert.False(New SEDimTolInfo(oneClass, False).HasHoleShaftClass)
        Assert.False(New SEDimTolInfo(oneClass, False, SEDimTolInfo.ToleranceClassReadMode.OnlyHoleShaftClasses).HasClass)
        Dim bad As New SEDimTolInfo(New Dimension With {.Value = 0.04, .PrimaryUpperTolerance = "abc"}, False)
        Assert.True(bad.TolError)
        Assert.Equal({"?", "?"}, {bad.UpperTolString, bad.LowerTolString})
        Dim plain As New SEDimTolInfo(New Dimension With {.Value = Math.PI / 4, .DimensionType = DimTypeConstants.igAngle}, False)
        Assert.False(plain.HasClass Or plain.HasTolerance Or plain.TolError)
        Assert.True(plain.IsAngular)
        Assert.Equal("45.00°", plain.DimValueString)
    End Sub

End Class

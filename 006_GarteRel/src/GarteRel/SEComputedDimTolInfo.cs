using System.Globalization;
using System.Text.RegularExpressions;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace GarteRel
{
  /// <summary>
  /// One dimension of the part: nominal value, tolerances and limits in mm, fit class, status and type, the
  /// user's choice (Selected) and the action that sets its value in the CAM model.
  /// </summary>
  internal class SEComputedDimTolInfo
  {
    internal enum DimFeature
    {
      None,
      FeatureOK,
      FeatureSkip
    }

    private readonly DimDictionay _Owner;
    private static readonly Regex IsoClass = new Regex(@"^[A-Za-z]{1,2}\d{1,2}$");

    internal SEComputedDimTolInfo(Dimension ModelDimension, DimDictionay Owner)
    {
      _Owner = Owner;
      SystemName = ModelDimension.SystemName;
      DisplayName = ModelDimension.DisplayName;
      DimStatus = ModelDimension.StatusEx;
      DimType = ModelDimension.DimensionType;
      IsAngular = DimType == DimTypeConstants.igAngle || DimType == DimTypeConstants.igDimTypeAngular;
      Value = ModelDimension.Value * 1000.0;
      Class = ModelDimension.PrimaryToleranceSymbol ?? "";

      double Upper, Lower;
      bool UpperOK = ReadTolerance(ModelDimension.PrimaryUpperTolerance, out Upper);
      bool LowerOK = ReadTolerance(ModelDimension.PrimaryLowerTolerance, out Lower);
      bool UpperEmpty = string.IsNullOrWhiteSpace(ModelDimension.PrimaryUpperTolerance);
      bool LowerEmpty = string.IsNullOrWhiteSpace(ModelDimension.PrimaryLowerTolerance);
      HasTolerance = UpperOK && LowerOK;
      TolError = !HasTolerance && !(UpperEmpty && LowerEmpty);
      UpperTol = HasTolerance ? Upper : 0;
      LowerTol = HasTolerance ? Lower : 0;

      DimAction = new CAMDimAction { DimName = DisplayName };
    }

    internal string SystemName { get; private set; }
    internal string DisplayName { get; private set; }
    internal DimStatusConstants DimStatus { get; private set; }
    internal DimTypeConstants DimType { get; private set; }
    internal bool IsAngular { get; private set; }
    internal DimFeature FeatureDim { get; set; }

    /// <summary>Nominal value (mm).</summary>
    internal double Value { get; private set; }
    /// <summary>Deviations from the nominal value (mm); LowerTol is signed.</summary>
    internal double UpperTol { get; private set; }
    internal double LowerTol { get; private set; }
    internal double UpperLimit { get { return Value + UpperTol; } }
    internal double LowerLimit { get { return Value + LowerTol; } }

    internal string Class { get; private set; }
    internal bool HasClass { get { return Class != ""; } }
    /// <summary>A class text that is no ISO hole/shaft class (like H7, g6).</summary>
    internal bool HasUsedDefinedClass { get { return HasClass && !IsoClass.IsMatch(Class); } }
    internal bool HasTolerance { get; private set; }
    /// <summary>A tolerance is given but cannot be read.</summary>
    internal bool TolError { get; private set; }

    internal bool Enabled { get; set; }
    internal bool Selected { get; set; }
    internal CAMDimAction DimAction { get; private set; }

    internal string DimValueString
    {
      get { return Value.ToString("F" + _Owner.DecimalsValue); }
    }

    internal string UpperTolString
    {
      get { return TolString(UpperTol); }
    }

    internal string LowerTolString
    {
      get { return TolString(LowerTol); }
    }

    private string TolString(double Tol)
    {
      if (TolError) return "?";
      if (!HasTolerance) return "";
      return (Tol >= 0 ? "+" : "") + Tol.ToString("F" + _Owner.DecimalsTolerance);
    }

    // A tolerance text as Solid Edge shows it, e.g. "+0.1", "-0,05", "0.02 mm".
    private static bool ReadTolerance(string Text, out double Tol)
    {
      Tol = 0;
      if (string.IsNullOrWhiteSpace(Text)) return false;
      string Number = Text.Replace("mm", "").Replace(',', '.').Trim();
      return double.TryParse(Number, NumberStyles.Float, CultureInfo.InvariantCulture, out Tol);
    }
  }
}

using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SolidEdge.Basic;

namespace GarteRel
{
  /// <summary>
  /// One dimension of the part with its tolerance (SEDimTolInfo), the user's choice (Selected) and the action
  /// that sets its value in the CAM model. Value, tolerances and limits are in mm.
  /// </summary>
  internal class SEComputedDimTolInfo : SEDimTolInfo
  {
    internal enum DimFeature
    {
      None,
      FeatureOK,
      FeatureSkip
    }

    internal SEComputedDimTolInfo(Dimension ModelDimension)
      : base(ModelDimension, false)
    {
      this.ModelDimension = ModelDimension;
      DimAction = new CAMDimAction { DimName = DisplayName };
    }

    internal Dimension ModelDimension { get; private set; }

    /// <summary>Nominal value (mm).</summary>
    internal new double Value
    {
      get { return NominalValue; }
    }

    internal DimFeature FeatureDim { get; set; }
    internal bool Enabled { get; set; }
    internal bool Selected { get; set; }
    internal CAMDimAction DimAction { get; private set; }

    /// <summary>
    /// The same dimension read again (with the current decimals), keeping the user's choice.
    /// </summary>
    internal SEComputedDimTolInfo Reread()
    {
      return new SEComputedDimTolInfo(ModelDimension) { FeatureDim = FeatureDim, Enabled = Enabled, Selected = Selected, DimAction = DimAction };
    }
  }
}

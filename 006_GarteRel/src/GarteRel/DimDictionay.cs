using System.Collections.Generic;
using System.Linq;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;
using VALRETIA.SolidEdge.Basic;

namespace GarteRel
{
  /// <summary>
  /// The dimensions of a part with their tolerances, keyed by system name (the list rows' Tag).
  /// </summary>
  internal class DimDictionay : Dictionary<string, SEComputedDimTolInfo>
  {
    internal enum ProcessOptions
    {
      processSingle,
      processSynchronousDims
    }

    internal delegate void ProgressEvent();
    internal event ProgressEvent InitProgressEvent;
    internal event ProgressEvent NextProgressStepEvent;

    /// <summary>Decimals of the values and of the tolerances shown in the list: the dimensions are read again with them.</summary>
    internal int DecimalsValue
    {
      get { return SEDimInfo.ValueDecimals; }
      set { SEDimInfo.ValueDecimals = value; Reread(); }
    }

    internal int DecimalsTolerance
    {
      get { return SEDimTolInfo.ToleranceDecimals; }
      set { SEDimTolInfo.ToleranceDecimals = value; Reread(); }
    }

    /// <summary>One of ProcessOptions: with processSynchronousDims the dimensions of synchronous features are read too.</summary>
    internal int ProcessOption { get; set; }

    internal int ProcessSteps { get; private set; }

    /// <summary>
    /// Reads all dimensions of the part: fit classes with the class table of Solid Edge, tolerances as shown.
    /// </summary>
    internal void ReadPartDims(PartDocument PartDoc)
    {
      object ClassTable = null;
      ((Application)PartDoc.Application).GetGlobalParameter(ApplicationGlobalConstants.appGlobalParameterClassTable, ref ClassTable);
      SEDimTolInfo.SEClassesFile = ClassTable == null ? "" : ClassTable.ToString();
      SEDimTolInfo.ProcessUnitTolerances = true;
      SEDimInfo.ShowTrailingZeros = true;

      Clear();
      Variables SEVars = (Variables)PartDoc.Variables;
      VariableList DimList = (VariableList)SEVars.Query("*", null, (int)SolidEdgeConstants_VALRETIA.VariableVarType.igCVariableType, false);
      List<Dimension> Dims = DimList.OfType<Dimension>().ToList();

      ProcessSteps = Dims.Count;
      if (InitProgressEvent != null) InitProgressEvent();

      foreach (Dimension ModelDimension in Dims)
      {
        SEComputedDimTolInfo DimInfo = new SEComputedDimTolInfo(ModelDimension);
        if (DimInfo.DimStatus == DimStatusConstants.igFeature)
        {
          DimInfo.FeatureDim = ProcessOption == (int)ProcessOptions.processSynchronousDims
            ? SEComputedDimTolInfo.DimFeature.FeatureOK : SEComputedDimTolInfo.DimFeature.FeatureSkip;
        }
        this[DimInfo.SystemName] = DimInfo;
        if (NextProgressStepEvent != null) NextProgressStepEvent();
      }
    }

    private void Reread()
    {
      foreach (string Key in Keys.ToList())
        this[Key] = this[Key].Reread();
    }

    internal bool IsAnyDimensionSelected()
    {
      return Values.Any(DimInfo => DimInfo.Selected);
    }

    /// <summary>
    /// A length in metres as millimetres with the given decimals; with units as Solid Edge formats it.
    /// </summary>
    internal static string ConvertDoubleToLength(UnitsOfMeasure UOM, double Value, int Decimals, bool ShowUnits)
    {
      if (ShowUnits && UOM != null)
        return UOM.FormatUnit((int)SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Value, Decimals).ToString();
      return (Value * 1000.0).ToString("F" + Decimals);
    }
  }
}

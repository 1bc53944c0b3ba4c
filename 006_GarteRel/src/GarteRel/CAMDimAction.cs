namespace GarteRel
{
  class CAMDimAction
  {
    /// <summary>
    /// Gets or sets the name of the dim.
    /// </summary>
    /// <value>
    /// The name of the dim.
    /// </value>
    internal string DimName { get; set; }

    /// <summary>
    /// Gets a value indicating whether this <see cref="CAMDimAction"/> is process.
    /// </summary>
    /// <value>
    ///   <c>true</c> if process; otherwise, <c>false</c>.
    /// </value>
    internal bool Process
    {
      get
      {
        return (CalculateMethod != UserModelOptions.TypeOfCalculation.none);
      }
    }

    /// <summary>
    /// Gets or sets the calculate method.
    /// </summary>
    /// <value>
    /// The calculate method.
    /// </value>
    internal UserModelOptions.TypeOfCalculation CalculateMethod { get; set; }

    /// <summary>
    /// Gets or sets the calculated value.
    /// </summary>
    /// <value>
    /// The calculated value.
    /// </value>
    internal double CalculatedValue { get; set; }

    public override string ToString()
    {
      return string.Format("CalcDim: {0} ({1}), Method={2}, Value={3}", DimName, Process, CalculateMethod, CalculatedValue);
    }

  }
}

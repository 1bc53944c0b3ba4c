/*
 * Shows the dimensions of the active Solid Edge part in a flicker-free list view. Each row is
 * linked back to its entry in a DimDictionay through the row's Tag, which holds the dimension's
 * SystemName. FillDimInfoToList reads the dimension colors and units from Solid Edge, then builds
 * one row per listable dimension through FillListViewItem, which also sets each entry's Enabled
 * flag. SelectLines later marks rows and entries as selected by a rule. UpdateAllCells or
 * UpdateCell then write the chosen calculation and its result into the last two columns of enabled
 * rows. SEColor converts Solid Edge color numbers for display.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;
using InteropSolidEdgeFramework = SolidEdgeFramework_VALRETIA;
using InteropSolidEdgeFrameworkSupport = SolidEdgeFrameworkSupport_VALRETIA;
using InteropSolidEdgePart = SolidEdgePart_VALRETIA;
using Constants = SolidEdgeFrameworkSupport_VALRETIA;
// ==========================================================================
using VALRETIA.SolidEdge.Basic;
// ==========================================================================


namespace GarteRel
{
    internal class clsDimListView
    {
        /// <summary>
        /// Column positions of a row. FillListViewItem adds sub-items in exactly this order after
        /// the item's own text, which fills column 0, so changing a constant needs a matching
        /// change in that order.
        /// </summary>
        public const int LIST_COL_IMAGE = 0;
        public const int LIST_COL_DIM_NAME = 1;
        public const int LIST_COL_VALUE = 2;
        public const int LIST_COL_CLASS = 3;
        public const int LIST_COL_UPPER_TOL = 4;
        public const int LIST_COL_LOWER_TOL = 5;
        public const int LIST_COL_CALCULATION = 6;
        public const int LIST_COL_RESULT_VALUE = 7;

        /// <summary>
        /// When true, every dimension that passes the angular and skip checks is listed; otherwise
        /// only those with a class, tolerance or user-defined class are listed.
        /// </summary>
        private bool _ShowAllDims = true;

        /// <summary>
        /// These stay black until FillDimInfoToList reads the Solid Edge settings for driving,
        /// driven and not-driving dimensions.
        /// </summary>
        Color DrivingColor = Color.Black;
        Color DrivenColor = Color.Black;
        Color PMINotDriving = Color.Black;
        internal Color SelectedBackColor = Color.SkyBlue;
        internal Color UnselectedBackColor = Color.LightGray;

        private ListViewNF _ListView;
        /// <summary>
        /// Units of the part document, fetched on the first fill and used to format result values;
        /// released in the finalizer.
        /// </summary>
        private InteropSolidEdgeFramework.UnitsOfMeasure UOM;

        internal int LinesCount
        {
            get
            {
                // Reports 0 before a list view has been assigned.
                if (_ListView == null)
                {
                    return 0;
                }
                else
                {
                    return _ListView.Items.Count;
                }
            }
        }

        internal ListViewNF ListView
        {
            get
            {
                return _ListView;
            }
            set
            {
                _ListView = value;
            }
        }

        internal bool ShowAllDims
        {
            get
            {
                return _ShowAllDims;
            }
            set
            {
                _ShowAllDims = value;
            }
        }

        ~clsDimListView()
        {
            // Hands the units COM object to ToolBase.ReleaseCOM when this object is finalized.
            ToolBase.ReleaseCOM(UOM);
        }

        internal void ClearList()
        {
            // Any failure, such as no list view assigned yet, is caught here, so clearing never
            // throws to the caller.
            try
            {
                _ListView.Items.Clear();
                _ListView.Columns[LIST_COL_DIM_NAME].TextAlign = HorizontalAlignment.Left;
                // Lets the form process pending messages and repaint the empty list before the
                // caller continues.
                Application.DoEvents();
            }
            catch
            {
            }
        }

        // DimList, Dictionary from SE, SEAppl: SolidEdge-Application ==> Farben ermitteln
        internal void FillDimInfoToList(DimDictionay DimList, InteropSolidEdgeFramework.Application SEAppl, bool ShowValueUnits)
        {
            ListViewItem LvItem = null;

            // Color and unit lookup has its own try block. A failure there, for example when the
            // active document cannot be cast to a part document, keeps the previous colors and
            // UOM, and the rows are still built.
            try
            {
                // ==============> Color ermitteln
                object objLongValue = null;
                                
                // Treibendes Maß
                SEAppl.GetGlobalParameter(InteropSolidEdgeFramework.ApplicationGlobalConstants.seDimColor, ref objLongValue);
                DrivingColor = SEColor.ToDrawingColor(Convert.ToInt64(objLongValue));
                
                // Getriebenes Maß
                objLongValue = null;
                SEAppl.GetGlobalParameter(InteropSolidEdgeFramework.ApplicationGlobalConstants.seDrivenDimColor, ref objLongValue);
                DrivenColor = SEColor.ToDrawingColor(Convert.ToInt64(objLongValue));
                
                // "Not Driving" or Super Vermaßung
                objLongValue = null;
                SEAppl.GetGlobalParameter(InteropSolidEdgeFramework.ApplicationGlobalConstants.msoColNotDrvDim, ref objLongValue);
                // For this exact stored value a fixed purple is used instead of converting the
                // number.
                if (Convert.ToInt64(objLongValue) == 4294967295)
                {
                    PMINotDriving = Color.FromArgb(86, 0, 101);
                }
                else
                {
                    PMINotDriving = SEColor.ToDrawingColor(Convert.ToInt64(objLongValue));
                }
                objLongValue = null;
                // ==============> Farben ermittelt

                if (UOM == null)        // objekt testet auf ob consturctor ausgeführt wurde ?
                {
                    // Only the first fill reaches this; later fills reuse the stored UOM even if
                    // another document has become active since.
                    InteropSolidEdgePart.PartDocument PartDoc;
                    PartDoc = (InteropSolidEdgePart.PartDocument)SEAppl.ActiveDocument;
                    UOM = PartDoc.UnitsOfMeasure;
                    PartDoc = null;
                }
            }
            catch
            {}
            
            // BeginUpdate and EndUpdate suspend redrawing while rows are added. Each dimension has
            // its own try block, so one failing entry is skipped without stopping the rest. Rows
            // that FillListViewItem rejects are built but never added.
            ListView.BeginUpdate();
            foreach (SEComputedDimTolInfo DimInfo in DimList.Values)
            {
                try
                {
                    // Empty text fills column 0, which only carries the type icon.
                    LvItem = new ListViewItem("");
                    LvItem.ImageIndex = GetDimTypeIconIndex(DimInfo);
                    LvItem.BackColor = UnselectedBackColor;

                    if (FillListViewItem(DimInfo, LvItem, _ShowAllDims))
                        ListView.Items.Add(LvItem);
                }
                catch{}
            }
            ListView.EndUpdate();
        }

        /// <summary>
        /// Decides for each row whether it is selected and writes the result in three places: row
        /// back color, check box and the entry's Selected flag, keeping list and dictionary in
        /// step. Rows are matched to entries by their Tag.
        /// </summary>
        internal void SelectLines(DimDictionay Dims, UserModelOptions.DimSelectOption SelectOption, bool ShowOnlyFiltered)
        {
            bool Selected;
            
            foreach (ListViewItem LvItem in _ListView.Items)
            {
                // ClearSelections and any option not handled below leave Selected false.
                Selected = false;
                switch (SelectOption)
                {
                    case  UserModelOptions.DimSelectOption.ClearSelections:
                        Selected = false;
                        break;
                    // Class rule: class text and both tolerance texts are present and the entry is
                    // enabled. The tolerance rule below requires an empty class instead, and the
                    // combined rule ignores the class text.
                    case  UserModelOptions.DimSelectOption.SelectWithClass:
                        if ((LvItem.SubItems[LIST_COL_CLASS].Text != string.Empty) && (LvItem.SubItems[LIST_COL_UPPER_TOL].Text != string.Empty) && (LvItem.SubItems[LIST_COL_LOWER_TOL].Text != string.Empty) && (Dims[LvItem.Tag.ToString()].Enabled == true))
                            Selected = true;
                        break;
                    case  UserModelOptions.DimSelectOption.SelectWithTolerance:
                        if ((LvItem.SubItems[LIST_COL_CLASS].Text == string.Empty) && (LvItem.SubItems[LIST_COL_UPPER_TOL].Text != string.Empty) && (LvItem.SubItems[LIST_COL_LOWER_TOL].Text != string.Empty) && (Dims[LvItem.Tag.ToString()].Enabled == true))
                            Selected = true;
                        break;
                    case UserModelOptions.DimSelectOption.SelectWithClassAndTol:
                        if ((LvItem.SubItems[LIST_COL_UPPER_TOL].Text != string.Empty) && (LvItem.SubItems[LIST_COL_LOWER_TOL].Text != string.Empty) && (Dims[LvItem.Tag.ToString()].Enabled == true))
                            Selected = true;
                        break;
                    case UserModelOptions.DimSelectOption.UserDefined:
                        // UserDefined keeps the Selected flag the entry already has and only
                        // refreshes the row's look.
                        Selected = Dims[LvItem.Tag.ToString()].Selected;
                        break;
                }
                
                if (Selected)
                {
                    LvItem.BackColor = SelectedBackColor;
                    LvItem.Checked = true;
                    Dims[LvItem.Tag.ToString()].Selected = true;
                }
                else
                {
                    LvItem.BackColor = UnselectedBackColor;
                    LvItem.Checked = false;
                    Dims[LvItem.Tag.ToString()].Selected = false;
                }
            }
        }

        /// <summary>
        /// Recomputes every row in list order. The first exception ends the loop, so later rows
        /// keep their old cells, and that exception is shown in a message box and written to the
        /// console.
        /// </summary>
        internal void UpdateAllCells(DimDictionay DimList, UserModelOptions.TypeOfCalculation CalculationOption, int DecimalsValue, bool ShowValueUnits)
        {
            try
            {
                foreach (ListViewItem LvItem in _ListView.Items)
                {
                    UpdateCell(DimList, LvItem, CalculationOption, DecimalsValue, ShowValueUnits);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.ToString(), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                System.Console.WriteLine(e.ToString());
            }
        }

        /// <summary>
        /// Writes the calculation name into column 6 and the result into column 7, and stores both
        /// in the entry's DimAction. Only enabled entries are touched. For the three limit options,
        /// only rows with both tolerance cells filled are changed; other rows keep their cells.
        /// </summary>
        internal void UpdateCell(DimDictionay DimList, ListViewItem LvItem, UserModelOptions.TypeOfCalculation CalcuationOption, int DecimalsValue, bool ShowValueUnits)
        {
            double NomValue;
            SEComputedDimTolInfo DimInfo = DimList[LvItem.Tag.ToString()];
            NomValue = DimInfo.Value;   // speichert nominal Wert

            // Entries whose tolerance strings are "?" are left unchanged.
            if ((DimInfo.UpperTolString =="?") || (DimInfo.LowerTolString == "?"))
                return;

            if (DimInfo.Enabled == true)
            {
                switch (CalcuationOption)
                {
                    case UserModelOptions.TypeOfCalculation.maximum:
                        if ((LvItem.SubItems[LIST_COL_UPPER_TOL].Text != string.Empty) & (LvItem.SubItems[LIST_COL_LOWER_TOL].Text != string.Empty))
                        {
                            // The label is picked from CalculateOptions by the enum's numeric
                            // value, so that array's order follows the enum.
                            LvItem.SubItems[LIST_COL_CALCULATION].Text = CamModelDefinition.CalculateOptions[(int)CalcuationOption];
                            DimInfo.DimAction.CalculateMethod = CalcuationOption;
                            DimInfo.DimAction.CalculatedValue = DimInfo.UpperLimit;
                            // The stored value is divided by 1000 before ConvertDoubleToLength
                            // formats it with the given decimals and unit flag.
                            LvItem.SubItems[LIST_COL_RESULT_VALUE].Text = DimDictionay.ConvertDoubleToLength(UOM, (DimInfo.DimAction.CalculatedValue / 1000), DecimalsValue, ShowValueUnits);
                        }
                        break;
                    case UserModelOptions.TypeOfCalculation.mean:
                        if ((LvItem.SubItems[LIST_COL_UPPER_TOL].Text != string.Empty) & (LvItem.SubItems[LIST_COL_LOWER_TOL].Text != string.Empty))
                        {
                            LvItem.SubItems[LIST_COL_CALCULATION].Text = CamModelDefinition.CalculateOptions[(int)CalcuationOption];
                            DimInfo.DimAction.CalculateMethod = CalcuationOption;
                            // Middle of the tolerance band: Value 10, UpperTol 0.2 and LowerTol
                            // -0.1 give 10 + (0.2 - 0.1) / 2 = 10.05.
                            DimInfo.DimAction.CalculatedValue = NomValue + (DimInfo.UpperTol + DimInfo.LowerTol) / 2; 
                            LvItem.SubItems[LIST_COL_RESULT_VALUE].Text = DimDictionay.ConvertDoubleToLength(UOM, (DimInfo.DimAction.CalculatedValue / 1000), DecimalsValue, ShowValueUnits);
                        }
                        break;
                    case UserModelOptions.TypeOfCalculation.minimum:
                        if ((LvItem.SubItems[LIST_COL_UPPER_TOL].Text != string.Empty) & (LvItem.SubItems[LIST_COL_LOWER_TOL].Text != string.Empty))
                        {
                            LvItem.SubItems[LIST_COL_CALCULATION].Text = CamModelDefinition.CalculateOptions[(int)CalcuationOption];
                            DimInfo.DimAction.CalculateMethod = CalcuationOption;
                            DimInfo.DimAction.CalculatedValue = DimInfo.LowerLimit;
                            LvItem.SubItems[LIST_COL_RESULT_VALUE].Text = DimDictionay.ConvertDoubleToLength(UOM, (DimInfo.DimAction.CalculatedValue / 1000), DecimalsValue, ShowValueUnits);
                        }
                        break;
                    // None clears the result cell and stores 0 without looking at the tolerance
                    // cells.
                    case UserModelOptions.TypeOfCalculation.none:
                        LvItem.SubItems[LIST_COL_CALCULATION].Text = CamModelDefinition.CalculateOptions[(int)CalcuationOption];
                        DimInfo.DimAction.CalculateMethod = CalcuationOption;
                        DimInfo.DimAction.CalculatedValue = 0;
                        LvItem.SubItems[LIST_COL_RESULT_VALUE].Text = "";
                        break;
                }
            }
        }

        /// <summary>
        /// Fills the row's sub-items for one dimension and returns whether the row should be shown.
        /// Enabled starts false and becomes true only for a driving dimension with a tolerance or
        /// class; that flag is what lets SelectLines and UpdateCell act on it. A row that gets past
        /// the status switch without returning still receives all columns and its Tag, even when
        /// the result is false.
        /// </summary>
        private bool FillListViewItem(SEComputedDimTolInfo DimInfo, ListViewItem LvItem, bool ShowAllDimensions)
        {
            DimInfo.Enabled = false;       // Flag setzen
            bool Result = false;
            
            try
            {
                // skip angular Dims
                if (DimInfo.IsAngular)
                    return false;
                // Entries marked FeatureSkip are never listed, whatever ShowAllDimensions says.
                if (DimInfo.FeatureDim == SEComputedDimTolInfo.DimFeature.FeatureSkip)
                    return false;
                
                // Show Definable Items only
                Result = ShowAllDimensions || DimInfo.HasClass || DimInfo.HasTolerance || DimInfo.HasUsedDefinedClass;
                if (Result == false)
                    return false;

                // Fehlerhafte Toleranz -> zeigen aber nicht bearbeitbar
                if (DimInfo.TolError)
                {
                    // The value column holds a fixed text, Enabled stays false, and the tolerance
                    // columns get "?" further down.
                    LvItem.ForeColor = Color.OrangeRed;
                    LvItem.Font = new Font(LvItem.Font, FontStyle.Underline);
                    LvItem.SubItems.Add(DimInfo.DisplayName);
                    LvItem.SubItems.Add("Ungültige Toleranz");
                    Result = true;
                }
                else
                {
                    Result = false;
                    switch (DimInfo.DimStatus)
                    {
                        case Constants.DimStatusConstants.igDriving:
                            // Driving dimensions are listed only when the feature state is
                            // FeatureOK or the enum default; any other feature state leaves Result
                            // false, so the row is not added.
                            if ((DimInfo.FeatureDim == SEComputedDimTolInfo.DimFeature.FeatureOK) | (DimInfo.FeatureDim == default(SEComputedDimTolInfo.DimFeature)))
                            {
                                LvItem.ForeColor = DrivingColor;
                                if (DimInfo.HasTolerance | DimInfo.HasClass)
                                {
                                    LvItem.Font = new Font(LvItem.Font, FontStyle.Bold);
                                    DimInfo.Enabled = true;
                                }
                                else
                                {
                                    DimInfo.Enabled = false;
                                }
                                LvItem.SubItems.Add(DimInfo.DisplayName);
                                LvItem.SubItems.Add(DimInfo.DimValueString);
                                Result = true;
                            }
                            break;
                        // Driven and not-driving dimensions are shown in italics but never
                        // enabled, so they cannot be selected or calculated.
                        case Constants.DimStatusConstants.igAssociative:
                            LvItem.ForeColor = DrivenColor;
                            LvItem.Font = new Font(LvItem.Font, FontStyle.Italic);
                            LvItem.SubItems.Add(DimInfo.DisplayName);
                            LvItem.SubItems.Add(DimInfo.DimValueString);
                            Result = true;
                            DimInfo.Enabled = false;
                            break;
                        case Constants.DimStatusConstants.igNotDriving:
                            LvItem.ForeColor = PMINotDriving;
                            LvItem.Font = new Font(LvItem.Font, FontStyle.Italic);
                            LvItem.SubItems.Add(DimInfo.DisplayName);
                            LvItem.SubItems.Add(DimInfo.DimValueString);
                            Result = true;
                            DimInfo.Enabled = false;
                            break;
                        case Constants.DimStatusConstants.igFeature:
                            // Feature dimensions with an empty value string leave Result false and
                            // are not added.
                            if (DimInfo.DimValueString != "")
                            {
                                LvItem.ForeColor = Color.Brown;
                                LvItem.Font = new Font(LvItem.Font, FontStyle.Underline);
                                LvItem.SubItems.Add(DimInfo.DisplayName);
                                LvItem.SubItems.Add(DimInfo.DimValueString);
                                Result = true;
                            }
                            break;
                        // Suppressed dimensions and those with one end deleted show a fixed text
                        // instead of a value and stay disabled.
                        case Constants.DimStatusConstants.igSuppressed:
                            LvItem.ForeColor = Color.Brown;
                            LvItem.Font = new Font(LvItem.Font, FontStyle.Underline);
                            LvItem.SubItems.Add(DimInfo.DisplayName);
                            LvItem.SubItems.Add("Abgehängt");
                            Result = true;
                            break;
                        case Constants.DimStatusConstants.igOneEndDeleted:
                            LvItem.ForeColor = Color.Brown;
                            LvItem.Font = new Font(LvItem.Font, FontStyle.Underline);
                            LvItem.SubItems.Add(DimInfo.DisplayName);
                            LvItem.SubItems.Add("Ein Ende abgehängt");
                            Result = true;
                            break;
                        // Any other status is dropped before any column is added.
                        default:
                            return false;
                    }
                }

                if (DimInfo.TolError == false) 
                {
                    // Entries without a class or tolerance get empty cells, which SelectLines and
                    // UpdateCell treat as having no tolerance.
                    if (DimInfo.HasClass | DimInfo.HasTolerance)
                    {
                        LvItem.SubItems.Add(DimInfo.Class);
                        LvItem.SubItems.Add(DimInfo.UpperTolString);
                        LvItem.SubItems.Add(DimInfo.LowerTolString);
                    }
                    else
                    {
                        LvItem.SubItems.Add("");
                        LvItem.SubItems.Add("");
                        LvItem.SubItems.Add("");
                    }
                }
                else
                {
                    LvItem.SubItems.Add(DimInfo.Class);
                    LvItem.SubItems.Add("?");
                    LvItem.SubItems.Add("?");
                }
                // Placeholders for the calculation and result columns that UpdateCell fills later.
                LvItem.SubItems.Add("");
                LvItem.SubItems.Add("");

                // SystemName is the key SelectLines and UpdateCell use to find the entry in the
                // dictionary again.
                LvItem.Tag = DimInfo.SystemName;
                return Result;
            }
            catch (Exception Err)
            {
                // Any error is reported in a message box and the row is dropped.
                MessageBox.Show(Err.ToString(), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
        }

        /// <summary>
        /// Returns an index into the list view's image list. A FeatureOK state wins over the
        /// dimension type, angle and radial share index 2, and unlisted types fall back to 0 like
        /// linear distances.
        /// </summary>
        private int GetDimTypeIconIndex(SEComputedDimTolInfo DimInfo)
        {
            if (DimInfo.FeatureDim == SEComputedDimTolInfo.DimFeature.FeatureOK)
            {
                return 4;
            }
            else
            {
                switch (DimInfo.DimType)
                {
                    case Constants.DimTypeConstants.igCylindricalDiameterDistance:
                        return 3;
                    case Constants.DimTypeConstants.igLinearDistance:
                        return 0;
                    case Constants.DimTypeConstants.igAngle:
                    case Constants.DimTypeConstants.igRadial:
                        return 2;
                    case Constants.DimTypeConstants.igDiameter:
                        return 1;
                }

                return 0;
            }
        }
    }

    internal class SEColor
    {
        /// <summary>
        /// Converts a Solid Edge COLORREF value (1 byte red, 1 byte green, 1 byte blue) to a System.Drawing.Color object
        /// Solid Edge uses BGR as the internal ordering of color values because it is faster to work with that way.  It forces us a little crazy sometimes.
        /// </summary>
        /// <param name="ColorIn">COLORREF integer from Solid Edge in BGR format</param>
        /// <returns>Color to be used in the .Net application</returns>
        internal static Color ToDrawingColor(long ColorIn)
        {
            // On little-endian Windows the lowest byte comes first, so byte 0 is red. For example,
            // 255 (0x0000FF) gives bytes 255, 0, 0 and an opaque pure red; bytes above the third
            // are ignored.
            byte[] colorOrdered = BitConverter.GetBytes(ColorIn);
            // Return a color
            
            return Color.FromArgb(colorOrdered[0], colorOrdered[1], colorOrdered[2]);
      
        } // // end ToDrawing Color
    } // end SEColor
}// END CLASS CLASS

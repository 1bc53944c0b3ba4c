/*
 * Produces a copy of the active Solid Edge part in which selected dimensions are set to computed
 * values, saved under a derived name and file type. Init records the active part's full path;
 * SetTargetPath, ValidateTargetOptions and the property setters fix the folder, suffix and type;
 * FillActions collects the actions of selected dimensions. CreateCAMModel then clears stale temp
 * and target files, saves a copy of the part to a temp file and opens it, edits that copy, saves
 * it under the target name, deletes the temp file and reactivates the original.
 * ActivePartFileName, _SuffixIdx, CalculateMethod, CustSuffix and OutputFileType together form
 * TargetFileName, so they must be set before CreateCAMModel runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SolidEdgeFramework_VALRETIA;
using SolidEdgePart_VALRETIA;
using SolidEdgeConstants_VALRETIA;
using System.Windows.Forms;
using System.IO;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.Framework.Text;

namespace GarteRel
{
  partial class CamModelDefinition
  {
    /// <summary>
    /// Gets the modele files path by retrieving the active document name.
    /// </summary>
    /// <value>
    /// The path of the active document.
    /// </value>
    internal string ActivePartFileName { get; private set; }

    /// <summary>
    /// Gets the name of the target file
    /// 
    /// Kdf16_432a_37D3278_CAM.x_t
    /// 
    /// </summary>
    internal string TargetFileName
    {
      // Recomputed on every read, so it follows later changes to suffix, method or type. Example:
      // active part "C:\p\Kdf16.par", suffix Auto, CalculateMethod maximum, OutputFileType x_t
      // gives "Kdf16_CAM_Höchstmaß.x_t".
      get
      {
        return BuildOutFileName();
      }
    }

    /// <summary>
    /// Gets or sets the calculate method.
    /// </summary>
    /// <value>
    /// The calculate method.
    /// </value>
    internal CalcMethodSuffixIndex CalculateMethod { get; set; }

    /// <summary>
    /// Gets or sets the round output values.
    /// </summary>
    /// <value>
    /// The round output values.
    /// </value>
    internal int RoundOutputValues { get; set; }

    /// <summary>
    /// Written directly by ValidateTargetOptions, which skips the normalisation done by the
    /// FileSuffixMethod setter.
    /// </summary>
    private UserModelOptions.FileSuffix _SuffixIdx;

    /// <summary>
    /// Gets or sets the suffix method.
    /// </summary>
    /// <value>
    /// The suffix method.
    /// </value>
    internal UserModelOptions.FileSuffix FileSuffixMethod
    {
      get
      {
        return _SuffixIdx;
      }
      set
      {
        UserModelOptions.FileSuffix tmp = value;

        // Zusatzinfo replaces an undefined enum value with NoSuffix through the ref argument; the
        // returned suffix text is not needed here. Example: (FileSuffix)7 is stored as NoSuffix.
        Zusatzinfo(ref tmp, CustSuffix);
        _SuffixIdx = tmp;
      }
    }

    /// <summary>
    /// Gets or sets the type of the output file.
    /// </summary>
    /// <value>
    /// The type of the output file.
    /// </value>
    private UserModelOptions.FileType _OutputFileType;
    internal UserModelOptions.FileType OutputFileType {
      get 
      { 
        return _OutputFileType; 
      }
      set 
      {
        // Falls back to par so that BuildOutFileName can always index FileTypeExtensions, whose 11
        // entries line up with the FileType members.
        if (!Enum.IsDefined(typeof(UserModelOptions.FileType), value))
        {
          value = UserModelOptions.FileType.par;
        }
        _OutputFileType = value;
      }
    }
    
    /// <summary>
    /// Gets or sets the cust suffix.
    /// </summary>
    /// <value>
    /// The cust suffix.
    /// </value>
    internal string CustSuffix { get; set; }

    private List<CAMDimAction> _PostActions;
    /// <summary>
    /// Gets the post actions.
    /// </summary>
    /// <value>
    /// The post actions.
    /// </value>
    internal List<CAMDimAction> PostActions
    { 
      get 
      { 
        return _PostActions; 
      } 
    }

    /// <summary>
    /// Gets or sets the comment.
    /// </summary>
    /// <value>
    /// The comment.
    /// </value>
    internal string Comment { get; set; }

    /// <summary>
    /// Gets a value indicating whether [save cam model].
    /// </summary>
    /// <value>
    ///   <c>true</c> if [save cam model]; otherwise, <c>false</c>.
    /// </value>
    internal bool SaveCAMModel
    {
      get
      {
        // True as soon as one action is collected, even one whose CalculateMethod is none, because
        // FillActions adds every selected entry.
        return (_PostActions.Count > 0);
      }
    }

    /// <summary>
    /// Initializes a new instance of the <see cref="CamModelDefinition"/> class.
    /// </summary>
    public CamModelDefinition()
    {
      // Created once; ClearActions empties this same list, so a reference taken from PostActions
      // stays current.
      _PostActions = new List<CAMDimAction>();
    }

    /// <summary>
    /// Initializes the specified thepartdoc.
    /// </summary>
    /// <param name="SEAppl">The application.</param>
    internal bool Init(SolidEdgeFramework_VALRETIA.Application SEAppl)
    {
      PartDocument PartDoc;
      bool RetVal;

      // For any document other than a part, returns false and leaves ActivePartFileName at its
      // previous value.
      if (SEAppl.ActiveDocumentType != DocumentTypeConstants.igPartDocument)
      {
        return false;
      }
      try
      {
        // A failed cast or COM call leaves an empty path, which later makes TargetFileName empty
        // and CreateCAMModel return false.
        PartDoc = (PartDocument)SEAppl.ActiveDocument;
        ActivePartFileName = PartDoc.FullName;
        RetVal = true;
      }
      catch (Exception )
      {
        ActivePartFileName = "";
        RetVal = false;
      }
      return RetVal;
    }

    /// <summary>
    /// Sets the target path.
    /// </summary>
    /// <param name="CustomPath">The custom path.</param>
    internal void SetTargetPath(bool UserDefined, string CustomPath)
    {
      // Without a user path, the output goes to the folder of the active part, so Init must have
      // run first.
      if (!UserDefined)
      {
        TargetPath = Path.GetDirectoryName(ActivePartFileName);
      }
      else
      {
        TargetPath = CustomPath;
      }
    }

    /// <summary>
    /// Gets the target path.
    /// </summary>
    /// <value>
    /// The target path.
    /// </value>
    internal string TargetPath { get; private set; }

    /// <summary>
    /// Validates the target options.
    /// </summary>
    /// <param name="SuffixIdx">The suffix index.</param>
    /// <param name="OutputFileType">The output file type.</param>
    internal void ValidateTargetOptions(int SuffixIdx, int OutputFileType)
    {
      // Accepts raw ints, such as stored option values. An undefined suffix becomes Auto here,
      // whereas the FileSuffixMethod setter turns one into NoSuffix.
      if (!Enum.IsDefined(typeof(UserModelOptions.FileSuffix), SuffixIdx))
      {
        _SuffixIdx = UserModelOptions.FileSuffix.Auto;
      }
      else
      {
        _SuffixIdx = (UserModelOptions.FileSuffix)SuffixIdx;
      }
      
      if (!Enum.IsDefined(typeof(UserModelOptions.FileType), OutputFileType))
      {
        _OutputFileType = UserModelOptions.FileType.par;
      }
      else
      {
        _OutputFileType = (UserModelOptions.FileType)OutputFileType;
      }
    }

    /// <summary>
    /// Clears this instance.
    /// </summary>
    internal void ClearActions()
    {
      _PostActions.Clear();

      // Clearing the path empties TargetFileName, so CreateCAMModel refuses to run until Init
      // succeeds again.
      ActivePartFileName = "";
    }

    /// <summary>
    /// Fills the actions.
    /// </summary>
    /// <param name="DimList">The dim list.</param>
    internal void FillActions(DimDictionay DimList)
    {
      // Appends to the existing list, so a second call without ClearActions adds the same actions
      // again.
      foreach (SEComputedDimTolInfo seDim in DimList.Values)
      {
        if (seDim.Selected)
        {
          _PostActions.Add(seDim.DimAction);
        }
      }
    }

    /// <summary>
    /// Creates the CAM model.
    /// </summary>
    /// <param name="SEAppl">The application.</param>
    internal bool CreateCAMModel(SolidEdgeFramework_VALRETIA.Application SEAppl)
    {
      PartDocument seClonedDocument = null,
                   seOrigDoc = null;
      string TempFileName;

      // An empty name means no part path is known, and nothing is created.
      if (TargetFileName != string.Empty)
      {
        // The empty second argument always selects the shared temp folder under ApplicationData.
        TempFileName = BuildTempFileName(ActivePartFileName, "");
        try
        {
          // An exception here is swallowed; seOrigDoc stays null and the method returns false
          // below.
          seOrigDoc = (PartDocument)SEAppl.ActiveDocument;
        }
        catch (Exception exc)
        {
        }
        if (seOrigDoc != null)
        {
          // Passing true makes PrepareFiles ask before deleting an existing target; a "No" answer
          // aborts the run.
          if (PrepareFiles(TempFileName, Path.Combine(TargetPath, TargetFileName), true))
          {
            // Turns off Solid Edge prompts during save, open and close; every path that returns
            // after this turns them back on.
            SEAppl.DisplayAlerts = false;
            seClonedDocument = SaveActiveDocumentAsTempFile(SEAppl, seOrigDoc, TempFileName);
            if (seClonedDocument != null)
            {
              if (DoActionsInPart(seClonedDocument))
              {
                if (SaveCAMPartAndDeleteTmpFile(seClonedDocument, TempFileName))
                {
                  // The clone was already closed by SaveCAMPartAndDeleteTmpFile, so only the
                  // original is reactivated.
                  seClonedDocument = null;
                  seOrigDoc.Activate();
                  seOrigDoc = null;
                  SEAppl.DisplayAlerts = true;
                }
                else
                {
                  SEAppl.DisplayAlerts = true;
                  return false;
                }
              }
              else
              {
                try
                {
                  // The clone is closed without saving. Its temp file stays on disk, and the next
                  // run's PrepareFiles deletes it.
                  seClonedDocument.Close(false);
                }
                catch (Exception)
                {
                }
                SEAppl.DisplayAlerts = true;
                return false;
              }
            }
            else
            {
              // SaveActiveDocumentAsTempFile has already told the user why it failed.
              SEAppl.DisplayAlerts = true;
              return false;
            }
            SEAppl.DisplayAlerts = true;
            return true;
          }
          else
          {
            return false;
          }
        }
        else
        {
          return false;
        }
      }
      else
      {
        return false;
      }
    }

    /// <summary>
    /// Baus der ausgabe Kdf.
    /// </summary>
    /// <returns></returns>
    private string BuildOutFileName()
    {
      // Works on a copy so that Zusatzinfo's ref normalisation cannot change _SuffixIdx while the
      // name is read.
      UserModelOptions.FileSuffix TmpMethod = _SuffixIdx;
      string suffix = Zusatzinfo(ref TmpMethod, CustSuffix);

      if (string.IsNullOrEmpty(ActivePartFileName))
      {
        return "";
      }
      string Kdf = Path.GetFileName(this.ActivePartFileName);
      // Cuts off the extension: "Kdf16.par" has 9 characters, minus ".par" (4) leaves "Kdf16".
      Kdf = Kdf.Substring(0, (Kdf.Length) - Path.GetExtension(this.ActivePartFileName).Length);
      string extension = FileTypeExtensions[(int)OutputFileType];

      return Kdf + "_CAM" + suffix + extension;
    }

    /// <summary>
    /// Indexed by CalcMethodSuffixIndex: maximum 0, mean 1, minimum 2, mixed 3.
    /// </summary>
    internal static string[] AutoFileSuffixTexts =
      new string[4]
      { 
        "Höchstmaß",
        "Mittenmaß",
        "Mindestmaß",
        "Mix"
      };

    /// <summary>
    /// One entry for each TypeOfCalculation member, in the same order.
    /// </summary>
    internal static string[] CalculateOptions =
      new string[]
      {
        "none",
        "maximum",
        "mean",
        "minimum",
        "user"
      };

    /// <summary>
    /// Display names kept parallel to FileTypeExtensions and to the FileType enum, 11 entries each.
    /// </summary>
    internal static string[] FileTypeNames =
      new string[]
      {
        "Part",
        "Parasolid",
        "JT",
        "XGL",
        "ACIS",
        "Catia V 4",
        "Catia V 5",
        "IGES",
        "STEP",
        "STL",
        "XML"
      };

    internal static string[] FileTypeExtensions =
      new string[]
      { 
        ".par",
        ".x_t",
        ".jt",
        ".xgl",
        ".sat",
        ".model",
        ".catpart",
        ".igs",
        ".stp",
        ".stl",
        ".plmxml"
      };

    /// <summary>
    /// The member order must match AutoFileSuffixTexts, which Zusatzinfo indexes by this value.
    /// </summary>
    internal enum CalcMethodSuffixIndex
    {
      maximum,
      mean,
      minimum,
      mixed
    }

    /// <summary>
    /// Returns false if a leftover file cannot be deleted or the user refuses to overwrite, and
    /// true when both paths are clear.
    /// </summary>
    private bool PrepareFiles(string TempFilename, string TargetFilename, bool AskTargetDelete)
    {
      int lcid = 0;

      // Gibt es die CAM Datei bereits (Fehler beim letzten speichern)
      if (File.Exists(TempFilename))
      {
        try
        {
          File.Delete(TempFilename);
        }
        catch (Exception exc)
        {
          NLS MyNLS = VALRETIATool.MyNLS;
          MessageBox.Show(MyNLS.GetNLString("Messages.ErrorFileDelete",ref lcid, TempFilename, exc.Message), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
          return false;
        }
      }
      if (File.Exists(TargetFilename))
      {
        DialogResult ret;
        if (AskTargetDelete)
        {
          NLS MyNLS = VALRETIATool.MyNLS;
          ret = MessageBox.Show(MyNLS.GetNLString("Messages.AskFileOverwrite",ref lcid, new string[] { TargetFilename }), "CAM Modeler", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
        }
        else
        {
          ret = DialogResult.Yes; 
        }
        if (ret == DialogResult.Yes)
        {
          try
          {
            File.Delete(TargetFilename);
          }
          catch (Exception exc)
          {
            NLS MyNLS = VALRETIATool.MyNLS;
            MessageBox.Show(MyNLS.GetNLString("Messages.ErrorFileDelete",ref lcid, TargetFileName, exc.Message), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            return false;
          }
        }
        else
        {
          return false;
        }
      }
      return true;
    }

    /// <summary>
    /// SaveCopyAs writes a copy and leaves the open original untouched; opening the copy makes all
    /// edits happen there. Returns null after showing a message on failure.
    /// </summary>
    private PartDocument SaveActiveDocumentAsTempFile(SolidEdgeFramework_VALRETIA.Application SEApp, PartDocument oDoc, string TempFileName)
    {
      int lcid = 0;

      try
      {
        oDoc.SaveCopyAs(TempFileName);
        Documents Docs = SEApp.Documents;
        return (PartDocument)Docs.Open(TempFileName);
      }
      catch (Exception exc)
      {
        NLS MyNLS = VALRETIATool.MyNLS;
        MessageBox.Show(MyNLS.GetNLString("Messages.ErrorFileSave",ref lcid, TempFileName, exc.Message), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        return null;
      }
    }

    /// <summary>
    /// Runs the edit steps in order and stops at the first that fails.
    /// </summary>
    private bool DoActionsInPart(PartDocument oNewDoc)
    {
      if (!PrepareNewPart(oNewDoc))
        return false;

      if (!SetProperties(oNewDoc))
        return false;

      if (!SetDimensions(oNewDoc))
        return false;

      return true;
    }

    /// <summary>
    /// Hides every reference plane and fits the view of the first window; Item(1) is used because
    /// the collection starts at 1. Any failure returns false.
    /// </summary>
    private bool PrepareNewPart(PartDocument oNewDoc)
    {
      RefPlanes SERefPlanes = null;
      Windows SEPartWins = null;
      Window SePartWin = null;
      SolidEdgeFramework_VALRETIA.View SEPartWinView = null;

      try
      {
        SERefPlanes = oNewDoc.RefPlanes;
        foreach (RefPlane SERefPlane in SERefPlanes)
        {
          SERefPlane.Visible = false;
        }
        SEPartWins = oNewDoc.Windows;
        SePartWin = (Window)SEPartWins.Item(1);
        SEPartWinView = SePartWin.View;
        SEPartWinView.Fit();
        return true;
      }
      catch (Exception exc)
      {
        return false;
      }
    }

    private bool SetDimensions(PartDocument oNewDoc)
    {
      VariableList DimList = null;
			Variables SEVars = null;
			
      try
      {
      SEVars = (Variables)oNewDoc.Variables;
      // The "*" pattern lists every dimension variable in the copy, so the tolerance clean-up
      // below applies to all of them, not only to those with actions.
      DimList = (VariableList)SEVars.Query("*", null, (int)SolidEdgeConstants_VALRETIA.VariableVarType.igCVariableType, false);
			IEnumerable<Dimension> queryValues = DimList.OfType<Dimension>();
			
      foreach (Dimension ModelDimension in queryValues)
      {
        // Lets the UI handle its messages during a long loop over many dimensions.
        System.Windows.Forms.Application.DoEvents();
        try
        {
          // Each dimension is switched to nominal display with its tolerances removed and its
          // rounding set. Errors are ignored per dimension so that one failure does not stop the
          // rest.
          ModelDimension.UseStandardLimitAndFitTolerance = false;
          ModelDimension.DisplayType = DimDispTypeConstants.igDimDispNominal;
          ModelDimension.PrimaryLowerTolerance = string.Empty;
          ModelDimension.PrimaryUpperTolerance = string.Empty;
          ModelDimension.PrimaryToleranceSymbol = string.Empty;
          ModelDimension.Style.PrimaryTrailingZeros = true;
          // RoundOutputValues 4 maps to igDim5DN through GetSERoundValue.
          ModelDimension.Style.PrimaryDecimalRoundOff = GetSERoundValue(this.RoundOutputValues);
          ToolBase.ReleaseCOM(ModelDimension);
        }
        catch
        {
        }
      }



      int lcid = 0;
      foreach (CAMDimAction oAction in PostActions)
      {
        // Actions with method none are skipped, so their dimensions keep their model value.
        if (oAction.CalculateMethod != UserModelOptions.TypeOfCalculation.none)
        {
          DimList = (VariableList)SEVars.Query(oAction.DimName, null, (int)SolidEdgeConstants_VALRETIA.VariableVarType.igCVariableType, false);
          // A missing name only produces a warning; the loop goes on with the next action.
          if (DimList.Count > 0)
          {
            Dimension FoundDim = (Dimension)DimList.Item(1);
            // Rounds, then divides by 1000, turning millimetres into the metres Solid Edge stores
            // internally. Example: 12.34567 with 4 decimals gives 12.3457, then 0.0123457.
            // Math.Round throws outside 0 to 15 decimals, and the outer catch then returns false.
            FoundDim.Value = Math.Round(oAction.CalculatedValue, this.RoundOutputValues) / 1000.0d;
            FoundDim.SetComment("CAM Modeler: set to " + oAction.CalculateMethod);
          }
          else
          {
            NLS MyNLS = VALRETIATool.MyNLS;
            MessageBox.Show(MyNLS.GetNLString("Messages.DimensionNotFound",ref lcid, oAction.DimName), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
          }
        }
      }
      }
      catch (Exception)
      {
        return false;
      }
      return true;
    }

    /// <summary>
    /// Saves under the target path with the extension chosen by OutputFileType, closes the copy
    /// without saving again, then removes the temp file. Any failure shows a message and returns
    /// false.
    /// </summary>
    private bool SaveCAMPartAndDeleteTmpFile(PartDocument oNewDoc, string TempFilename)
    {
      int lcid = 0;
      try
      {
        oNewDoc.SaveAs(Path.Combine(TargetPath, TargetFileName));
        oNewDoc.Close(false);
        try
        {
          File.Delete(TempFilename);
          return true;
        }
        catch (Exception exc)
        {
          NLS MyNLS = VALRETIATool.MyNLS;
          MessageBox.Show(MyNLS.GetNLString("Messages.ErrorFileDelete",ref lcid, TempFilename, exc.Message), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
          return false;
        }
      }
      catch (Exception exc)
      {
        NLS MyNLS = VALRETIATool.MyNLS;
        MessageBox.Show(MyNLS.GetNLString("Messages.ErrorFileDelete",ref lcid, TempFilename, exc.Message), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        return false;
      }
    }

    /// <summary>
    /// Builds the text placed after "_CAM". Auto takes it from CalculateMethod, UserDefined from
    /// customText, and NoSuffix gives none. Any undefined value is written back as NoSuffix through
    /// the ref parameter.
    /// </summary>
    string Zusatzinfo(ref UserModelOptions.FileSuffix SufixIdx, string customText)
    {
      string suffix;

      switch (SufixIdx)
      {
        case UserModelOptions.FileSuffix.Auto:
          // Each named CalcMethodSuffixIndex value yields "_" plus its text, for example mean
          // gives "_Mittenmaß". Any other integer yields no suffix.
          switch ((int)CalculateMethod)
          {
            case (int)CalcMethodSuffixIndex.maximum:
              suffix = "_" + AutoFileSuffixTexts[(int)CalculateMethod];
              break;
            case (int)CalcMethodSuffixIndex.mean:
              suffix = "_" + AutoFileSuffixTexts[(int)CalculateMethod];
              break;
            case (int)CalcMethodSuffixIndex.minimum:
              suffix = "_" + AutoFileSuffixTexts[(int)CalculateMethod];
              break;
            case (int)CalcMethodSuffixIndex.mixed:
              suffix = "_" + AutoFileSuffixTexts[(int)CalculateMethod];
              break;
            default:
              suffix = "";
              break;
          }
          break;

        case UserModelOptions.FileSuffix.UserDefined:
          // A null customText gives just "_".
          suffix = "_" + customText;
          break;

        case UserModelOptions.FileSuffix.NoSuffix:
          suffix = "";
          break;

        default:
          SufixIdx = UserModelOptions.FileSuffix.NoSuffix;
          suffix = "";
          break;
      }

      return suffix;
    }

    /// <summary>
    /// With no output path, uses VALRETIA\Temp under ApplicationData and creates it if missing. The
    /// file name is fixed, so every run reuses the same temp file.
    /// </summary>
    private string BuildTempFileName(string OrigFileName, string OutputFilePath)
    {
      string path;

      if (string.IsNullOrEmpty(OutputFilePath))
      {
        path = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData),
                                   "VALRETIA\\Temp");
        if (!Directory.Exists(path))
        {
          Directory.CreateDirectory(path);
        }
      }
      else
      {
        path = OutputFilePath;
      }
      return path + '\\' + "CAM_Temp.par";
    }

    private DimDecimalRoundOffTypeConstants GetSERoundValue(int RoundIndex)
    {
      // Maps indexes 0 to 7 to igDim1DN to igDim8DN; any other index falls back to igDim3DN.
      switch (RoundIndex)
      {
        case 0:
          return DimDecimalRoundOffTypeConstants.igDim1DN;
        case 1:
          return DimDecimalRoundOffTypeConstants.igDim2DN;
        case 2:
          return DimDecimalRoundOffTypeConstants.igDim3DN;
        case 3:
          return DimDecimalRoundOffTypeConstants.igDim4DN;
        case 4:
          return DimDecimalRoundOffTypeConstants.igDim5DN;
        case 5:
          return DimDecimalRoundOffTypeConstants.igDim6DN;
        case 6:
          return DimDecimalRoundOffTypeConstants.igDim7DN;
        case 7:
          return DimDecimalRoundOffTypeConstants.igDim8DN;
        default:
          return DimDecimalRoundOffTypeConstants.igDim3DN;
      }
    }

  }
}

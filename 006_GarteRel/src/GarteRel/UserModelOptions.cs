/*
 * Holds the user's CAM model settings as plain get/set properties marked with Category and
 * DisplayName for property-grid style editing. It also defines the FileSuffix, FileType and
 * TypeOfCalculation enums that CamModelDefinition uses for naming, output format and dimension
 * handling.
 */
using System.ComponentModel;

namespace GarteRel
{
  class UserModelOptions
  {
    public enum DimSelectOption
    {
      /// <summary>
      /// Set explicitly to -1 so it stays apart from the selection modes numbered from 0.
      /// </summary>
      ClearSelections = -1,
      UserDefined = 0,
      SelectWithClass,
      SelectWithTolerance,
      SelectWithClassAndTol
    }

    private DimSelectOption dimToleranceSelection;
    [Category("CamMod")]
    [DisplayName("DimFilter")]
    public DimSelectOption DimToleranceSelection
    {
      get
      {
        return dimToleranceSelection;
      }
      set
      {
        dimToleranceSelection = value;
      }
    }

    bool processSynchDimensions = false;
    [Category("CamMod")]
    [DisplayName("ProcessSynchronousDimensions")]
    public bool ProcessSynchDimensions
    {
      get
      {
        return processSynchDimensions;
      }
      set
      {
        processSynchDimensions = value;
      }
    }

    TypeOfCalculation defaultCalculationType = TypeOfCalculation.none;
    [Category("CamMod")]
    [DisplayName("DefaultCalculationType")]
    public TypeOfCalculation DefaultCalculationType
    {
      get
      {
        return defaultCalculationType;
      }
      set
      {
        defaultCalculationType = value;
      }
    }

    FileType fileExtension;
    [Category("CamMod")]
    [DisplayName("FileExtensionType")]
    public FileType OutFileType
    {
      get
      {
        return fileExtension;
      }
      set
      {
        fileExtension = value;
      }
    }

    private string location = string.Empty;
    [Category("CamMod")]
    [DisplayName("TargetPath")]
    public string OutFilePath
    {
      get
      {
        return location;
      }
      set
      {
        location = value;
      }
    }

    /// <summary>
    /// Defaults to a user path while the path text starts empty, so an unchanged setup passes an
    /// empty custom path to SetTargetPath.
    /// </summary>
    private bool userDefinedPath = true;
    [Category("CamMod")]
    [DisplayName("UserDefinedTargetPath")]
    public bool UserDefinedPath
    {
      get
      {
        return userDefinedPath;
      }
      set
      {
        userDefinedPath = value;
      }
    }

    FileSuffix suffixMethod;
    [Category("CamMod")]
    [DisplayName("SuffixMethod")]
    public FileSuffix SuffixMethod
    {
      get
      {
        return suffixMethod;
      }
      set
      {
        suffixMethod = value;
      }
    }

    private string text = string.Empty;
    [Category("CamMod")]
    [DisplayName("UserSuffixText")]
    public string SuffixText
    {
      get
      {
        return text;
      }
      set
      {
        text = value;
      }
    }
    

    private string comment = string.Empty;
    [Category("CamMod")]
    [DisplayName("Comment")]
    public string Comment
    {
      get
      {
        return comment;
      }
      set
      {
        comment = value;
      }
    }

    /// <summary>
    /// Default 4 becomes the Math.Round decimal count in SetDimensions and maps to igDim5DN in
    /// GetSERoundValue.
    /// </summary>
    private int resultDecimals = 4;
    [Category("CamMod")]
    [DisplayName("ResultDecimalsRound")]
    public int RoundToDecimals
    {
      get
      {
        return resultDecimals;
      }
      set
      {
        resultDecimals = value;
      }
    }

    /// <summary>
    /// ValidateTargetOptions accepts exactly these values 0 to 2 and falls back to Auto for any
    /// other.
    /// </summary>
    public enum FileSuffix
    {
      Auto = 0,        // 0
      UserDefined,  // 1
      NoSuffix,     // 2
    }

    /// <summary>
    /// Member order must stay aligned with FileTypeExtensions and FileTypeNames, which are indexed
    /// by these values 0 to 10.
    /// </summary>
    public enum FileType
    {
      par,
      x_t,
      jt,
      xgl,
      sat,
      model,
      catpart,
      igs,
      stp,
      stl,
      plmxml
    };

    /// <summary>
    /// none makes CAMDimAction.Process false and makes SetDimensions skip the action. These numbers
    /// are not CalcMethodSuffixIndex numbers: maximum is 1 here but 0 there.
    /// </summary>
    public enum TypeOfCalculation
    {
      none,     // no calculation
      maximum,  // maximaler Wert          = MAX
      mean,     // Mittelwert              = CENTER
      minimum,  // Kleinster Wert          = MIN
      user      // Benutzer für Kalkulation = USER
    }
  }
}

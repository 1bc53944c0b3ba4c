/*
 * Registers one command with the host and sets up the static objects the command and its form
 * reach. InitializeToolEx keeps the host's application object, unlocks the commands only when the
 * major Solid Edge version matches, loads the language file and fills the one-slot command tables
 * from it. A missing key or a failed language load makes it return false. The host then reads
 * those tables by index through the Get methods and calls StartCommand, which hands over to
 * ToolCommands. TerminateTool saves the user options and clears the shared static state.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using VALRETIA.Framework.Text;
using VALRETIATool.VALRETIAToolInterfaces1;

namespace GarteRel
{
  /// <summary>
  /// Entry point for the host: one command, the CAM Modeler in the part environment. Holds the objects the
  /// form and the CAM model definition reach through the static members.
  /// </summary>
  public class VALRETIATool : IPBUTool
  {
    /// <summary>
    /// Sizes every per-command array and bounds CmdIndex in StartCommand, so index 0 is the only
    /// command.
    /// </summary>
    private const int COMMAND_COUNT = 1;

    /// <summary>
    /// True only after an InitializeToolEx in which every text was found and the version matched.
    /// </summary>
    private bool _IsInitialized = false;
    /// <summary>
    /// Gates StartCommand and GetUpdatedUICommand; it stays false until InitializeToolEx has run,
    /// so an early StartCommand does nothing.
    /// </summary>
    private bool _CommandsUnlocked = false;
    private string _HelpFile = "";
    private string _culture;

    private string[] _CommandTexts = new string[COMMAND_COUNT];
    private string[] _CommandToolTips = new string[COMMAND_COUNT];
    private string[] _CommandStatusTexts = new string[COMMAND_COUNT];
    private string[] _CommandGroups = new string[COMMAND_COUNT];
    private string[] _CommandIcons = new string[COMMAND_COUNT];
    private int[] _CommandStyles = new int[COMMAND_COUNT];
    private Collection<int> _PartCommands;

    /// <summary>
    /// Static so that ToolCommands and the form can reach these without a reference to this
    /// instance; InitializeToolEx sets them and TerminateTool sets them back to null.
    /// </summary>
    internal static SolidEdgeFramework_VALRETIA.Application SEApplication { get; private set; }
    internal static NLS MyNLS { get; private set; }
    internal static CustomOptions MyOptions { get; private set; }
    internal static ToolCommands MyCommands { get; private set; }

    /// <summary>
    /// Folder of the program that loaded the tool (the add-in's folder): Languages\ is found from there.
    /// </summary>
    internal static string StartPath
    {
      get
      {
        // GetEntryAssembly is null when the process did not start from a managed entry point; the
        // folder of this assembly is used then.
        return Path.GetDirectoryName((Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).Location);
      }
    }

    public bool InitializeTool(string Language, ref object SEApplication)
    {
      return InitializeToolEx(Language, ref SEApplication, "");
    }

    public bool InitializeToolEx(string Language, ref object SEAppl, string GlobalPath)
    {
      bool FoundError = false;

      // The cast gives null for an object of another type; CheckSEVersion then returns false and
      // the commands stay locked.
      SEApplication = SEAppl as SolidEdgeFramework_VALRETIA.Application;
      // For example, Version "110.x.y.z" gives 110, which matches MY_SE_VERSION; an application
      // reporting 100 locks the commands.
      _CommandsUnlocked = CheckSEVersion(SEApplication, ToolBase.MY_SE_VERSION);

      // The NLS object is made once and kept over repeated initializations until TerminateTool
      // drops it.
      if (MyNLS == null) MyNLS = new NLS();
      _culture = string.IsNullOrEmpty(Language) ? ToolBase.MY_TOOL_DEFAULT_LANGUAGE : Language;
      // An empty result means that even the en-US fallback failed to load.
      if (SetMyLanguage(_culture) == "")
        FoundError = true;

      // A missing key shows a message box and sets FoundError, but the returned text is still
      // stored and the other keys are still read.
      _CommandTexts[0] = GetText("Cmd1.CmdText", ref FoundError);
      _CommandToolTips[0] = GetText("Cmd1.CmdToolTip", ref FoundError);
      _CommandStatusTexts[0] = GetText("Cmd1.CmdStatusText", ref FoundError);
      _CommandGroups[0] = GetText("Cmd1.CmdGroup", ref FoundError);
      _CommandIcons[0] = GetText("Cmd1.CmdIcon", ref FoundError);
      int RC = 0;
      // The style is read as a number; RC reports a missing key or an invalid number the same way
      // GetText does.
      _CommandStyles[0] = MyNLS.GetNLInt("Cmd1.CmdStyle", ref RC);
      ShowLangFileError(RC, "Cmd1.CmdStyle", ref FoundError);

      // Index 0 is offered in the part environment; GetEnvironmentCommands returns this
      // collection.
      _PartCommands = new Collection<int> { 0 };

      // Options and commands exist only with the matching version, and StartCommand uses
      // MyCommands only while _CommandsUnlocked is true, so the two always go together.
      if (_CommandsUnlocked)
      {
        MyOptions = new CustomOptions();
        MyCommands = new ToolCommands();
      }

      // A wrong version returns false even when every text was loaded.
      _IsInitialized = !FoundError && _CommandsUnlocked;
      return _IsInitialized;
    }

    public bool TerminateTool()
    {
      // Options are saved before the reference is dropped; this works only if the tool was
      // unlocked, since MyOptions is null otherwise.
      if (MyOptions != null) MyOptions.SaveMyUserChanges();
      _CommandTexts = null;
      _PartCommands = null;
      MyNLS = null;
      MyOptions = null;
      MyCommands = null;
      SEApplication = null;
      _IsInitialized = false;
      return true;
    }

    public int GetCommandCount()
    {
      // After InitializeToolEx this is COMMAND_COUNT, and after TerminateTool it is 0.
      return _CommandTexts == null ? 0 : _CommandTexts.Length;
    }

    public string GetCommandText(short i)
    {
      // The index is used as given; valid indexes run from 0 to GetCommandCount() - 1.
      return _CommandTexts[i];
    }

    public string GetCommandDescription(short i)
    {
      return _CommandToolTips[i];
    }

    public string GetCommandStatusBar(short i)
    {
      return _CommandStatusTexts[i];
    }

    public string GetCommandGroup(short i)
    {
      return _CommandGroups[i];
    }

    public string GetCommandIconFile(short i)
    {
      return _CommandIcons[i];
    }

    public int GetCommandStyle(short i)
    {
      return _CommandStyles[i];
    }

    public int GetHelpContext(short i)
    {
      // Help contexts are numbered from 1, so command 0 maps to context 1.
      return i + 1;
    }

    public string GetHelpFile(short i)
    {
      return _HelpFile;
    }

    public void SetHelpFile(string HelpFile)
    {
      _HelpFile = HelpFile;
    }

    public void StartCommand(short CmdIndex, ref object SEDocument)
    {
      if (_CommandsUnlocked && CmdIndex < COMMAND_COUNT)
      {
        // A null document only shows a message box. A non-part document still reaches
        // ToolCommands, whose CamModel.Init then ends the command without a form.
        if (SEDocument == null)
          MessageBox.Show("Keine Referenz auf SE Dokument", ToolBase.MY_NAME);
        else
          MyCommands.StartCommand(CmdIndex);
      }
    }

    public int GetUpdatedUICommand(short i)
    {
      // Returns the same answer for every index: 1 while unlocked, otherwise 0.
      return _CommandsUnlocked ? 1 : 0;
    }

    public Collection<int> GetEnvironmentCommands(string EnvCatid)
    {
      // The host's CATID is lower-cased to match ENV_PART as it is stored; every other environment
      // gets null and so no commands.
      if (EnvCatid.ToLower() == ToolBase.ENV_PART)
        return _PartCommands;
      return null;
    }

    #region My own private methods and functions

    private static bool CheckSEVersion(SolidEdgeFramework_VALRETIA.Application Application, int TestVersion)
    {
      // A required version of 0 skips the check altogether.
      if (TestVersion == 0) return true;
      if (Application == null) return false;
      return int.Parse(Application.Version.Split('.')[0]) == TestVersion;   // i.e. 110.xx.xxx.xxx -> 110
    }

    private string SetMyLanguage(string Culture)
    {
      MyNLS.LangFilePath = "";
      MyNLS.AppName = ToolBase.MY_SHORT_NAME;
      MyNLS.LangFilePath = ToolBase.GetLanguageSource(StartPath);
      MyNLS.Language = Culture;
      // If the requested culture fails, en-US is tried; LastError then reflects that second load.
      if (MyNLS.LastError != "")
        MyNLS.Language = ToolBase.MY_TOOL_DEFAULT_LANGUAGE;
      // Returns the culture actually loaded, or "" when the fallback failed too.
      return MyNLS.LastError == "" ? MyNLS.Language : "";
    }

    private string GetText(string Key, ref bool FoundError)
    {
      int RC = 0;
      // RC stays 0 when the key is found.
      string Text = MyNLS.GetNLString(Key, ref RC);
      ShowLangFileError(RC, Key, ref FoundError);
      return Text;
    }

    private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
    {
      string ErrMsg = "";
      // Any nonzero RC counts as an error; a code outside the three known ones gets an empty
      // message but still shows a box and sets FoundError.
      if (RC != 0)
      {
        if (RC == NLS.NLERR_NO_STRING)
          ErrMsg = "Key: " + Tip + " not found";
        else if (RC == NLS.NLERR_NO_INSERT_VALUE)
          ErrMsg = "Substitute error: " + Tip;
        else if (RC == NLS.NLERR_NO_VALID_NUMBER)
          ErrMsg = "Value error: " + Tip;
        MessageBox.Show(ErrMsg, ToolBase.MY_SHORT_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        FoundError = true;
      }
    }

    #endregion
  }
}

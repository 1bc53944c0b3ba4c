/*
 * Gives the host the tool's identity from the ToolBase constants and its localized name and
 * description. GetLanguage loads the default culture while no NLS exists yet, and SetLanguage
 * loads a requested culture. Both go through SetMyLanguage, which points the NLS at the Languages
 * folder and falls back to en-US on an error. It then replaces the name and description with the
 * translated texts.
 */
using System.Windows.Forms;
using VALRETIA.Framework.Text;
using VALRETIATool.VALRETIAToolInterfaces1;

namespace GarteRel
{
  public class VALRETIAToolInfo : IPBUToolInfo
  {
    private string _ToolName = ToolBase.MY_NAME;
    private string _ToolDescription = ToolBase.MY_DESC;
    /// <summary>
    /// Static, so it is shared by all instances; GetLanguage or SetLanguage creates it before
    /// SetMyLanguage uses it.
    /// </summary>
    private static NLS _Nls;
    private string _culture;

    public string GetLanguage()
    {
      // The default culture is loaded only while no NLS exists; after that the stored culture is
      // returned unchanged.
      if (_Nls == null)
      {
        _Nls = new NLS();
        _culture = SetMyLanguage(ToolBase.MY_TOOL_DEFAULT_LANGUAGE);
      }
      return _culture;
    }

    public void SetLanguage(string Language)
    {
      if (_Nls == null) _Nls = new NLS();
      _culture = SetMyLanguage(Language);
    }

    public string GetToolShortName()
    {
      return ToolBase.MY_SHORT_NAME;
    }

    public string GetToolName()
    {
      return _ToolName;
    }

    public string GetToolDescription()
    {
      return _ToolDescription;
    }

    public int GetToolIndex()
    {
      return ToolBase.MY_TOOL_INDEX;
    }

    public string GetToolKey()
    {
      return ToolBase.MY_TOOL_UID;
    }

    public int GetToolSEVersion()
    {
      return ToolBase.MY_SE_VERSION;
    }

    /// <summary>
    /// Loads the requested culture, else en-US; returns "" when that fails too.
    /// </summary>
    private string SetMyLanguage(string Culture)
    {
      int RC = 0;
      string SuccessfullyLoadedLang;

      _Nls.LangFilePath = "";
      _Nls.AppName = ToolBase.MY_SHORT_NAME;
      _Nls.LangFilePath = ToolBase.GetLanguageSource(VALRETIATool.StartPath);
      _Nls.Language = Culture;
      // Reading Language back gives the culture the NLS actually holds after the assignment.
      SuccessfullyLoadedLang = _Nls.Language;
      if (_Nls.LastError != "")
      {
        MessageBox.Show("Language file error: " + _Nls.LastError, ToolBase.MY_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        SuccessfullyLoadedLang = "";
        // When the failing culture was already en-US, there is no second attempt and the result
        // stays "".
        if (Culture != ToolBase.MY_TOOL_DEFAULT_LANGUAGE)
        {
          _Nls.Language = ToolBase.MY_TOOL_DEFAULT_LANGUAGE;
          if (_Nls.LastError == "")
            SuccessfullyLoadedLang = ToolBase.MY_TOOL_DEFAULT_LANGUAGE;
        }
      }

      // RC > 0: the key is missing, the built-in English text is kept
      _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", ref RC);
      if (RC > 0) _ToolName = ToolBase.MY_NAME;
      _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", ref RC);
      if (RC > 0) _ToolDescription = ToolBase.MY_DESC;

      return SuccessfullyLoadedLang;
    }
  }
}

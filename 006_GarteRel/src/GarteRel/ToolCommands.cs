using SolidEdgeFramework_VALRETIA;

namespace GarteRel
{
  /// <summary>
  /// Runs the CAM Modeler command: its Activate opens the form for the active part, its Terminate (the form
  /// asked to save, or was closed) creates the CAM model when dimensions were chosen, then closes the form.
  /// </summary>
  internal class ToolCommands
  {
    private Command _SECommand;
    private frmMain _Form;

    internal CamModelDefinition CamModel { get; } = new CamModelDefinition();

    internal void StartCommand(int CmdID)
    {
      if (VALRETIATool.SEApplication == null) return;   // called incorrectly

      _SECommand = VALRETIATool.SEApplication.CreateCommand(2);
      _SECommand.Activate += Cmd_Activate;
      _SECommand.Deactivate += Cmd_Deactivate;
      _SECommand.Terminate += Cmd_Terminate;
      _SECommand.Start();
    }

    private void Cmd_Activate()
    {
      if (_Form != null)
      {
        _Form.Show();
        return;
      }
      CamModel.ClearActions();
      if (!CamModel.Init(VALRETIATool.SEApplication))
      {
        // no part document: nothing to model
        _SECommand.Done = true;
        return;
      }
      VALRETIATool.MyOptions.ReadMyUserChanges();
      _Form = new frmMain();
      _Form.MainSECommand = _SECommand;
      _Form.Show();
    }

    private void Cmd_Deactivate()
    {
      if (_Form != null) _Form.Hide();
    }

    private void Cmd_Terminate()
    {
      frmMain Form = _Form;
      _Form = null;            // closing the form sets Done again
      if (Form == null) return;

      if (CamModel.SaveCAMModel)
        CamModel.CreateCAMModel(VALRETIATool.SEApplication);
      CamModel.ClearActions();
      Form.Close();
      ToolBase.ReleaseCOM(_SECommand);
      _SECommand = null;
    }
  }
}

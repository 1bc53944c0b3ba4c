/*
 * Drives a dialog that reads the dimensions of the active Solid Edge part into a checkable list.
 * The user picks which dimensions to carry over and how each value is computed (maximum, mean,
 * minimum or unchanged), and sets the target folder, file suffix, file type and comment for the
 * CAM model export. Every control change is written both into the persisted options under
 * VALRETIATool.MyOptions and into VALRETIATool.MyCommands.CamModel, and the shown target file name
 * is then refreshed from CamModel. FillList is the single path that reads or redraws dimensions:
 * DimList holds the data keyed by each row's Tag string, and DimListView renders it into
 * listViewNF1. The flags InitForm, InitColumns and InitRows mark stretches where code, not the
 * user, changes controls, so the matching handlers skip their work; closing and a save with at
 * least one selected dimension both set Done on the command held in MainSECommand.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

using SolidEdgePart_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeConstants_VALRETIA;

using Qios.DevSuite.Components;
using Qios.DevSuite.Components.Ribbon;

using System.Windows.Forms.VisualStyles;

namespace GarteRel
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        #region Declarations

        // Create dictionary object to store list of part dimensions found in part
        internal clsDimListView DimListView = new clsDimListView();
        /// <summary>
        /// Dimension data of the part, looked up with the Tag string of a list row. It is cleared
        /// and refilled only by FillList(true); FillList(false) keeps it and only redraws the list
        /// from it.
        /// </summary>
        internal DimDictionay DimList = new DimDictionay();

        /// <summary>
        /// Row under the last mouse-up in the list. comboBox1_SelectedIndexChanged applies the
        /// chosen calculation option to this row, so listViewNF1_MouseUp must set it before the
        /// combo box is shown.
        /// </summary>
        ListViewItem lvSelectedItem;

        /// <summary>
        /// True while Load restores column widths and replaces header texts, so
        /// listViewNF1_ColumnWidthChanged does not write those programmatic widths back into the
        /// options. It starts true and is cleared once the headers are set.
        /// </summary>
        private bool InitColumns = true;
        // To keep track of the SolidEdge command object.
        private Command _SECommand;
        /// <summary>
        /// Solid Edge command that owns this dialog. frmMain_FormClosing and the save action set
        /// its Done flag by dereferencing it directly, so it has to be assigned before either of
        /// them runs. Both setter branches store the value exactly as given.
        /// </summary>
        public Command MainSECommand
        {
            get
            {
                return _SECommand;
            }

            set
            {
                if (value == null)
                {
                    _SECommand = null;
                }
                else
                {
                    _SECommand = value;
                }
            }
        }
        /// <summary>
        /// True for the whole of frmMain_Load. Restoring saved values into combo boxes and check
        /// boxes raises their change handlers, which call FillList, and FillList returns at once
        /// while this is set, so no dimensions are read before the form is fully set up.
        /// </summary>
        private bool InitForm = false;                   // Initialaisierung des Formulars                 
        /// <summary>
        /// True while code changes row check states, during filter buttons and a full reload.
        /// listViewNF1_ItemCheck and listViewNF1_ItemChecked then return at once, so these changes
        /// are not treated as manual selections that would switch the filter option to UserDefined.
        /// </summary>
        private bool InitRows = false;

        #endregion Declarations

        public frmMain()
        {
            InitializeComponent();
        }
        #region Form Handler

        /// <summary>
        /// Restores form geometry, localizes all texts and restores every option control. It then
        /// pushes the options into CamModel and hides everything that needs dimension data until
        /// the first scan. InitForm goes true before any control whose handler calls FillList is
        /// touched, and back to false only at the very end.
        /// </summary>
        private void frmMain_Load(object sender, EventArgs e)
        {
            int ResStatus = 0;
            try
            {
                // DimListView has to know the list control before anything renders rows into it.
                DimListView.ListView = this.listViewNF1;

                // Standard überschreiben
                this.Text = "CAM Modeler";

                InitForm = true;
                // Initialisierung des letzten Formularstatus
                this.Top = VALRETIATool.MyOptions.FormOptions.Top;
                this.Left = VALRETIATool.MyOptions.FormOptions.Left;
                this.Width = VALRETIATool.MyOptions.FormOptions.Width;
                this.Height = VALRETIATool.MyOptions.FormOptions.Height;
                // Stretches the list from its top edge down to the status strip. With the designer
                // layout (strip at 480, list at 160) this gives a height of 320.
                this.listViewNF1.Height = this.statusStripMainForm.Top - this.listViewNF1.Top;

                // Column 0 keeps its empty header; columns 1 to 7 get localized headers from the
                // language strings below.
                this.InitColumns = true;

                // Restore the column widths from the last time the user used this dialog.
                RestoreSavedColumnWidths();

                // Set text for columns
                this.listViewNF1.Columns[1].Text = VALRETIATool.MyNLS.GetNLString("Dialog.ListHead1", ref ResStatus);
                this.listViewNF1.Columns[2].Text = VALRETIATool.MyNLS.GetNLString("Dialog.ListHead2", ref ResStatus);
                this.listViewNF1.Columns[3].Text = VALRETIATool.MyNLS.GetNLString("Dialog.ListHead3", ref ResStatus);
                this.listViewNF1.Columns[4].Text = VALRETIATool.MyNLS.GetNLString("Dialog.ListHead4", ref ResStatus);
                this.listViewNF1.Columns[5].Text = VALRETIATool.MyNLS.GetNLString("Dialog.ListHead5", ref ResStatus);
                this.listViewNF1.Columns[6].Text = VALRETIATool.MyNLS.GetNLString("Dialog.ListHead6", ref ResStatus);
                this.listViewNF1.Columns[7].Text = VALRETIATool.MyNLS.GetNLString("Dialog.ListHead7", ref ResStatus);

                this.InitColumns = false;

                // Initialisierungen der Methodenbezeichnungen
                CamModelDefinition.AutoFileSuffixTexts[0] = VALRETIATool.MyNLS.GetNLString("FileSuffix.SfxMax", ref ResStatus);
                // The four auto suffix texts are looked up by index in CamModelDefinition, so this
                // order (max, mean, min, mixed) has to match the order CamModel uses for
                // CalcMethodSuffixIndex.
                CamModelDefinition.AutoFileSuffixTexts[1] = VALRETIATool.MyNLS.GetNLString("FileSuffix.SfxMean", ref ResStatus);
                CamModelDefinition.AutoFileSuffixTexts[2] = VALRETIATool.MyNLS.GetNLString("FileSuffix.SfxMin", ref ResStatus);
                CamModelDefinition.AutoFileSuffixTexts[3] = VALRETIATool.MyNLS.GetNLString("FileSuffix.SfxMix", ref ResStatus);

                // CalculateOptions order is none, maximum, mean, minimum, user. The per-row combo
                // box below takes its items from this array, so that order decides which
                // TypeOfCalculation value a combo position becomes.
                CamModelDefinition.CalculateOptions[0] = VALRETIATool.MyNLS.GetNLString("Dialog.OptionNoOperation", ref ResStatus);
                CamModelDefinition.CalculateOptions[1] = VALRETIATool.MyNLS.GetNLString("Dialog.OptionMaximum", ref ResStatus);
                CamModelDefinition.CalculateOptions[2] = VALRETIATool.MyNLS.GetNLString("Dialog.OptionMean", ref ResStatus);
                CamModelDefinition.CalculateOptions[3] = VALRETIATool.MyNLS.GetNLString("Dialog.OptionMinimum", ref ResStatus);
                CamModelDefinition.CalculateOptions[4] = VALRETIATool.MyNLS.GetNLString("Dialog.OptionUser", ref ResStatus);

                // Suffix Options
                this.cboFileSuffix.Items.Clear();
                // Enum.GetValues returns the values in ascending order, and the text key is the
                // value plus one, so value 0 reads "Dialog.SuffixOption1". SelectedIndex is later
                // set from (int)SuffixMethod and read back by a cast, so combo position and enum
                // value must coincide.
                this.cboFileSuffix.Items.Clear();
                foreach (int suffix_id in Enum.GetValues(typeof(UserModelOptions.FileSuffix)))
                {
                    string name = VALRETIATool.MyNLS.GetNLString("Dialog.SuffixOption" + (suffix_id+1).ToString(), ref ResStatus);
                    this.cboFileSuffix.Items.Add(name);
                }

                // FileTypes
                this.cboFileTypes.Items.Clear();
                // One entry per extension, formatted as name and pattern: "STEP" with ".stp" gives
                // "STEP (*.stp)". cboFileTypes_SelectedIndexChanged casts the position to
                // UserModelOptions.FileType, so FileTypeNames and FileTypeExtensions have to
                // follow the enum order.
                for (int i = 0; i < CamModelDefinition.FileTypeExtensions.Length; i++)
                {
                    this.cboFileTypes.Items.Add(String.Format("{0} (*{1})", CamModelDefinition.FileTypeNames[i], CamModelDefinition.FileTypeExtensions[i]));
                }

                // ComboBox "übertragen bei"
                this.comboBox1.Items.Clear();
                // Length - 1 leaves out the last CalculateOptions entry, the user option. With
                // five entries the per-row combo box offers positions 0 to 3, which
                // comboBox1_SelectedIndexChanged casts directly to TypeOfCalculation.
                for (int i = 0; i < CamModelDefinition.CalculateOptions.Length - 1; i++)
                {
                    this.comboBox1.Items.Add(CamModelDefinition.CalculateOptions[i]);
                }

                #region Localiziation of the texts on the ribbon controls
                // für die Tabscontrol
                this.qRibbonPageHome.Text = VALRETIATool.MyNLS.GetNLString("Dialog.Tab1", ref ResStatus);
                // Tab, panel, tooltip and label texts are replaced from the language strings,
                // overriding the texts set in InitializeComponent.
                this.qRibbonPageSave.Text = VALRETIATool.MyNLS.GetNLString("Dialog.Tab2", ref ResStatus);
                this.qRibbonPageOptions.Text = VALRETIATool.MyNLS.GetNLString("Dialog.Tab3", ref ResStatus);

                // für die Panele
                this.qRibbonPanelRead.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab1Grp1", ref ResStatus);
                this.qRibbonPanelFilter.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab1Grp2", ref ResStatus);
                this.qRibbonPanelCalcOptions.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab1Grp3", ref ResStatus);
                this.qRibbonPanelNext1.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab1Grp4", ref ResStatus);

                this.qRibbonPanelSave.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab2Grp1", ref ResStatus);
                this.qRibbonPanelTarget.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab2Grp2", ref ResStatus);
                this.qRibbonPanelComment.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab2Grp3", ref ResStatus);


                this.qRibbonPanelDialog.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab3Grp1", ref ResStatus);
                this.qRibbonPanelList.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab3Grp2", ref ResStatus);
                this.qRibbonPanelExportOpt.Title = VALRETIATool.MyNLS.GetNLString("Dialog.Tab3Grp3", ref ResStatus);

                // für die Itemns
                this.qRibbonItemScanDim.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.ScanDimToolTip", ref ResStatus);
                this.qRibbonItemCheckClassAndTol.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.CheckClassAndTolToolTip", ref ResStatus);
                this.qRibbonItemCheckTol.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.CheckTolToolTip", ref ResStatus);
                this.qRibbonItemCheckClass.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.CheckClassToolTip", ref ResStatus);
                this.qRibbonItemCheckClear.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.CheckClearToolTip", ref ResStatus);
                this.qRibbonItemShowExport.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.ShowExportToolTip", ref ResStatus);
                this.qRibbonItemSaveModel.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.SaveModelToolTip", ref ResStatus);
                // The float button's tooltip depends on the current FormFloating value;
                // qRibbonFloat_ItemActivated applies the same rule after each toggle, so both
                // places have to change together.
                if (VALRETIATool.MyOptions.FormOptions.FormFloating)
                    this.qRibbonFloat.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.WindowBind", ref ResStatus);
                else
                    this.qRibbonFloat.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.WindowUnbind", ref ResStatus);

                // für die Radiobuttons
                this.radioButtonNOP.Text = VALRETIATool.MyNLS.GetNLString("Dialog.OptionNoOperation", ref ResStatus);
                this.radioButtonMax.Text = VALRETIATool.MyNLS.GetNLString("Dialog.OptionMaximum", ref ResStatus);
                this.radioButtonMittel.Text = VALRETIATool.MyNLS.GetNLString("Dialog.OptionMean", ref ResStatus);
                this.radioButtonMin.Text = VALRETIATool.MyNLS.GetNLString("Dialog.OptionMinimum", ref ResStatus);

                // für den "Speichern unter" Abschnitt
                this.qLabelFolder.Title = VALRETIATool.MyNLS.GetNLString("Dialog.TargetFolder", ref ResStatus);
                this.qLabelTextFile.Title = VALRETIATool.MyNLS.GetNLString("Dialog.TargetFileSuffix", ref ResStatus);
                this.cbxSaveToSamePath.Text = VALRETIATool.MyNLS.GetNLString("Dialog.TargetFolderUsePart", ref ResStatus);

                // für den Optionsteil
                this.qCompositeText1.Title = VALRETIATool.MyNLS.GetNLString("Dialog.PrecisionDimension", ref ResStatus);
                this.qCompositeText2.Title = VALRETIATool.MyNLS.GetNLString("Dialog.PrecisionTolerance", ref ResStatus);
                this.cbxDoSynch.Text = VALRETIATool.MyNLS.GetNLString("Dialog.SynchronousDims", ref ResStatus);
                this.cbxShowAllDims.Text = VALRETIATool.MyNLS.GetNLString("Dialog.ShowAllDims", ref ResStatus);
                this.qCompositeTextAbrunden.Title = VALRETIATool.MyNLS.GetNLString("Dialog.RoundPrecisionExport", ref ResStatus);

                #endregion
                // The export comment is restored into the input box; CamModel receives the same
                // text further down.
                this.qCompositeItemInputBox1.InputBox.Text = VALRETIATool.MyOptions.ModelOptions.Comment;
                // A stored file type outside the enum falls back to par before it is used as a
                // combo index, because SelectedIndex outside the item range throws
                // ArgumentOutOfRangeException.
                if (!Enum.IsDefined(typeof(UserModelOptions.FileType), VALRETIATool.MyOptions.ModelOptions.OutFileType))
                    VALRETIATool.MyOptions.ModelOptions.OutFileType = UserModelOptions.FileType.par;
                // This raises cboFileTypes_SelectedIndexChanged, which InitForm does not block, so
                // CamModel.OutputFileType and the file name text are already set here.
                this.cboFileTypes.SelectedIndex = (int)(VALRETIATool.MyOptions.ModelOptions.OutFileType);

                #region Initialisierungen der Controlls die restored werden
                // alle Optionen der Maske auf das letzte Gespeicherte Setting einstellen.
                this.cbxWertefeld.Checked = VALRETIATool.MyOptions.FormOptions.ShowUnits;
                // These check boxes sit on the ribbon, so their text color is copied from the
                // ribbon's current text color to match the ribbon labels.
                this.cbxWertefeld.ForeColor = this.qCompositeText1.ColorScheme.CompositeText.Current;
                // Each of these assignments raises a handler that calls FillList, which returns
                // because InitForm is set. The stored counts are combo positions: position 0 is
                // "1" (no decimals), position 3 is "0.123" (three decimals).
                this.cboDecLength.SelectedIndex = VALRETIATool.MyOptions.FormOptions.LengthDecimalCount;
                this.cboGenauigkeitToleranz.SelectedIndex = VALRETIATool.MyOptions.FormOptions.ToleranceDecimalCount;
                this.cboOutDecimal.SelectedIndex = VALRETIATool.MyOptions.ModelOptions.RoundToDecimals;
                cbxDoSynch.Checked = VALRETIATool.MyOptions.ModelOptions.ProcessSynchDimensions;
                cbxDoSynch.ForeColor = this.qCompositeText1.ColorScheme.CompositeText.Current;
                cbxShowAllDims.Checked = VALRETIATool.MyOptions.FormOptions.ShowAllDimensions;
                cbxShowAllDims.ForeColor = this.qCompositeText1.ColorScheme.CompositeText.Current;

                // Marks at most one of the three filter buttons. UserDefined, or any other stored
                // value, leaves all three unmarked.
                switch ((int)VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection)
                {
                    case (int)UserModelOptions.DimSelectOption.SelectWithClass:
                        this.qRibbonItemCheckClass.Checked = true;
                        this.qRibbonItemCheckTol.Checked = false;
                        this.qRibbonItemCheckClassAndTol.Checked = false;
                        break;

                    case (int)UserModelOptions.DimSelectOption.SelectWithTolerance:
                        this.qRibbonItemCheckClass.Checked = false;
                        this.qRibbonItemCheckTol.Checked = true;
                        this.qRibbonItemCheckClassAndTol.Checked = false;
                        break;

                    case (int)UserModelOptions.DimSelectOption.SelectWithClassAndTol:
                        this.qRibbonItemCheckClass.Checked = false;
                        this.qRibbonItemCheckTol.Checked = false;
                        this.qRibbonItemCheckClassAndTol.Checked = true;
                        break;

                    default:
                        this.qRibbonItemCheckClass.Checked = false;
                        this.qRibbonItemCheckTol.Checked = false;
                        this.qRibbonItemCheckClassAndTol.Checked = false;
                        break;
                }
                // Setting Checked does not raise the radio buttons' Click handlers, so
                // CamModel.CalculateMethod is set here directly. The none option maps to the mixed
                // method, and an unknown stored value is reset to none.
                UserModelOptions.TypeOfCalculation DefaultType = VALRETIATool.MyOptions.ModelOptions.DefaultCalculationType;
                switch ((int)DefaultType)
                {
                    case (int)UserModelOptions.TypeOfCalculation.maximum:
                        this.radioButtonMax.Checked = true;
                        VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.maximum;
                        break;

                    case (int)UserModelOptions.TypeOfCalculation.mean:
                        this.radioButtonMittel.Checked = true;
                        VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.mean;
                        break;

                    case (int)UserModelOptions.TypeOfCalculation.minimum:
                        this.radioButtonMin.Checked = true;
                        VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.minimum;
                        break;

                    case (int)UserModelOptions.TypeOfCalculation.none:
                        VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.mixed;
                        this.radioButtonNOP.Checked = true;
                        break;

                    default:
                        this.radioButtonNOP.Checked = true;
                        VALRETIATool.MyOptions.ModelOptions.DefaultCalculationType = UserModelOptions.TypeOfCalculation.none ;
                        break;

                }

                // The check box means "use the part's folder", which is the inverse of
                // UserDefinedPath. Changing Checked can raise cbxSaveToSourcePath_CheckedChanged,
                // which sets the same controls that the branch below sets again.
                this.cbxSaveToSamePath.Checked = !VALRETIATool.MyOptions.ModelOptions.UserDefinedPath;
                if (VALRETIATool.MyOptions.ModelOptions.UserDefinedPath)
                {
                    this.tbxOutPath.Text = VALRETIATool.MyOptions.ModelOptions.OutFilePath;
                    this.tbxOutPath.Enabled = true;
                    this.qBtnSearchFolder.Enabled = true;
                }
                else
                {
                    // The active document is cast to PartDocument. Any other document type throws
                    // InvalidCastException, which the catch at the end of Load shows in a message
                    // box.
                    this.tbxOutPath.Text = ((PartDocument)VALRETIATool.SEApplication.ActiveDocument).Path;
                    this.tbxOutPath.Enabled = false;
                    this.qBtnSearchFolder.Enabled = false;
                }
                this.toolTip1.SetToolTip(this.cbxSaveToSamePath, "Verzeichnis: " + this.tbxOutPath.Text);

                // A stored suffix method outside the enum falls back to Auto before it is used as
                // a combo index.
                if (!Enum.IsDefined(typeof(UserModelOptions.FileSuffix), VALRETIATool.MyOptions.ModelOptions.SuffixMethod))
                    VALRETIATool.MyOptions.ModelOptions.SuffixMethod = UserModelOptions.FileSuffix.Auto;
                // This raises cboFileSuffix_SelectedIndexChanged, which enables the user suffix
                // box and updates CamModel and the file name text.
                this.cboFileSuffix.SelectedIndex = (int)(VALRETIATool.MyOptions.ModelOptions.SuffixMethod);
                // The suffix text box is enabled and filled only for UserDefined; in the other
                // modes it is shown empty while the stored text stays in the options.
                if (VALRETIATool.MyOptions.ModelOptions.SuffixMethod == UserModelOptions.FileSuffix.UserDefined)
                {
                    this.tbxUserFileSuffix.Enabled = true;
                    this.tbxUserFileSuffix.Text = VALRETIATool.MyOptions.ModelOptions.SuffixText;
                }
                else
                {
                    this.tbxUserFileSuffix.Text = "";
                    this.tbxUserFileSuffix.Enabled = false;
                }
                // CustSuffix always receives the stored suffix text, whatever suffix method the
                // combo box shows.
                VALRETIATool.MyCommands.CamModel.CustSuffix = VALRETIATool.MyOptions.ModelOptions.SuffixText;
                UserModelOptions.FileSuffix SuffixMethod = VALRETIATool.MyOptions.ModelOptions.SuffixMethod;
                UserModelOptions.FileType OutputFileType = VALRETIATool.MyOptions.ModelOptions.OutFileType;

                // Initialisierungen der Kernoptionen auf globaler Ebene und im Interfacemodul
                VALRETIATool.MyCommands.CamModel.ValidateTargetOptions((int)SuffixMethod, (int)OutputFileType);
                VALRETIATool.MyOptions.ModelOptions.SuffixMethod = VALRETIATool.MyCommands.CamModel.FileSuffixMethod;
                VALRETIATool.MyOptions.ModelOptions.OutFileType = VALRETIATool.MyCommands.CamModel.OutputFileType;
                VALRETIATool.MyCommands.CamModel.SetTargetPath(VALRETIATool.MyOptions.ModelOptions.UserDefinedPath, VALRETIATool.MyOptions.ModelOptions.OutFilePath);

                VALRETIATool.MyCommands.CamModel.Comment = VALRETIATool.MyOptions.ModelOptions.Comment;
                VALRETIATool.MyCommands.CamModel.RoundOutputValues = VALRETIATool.MyOptions.ModelOptions.RoundToDecimals;

                // hier kommt der dynamische Text für den Dateikopf
                this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;
                this.toolTip1.SetToolTip(this.cbxSaveToSamePath, "Verzeichnis: " + this.tbxOutPath.Text);

                #endregion
                // hier kommen die Initialisierunge
                this.qRibbonPageSave.Enabled = false;
                this.qRibbonCAMModel.ActivateTabPage(this.qRibbonPageHome);
                this.qRibbonPanelCalcOptions.Visible = false;
                this.qRibbonPanelFilter.Visible = false;
                this.qRibbonPanelNext1.Visible = false;

                // Items 0 and 1 are the progress bar and the status label; the bar is shown only
                // while FillList reads the part.
                this.statusStripMainForm.Items[0].Visible = false;
                this.statusStripMainForm.Items[1].Visible = false;

                // Checked on the float button means docked, so it is the inverse of FormFloating.
                this.qRibbonFloat.Checked = !VALRETIATool.MyOptions.FormOptions.FormFloating;
                int left = VALRETIATool.MyOptions.FormOptions.Left;
                int top = VALRETIATool.MyOptions.FormOptions.Top;

                // SetFormMode places the form and returns the position it used through left and
                // top, and that position goes back into the options.
                ToolBase.SetFormMode(this, VALRETIATool.SEApplication, false, VALRETIATool.MyOptions.FormOptions.FormFloating, ref left, ref top);

                VALRETIATool.MyOptions.FormOptions.Left = left;
                VALRETIATool.MyOptions.FormOptions.Top = top;

                // DimList raises these events while ReadPartDims runs, and they drive the progress
                // bar.
                this.DimList.InitProgressEvent += new DimDictionay.ProgressEvent(ProgressInitHandler);
                this.DimList.NextProgressStepEvent += new DimDictionay.ProgressEvent(ProgressNextHandler);

                // From here on, FillList and the option handlers do their full work.
                this.InitForm = false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        /// <summary>
        /// Sets Done on the command, then reads the form position through GetCurrentLocation, which
        /// depends on the floating mode, and persists all options with SaveMyUserChanges. The form
        /// size is stored by frmMain_ResizeEnd, not here.
        /// </summary>
        private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            this._SECommand.Done = true;
            int Top = 0;
            int Left = 0;
            ToolBase.GetCurrentLocation(this, VALRETIATool.MyOptions.FormOptions.FormFloating, ref Left, ref Top);
            VALRETIATool.MyOptions.FormOptions.Left = Left;
            VALRETIATool.MyOptions.FormOptions.Top = Top;
            VALRETIATool.MyOptions.SaveMyUserChanges();
        }

        /// <summary>
        /// After a resize, the list is refit to the status strip and the current position is read.
        /// The form mode is reapplied at that position (third argument false, as in Load), and the
        /// position and size are stored for the next Load.
        /// </summary>
        private void frmMain_ResizeEnd(object sender, EventArgs e)
        {
            this.listViewNF1.Height = this.statusStripMainForm.Top - this.listViewNF1.Top;
            int Top = 0;
            int Left = 0;
            ToolBase.GetCurrentLocation(this, VALRETIATool.MyOptions.FormOptions.FormFloating, ref Left, ref Top);
            ToolBase.SetFormMode(this, VALRETIATool.SEApplication, false, VALRETIATool.MyOptions.FormOptions.FormFloating, ref Left, ref Top);
            VALRETIATool.MyOptions.FormOptions.Left = Left;
            VALRETIATool.MyOptions.FormOptions.Top = Top;
            VALRETIATool.MyOptions.FormOptions.Width = this.Width;
            VALRETIATool.MyOptions.FormOptions.Height = this.Height;
        }

        #endregion Form Handler

        #region Events Ribbon Handling

        /// <summary>
        /// Reads the part from scratch; only after this read can the save tab be used.
        /// </summary>
        private void qRibbonItemScanDim_ItemActivated(object sender, QCompositeEventArgs e)
        {
            FillList(true);
            this.qRibbonPageSave.Enabled = true;
        }

        /// <summary>
        /// Each filter button stores its option, marks only itself and reselects rows through
        /// SelectLines. InitRows brackets the call so the check events it causes are not taken as
        /// manual edits, which would switch the option back to UserDefined.
        /// </summary>
        private void qRibbonCheckClassAndTol_ItemActivated(object sender, QCompositeEventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection = UserModelOptions.DimSelectOption.SelectWithClassAndTol;
            this.qRibbonItemCheckTol.Checked = false;
            this.qRibbonItemCheckClass.Checked = false;
            this.qRibbonItemCheckClassAndTol.Checked = true;

            InitRows = true;
            DimListView.SelectLines(DimList, VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection, false);
            InitRows = false;
        }

        /// <summary>
        /// Same sequence as the class-and-tolerance filter, with SelectWithTolerance.
        /// </summary>
        private void qRibbonCheckTol_ItemActivated(object sender, QCompositeEventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection = UserModelOptions.DimSelectOption.SelectWithTolerance;
            this.qRibbonItemCheckTol.Checked = true;
            this.qRibbonItemCheckClass.Checked = false;
            this.qRibbonItemCheckClassAndTol.Checked = false;

            InitRows = true;
            DimListView.SelectLines(DimList, VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection, false);
            InitRows = false;
        }

        /// <summary>
        /// Same sequence as the class-and-tolerance filter, with SelectWithClass.
        /// </summary>
        private void qRibbonCheckClass_ItemActivated(object sender, QCompositeEventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection = UserModelOptions.DimSelectOption.SelectWithClass;
            this.qRibbonItemCheckTol.Checked = false;
            this.qRibbonItemCheckClass.Checked = true;
            this.qRibbonItemCheckClassAndTol.Checked = false;

            InitRows = true;
            DimListView.SelectLines(DimList, VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection, false);
            InitRows = false;
        }

        /// <summary>
        /// Stores UserDefined as the filter but asks SelectLines for ClearSelections, so every row
        /// is unselected once while the stored option stays in manual mode.
        /// </summary>
        private void qRibbonUncheckAll_ItemActivated(object sender, QCompositeEventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection = UserModelOptions.DimSelectOption.UserDefined;
            this.qRibbonItemCheckTol.Checked = false;
            this.qRibbonItemCheckClass.Checked = false;
            this.qRibbonItemCheckClassAndTol.Checked = false;
            InitRows = true;
            DimListView.SelectLines(DimList, UserModelOptions.DimSelectOption.ClearSelections, false);
            InitRows = false;
        }

        /// <summary>
        /// Moves from the current ribbon tab to the next one.
        /// </summary>
        private void qRibbonGotoExportTab_ItemActivated(object sender, QCompositeEventArgs e)
        {
            this.qRibbonCAMModel.ActivateNextTabPage(false);
        }

        /// <summary>
        /// A radio button sets one method for all rows. It stores the default type, sets the
        /// CamModel method, refreshes the file name text that depends on it, and recalculates every
        /// row with the export rounding and unit display.
        /// </summary>
        private void radioButtonMax_Click(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.DefaultCalculationType = UserModelOptions.TypeOfCalculation.maximum;
            VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.maximum;
            this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;
            DimListView.UpdateAllCells(DimList, UserModelOptions.TypeOfCalculation.maximum, VALRETIATool.MyOptions.ModelOptions.RoundToDecimals, VALRETIATool.MyOptions.FormOptions.ShowUnits);
        }

        /// <summary>
        /// Same sequence as the maximum button, with the mean method.
        /// </summary>
        private void radioButtonMittel_Click(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.DefaultCalculationType = UserModelOptions.TypeOfCalculation.mean;
            VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.mean;
            this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;
            DimListView.UpdateAllCells(DimList, UserModelOptions.TypeOfCalculation.mean, VALRETIATool.MyOptions.ModelOptions.RoundToDecimals, VALRETIATool.MyOptions.FormOptions.ShowUnits);
        }

        /// <summary>
        /// Same sequence as the maximum button, with the minimum method.
        /// </summary>
        private void radioButtonMin_Click(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.DefaultCalculationType = UserModelOptions.TypeOfCalculation.minimum;
            VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.minimum;
            this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;
            DimListView.UpdateAllCells(DimList, UserModelOptions.TypeOfCalculation.minimum, VALRETIATool.MyOptions.ModelOptions.RoundToDecimals, VALRETIATool.MyOptions.FormOptions.ShowUnits);
        }

        /// <summary>
        /// The unchanged option maps to CamModel's mixed method, the same method used when rows get
        /// individual choices.
        /// </summary>
        private void radioButtonNOP_Click(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.DefaultCalculationType = UserModelOptions.TypeOfCalculation.none;
            VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.mixed;
            this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;
            DimListView.UpdateAllCells(DimList, UserModelOptions.TypeOfCalculation.none, VALRETIATool.MyOptions.ModelOptions.RoundToDecimals, VALRETIATool.MyOptions.FormOptions.ShowUnits);
        }

        #endregion Events Ribbon Handling

        #region Events User Inputs

        /// <summary>
        /// Only width changes made while InitColumns is false are persisted.
        /// </summary>
        private void listViewNF1_ColumnWidthChanged(object sender, ColumnWidthChangedEventArgs e)
        {
            if (!this.InitColumns)
                this.StoreCurrentColumnWidths();
        }

        // Diese Handling behebt das Redraw-Problem
        private void listViewNF1_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            // Raised after the check state has changed. A row whose dimension is disabled is
            // forced back to unchecked with the unselected color; setting Checked here raises the
            // check events again.
            if (InitRows) return;

            // Debug.WriteLine is compiled only into DEBUG builds, so this dictionary lookup runs
            // only there.
            System.Diagnostics.Debug.WriteLine("Checke item {0}: select = {1}", e.Item.Tag.ToString(), DimList[e.Item.Tag.ToString()].Selected.ToString() );

            if (DimList[e.Item.Tag.ToString()].Enabled)
                return;

            e.Item.BackColor = DimListView.UnselectedBackColor;
            e.Item.Checked = false;            
        }

        // Diese Funktion löst die bearbeitung der Item's der ListView aus
        private void listViewNF1_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // Raised before the change, so e.CurrentValue is the state the row is leaving.
            if (InitRows) return;

            System.Diagnostics.Debug.WriteLine("Check item {0}: select = {1}", e.Index, DimList[listViewNF1.Items[e.Index].Tag.ToString()].Selected.ToString() );
            // Setze bei jeder Aktion am User den User Selection Status
            if ((int)VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection != (int)UserModelOptions.DimSelectOption.UserDefined)
            {
                // Any manual check change turns a preset filter into UserDefined and unmarks the
                // three filter buttons. This happens before the row's Enabled state is tested.
                VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection = UserModelOptions.DimSelectOption.UserDefined;
                this.qRibbonItemCheckTol.Checked = false;
                this.qRibbonItemCheckClass.Checked = false;
                this.qRibbonItemCheckClassAndTol.Checked = false;
            }

            ListViewItem lvi = this.listViewNF1.Items[e.Index];
            // Only enabled rows update DimList. An old state of Checked means the row is being
            // unchecked, so it is deselected; an old state of Unchecked means it is being
            // selected. Indeterminate leaves it untouched.
            if ( DimList[lvi.Tag.ToString()].Enabled )
            {
                switch (e.CurrentValue)
                {
                    // reset to = untouched state
                    case CheckState.Indeterminate:
                        break;

                    // if item is checked and user clicks it
                    case CheckState.Checked:
                        lvi.BackColor = DimListView.UnselectedBackColor;
                        DimList[lvi.Tag.ToString()].Selected = false;
                        break;

                    // if item is unchecked and user clicks it
                    case CheckState.Unchecked:
                        lvi.BackColor = DimListView.SelectedBackColor;
                        DimList[lvi.Tag.ToString()].Selected = true;
                        break;
                }
            }
        }

        /// <summary>
        /// Opens the per-row calculation combo box over the calculation cell of an enabled row that
        /// has both tolerances. Any other click, or an exception, hides the combo box.
        /// </summary>
        private void listViewNF1_MouseUp(object sender, MouseEventArgs e)
        {
            try
            {
                lvSelectedItem = null;
                // GetItemAt returns null below the last row; the Tag access then throws, and the
                // catch hides the combo box.
                lvSelectedItem = this.listViewNF1.GetItemAt(e.X, e.Y);

                // Rows whose dimension is disabled never get the combo box.
                if (DimList[lvSelectedItem.Tag.ToString()].Enabled)
                {
                    // Breite der ersten 6 Columns
                    int WidthBeforeComboBox = this.listViewNF1.Columns[0].Width + this.listViewNF1.Columns[1].Width
                        + this.listViewNF1.Columns[2].Width + this.listViewNF1.Columns[3].Width
                        + this.listViewNF1.Columns[4].Width + this.listViewNF1.Columns[5].Width;
                    // WidthBeforeComboBox sums columns 0 to 5, and adding the LIST_COL_CALCULATION
                    // width gives the end of the hit range. With the designer widths
                    // 25+101+104+57+91+91 = 469 and a calculation column of 94, clicks at x 469 to
                    // 562 qualify.
                    int WidthOffSetComboBox = WidthBeforeComboBox + this.listViewNF1.Columns[clsDimListView.LIST_COL_CALCULATION].Width;
                    // Ignorieren wenn Werte und Tolerenz nicht vorhanden ist.
                    if (lvSelectedItem.SubItems[clsDimListView.LIST_COL_UPPER_TOL].Text != "" && lvSelectedItem.SubItems[clsDimListView.LIST_COL_LOWER_TOL].Text != "")
                    {
                        if (e.X >= WidthBeforeComboBox && e.X < WidthOffSetComboBox)
                        {
                            // rect.Left of the row is negative when the list is scrolled right.
                            // The combo box keeps the x of WidthBeforeComboBox, and its width is
                            // the column width, the column width shortened by the negative Left,
                            // or the whole list width.
                            Rectangle rect = lvSelectedItem.Bounds;
                            // Otimiertung 2 für die Item's die außerhalb des sichtbaren Bereiches liegen
                            if (rect.Left + this.listViewNF1.Columns[clsDimListView.LIST_COL_CALCULATION].Width < 0)
                            {
                                comboBox1.Visible = false;
                                return;
                            }

                            if (rect.Left < 0)
                            {
                                if (rect.Left + this.listViewNF1.Columns[clsDimListView.LIST_COL_CALCULATION].Width > listViewNF1.Width)
                                {
                                    rect.Width = this.listViewNF1.Width;
                                    rect.X = WidthBeforeComboBox;
                                }
                                else
                                {
                                    rect.Width = this.listViewNF1.Columns[clsDimListView.LIST_COL_CALCULATION].Width + rect.Left;
                                    rect.X = WidthBeforeComboBox;
                                }
                            }
                            else
                            {
                                rect.Width = this.listViewNF1.Columns[clsDimListView.LIST_COL_CALCULATION].Width;
                                rect.X = WidthBeforeComboBox;
                            }

                            // The row bounds are in list coordinates while comboBox1 belongs to
                            // the form, so the list's Top and Left are added.
                            rect.Y = rect.Y + this.listViewNF1.Top;
                            rect.X = rect.X + this.listViewNF1.Left;
                            this.comboBox1.Bounds = rect;
                            // The handler is detached while the cell's current text is copied in,
                            // so showing the combo box does not count as a user choice and does
                            // not recalculate the row.
                            this.comboBox1.SelectedIndexChanged -= this.comboBox1_SelectedIndexChanged;
                            this.comboBox1.Text = lvSelectedItem.SubItems[clsDimListView.LIST_COL_CALCULATION].Text;
                            this.comboBox1.SelectedIndexChanged += this.comboBox1_SelectedIndexChanged;
                            this.comboBox1.Visible = true;
                            this.comboBox1.BringToFront();
                            this.comboBox1.Focus();
                        }
                        else
                        {
                            this.comboBox1.Visible = false;
                        }
                    }
                    else
                    {
                        this.comboBox1.Visible = false;
                    }
                }
                else
                {
                    this.comboBox1.Visible = false;
                }
            }
            catch (Exception)
            {
                this.comboBox1.Visible = false;
            }
        }

        /// <summary>
        /// A per-row choice mixes methods in one model, so CamModel switches to mixed and every
        /// radio button is cleared. Only lvSelectedItem is recalculated, and the combo position is
        /// cast directly to TypeOfCalculation.
        /// </summary>
        private void comboBox1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Einstellung des globalen User Input zum Berechnungsmodus
            UserModelOptions.TypeOfCalculation calculateOption = (UserModelOptions.TypeOfCalculation)this.comboBox1.SelectedIndex;
            VALRETIATool.MyCommands.CamModel.CalculateMethod = CamModelDefinition.CalcMethodSuffixIndex.mixed;

            this.radioButtonNOP.Checked = false;
            this.radioButtonMax.Checked = false;
            this.radioButtonMin.Checked = false;
            this.radioButtonMittel.Checked = false;

            // hier kommt der dynamische Text für den Dateikopf
            this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;

            DimListView.UpdateCell( DimList, lvSelectedItem, calculateOption, VALRETIATool.MyOptions.ModelOptions.RoundToDecimals, VALRETIATool.MyOptions.FormOptions.ShowUnits);          
        }

        /// <summary>
        /// Toggles Checked itself and derives FormFloating as its inverse. It reapplies the form
        /// mode (third argument true here, false in Load and resize), stores the position
        /// SetFormMode returns, and updates the tooltip by the same rule as Load.
        /// </summary>
        private void qRibbonFloat_ItemActivated(object sender, QCompositeEventArgs e)
        {
            int ResStatus = 0;
            qRibbonFloat.Checked = !qRibbonFloat.Checked;
            VALRETIATool.MyOptions.FormOptions.FormFloating = !qRibbonFloat.Checked;
            int left = VALRETIATool.MyOptions.FormOptions.Left;
            int top = VALRETIATool.MyOptions.FormOptions.Top;
            ToolBase.SetFormMode(this, VALRETIATool.SEApplication, true, VALRETIATool.MyOptions.FormOptions.FormFloating, ref left, ref top);
            VALRETIATool.MyOptions.FormOptions.Left = left;
            VALRETIATool.MyOptions.FormOptions.Top = top;
            if (VALRETIATool.MyOptions.FormOptions.FormFloating)
                this.qRibbonFloat.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.WindowBind", ref ResStatus);
            else
                this.qRibbonFloat.ToolTipText = VALRETIATool.MyNLS.GetNLString("Dialog.WindowUnbind", ref ResStatus);
        }

        /// <summary>
        /// Only stored here. The list picks up the unit display the next time rows are filled or
        /// recalculated.
        /// </summary>
        private void checkBoxWertefeld_CheckedChanged(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.FormOptions.ShowUnits = cbxWertefeld.Checked;
        }

        /// <summary>
        /// The position equals the number of decimals, so position 2 ("0.12") means two.
        /// FillList(false) redraws from DimList without rereading the part, and returns if nothing
        /// has been read yet.
        /// </summary>
        private void comboBoxDecLength_SelectedIndexChanged(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.FormOptions.LengthDecimalCount = cboDecLength.SelectedIndex;
            FillList(false);
        }

        /// <summary>
        /// Same pattern as the length precision, for the tolerance columns.
        /// </summary>
        private void comboBoxGenauigkeitToleranz_SelectedIndexChanged(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.FormOptions.ToleranceDecimalCount = cboGenauigkeitToleranz.SelectedIndex;
            FillList(false);
        }

        /// <summary>
        /// The export rounding also goes to CamModel.RoundOutputValues, and the redraw recalculates
        /// the rows with this rounding.
        /// </summary>
        private void comboBoxDecimal_SelectedIndexChanged(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.RoundToDecimals = cboOutDecimal.SelectedIndex;
            VALRETIATool.MyCommands.CamModel.RoundOutputValues = VALRETIATool.MyOptions.ModelOptions.RoundToDecimals;
            FillList(false);
        }

        /// <summary>
        /// Synchronous dimensions change what ReadPartDims collects, so FillList(true) rebuilds
        /// DimList and manual row choices are replaced by the current filter.
        /// </summary>
        private void chbDoSynch_CheckedChanged(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.ProcessSynchDimensions = cbxDoSynch.Checked;
            FillList(true);
        }

        /// <summary>
        /// Stored, then the part is read again in full, which also replaces manual row choices.
        /// </summary>
        private void chbShowAllDims_CheckedChanged(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.FormOptions.ShowAllDimensions = cbxShowAllDims.Checked;
            FillList(true);
        }

        /// <summary>
        /// FillActions runs first with the current list. If no dimension is selected, a message
        /// keeps the dialog open; otherwise Done is set on the command.
        /// </summary>
        private void qRibbonItemSaveModel_ItemActivated(object sender, QCompositeEventArgs e)
        {
            int ResStatus = 0;
            VALRETIATool.MyCommands.CamModel.FillActions(DimList);
            if (!DimList.IsAnyDimensionSelected())
            {
                MessageBox.Show(VALRETIATool.MyNLS.GetNLString("Messages.NoDimensionsSelected", ref ResStatus), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }
            this._SECommand.Done = true;
        }

        /// <summary>
        /// Unchecked means the user folder from the options, editable and with the browse button;
        /// checked means the active part's path, read-only. SetTargetPath receives the flag and the
        /// stored user path in both cases.
        /// </summary>
        private void cbxSaveToSourcePath_CheckedChanged(object sender, EventArgs e)
        {
            VALRETIATool.MyOptions.ModelOptions.UserDefinedPath = !cbxSaveToSamePath.Checked;
            if (this.cbxSaveToSamePath.Checked == false)
            {
                this.tbxOutPath.Text = VALRETIATool.MyOptions.ModelOptions.OutFilePath;
                this.tbxOutPath.Enabled = true;
                this.qBtnSearchFolder.Enabled = true;
            }
            else
            {
                this.tbxOutPath.Text = ((PartDocument)VALRETIATool.SEApplication.ActiveDocument).Path;
                this.tbxOutPath.Enabled = false;
                this.qBtnSearchFolder.Enabled = false;
            }
            this.toolTip1.SetToolTip(this.cbxSaveToSamePath, "Verzeichnis: " + this.tbxOutPath.Text);
            VALRETIATool.MyCommands.CamModel.SetTargetPath(VALRETIATool.MyOptions.ModelOptions.UserDefinedPath, VALRETIATool.MyOptions.ModelOptions.OutFilePath);
        }

        /// <summary>
        /// Browsing starts at C:\. OK stores the chosen folder; Cancel shows "???" in the text box
        /// while OutFilePath keeps its previous value, and that value is what SetTargetPath
        /// receives.
        /// </summary>
        private void qBtnSearchFolder_ItemActivated(object sender, QCompositeEventArgs e)
        {
            FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
            folderBrowserDialog.Description = "Ordner, in dem die CAM Datei gespeichert wird";
            folderBrowserDialog.SelectedPath = @"C:\";

            DialogResult DlgResult = folderBrowserDialog.ShowDialog(this);
            if (DlgResult == DialogResult.OK)
            {
                this.tbxOutPath.Text = folderBrowserDialog.SelectedPath;
                this.toolTip1.SetToolTip(this.tbxOutPath, "Verzeichnis: " + this.tbxOutPath.Text);
                VALRETIATool.MyOptions.ModelOptions.OutFilePath = this.tbxOutPath.Text;
            }
            else
            {
                this.tbxOutPath.Text = "???";
                this.toolTip1.SetToolTip(this.tbxOutPath, "Verzeichnis: " + this.tbxOutPath.Text);
            }
            VALRETIATool.MyCommands.CamModel.SetTargetPath(true, VALRETIATool.MyOptions.ModelOptions.OutFilePath);
        }

        private void tbxOutPath_Leave(object sender, EventArgs e)
        {
            // A typed folder is accepted only if it exists; otherwise the text reverts to the
            // stored path. Either way CamModel gets the stored path as user-defined.
            if (System.IO.Directory.Exists(this.tbxOutPath.Text))
            {
                VALRETIATool.MyOptions.ModelOptions.OutFilePath = this.tbxOutPath.Text;
            }
            else 
            { 
                this.tbxOutPath.Text = VALRETIATool.MyOptions.ModelOptions.OutFilePath; 
            }
            this.toolTip1.SetToolTip(this.tbxOutPath, "Verzeichnis: " + this.tbxOutPath.Text);
            VALRETIATool.MyCommands.CamModel.SetTargetPath(true, VALRETIATool.MyOptions.ModelOptions.OutFilePath);
        }

        private void cboFileSuffix_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The combo position is cast to the suffix enum. The text box is enabled only for
            // UserDefined, and a typed suffix stays in the options while the box is disabled.
            VALRETIATool.MyOptions.ModelOptions.SuffixMethod = (UserModelOptions.FileSuffix)this.cboFileSuffix.SelectedIndex;
            if (VALRETIATool.MyOptions.ModelOptions.SuffixMethod == UserModelOptions.FileSuffix.UserDefined)
            {
                this.tbxUserFileSuffix.Enabled = true;
            }
            else
            {
                this.tbxUserFileSuffix.Enabled = false;
            }

            // das Interfaceobjekt aktualisieren
            VALRETIATool.MyCommands.CamModel.FileSuffixMethod = VALRETIATool.MyOptions.ModelOptions.SuffixMethod;

            // hier kommt der dynamische Text für den Dateikopf
            this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;
       }

        private void tbxUserFileSuffix_Leave(object sender, EventArgs e)
        {
            // The typed suffix is taken when focus leaves the box, not on each keystroke, and then
            // goes into the options and CamModel.
            VALRETIATool.MyOptions.ModelOptions.SuffixText = this.tbxUserFileSuffix.Text;

            // das Interfaceobjekt aktualisieren
            VALRETIATool.MyCommands.CamModel.CustSuffix = VALRETIATool.MyOptions.ModelOptions.SuffixText;

            // hier kommt der dynamische Text für den Dateikopf
            this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;
       }

        private void cboFileTypes_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The combo position is cast to the file type enum, matching the order in which Load
            // filled the list.
            VALRETIATool.MyOptions.ModelOptions.OutFileType = (UserModelOptions.FileType)this.cboFileTypes.SelectedIndex;

            // das Interfaceobjekt aktualisieren
            VALRETIATool.MyCommands.CamModel.OutputFileType = VALRETIATool.MyOptions.ModelOptions.OutFileType;

            // hier kommt der dynamische Text für den Dateikopf
            this.qTextResultFile.Title = VALRETIATool.MyCommands.CamModel.TargetFileName;
        }
        private void qCompositeItemInputBox1_InputBox_Leave(object sender, EventArgs e)
        {
            // The comment is taken when focus leaves the box.
            VALRETIATool.MyOptions.ModelOptions.Comment = this.qCompositeItemInputBox1.InputBox.Text;
            VALRETIATool.MyCommands.CamModel.Comment = VALRETIATool.MyOptions.ModelOptions.Comment;
        }

        #endregion Events User Inputs

        #region private methods

        /// <summary>
        /// With Initialize true, this clears everything and reads the part again; with false, it
        /// only redraws the list from the existing DimList. It returns immediately while Load runs.
        /// </summary>
        private void FillList(bool Initialize)
        {
            if (InitForm) return;
            // InitRows follows Initialize, so check events are ignored during a full reread but
            // stay active during a redraw. It is cleared at the end even after an exception,
            // because the catch does not rethrow.
            InitRows = Initialize;
            try
            {
                if (Initialize)
                {
                    DimList.Clear();
                    DimListView.ClearList();
                }
                else
                {
                    // Nothing has been read yet, so there is nothing to redraw.
                    if (DimListView.LinesCount == 0) return;
                    DimListView.ClearList();
                }

                this.Cursor = Cursors.WaitCursor;

                // The decimal counts are set before the read and again before filling, so
                // ReadPartDims and FillDimInfoToList both see the current values.
                DimList.DecimalsValue = VALRETIATool.MyOptions.FormOptions.LengthDecimalCount;
                DimList.DecimalsTolerance = VALRETIATool.MyOptions.FormOptions.ToleranceDecimalCount;

                // The option decides whether synchronous dimensions are read as well or only
                // single ones.
                if ( VALRETIATool.MyOptions.ModelOptions.ProcessSynchDimensions)
                    DimList.ProcessOption = (int)DimDictionay.ProcessOptions.processSynchronousDims;
                else
                    DimList.ProcessOption = (int)DimDictionay.ProcessOptions.processSingle;

                // The bar is visible only around ReadPartDims, and the progress handlers below
                // advance it.
                this.toolStripProgressBar.Visible = true;

                if (Initialize)
                    DimList.ReadPartDims((PartDocument)VALRETIATool.SEApplication.ActiveDocument);

                this.toolStripProgressBar.Visible = false;

                DimListView.ShowAllDims = VALRETIATool.MyOptions.FormOptions.ShowAllDimensions;
                DimList.DecimalsValue = VALRETIATool.MyOptions.FormOptions.LengthDecimalCount;
                DimList.DecimalsTolerance = VALRETIATool.MyOptions.FormOptions.ToleranceDecimalCount;
                // Rows are filled, then selected by the current filter, then the hidden panels are
                // shown, and finally the calculation column is filled with the default calculation
                // type.
                DimListView.FillDimInfoToList(DimList, VALRETIATool.SEApplication, VALRETIATool.MyOptions.FormOptions.ShowUnits);
                DimListView.SelectLines(DimList, VALRETIATool.MyOptions.ModelOptions.DimToleranceSelection, false);

                this.qRibbonPanelCalcOptions.Visible = true;
                this.qRibbonPanelFilter.Visible = true;
                this.qRibbonPanelNext1.Visible = true;

                DimListView.UpdateAllCells(DimList, VALRETIATool.MyOptions.ModelOptions.DefaultCalculationType, VALRETIATool.MyOptions.ModelOptions.RoundToDecimals, VALRETIATool.MyOptions.FormOptions.ShowUnits);
                this.Cursor = Cursors.Default;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            InitRows = false;
        }

        /// <summary>
        /// Called by DimList when reading starts, with Maximum set to ProcessSteps. Each next-step
        /// event advances one step, so more events than ProcessSteps would push Value past Maximum,
        /// which ProgressBar rejects with an exception.
        /// </summary>
        private void ProgressInitHandler()
        {
            this.toolStripProgressBar.Minimum = 0;
            this.toolStripProgressBar.Step = 1;
            this.toolStripProgressBar.Maximum = DimList.ProcessSteps;
            this.toolStripProgressBar.Value = 0;
        }

        private void ProgressNextHandler()
        {
            this.toolStripProgressBar.Value += 1;
            // DoEvents repaints the bar during the synchronous read; it also dispatches other
            // queued input, such as ribbon clicks, before the read ends.
            System.Windows.Forms.Application.DoEvents();
        }
        #endregion

        #region Largetag Filters
        /// <summary>
        /// Store the current column widths in the settings so we can restore the
        /// next time this tool is used.
        /// </summary>
        private void StoreCurrentColumnWidths()
        {
            // ListColumnWidth is indexed by column position, so it needs at least as many entries
            // as the list has columns, which is eight.
            for (var iColumn = 0; iColumn < listViewNF1.Columns.Count; iColumn++)
            {
                 VALRETIATool.MyOptions.FormOptions.ListColumnWidth[iColumn] = listViewNF1.Columns[iColumn].Width;
            }
        }

        /// <summary>
        /// Restore the saved column widths.
        /// </summary>
        private void RestoreSavedColumnWidths()
        {
            // Load calls this while InitColumns is true, so the widths set here are not stored
            // back.
            for (var iColumn = 0; iColumn < listViewNF1.Columns.Count; iColumn++)
            {
                listViewNF1.Columns[iColumn].Width = VALRETIATool.MyOptions.FormOptions.ListColumnWidth[iColumn];
            }
        }
        #endregion Largetag Filters

    }
}

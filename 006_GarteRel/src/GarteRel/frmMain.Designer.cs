using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Qios.DevSuite.Components;
using Qios.DevSuite.Components.Ribbon;

namespace GarteRel
{
	public partial class frmMain : System.Windows.Forms.Form
	{

		[System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		//Erforderlich fuer den Windows Form-Designer
		private System.ComponentModel.IContainer components;

		//HINWEIS: Die folgende Prozedur ist fuer den Windows Form-Designer erforderlich
		//Sie kann mit dem Windows Form-Designer modifiziert werden.  
		//Verwenden Sie nicht den Code-Editor zur Bearbeitung.
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
            this.qRibbonCAMModel = new Qios.DevSuite.Components.Ribbon.QRibbon();
            this.qRibbonPageHome = new Qios.DevSuite.Components.Ribbon.QRibbonPage();
            this.qRibbonPanelRead = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemScanDim = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPanelFilter = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemCheckClassAndTol = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemCheckTol = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemCheckClass = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonItemCheckClear = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPanelCalcOptions = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeGroup4 = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeItemControl8 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.radioButtonNOP = new System.Windows.Forms.RadioButton();
            this.qCompositeItemControl5 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.radioButtonMax = new System.Windows.Forms.RadioButton();
            this.qCompositeItemControl6 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.radioButtonMittel = new System.Windows.Forms.RadioButton();
            this.qCompositeItemControl7 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.radioButtonMin = new System.Windows.Forms.RadioButton();
            this.qRibbonPanelNext1 = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemShowExport = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPageSave = new Qios.DevSuite.Components.Ribbon.QRibbonPage();
            this.qRibbonPanelTarget = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeGroupTarget = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeGroupPath = new Qios.DevSuite.Components.QCompositeGroup();
            this.qLabelFolder = new Qios.DevSuite.Components.QCompositeText();
            this.qControlCbxPath = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cbxSaveToSamePath = new System.Windows.Forms.CheckBox();
            this.qCompositeGroupPath2 = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeItemOutPath = new Qios.DevSuite.Components.QCompositeItemControl();
            this.tbxOutPath = new System.Windows.Forms.TextBox();
            this.qBtnSearchFolder = new Qios.DevSuite.Components.QCompositeButton();
            this.qTextResultFile = new Qios.DevSuite.Components.QCompositeText();
            this.qCompositeGroupFile = new Qios.DevSuite.Components.QCompositeGroup();
            this.qLabelTextFile = new Qios.DevSuite.Components.QCompositeText();
            this.qControlCboFileSuffix = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cboFileSuffix = new System.Windows.Forms.ComboBox();
            this.qControlUserFileSuffix = new Qios.DevSuite.Components.QCompositeItemControl();
            this.tbxUserFileSuffix = new System.Windows.Forms.TextBox();
            this.qControlCboFileTypes = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cboFileTypes = new System.Windows.Forms.ComboBox();
            this.qCompositeItemControl11 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.qRibbonPanelComment = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeItemInputBox1 = new Qios.DevSuite.Components.QCompositeItemInputBox();
            this.qRibbonPanelSave = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemSaveModel = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPageOptions = new Qios.DevSuite.Components.Ribbon.QRibbonPage();
            this.qRibbonPanelDialog = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeItemControl1 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.qRibbonFloat = new Qios.DevSuite.Components.Ribbon.QRibbonItem();
            this.qRibbonPanelList = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qCompositeGroup1 = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeGroup2 = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeText1 = new Qios.DevSuite.Components.QCompositeText();
            this.qCompositeItemControl2 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cboDecLength = new System.Windows.Forms.ComboBox();
            this.qCompositeGroup3 = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeText2 = new Qios.DevSuite.Components.QCompositeText();
            this.qCompositeItemControl3 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cboGenauigkeitToleranz = new System.Windows.Forms.ComboBox();
            this.qCompositeItemC_ProcSync = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cbxDoSynch = new System.Windows.Forms.CheckBox();
            this.qCompositeItemC_AllDims = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cbxShowAllDims = new System.Windows.Forms.CheckBox();
            this.qRibbonPanelExportOpt = new Qios.DevSuite.Components.Ribbon.QRibbonPanel();
            this.qRibbonItemGroup1 = new Qios.DevSuite.Components.Ribbon.QRibbonItemGroup();
            this.qCompositeGroup5 = new Qios.DevSuite.Components.QCompositeGroup();
            this.qCompositeTextAbrunden = new Qios.DevSuite.Components.QCompositeText();
            this.qCompositeItemControl9 = new Qios.DevSuite.Components.QCompositeItemControl();
            this.cboOutDecimal = new System.Windows.Forms.ComboBox();
            this.cbxWertefeld = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.statusStripMainForm = new System.Windows.Forms.StatusStrip();
            this.toolStripProgressBar = new System.Windows.Forms.ToolStripProgressBar();
            this.toolStripStatusLabel = new System.Windows.Forms.ToolStripStatusLabel();
            this.comboBox1 = new System.Windows.Forms.ComboBox();
            this.imageListFloat = new System.Windows.Forms.ImageList(this.components);
            this.cboExportFileType = new System.Windows.Forms.ComboBox();
            this.cboSuffix = new System.Windows.Forms.ComboBox();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.listViewNF1 = new ListViewNF();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader7 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader8 = new System.Windows.Forms.ColumnHeader();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonCAMModel)).BeginInit();
            this.qRibbonCAMModel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageHome)).BeginInit();
            this.qRibbonPageHome.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageSave)).BeginInit();
            this.qRibbonPageSave.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageOptions)).BeginInit();
            this.qRibbonPageOptions.SuspendLayout();
            this.statusStripMainForm.SuspendLayout();
            this.SuspendLayout();
            // 
            // qRibbonCAMModel
            // 
            this.qRibbonCAMModel.ActiveTabPage = this.qRibbonPageHome;
            this.qRibbonCAMModel.Controls.Add(this.qRibbonPageHome);
            this.qRibbonCAMModel.Controls.Add(this.qRibbonPageSave);
            this.qRibbonCAMModel.Controls.Add(this.qRibbonPageOptions);
            this.qRibbonCAMModel.Cursor = System.Windows.Forms.Cursors.Default;
            this.qRibbonCAMModel.Dock = System.Windows.Forms.DockStyle.Top;
            this.qRibbonCAMModel.Location = new System.Drawing.Point(0, 0);
            this.qRibbonCAMModel.Name = "qRibbonCAMModel";
            this.qRibbonCAMModel.PersistGuid = new System.Guid("842b7588-8589-48a2-9edc-8a6719ed9e19");
            this.qRibbonCAMModel.Size = new System.Drawing.Size(693, 160);
            this.qRibbonCAMModel.TabIndex = 0;
            this.qRibbonCAMModel.TabStripConfiguration.HelpButtonVisible = false;
            this.qRibbonCAMModel.TabStripConfiguration.MdiCloseButtonVisible = false;
            this.qRibbonCAMModel.TabStripConfiguration.MdiMinimizeButtonVisible = false;
            this.qRibbonCAMModel.TabStripConfiguration.MdiRestoreButtonVisible = false;
            this.qRibbonCAMModel.Text = "CAM Modeler";
            this.qRibbonCAMModel.ToolTipConfiguration.AnimateWindow = false;
            this.qRibbonCAMModel.ToolTipConfiguration.AutoPopDelay = 5000;
            this.qRibbonCAMModel.ToolTipConfiguration.FlipWindow = false;
            // 
            // qRibbonPageHome
            // 
            this.qRibbonPageHome.ButtonOrder = 0;
            this.qRibbonPageHome.Cursor = System.Windows.Forms.Cursors.Default;
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelRead);
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelFilter);
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelCalcOptions);
            this.qRibbonPageHome.Items.Add(this.qRibbonPanelNext1);
            this.qRibbonPageHome.Location = new System.Drawing.Point(2, 31);
            this.qRibbonPageHome.Name = "qRibbonPageHome";
            this.qRibbonPageHome.PersistGuid = new System.Guid("afe2161e-6119-46fb-9e67-7260d22b3e25");
            this.qRibbonPageHome.Size = new System.Drawing.Size(687, 125);
            this.qRibbonPageHome.Text = "Maße";
            this.qRibbonPageHome.ToolTipConfiguration.FlipWindow = true;
            // 
            // qRibbonPanelRead
            // 
            this.qRibbonPanelRead.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelRead.Configuration.CollapsedConfiguration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonPanelRead.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelRead.Icon")));
            this.qRibbonPanelRead.Items.Add(this.qRibbonItemScanDim);
            this.qRibbonPanelRead.Title = "Einlesen";
            // 
            // qRibbonItemScanDim
            // 
            this.qRibbonItemScanDim.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemScanDim.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemScanDim.Icon")));
            this.qRibbonItemScanDim.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonItemScanDim_ItemActivated);
            // 
            // qRibbonPanelFilter
            // 
            this.qRibbonPanelFilter.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelFilter.Configuration.CollapsedConfiguration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonPanelFilter.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelFilter.Icon")));
            this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClassAndTol);
            this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckTol);
            this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClass);
            this.qRibbonPanelFilter.Items.Add(this.qRibbonItemCheckClear);
            this.qRibbonPanelFilter.Title = "Export Filter";
            // 
            // qRibbonItemCheckClassAndTol
            // 
            this.qRibbonItemCheckClassAndTol.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemCheckClassAndTol.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemCheckClassAndTol.Icon")));
            this.qRibbonItemCheckClassAndTol.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonCheckClassAndTol_ItemActivated);
            // 
            // qRibbonItemCheckTol
            // 
            this.qRibbonItemCheckTol.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemCheckTol.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemCheckTol.Icon")));
            this.qRibbonItemCheckTol.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonCheckTol_ItemActivated);
            // 
            // qRibbonItemCheckClass
            // 
            this.qRibbonItemCheckClass.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemCheckClass.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemCheckClass.Icon")));
            this.qRibbonItemCheckClass.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonCheckClass_ItemActivated);
            // 
            // qRibbonItemCheckClear
            // 
            this.qRibbonItemCheckClear.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemCheckClear.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemCheckClear.Icon")));
            this.qRibbonItemCheckClear.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonUncheckAll_ItemActivated);
            // 
            // qRibbonPanelCalcOptions
            // 
            this.qRibbonPanelCalcOptions.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelCalcOptions.Configuration.ItemAreaConfiguration.ShrinkVertical = false;
            this.qRibbonPanelCalcOptions.Configuration.ShrinkVertical = false;
            this.qRibbonPanelCalcOptions.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelCalcOptions.Icon")));
            this.qRibbonPanelCalcOptions.Items.Add(this.qCompositeGroup4);
            this.qRibbonPanelCalcOptions.Title = "Option Rechenwert";
            // 
            // qCompositeGroup4
            // 
            this.qCompositeGroup4.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qCompositeGroup4.Configuration.Layout = Qios.DevSuite.Components.QCompositeItemLayout.Snake;
            this.qCompositeGroup4.Configuration.Padding = new Qios.DevSuite.Components.QPadding(7, 1, 1, 1);
            this.qCompositeGroup4.Items.Add(this.qCompositeItemControl8);
            this.qCompositeGroup4.Items.Add(this.qCompositeItemControl5);
            this.qCompositeGroup4.Items.Add(this.qCompositeItemControl6);
            this.qCompositeGroup4.Items.Add(this.qCompositeItemControl7);
            // 
            // qCompositeItemControl8
            // 
            this.qCompositeItemControl8.Control = this.radioButtonNOP;
            this.qCompositeItemControl8.ControlSize = new System.Drawing.Size(28, 17);
            this.radioButtonNOP.AutoSize = true;
            this.radioButtonNOP.BackColor = System.Drawing.Color.Transparent;
            this.radioButtonNOP.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioButtonNOP.Location = new System.Drawing.Point(325, 7);
            this.radioButtonNOP.Name = "radioButtonNOP";
            this.radioButtonNOP.Size = new System.Drawing.Size(28, 17);
            this.radioButtonNOP.TabIndex = 4;
            this.radioButtonNOP.TabStop = true;
            this.radioButtonNOP.Text = "-";
            this.radioButtonNOP.UseVisualStyleBackColor = false;
            this.radioButtonNOP.Click += new System.EventHandler(this.radioButtonNOP_Click);
            // 
            // qCompositeItemControl5
            // 
            this.qCompositeItemControl5.Control = this.radioButtonMax;
            this.qCompositeItemControl5.ControlSize = new System.Drawing.Size(79, 17);
            this.radioButtonMax.AutoSize = true;
            this.radioButtonMax.BackColor = System.Drawing.Color.Transparent;
            this.radioButtonMax.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioButtonMax.Location = new System.Drawing.Point(325, 26);
            this.radioButtonMax.Name = "radioButtonMax";
            this.radioButtonMax.Size = new System.Drawing.Size(79, 17);
            this.radioButtonMax.TabIndex = 3;
            this.radioButtonMax.TabStop = true;
            this.radioButtonMax.Text = "Höchstmaß";
            this.radioButtonMax.UseVisualStyleBackColor = false;
            this.radioButtonMax.Click += new System.EventHandler(this.radioButtonMax_Click);
            // 
            // qCompositeItemControl6
            // 
            this.qCompositeItemControl6.Control = this.radioButtonMittel;
            this.qCompositeItemControl6.ControlSize = new System.Drawing.Size(74, 17);
            this.radioButtonMittel.AutoSize = true;
            this.radioButtonMittel.BackColor = System.Drawing.Color.Transparent;
            this.radioButtonMittel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioButtonMittel.Location = new System.Drawing.Point(325, 45);
            this.radioButtonMittel.Name = "radioButtonMittel";
            this.radioButtonMittel.Size = new System.Drawing.Size(74, 17);
            this.radioButtonMittel.TabIndex = 4;
            this.radioButtonMittel.TabStop = true;
            this.radioButtonMittel.Text = "Mittenmaß";
            this.radioButtonMittel.UseVisualStyleBackColor = false;
            this.radioButtonMittel.Click += new System.EventHandler(this.radioButtonMittel_Click);
            // 
            // qCompositeItemControl7
            // 
            this.qCompositeItemControl7.Control = this.radioButtonMin;
            this.qCompositeItemControl7.ControlSize = new System.Drawing.Size(82, 17);
            this.radioButtonMin.AutoSize = true;
            this.radioButtonMin.BackColor = System.Drawing.Color.Transparent;
            this.radioButtonMin.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.radioButtonMin.Location = new System.Drawing.Point(325, 64);
            this.radioButtonMin.Name = "radioButtonMin";
            this.radioButtonMin.Size = new System.Drawing.Size(82, 17);
            this.radioButtonMin.TabIndex = 5;
            this.radioButtonMin.TabStop = true;
            this.radioButtonMin.Text = "Mindestmaß";
            this.radioButtonMin.UseVisualStyleBackColor = false;
            this.radioButtonMin.Click += new System.EventHandler(this.radioButtonMin_Click);
            // 
            // qRibbonPanelNext1
            // 
            this.qRibbonPanelNext1.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelNext1.Configuration.CaptionConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(2));
            this.qRibbonPanelNext1.Configuration.CollapsedConfiguration.HasHotState = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelNext1.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelNext1.Icon")));
            this.qRibbonPanelNext1.Items.Add(this.qRibbonItemShowExport);
            this.qRibbonPanelNext1.Title = "Weiter";
            // 
            // qRibbonItemShowExport
            // 
            this.qRibbonItemShowExport.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonItemShowExport.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemShowExport.Icon")));
            this.qRibbonItemShowExport.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonGotoExportTab_ItemActivated);
            // 
            // qRibbonPageSave
            // 
            this.qRibbonPageSave.ButtonOrder = 1;
            this.qRibbonPageSave.Configuration.DefaultItemConfiguration.IconConfiguration.IconSize = new System.Drawing.Size(48, 48);
            this.qRibbonPageSave.Items.Add(this.qRibbonPanelTarget);
            this.qRibbonPageSave.Items.Add(this.qCompositeItemControl11);
            this.qRibbonPageSave.Items.Add(this.qRibbonPanelComment);
            this.qRibbonPageSave.Items.Add(this.qRibbonPanelSave);
            this.qRibbonPageSave.Location = new System.Drawing.Point(2, 31);
            this.qRibbonPageSave.Name = "qRibbonPageSave";
            this.qRibbonPageSave.PersistGuid = new System.Guid("6b9869af-ffe2-44bb-a776-f48fb243a0f9");
            this.qRibbonPageSave.Size = new System.Drawing.Size(687, 125);
            this.qRibbonPageSave.Text = "CAM Model";
            // 
            // qRibbonPanelTarget
            // 
            this.qRibbonPanelTarget.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelTarget.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelTarget.Icon")));
            this.qRibbonPanelTarget.Items.Add(this.qCompositeGroupTarget);
            this.qRibbonPanelTarget.Title = "CAM Datei";
            // 
            // qCompositeGroupTarget
            // 
            this.qCompositeGroupTarget.Configuration.ScrollConfiguration.ScrollVertical = Qios.DevSuite.Components.QCompositeScrollVisibility.Show;
            this.qCompositeGroupTarget.Items.Add(this.qCompositeGroupPath);
            this.qCompositeGroupTarget.Items.Add(this.qCompositeGroupFile);
            // 
            // qCompositeGroupPath
            // 
            this.qCompositeGroupPath.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qCompositeGroupPath.Items.Add(this.qLabelFolder);
            this.qCompositeGroupPath.Items.Add(this.qControlCbxPath);
            this.qCompositeGroupPath.Items.Add(this.qCompositeGroupPath2);
            this.qCompositeGroupPath.Items.Add(this.qTextResultFile);
            // 
            // qLabelFolder
            // 
            this.qLabelFolder.Title = "Ausgabeordner";
            // 
            // qControlCbxPath
            // 
            this.qControlCbxPath.Control = this.cbxSaveToSamePath;
            this.qControlCbxPath.ControlSize = new System.Drawing.Size(207, 19);
            this.cbxSaveToSamePath.AutoSize = true;
            this.cbxSaveToSamePath.Location = new System.Drawing.Point(8, 26);
            this.cbxSaveToSamePath.Name = "cbxSaveToSamePath";
            this.cbxSaveToSamePath.Size = new System.Drawing.Size(207, 19);
            this.cbxSaveToSamePath.TabIndex = 7;
            this.cbxSaveToSamePath.Text = "Ausgabeordner des Teils benutzen";
            this.cbxSaveToSamePath.UseVisualStyleBackColor = true;
            this.cbxSaveToSamePath.CheckedChanged += new System.EventHandler(this.cbxSaveToSourcePath_CheckedChanged);
            // 
            // qCompositeGroupPath2
            // 
            this.qCompositeGroupPath2.Items.Add(this.qCompositeItemOutPath);
            this.qCompositeGroupPath2.Items.Add(this.qBtnSearchFolder);
            // 
            // qCompositeItemOutPath
            // 
            this.qCompositeItemOutPath.Control = this.tbxOutPath;
            this.qCompositeItemOutPath.ControlSize = new System.Drawing.Size(286, 23);
            this.tbxOutPath.Enabled = false;
            this.tbxOutPath.Location = new System.Drawing.Point(9, 48);
            this.tbxOutPath.Name = "tbxOutPath";
            this.tbxOutPath.Size = new System.Drawing.Size(286, 23);
            this.tbxOutPath.TabIndex = 4;
            this.tbxOutPath.Text = "TextBox1";
            this.tbxOutPath.Leave += new System.EventHandler(this.tbxOutPath_Leave);
            // 
            // qBtnSearchFolder
            // 
            this.qBtnSearchFolder.Title = "...";
            this.qBtnSearchFolder.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qBtnSearchFolder_ItemActivated);
            // 
            // qTextResultFile
            // 
            this.qTextResultFile.Configuration.DrawTextOptions = Qios.DevSuite.Components.QDrawTextOptions.NoPrefix;
            this.qTextResultFile.Configuration.FontDefinition = new Qios.DevSuite.Components.QFontDefinition(null, true, false, false, false, -1F);
            this.qTextResultFile.Title = "xxxx";
            // 
            // qCompositeGroupFile
            // 
            this.qCompositeGroupFile.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qCompositeGroupFile.Items.Add(this.qLabelTextFile);
            this.qCompositeGroupFile.Items.Add(this.qControlCboFileSuffix);
            this.qCompositeGroupFile.Items.Add(this.qControlUserFileSuffix);
            this.qCompositeGroupFile.Items.Add(this.qControlCboFileTypes);
            // 
            // qLabelTextFile
            // 
            this.qLabelTextFile.Title = "Datei Kennung";
            // 
            // qControlCboFileSuffix
            // 
            this.qControlCboFileSuffix.Control = this.cboFileSuffix;
            this.qControlCboFileSuffix.ControlSize = new System.Drawing.Size(98, 23);
            this.cboFileSuffix.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFileSuffix.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cboFileSuffix.FormattingEnabled = true;
            this.cboFileSuffix.Items.AddRange(new object[] {
            "Auto",
            "User",
            "No"});
            this.cboFileSuffix.Location = new System.Drawing.Point(326, 26);
            this.cboFileSuffix.Name = "cboFileSuffix";
            this.cboFileSuffix.Size = new System.Drawing.Size(98, 23);
            this.cboFileSuffix.TabIndex = 10;
            this.cboFileSuffix.SelectedIndexChanged += new System.EventHandler(this.cboFileSuffix_SelectedIndexChanged);
            // 
            // qControlUserFileSuffix
            // 
            this.qControlUserFileSuffix.Control = this.tbxUserFileSuffix;
            this.qControlUserFileSuffix.ControlSize = new System.Drawing.Size(98, 23);
            this.tbxUserFileSuffix.Enabled = false;
            this.tbxUserFileSuffix.Location = new System.Drawing.Point(326, 51);
            this.tbxUserFileSuffix.Name = "tbxUserFileSuffix";
            this.tbxUserFileSuffix.Size = new System.Drawing.Size(98, 23);
            this.tbxUserFileSuffix.TabIndex = 9;
            this.tbxUserFileSuffix.Text = "TextBox2";
            this.tbxUserFileSuffix.Leave += new System.EventHandler(this.tbxUserFileSuffix_Leave);
            // 
            // qControlCboFileTypes
            // 
            this.qControlCboFileTypes.Control = this.cboFileTypes;
            this.qControlCboFileTypes.ControlSize = new System.Drawing.Size(98, 23);
            this.cboFileTypes.DropDownWidth = 250;
            this.cboFileTypes.FormattingEnabled = true;
            this.cboFileTypes.Items.AddRange(new object[] {
            "Part (*.par)",
            "Parasolid (*.x_t)",
            "JT (*.jt)",
            "XGL (*.xgl)",
            "ACIS (*.sat)",
            "Catia V 4  (*.model)",
            "Catia V 5 Part (*.catpart)",
            "IGES (*.igs)",
            "STEP (*.stp)",
            "STL (*.stl)",
            "XML (*.plmxml)"});
            this.cboFileTypes.Location = new System.Drawing.Point(326, 76);
            this.cboFileTypes.Name = "cboFileTypes";
            this.cboFileTypes.Size = new System.Drawing.Size(98, 23);
            this.cboFileTypes.TabIndex = 9;
            this.cboFileTypes.SelectedIndexChanged += new System.EventHandler(this.cboFileTypes_SelectedIndexChanged);
            // 
            // qRibbonPanelComment
            // 
            this.qRibbonPanelComment.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelComment.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelComment.Icon")));
            this.qRibbonPanelComment.Items.Add(this.qCompositeItemInputBox1);
            this.qRibbonPanelComment.Title = "qRibbonPanel2";
            // 
            // qCompositeItemInputBox1
            // 
            this.qCompositeItemInputBox1.Configuration.StretchHorizontal = true;
            this.qCompositeItemInputBox1.Configuration.StretchVertical = true;
            this.qCompositeItemInputBox1.ControlSize = new System.Drawing.Size(150, 94);
            this.qCompositeItemInputBox1.InputBox.Location = new System.Drawing.Point(436, 6);
            this.qCompositeItemInputBox1.InputBox.Multiline = true;
            this.qCompositeItemInputBox1.InputBox.Name = "";
            this.qCompositeItemInputBox1.InputBox.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.qCompositeItemInputBox1.InputBox.Size = new System.Drawing.Size(150, 94);
            this.qCompositeItemInputBox1.InputBox.TabIndex = 11;
            this.qCompositeItemInputBox1.InputBox.WordWrap = false;
            this.qCompositeItemInputBox1.InputBox.Leave += new System.EventHandler(this.qCompositeItemInputBox1_InputBox_Leave);
            // 
            // qRibbonPanelSave
            // 
            this.qRibbonPanelSave.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelSave.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelSave.Icon")));
            this.qRibbonPanelSave.Items.Add(this.qRibbonItemSaveModel);
            this.qRibbonPanelSave.Title = "Export";
            // 
            // qRibbonItemSaveModel
            // 
            this.qRibbonItemSaveModel.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonItemSaveModel.Icon")));
            this.qRibbonItemSaveModel.Title = "";
            this.qRibbonItemSaveModel.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonItemSaveModel_ItemActivated);
            // 
            // qRibbonPageOptions
            // 
            this.qRibbonPageOptions.ButtonOrder = 1;
            this.qRibbonPageOptions.Items.Add(this.qRibbonPanelDialog);
            this.qRibbonPageOptions.Items.Add(this.qRibbonPanelList);
            this.qRibbonPageOptions.Items.Add(this.qRibbonPanelExportOpt);
            this.qRibbonPageOptions.Location = new System.Drawing.Point(2, 31);
            this.qRibbonPageOptions.Name = "qRibbonPageOptions";
            this.qRibbonPageOptions.PersistGuid = new System.Guid("2a65a7d8-a336-450c-a060-2a0ccfe15f9e");
            this.qRibbonPageOptions.Size = new System.Drawing.Size(687, 125);
            this.qRibbonPageOptions.Text = "Einstellungen";
            // 
            // qRibbonPanelDialog
            // 
            this.qRibbonPanelDialog.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelDialog.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelDialog.Icon")));
            this.qRibbonPanelDialog.Items.Add(this.qCompositeItemControl1);
            this.qRibbonPanelDialog.Items.Add(this.qRibbonFloat);
            this.qRibbonPanelDialog.Title = "Fenster";
            // 
            // qRibbonFloat
            // 
            this.qRibbonFloat.Checked = true;
            this.qRibbonFloat.Configuration.IconConfiguration.IconSize = new System.Drawing.Size(32, 32);
            this.qRibbonFloat.Configuration.IconConfiguration.Padding = new Qios.DevSuite.Components.QPadding(0, 0, 0, 0);
            this.qRibbonFloat.Configuration.Layout = Qios.DevSuite.Components.QCompositeItemLayout.IconTextVertical;
            this.qRibbonFloat.Configuration.MinimumSize = new System.Drawing.Size(48, 48);
            this.qRibbonFloat.ContentType = Qios.DevSuite.Components.QCompositeMenuItemContentType.IconOnly;
            this.qRibbonFloat.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonFloat.Icon")));
            this.qRibbonFloat.Shortcut = System.Windows.Forms.Shortcut.F12;
            this.qRibbonFloat.Title = "title";
            this.qRibbonFloat.ToolTipText = "xxxx";
            this.qRibbonFloat.ItemActivated += new Qios.DevSuite.Components.QCompositeEventHandler(this.qRibbonFloat_ItemActivated);
            // 
            // qRibbonPanelList
            // 
            this.qRibbonPanelList.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelList.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qRibbonPanelList.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelList.Icon")));
            this.qRibbonPanelList.Items.Add(this.qCompositeGroup1);
            this.qRibbonPanelList.Items.Add(this.qCompositeItemC_ProcSync);
            this.qRibbonPanelList.Items.Add(this.qCompositeItemC_AllDims);
            this.qRibbonPanelList.Title = "Liste";
            // 
            // qCompositeGroup1
            // 
            this.qCompositeGroup1.ColorScheme.CompositeScrollButtonHotBackground1.SetColor("Default", System.Drawing.Color.Transparent, false);
            this.qCompositeGroup1.ColorScheme.CompositeScrollButtonHotBackground2.SetColor("Default", System.Drawing.Color.Transparent, false);
            this.qCompositeGroup1.ColorScheme.InheritCurrentThemeFromGlobal = false;
            this.qCompositeGroup1.Configuration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qCompositeGroup1.Configuration.Visible = ((Qios.DevSuite.Components.QTristateBool)(2));
            this.qCompositeGroup1.Items.Add(this.qCompositeGroup2);
            this.qCompositeGroup1.Items.Add(this.qCompositeGroup3);
            // 
            // qCompositeGroup2
            // 
            this.qCompositeGroup2.Items.Add(this.qCompositeText1);
            this.qCompositeGroup2.Items.Add(this.qCompositeItemControl2);
            // 
            // qCompositeText1
            // 
            this.qCompositeText1.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Near;
            this.qCompositeText1.Configuration.Padding = new Qios.DevSuite.Components.QPadding(0, 0, 0, 26);
            this.qCompositeText1.Title = "Genauigkeit Maß";
            // 
            // qCompositeItemControl2
            // 
            this.qCompositeItemControl2.Control = this.cboDecLength;
            this.qCompositeItemControl2.ControlSize = new System.Drawing.Size(75, 23);
            this.cboDecLength.FormattingEnabled = true;
            this.cboDecLength.Items.AddRange(new object[] {
            "1",
            "0.1",
            "0.12",
            "0.123",
            "0.1234",
            "0.12345",
            "0.123456",
            "0.1234567"});
            this.cboDecLength.Location = new System.Drawing.Point(187, 8);
            this.cboDecLength.Name = "cboDecLength";
            this.cboDecLength.Size = new System.Drawing.Size(75, 23);
            this.cboDecLength.TabIndex = 5;
            this.cboDecLength.Text = "0.1";
            this.cboDecLength.SelectedIndexChanged += new System.EventHandler(this.comboBoxDecLength_SelectedIndexChanged);
            // 
            // qCompositeGroup3
            // 
            this.qCompositeGroup3.Items.Add(this.qCompositeText2);
            this.qCompositeGroup3.Items.Add(this.qCompositeItemControl3);
            // 
            // qCompositeText2
            // 
            this.qCompositeText2.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Near;
            this.qCompositeText2.Configuration.Padding = new Qios.DevSuite.Components.QPadding(0, 0, 0, 5);
            this.qCompositeText2.Title = "Genauigkeit Toleranz";
            // 
            // qCompositeItemControl3
            // 
            this.qCompositeItemControl3.Control = this.cboGenauigkeitToleranz;
            this.qCompositeItemControl3.ControlSize = new System.Drawing.Size(75, 23);
            this.cboGenauigkeitToleranz.FormattingEnabled = true;
            this.cboGenauigkeitToleranz.Items.AddRange(new object[] {
            "1",
            "0.1",
            "0.12",
            "0.123",
            "0.1234",
            "0.12345",
            "0.123456",
            "0.1234567"});
            this.cboGenauigkeitToleranz.Location = new System.Drawing.Point(189, 35);
            this.cboGenauigkeitToleranz.Name = "cboGenauigkeitToleranz";
            this.cboGenauigkeitToleranz.Size = new System.Drawing.Size(75, 23);
            this.cboGenauigkeitToleranz.TabIndex = 6;
            this.cboGenauigkeitToleranz.Text = "0.1";
            this.cboGenauigkeitToleranz.SelectedIndexChanged += new System.EventHandler(this.comboBoxGenauigkeitToleranz_SelectedIndexChanged);
            // 
            // qCompositeItemC_ProcSync
            // 
            this.qCompositeItemC_ProcSync.Control = this.cbxDoSynch;
            this.qCompositeItemC_ProcSync.ControlSize = new System.Drawing.Size(145, 19);
            this.cbxDoSynch.AutoSize = true;
            this.cbxDoSynch.BackColor = System.Drawing.Color.Transparent;
            this.cbxDoSynch.Checked = true;
            this.cbxDoSynch.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbxDoSynch.Location = new System.Drawing.Point(62, 62);
            this.cbxDoSynch.Name = "cbxDoSynch";
            this.cbxDoSynch.Size = new System.Drawing.Size(145, 19);
            this.cbxDoSynch.TabIndex = 2;
            this.cbxDoSynch.Text = "Auch synchrone Maße";
            this.cbxDoSynch.UseVisualStyleBackColor = false;
            this.cbxDoSynch.CheckedChanged += new System.EventHandler(this.chbDoSynch_CheckedChanged);
            // 
            // qCompositeItemC_AllDims
            // 
            this.qCompositeItemC_AllDims.Control = this.cbxShowAllDims;
            this.qCompositeItemC_AllDims.ControlSize = new System.Drawing.Size(129, 19);
            this.cbxShowAllDims.AutoSize = true;
            this.cbxShowAllDims.BackColor = System.Drawing.Color.Transparent;
            this.cbxShowAllDims.Checked = true;
            this.cbxShowAllDims.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbxShowAllDims.Location = new System.Drawing.Point(62, 83);
            this.cbxShowAllDims.Name = "cbxShowAllDims";
            this.cbxShowAllDims.Size = new System.Drawing.Size(129, 19);
            this.cbxShowAllDims.TabIndex = 7;
            this.cbxShowAllDims.Text = "Alle Maße anzeigen";
            this.cbxShowAllDims.UseVisualStyleBackColor = false;
            this.cbxShowAllDims.CheckedChanged += new System.EventHandler(this.chbShowAllDims_CheckedChanged);
            // 
            // qRibbonPanelExportOpt
            // 
            this.qRibbonPanelExportOpt.Configuration.CaptionConfiguration.ShowDialogConfiguration.Visible = ((Qios.DevSuite.Components.QTristateBool)(1));
            this.qRibbonPanelExportOpt.Configuration.ItemAreaConfiguration.Direction = Qios.DevSuite.Components.QPartDirection.Vertical;
            this.qRibbonPanelExportOpt.Icon = ((System.Drawing.Icon)(resources.GetObject("qRibbonPanelExportOpt.Icon")));
            this.qRibbonPanelExportOpt.Items.Add(this.qRibbonItemGroup1);            
            
            this.qRibbonPanelExportOpt.Title = "Export";
            // 
            // qRibbonItemGroup1
            // 
            this.qRibbonItemGroup1.Items.Add(this.qCompositeGroup5);
            // 
            // qCompositeGroup5
            // 
            this.qCompositeGroup5.Items.Add(this.qCompositeTextAbrunden);
            this.qCompositeGroup5.Items.Add(this.qCompositeItemControl9);
            // 
            // qCompositeTextAbrunden
            // 
            this.qCompositeTextAbrunden.Configuration.AlignmentVertical = Qios.DevSuite.Components.QPartAlignment.Near;
            this.qCompositeTextAbrunden.ItemName = "Abrunden";
            this.qCompositeTextAbrunden.Title = "Runden";
            // 
            // qCompositeItemControl9
            // 
            this.qCompositeItemControl9.Control = this.cboOutDecimal;
            this.qCompositeItemControl9.ControlSize = new System.Drawing.Size(81, 23);
            this.cboOutDecimal.DropDownHeight = 120;
            this.cboOutDecimal.FormattingEnabled = true;
            this.cboOutDecimal.IntegralHeight = false;
            this.cboOutDecimal.Items.AddRange(new object[] {
            "1",
            "0,1",
            "0,12",
            "0,123",
            "0,1234",
            "0,12345",
            "0,123456",
            "0,1234567"});
            this.cboOutDecimal.Location = new System.Drawing.Point(322, 7);
            this.cboOutDecimal.Name = "cboOutDecimal";
            this.cboOutDecimal.Size = new System.Drawing.Size(81, 23);
            this.cboOutDecimal.TabIndex = 2;
            this.cboOutDecimal.SelectedIndexChanged += new System.EventHandler(this.comboBoxDecimal_SelectedIndexChanged);
            // 
            // cbxWertefeld
            // 
            this.cbxWertefeld.AutoSize = true;
            this.cbxWertefeld.BackColor = System.Drawing.Color.Transparent;
            this.cbxWertefeld.Location = new System.Drawing.Point(62, 104);
            this.cbxWertefeld.Name = "cbxWertefeld";
            this.cbxWertefeld.Size = new System.Drawing.Size(142, 19);
            this.cbxWertefeld.TabIndex = 8;
            this.cbxWertefeld.Text = "Einheiten in Wertefeld";
            this.cbxWertefeld.UseVisualStyleBackColor = false;
            this.cbxWertefeld.CheckedChanged += new System.EventHandler(this.checkBoxWertefeld_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.BackColor = System.Drawing.Color.Transparent;
            this.groupBox1.Location = new System.Drawing.Point(318, 6);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Padding = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.groupBox1.Size = new System.Drawing.Size(311, 79);
            this.groupBox1.TabIndex = 3;
            this.groupBox1.TabStop = false;
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "Lin_16.ico");
            this.imageList1.Images.SetKeyName(1, "Durch_16.ico");
            this.imageList1.Images.SetKeyName(2, "R_16.ico");
            this.imageList1.Images.SetKeyName(3, "Cor_16.ico");
            this.imageList1.Images.SetKeyName(4, "Body.ico");
            // 
            // statusStripMainForm
            // 
            this.statusStripMainForm.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripProgressBar,
            this.toolStripStatusLabel});
            this.statusStripMainForm.Location = new System.Drawing.Point(0, 480);
            this.statusStripMainForm.Name = "statusStripMainForm";
            this.statusStripMainForm.Size = new System.Drawing.Size(693, 22);
            this.statusStripMainForm.TabIndex = 2;
            this.statusStripMainForm.Text = "statusStrip1";
            // 
            // toolStripProgressBar
            // 
            this.toolStripProgressBar.CausesValidation = false;
            this.toolStripProgressBar.Name = "toolStripProgressBar";
            this.toolStripProgressBar.Size = new System.Drawing.Size(300, 16);
            this.toolStripProgressBar.Visible = false;
            // 
            // toolStripStatusLabel
            // 
            this.toolStripStatusLabel.Name = "toolStripStatusLabel";
            this.toolStripStatusLabel.Size = new System.Drawing.Size(112, 17);
            this.toolStripStatusLabel.Text = "toolStripStatusLabel";
            this.toolStripStatusLabel.Visible = false;
            // 
            // comboBox1
            // 
            this.comboBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 7F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.comboBox1.FormattingEnabled = true;
            this.comboBox1.Items.AddRange(new object[] {
            "-",
            "Höchstmaß",
            "Mittenmaß",
            "Mindestmaß"});
            this.comboBox1.Location = new System.Drawing.Point(390, 375);
            this.comboBox1.Name = "comboBox1";
            this.comboBox1.Size = new System.Drawing.Size(121, 20);
            this.comboBox1.TabIndex = 3;
            this.comboBox1.Visible = false;
            this.comboBox1.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
            // 
            // imageListFloat
            // 
            this.imageListFloat.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListFloat.ImageStream")));
            this.imageListFloat.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListFloat.Images.SetKeyName(0, "Pushpin_out.ico");
            this.imageListFloat.Images.SetKeyName(1, "Pushpin_Pushed.ico");
            // 
            // cboExportFileType
            // 
            this.cboExportFileType.FormattingEnabled = true;
            this.cboExportFileType.Items.AddRange(new object[] {
            "Part - Dokumente (*.par)",
            "Parasolid - Dokumente (*.x_t)",
            "JT - Dokumente (*.jt)",
            "XGL - Dokumente (*.xgl)",
            "ACIS - Dokumente (*.sat)",
            "Catia V 4 - Dokumente (*.model)",
            "Catia V 5 Part  - Dokumente (*.catpart)",
            "IGES - Dokumente (*.igs)",
            "STEP - Dokumente (*.stp)",
            "STL - Dokumente (*.stl)",
            "XML - Dokumente (*.plmxml)"});
            this.cboExportFileType.Location = new System.Drawing.Point(367, 76);
            this.cboExportFileType.Name = "cboExportFileType";
            this.cboExportFileType.Size = new System.Drawing.Size(71, 21);
            this.cboExportFileType.TabIndex = 13;
            // 
            // cboSuffix
            // 
            this.cboSuffix.FormattingEnabled = true;
            this.cboSuffix.Items.AddRange(new object[] {
            "Auto",
            "User",
            "No"});
            this.cboSuffix.Location = new System.Drawing.Point(367, 26);
            this.cboSuffix.Name = "cboSuffix";
            this.cboSuffix.Size = new System.Drawing.Size(71, 21);
            this.cboSuffix.TabIndex = 14;
            // 
            // listViewNF1
            // 
            this.listViewNF1.Alignment = System.Windows.Forms.ListViewAlignment.SnapToGrid;
            this.listViewNF1.CheckBoxes = true;
            this.listViewNF1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3,
            this.columnHeader4,
            this.columnHeader5,
            this.columnHeader6,
            this.columnHeader7,
            this.columnHeader8});
            this.listViewNF1.Dock = System.Windows.Forms.DockStyle.Top;
            this.listViewNF1.FullRowSelect = true;
            this.listViewNF1.GridLines = true;
            this.listViewNF1.Location = new System.Drawing.Point(0, 160);
            this.listViewNF1.Name = "listViewNF1";
            this.listViewNF1.Size = new System.Drawing.Size(693, 200);
            this.listViewNF1.SmallImageList = this.imageList1;
            this.listViewNF1.TabIndex = 1;
            this.listViewNF1.UseCompatibleStateImageBehavior = false;
            this.listViewNF1.View = System.Windows.Forms.View.Details;
            this.listViewNF1.ColumnWidthChanged += new System.Windows.Forms.ColumnWidthChangedEventHandler(this.listViewNF1_ColumnWidthChanged);
            this.listViewNF1.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.listViewNF1_ItemCheck);
            this.listViewNF1.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.listViewNF1_ItemChecked);
            this.listViewNF1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.listViewNF1_MouseUp);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "";
            this.columnHeader1.Width = 25;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "System Name";
            this.columnHeader2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader2.Width = 101;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Wert";
            this.columnHeader3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader3.Width = 104;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Klasse";
            this.columnHeader4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader4.Width = 57;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Obere Toleranz";
            this.columnHeader5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader5.Width = 91;
            // 
            // columnHeader6
            // 
            this.columnHeader6.Text = "Untere Toleranz";
            this.columnHeader6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader6.Width = 91;
            // 
            // columnHeader7
            // 
            this.columnHeader7.Text = "Rechenoption";
            this.columnHeader7.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.columnHeader7.Width = 94;
            // 
            // columnHeader8
            // 
            this.columnHeader8.Text = "Rechenwert";
            this.columnHeader8.Width = 87;
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(693, 502);
            this.Controls.Add(this.comboBox1);
            this.Controls.Add(this.statusStripMainForm);
            this.Controls.Add(this.listViewNF1);
            this.Controls.Add(this.qRibbonCAMModel);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMain";
            this.ShowInTaskbar = false;
            this.Text = "CAM Modeler ??";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMain_FormClosing);
            this.Load += new System.EventHandler(this.frmMain_Load);
            this.ResizeEnd += new System.EventHandler(this.frmMain_ResizeEnd);
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonCAMModel)).EndInit();
            this.qRibbonCAMModel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageHome)).EndInit();
            this.qRibbonPageHome.ResumeLayout(false);
            this.qRibbonPageHome.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageSave)).EndInit();
            this.qRibbonPageSave.ResumeLayout(false);
            this.qRibbonPageSave.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.qRibbonPageOptions)).EndInit();
            this.qRibbonPageOptions.ResumeLayout(false);
            this.qRibbonPageOptions.PerformLayout();
            this.statusStripMainForm.ResumeLayout(false);
            this.statusStripMainForm.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		private ColumnHeader columnHeader1;
		private ColumnHeader columnHeader2;
		private ColumnHeader columnHeader3;
		private ColumnHeader columnHeader4;
        private ColumnHeader columnHeader5;
        private ColumnHeader columnHeader6;
        private ColumnHeader columnHeader7;
		private ColumnHeader columnHeader8;
        private QRibbon qRibbonCAMModel;
        private QRibbonPage qRibbonPageHome;
        private QRibbonPanel qRibbonPanelRead;
        private QRibbonItem qRibbonItemScanDim;
        private QRibbonPage qRibbonPageOptions;
        private QRibbonPanel qRibbonPanelDialog;
        private QCompositeItemControl qCompositeItemControl1;
        private CheckBox cbxWertefeld;
        private ComboBox cboDecLength;
        private QCompositeGroup qCompositeGroup1;
        private QCompositeGroup qCompositeGroup2;
        private QCompositeText qCompositeText1;
        private QCompositeItemControl qCompositeItemControl2;
        private ImageList imageList1;
        private QRibbonPanel qRibbonPanelFilter;
        private QRibbonItem qRibbonItemCheckClassAndTol;
        private QRibbonItem qRibbonItemCheckTol;
        private QRibbonItem qRibbonItemCheckClass;
        private QCompositeGroup qCompositeGroup3;
        private QCompositeText qCompositeText2;
        private QCompositeItemControl qCompositeItemControl3;
        private ComboBox cboGenauigkeitToleranz;
        private StatusStrip statusStripMainForm;
        private GroupBox groupBox1;
        private QRibbonItem qRibbonItemCheckClear;
        private QRibbonPanel qRibbonPanelCalcOptions;
        private RadioButton radioButtonMax;
        private RadioButton radioButtonMittel;
        private RadioButton radioButtonMin;
        private QCompositeGroup qCompositeGroup4;
        private QCompositeItemControl qCompositeItemControl5;
        private QCompositeItemControl qCompositeItemControl6;
        private QCompositeItemControl qCompositeItemControl7;
        private ComboBox comboBox1;
        private QCompositeItemControl qCompositeItemControl8;
        private RadioButton radioButtonNOP;
        private QRibbonPanel qRibbonPanelNext1;
        private QRibbonItem qRibbonItemShowExport;
        private ComboBox cboOutDecimal;
        private QRibbonPanel qRibbonPanelExportOpt;
        private QRibbonItemGroup qRibbonItemGroup1;
        private QCompositeGroup qCompositeGroup5;
        private QCompositeText qCompositeTextAbrunden;
        private QCompositeItemControl qCompositeItemControl9;
        public ToolStripProgressBar toolStripProgressBar;
        private ListViewNF listViewNF1;
        public QRibbonItem qRibbonFloat;
        private ImageList imageListFloat;
        private ToolStripStatusLabel toolStripStatusLabel;
        private CheckBox cbxDoSynch;
        private QCompositeItemControl qCompositeItemC_ProcSync;
        private CheckBox cbxShowAllDims;
        private QCompositeItemControl qCompositeItemC_AllDims;
        protected QRibbonPanel qRibbonPanelList;
        private QRibbonPage qRibbonPageSave;
        private QRibbonPanel qRibbonPanelSave;
        private QRibbonItem qRibbonItemSaveModel;
        private QRibbonPanel qRibbonPanelTarget;
        private QCompositeItemControl qCompositeItemControl11;
        private CheckBox cbxSaveToSamePath;
        private QCompositeGroup qCompositeGroupTarget;
        private QCompositeGroup qCompositeGroupPath;
        private QCompositeText qLabelFolder;
        private QCompositeGroup qCompositeGroupFile;
        internal System.Windows.Forms.TextBox tbxOutPath;
        internal System.Windows.Forms.TextBox tbxUserFileSuffix;
        private QCompositeText qLabelTextFile;
        private QCompositeItemControl qControlUserFileSuffix;
        private ComboBox cboExportFileType;
        private QCompositeItemControl qControlCbxPath;
        private QCompositeGroup qCompositeGroupPath2;
        private QCompositeItemControl qCompositeItemOutPath;
        private QCompositeButton qBtnSearchFolder;
        private ComboBox cboSuffix;
        private QCompositeItemControl qControlCboFileSuffix;
        private ComboBox cboFileSuffix;
        private QCompositeItemControl qControlCboFileTypes;
        private ComboBox cboFileTypes;
        private QCompositeText qTextResultFile;
        private QRibbonPanel qRibbonPanelComment;
        private QCompositeItemInputBox qCompositeItemInputBox1;
        private System.Windows.Forms.ToolTip toolTip1;
	}
}

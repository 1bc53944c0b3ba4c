/*
 * Drives the CAM Modeler through the entry points the host uses and checks the results in the
 * form's private members and in the files it saves. Each test instance gets a fresh temporary
 * folder and a version-110 application. That application holds a part with seven dimensions and a
 * fit class table registered as a global parameter. Stored CamMod option files are deleted first,
 * so settings from other runs do not carry over. Private form members are reached by reflection,
 * and a DialogCloser closes and records every modal box. Parallel runs are off because the tool's
 * static state and the open-forms list are shared by the whole process.
 */
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GarteRel;
using SolidEdgeFramework_VALRETIA;
using Application = SolidEdgeFramework_VALRETIA.Application;
using Timer = System.Windows.Forms.Timer;
using TextBox = System.Windows.Forms.TextBox;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GarteRel.Tests
{
  /// <summary>
  /// Closes each message box as it opens (a WinForms timer ticks inside its modal loop) and keeps its text.
  /// </summary>
  internal sealed class DialogCloser : IDisposable
  {
    /// <summary>
    /// A WinForms timer ticks on the UI thread's message loop, which a modal box's own loop keeps
    /// pumping, so it fires while MessageBox.Show is still blocking.
    /// </summary>
    private readonly Timer _timer = new Timer { Interval = 50 };
    internal System.Collections.Generic.List<string> Shown { get; } = new System.Collections.Generic.List<string>();

    internal DialogCloser()
    {
      _timer.Tick += (s, e) =>
      {
        // Only a modal form is picked, so the frmMain window, which is shown modelessly, is never
        // closed here.
        Form box = System.Windows.Forms.Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal);
        if (box == null) return;
        // When the box type has a private msgbox_text field its value is recorded; otherwise the
        // type name is recorded, so a test can still see that a box appeared.
        FieldInfo text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
        // Entries read "caption: text"; the tests search them with Contains.
        Shown.Add(box.Text + ": " + (text != null ? (string)text.GetValue(box) : box.GetType().Name));
        box.Close();
      };
      _timer.Start();
    }

    /// <summary>
    /// Stops the timer; a box that opens after this would stay open.
    /// </summary>
    public void Dispose() { _timer.Dispose(); }
  }

  /// <summary>
  /// The CAM Modeler called as the add-in calls it (behind the licence check): info, InitializeToolEx with the
  /// stand-in application, the command table, StartCommand on a part; then the form driven as the user does.
  /// </summary>
  public class CamModelerTests : IDisposable
  {
    /// <summary>
    /// Covers private and static members, since the form's controls, handlers and the tool's static
    /// properties are not public.
    /// </summary>
    private const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;

    /// <summary>
    /// A GUID in the name keeps each test's output files apart from every other test.
    /// </summary>
    private readonly string _dir = Path.Combine(Path.GetTempPath(), "cam_" + Guid.NewGuid().ToString("N"));
    private readonly DialogCloser _closer = new DialogCloser();
    /// <summary>
    /// Version 110 matches MY_SE_VERSION, so InitializeToolEx unlocks the command.
    /// </summary>
    private readonly Application _app = new Application(110);
    private readonly PartDocument _part;
    private readonly VALRETIATool _tool = new VALRETIATool();

    public CamModelerTests()
    {
      Directory.CreateDirectory(_dir);
      // The CamMod* files under ApplicationData hold stored user settings; deleting them makes
      // each test start from the defaults.
      string options = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "VALRETIA", "VALRETIA_Tools");
      if (Directory.Exists(options))
        foreach (string f in Directory.GetFiles(options, "CamMod*")) File.Delete(f);

      _part = new PartDocument { Name = "Shaft.par", FullName = Path.Combine(_dir, "Shaft.par"), Path = _dir };
      // Arguments are name, value in metres, upper and lower tolerance, fit class, status and
      // type: 0.050 m is listed as 50.00 mm.
      _part.AddDimension("Length", 0.050, "+0.1", "-0.05");
      _part.AddDimension("Bore", 0.020, "", "", "H7");
      _part.AddDimension("Groove", 0.005, "", "", "X9");
      _part.AddDimension("Width", 0.030);
      // An angle dimension, which the list never shows.
      _part.AddDimension("Slope", 0.5, "+0.01", "-0.01", "", DimStatusConstants.igDriving, DimTypeConstants.igAngle);
      // A feature dimension, listed only after cbxDoSynch is ticked.
      _part.AddDimension("Pocket", 0.010, "", "", "", DimStatusConstants.igFeature);
      // "abc" is an unreadable upper tolerance: the row shows "?" for both limits and cannot be
      // chosen.
      _part.AddDimension("Broken", 0.040, "abc", "-0.1");
      _app.Documents.AddDocument(_part);
      string classes = Path.Combine(_dir, "classes.txt");
      // Rows read class;over;up to;upper;lower in micrometres. Bore at 20 mm lies in 18–30, so H7
      // gives +0.021 and 0. X9 has no row, so Groove gets no deviations.
      File.WriteAllText(classes, "; class;over;up to;upper;lower (um)\nH7;18;30;21;0\nH7;30;50;25;0\n");
      // ReadPartDims reads this global parameter into SEDimTolInfo.SEClassesFile.
      _app.GlobalParameters[ApplicationGlobalConstants.appGlobalParameterClassTable] = classes;
    }

    public void Dispose()
    {
      // ToList copies the set first because closing a form changes OpenForms while it is being
      // enumerated.
      foreach (Form f in System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(f => f is frmMain).ToList())
        f.Close();
      // TerminateTool also saves the options, which the next constructor deletes again.
      _tool.TerminateTool();
      _closer.Dispose();
      Directory.Delete(_dir, true);
    }

    #region helpers

    /// <summary>
    /// A Type argument reads a static member with a null target; fields are looked up before
    /// properties.
    /// </summary>
    private static object Get(object o, string name)
    {
      Type t = o as Type ?? o.GetType();
      object target = o is Type ? null : o;
      FieldInfo f = t.GetField(name, Any);
      return f != null ? f.GetValue(target) : t.GetProperty(name, Any).GetValue(target);
    }

    private static void Set(object o, string name, object value)
    {
      o.GetType().GetProperty(name, Any).SetValue(o, value);
    }

    private static object Call(object o, string name, params object[] args)
    {
      return o.GetType().GetMethod(name, Any).Invoke(o, args);
    }

    private static void Click(object item)
    {
      Call(item, "PerformClick");
    }

    private object Options(string group)
    {
      return Get(Get(typeof(VALRETIATool), "MyOptions"), group);
    }

    private bool Init()
    {
      object app = _app;
      return _tool.InitializeToolEx("en-US", ref app, "");
    }

    /// <summary>
    /// StartCommand starts the Solid Edge command, whose Activate opens the form; Single also
    /// checks that exactly one form is open.
    /// </summary>
    private frmMain Open()
    {
      Assert.True(Init());
      object doc = _app.ActiveDocument;
      _tool.StartCommand(0, ref doc);
      return System.Windows.Forms.Application.OpenForms.OfType<frmMain>().Single();
    }

    private frmMain OpenAndRead()
    {
      frmMain form = Open();
      // The scan item fills DimList and the list view from the part.
      Click(Get(form, "qRibbonItemScanDim"));
      return form;
    }

    private static ListView List(frmMain form)
    {
      return (ListView)Get(form, "listViewNF1");
    }

    private static ListViewItem Row(frmMain form, string name)
    {
      // Column 1 holds the display name; the row's Tag is the key into DimList.
      return List(form).Items.Cast<ListViewItem>().Single(i => i.SubItems[1].Text == name);
    }

    private static object Info(frmMain form, string name)
    {
      return ((IDictionary)Get(form, "DimList"))[Row(form, name).Tag];
    }

    private static string[] Selected(frmMain form)
    {
      return ((IDictionary)Get(form, "DimList")).Values.Cast<object>()
        .Where(d => (bool)Get(d, "Selected")).Select(d => (string)Get(d, "DisplayName")).OrderBy(n => n).ToArray();
    }

    private static string TargetName(frmMain form)
    {
      // The target file name is shown in a Label hosted by the QCompositeText control.
      return ((Label)((Qios.DevSuite.Components.QCompositeText)Get(form, "qTextResultFile")).HostControl).Text;
    }

    private static void Choose(frmMain form, string radio)
    {
      // Calls the radio button's click handler directly with a null sender, as a click would.
      Call(form, radio + "_Click", null, EventArgs.Empty);
    }

    #endregion

    [Fact]
    public void TheAddinGetsTheToolInfoAndOneCommandInThePartEnvironment()
    {
      VALRETIAToolInfo info = new VALRETIAToolInfo();
      info.SetLanguage("en-US");
      Assert.Equal("CamMod", info.GetToolShortName());
      Assert.Equal("CAM Modeler", info.GetToolName());
      Assert.InRange(info.GetToolIndex(), 1, 99);
      // Format "B" requires the key to be a GUID in braces with hyphens.
      Assert.True(Guid.TryParseExact(info.GetToolKey(), "B", out _));
      Assert.Equal(110, info.GetToolSEVersion());

      Assert.True(Init());
      Assert.Equal(1, _tool.GetCommandCount());
      Assert.Equal("CAM Modeler", _tool.GetCommandText(0));
      Assert.Equal("CamMod.png", _tool.GetCommandIconFile(0));
      // The part environment's CATID, lower-cased, matches ENV_PART; the drawing environment gets
      // null.
      Assert.Equal(new Collection<int> { 0 }, _tool.GetEnvironmentCommands(_app.Environments.Item("Part").CATID.ToLower()));
      Assert.Null(_tool.GetEnvironmentCommands(_app.Environments.Item("Detail").CATID.ToLower()));
      Assert.Equal(1, _tool.GetUpdatedUICommand(0));
    }

    [Fact]
    public void AnotherSolidEdgeVersionLocksTheCommand()
    {
      // Version 100 fails CheckSEVersion, so InitializeToolEx returns false and StartCommand opens
      // no form.
      object app = new Application(100);
      Assert.False(_tool.InitializeToolEx("en-US", ref app, ""));
      Assert.Equal(0, _tool.GetUpdatedUICommand(0));
      object doc = _part;
      _tool.StartCommand(0, ref doc);
      Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType<frmMain>());
    }

    [Fact]
    public void ReadsThePartsDimensionsWithTolerancesAndClasses()
    {
      frmMain form = OpenAndRead();

      ListViewItem length = Row(form, "Length");
      // Length's tolerances are shown with their signs, and its class column stays empty.
      Assert.Equal(50.0.ToString("F2"), length.SubItems[2].Text);
      Assert.Equal(new[] { "", "+" + 0.1.ToString("F2"), "-" + 0.05.ToString("F2") }, new[] { length.SubItems[3].Text, length.SubItems[4].Text, length.SubItems[5].Text });
      // a fit class takes its deviations from the class table at the nominal size; a class the table lacks has none
      ListViewItem bore = Row(form, "Bore");
      Assert.Equal(new[] { "H7", "+" + 0.021.ToString("F2"), "0" }, new[] { bore.SubItems[3].Text, bore.SubItems[4].Text, bore.SubItems[5].Text });
      Assert.Equal(new[] { "X9", "" }, new[] { Row(form, "Groove").SubItems[3].Text, Row(form, "Groove").SubItems[4].Text });
      Assert.Equal("", Row(form, "Width").SubItems[4].Text);
      // an unreadable tolerance is listed but cannot be chosen; angles and (without the option) feature dimensions are not listed
      Assert.Equal(new[] { "?", "?" }, new[] { Row(form, "Broken").SubItems[4].Text, Row(form, "Broken").SubItems[5].Text });
      Assert.False((bool)Get(Info(form, "Broken"), "Enabled"));
      // Five rows remain, because Slope (an angle) and Pocket (a feature without the option) are
      // left out.
      Assert.Equal(new[] { "Bore", "Broken", "Groove", "Length", "Width" }, List(form).Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text).OrderBy(n => n));

      ((CheckBox)Get(form, "cbxDoSynch")).Checked = true;
      Assert.Contains(List(form).Items.Cast<ListViewItem>(), i => i.SubItems[1].Text == "Pocket");
      Assert.Equal(5, ((ImageList)Get(form, "imageList1")).Images.Count);
    }

    [Fact]
    public void RowsShowTheSolidEdgeDimensionColoursOpaque()
    {
      _part.AddDimension("Ref", 0.012, "+0.1", "-0.1", "", DimStatusConstants.igNotDriving);
      frmMain form = OpenAndRead();
      // the stand-in's driving colour is BGR 0xC00000; "not driving" has no colour set there
      Assert.Equal(System.Drawing.Color.FromArgb(255, 0, 0, 0xC0), Row(form, "Length").ForeColor);
      Assert.Equal(System.Drawing.Color.FromArgb(255, 86, 0, 101), Row(form, "Ref").ForeColor);
    }

    [Fact]
    public void ExportFiltersChooseTheDimensions()
    {
      frmMain form = OpenAndRead();

      // Class-and-tolerance picks Length (tolerance) and Bore (class with table values); Groove
      // has no deviations, Width none either, and Broken is disabled.
      Click(Get(form, "qRibbonItemCheckClassAndTol"));
      Assert.Equal(new[] { "Bore", "Length" }, Selected(form));
      Click(Get(form, "qRibbonItemCheckTol"));
      Assert.Equal(new[] { "Length" }, Selected(form));
      Click(Get(form, "qRibbonItemCheckClass"));
      Assert.Equal(new[] { "Bore" }, Selected(form));
      // The last filter used is stored in ModelOptions.
      Assert.Equal("SelectWithClass", Get(Options("ModelOptions"), "DimToleranceSelection").ToString());
      Click(Get(form, "qRibbonItemCheckClear"));
      Assert.Empty(Selected(form));

      // per row: a row with tolerance can be ticked, one without cannot
      Row(form, "Length").Checked = true;
      // Width has no tolerance, so its tick is taken back, and ticking any row by hand switches
      // the option to UserDefined.
      Row(form, "Width").Checked = true;
      Assert.Equal(new[] { "Length" }, Selected(form));
      Assert.False(Row(form, "Width").Checked);
      Assert.Equal("UserDefined", Get(Options("ModelOptions"), "DimToleranceSelection").ToString());
    }

    [Fact]
    public void ValuesAreTheMaximumMeanOrMinimumLimit()
    {
      frmMain form = OpenAndRead();
      object length = Get(Info(form, "Length"), "DimAction");
      object bore = Get(Info(form, "Bore"), "DimAction");

      Choose(form, "radioButtonMax");
      // Max adds the upper limit: 50 + 0.1 = 50.1 and 20 + 0.021 = 20.021.
      Assert.Equal(50.1, (double)Get(length, "CalculatedValue"), 9);
      Assert.Equal(20.021, (double)Get(bore, "CalculatedValue"), 9);
      // Column 7 shows the calculated value with four decimals.
      Assert.Equal(50.1.ToString("F4"), Row(form, "Length").SubItems[7].Text);
      Assert.Equal("Shaft_CAM_Max.par", TargetName(form));
      Choose(form, "radioButtonMittel");
      // Mean is halfway between the limits: (50.1 + 49.95) / 2 = 50.025 and (20.021 + 20) / 2 =
      // 20.0105.
      Assert.Equal(50.025, (double)Get(length, "CalculatedValue"), 9);
      Assert.Equal(20.0105, (double)Get(bore, "CalculatedValue"), 9);
      Choose(form, "radioButtonMin");
      // Min adds the lower limit: 50 - 0.05 = 49.95; the file suffix follows the choice.
      Assert.Equal(49.95, (double)Get(length, "CalculatedValue"), 9);
      Assert.Equal("Shaft_CAM_Min.par", TargetName(form));

      // a click into a row's calculation cell opens the choice without changing anything ...
      ListViewItem row = Row(form, "Length");
      ListView list = List(form);
      // x lies 5 pixels past the right edge of the first six columns, inside the seventh.
      int x = list.Columns.Cast<ColumnHeader>().Take(6).Sum(c => c.Width) + 5;
      // y is 2 pixels below the top of the Length row, so the hit test finds that row.
      Call(form, "listViewNF1_MouseUp", list, new MouseEventArgs(MouseButtons.Left, 1, x, row.Bounds.Y + 2, 0));
      ComboBox choice = (ComboBox)Get(form, "comboBox1");
      Assert.True(choice.Visible);
      Assert.Equal("Shaft_CAM_Min.par", TargetName(form));
      // ... choosing there sets this row only, and the file becomes "mixed"
      choice.SelectedIndex = 1;
      // Index 1 sets Length to its maximum while Bore keeps the minimum 20.0 chosen before.
      Assert.Equal(50.1, (double)Get(length, "CalculatedValue"), 9);
      Assert.Equal(20.0, (double)Get(bore, "CalculatedValue"), 9);
      Assert.Equal("Shaft_CAM_Mix.par", TargetName(form));
    }

    [Fact]
    public void OutputFileNameFollowsSuffixAndFileType()
    {
      frmMain form = OpenAndRead();
      Choose(form, "radioButtonMax");
      ((ComboBox)Get(form, "cboFileTypes")).SelectedIndex = 8;
      // File type index 8 gives the .stp extension.
      Assert.Equal("Shaft_CAM_Max.stp", TargetName(form));
      ((TextBox)Get(form, "tbxUserFileSuffix")).Text = "V2";
      // The Leave handler commits the typed suffix; typing alone does not.
      Call(form, "tbxUserFileSuffix_Leave", null, EventArgs.Empty);
      ((ComboBox)Get(form, "cboFileSuffix")).SelectedIndex = 1;
      // Suffix choice 1 uses the user's text and choice 2 uses none.
      Assert.Equal("Shaft_CAM_V2.stp", TargetName(form));
      ((ComboBox)Get(form, "cboFileSuffix")).SelectedIndex = 2;
      Assert.Equal("Shaft_CAM.stp", TargetName(form));
    }

    [Fact]
    public void CreatesTheCamModelWithTheValuesAndWithoutTolerances()
    {
      frmMain form = OpenAndRead();
      ((CheckBox)Get(form, "cbxSaveToSamePath")).Checked = true;
      Click(Get(form, "qRibbonItemCheckClassAndTol"));
      Choose(form, "radioButtonMax");
      TextBox comment = ((Qios.DevSuite.Components.QCompositeItemInputBox)Get(form, "qCompositeItemInputBox1")).InputBox;
      comment.Text = "for milling";
      // Leave stores the comment, which SetProperties later writes into the Comments property
      // because it is not empty.
      Call(form, "qCompositeItemInputBox1_InputBox_Leave", null, EventArgs.Empty);
      // Saving ends the command, whose Terminate creates the model and closes the form.
      Click(Get(form, "qRibbonItemSaveModel"));

      string file = Path.Combine(_dir, "Shaft_CAM_Max.par");
      Assert.True(File.Exists(file));
      Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType<frmMain>());
      // The CAM model is not left open: the part is active again and it is the only document.
      Assert.Same(_part, _app.ActiveDocument);
      Assert.Equal(1, _app.Documents.Count);

      PartDocument cam = (PartDocument)_app.Documents.Open(file);
      Dimension[] dims = ((VariableList)cam.Variables.Query("*")).OfType<Dimension>().ToArray();
      // Values are in metres: 50.1 mm is 0.0501 and 20.021 mm is 0.020021.
      Assert.Equal(0.0501, dims.Single(d => d.Name == "Length").Value, 12);
      Assert.Equal(0.020021, dims.Single(d => d.Name == "Bore").Value, 12);
      // Width was not selected and keeps its nominal 0.030.
      Assert.Equal(0.030, dims.Single(d => d.Name == "Width").Value, 12);
      Assert.Equal("CAM Modeler: set to maximum", dims.Single(d => d.Name == "Length").GetComment());
      // Tolerances and classes are removed from every dimension, selected or not.
      Assert.All(dims, d => Assert.Equal("", d.PrimaryUpperTolerance + d.PrimaryLowerTolerance + d.PrimaryToleranceSymbol));
      Assert.All(dims, d => Assert.Equal(DimDispTypeConstants.igDimDispNominal, d.DisplayType));
      Assert.All(cam.RefPlanes, p => Assert.False(p.Visible));
      Assert.Equal("for milling", cam.Properties.Item("SummaryInformation").Item("Comments").Value);
      // the part itself keeps its tolerances
      Assert.Equal("+0.1", ((Dimension)((VariableList)_part.Variables.Query("Length")).Item(1)).PrimaryUpperTolerance);
    }

    [Fact]
    public void TheChosenOutputFolderAndFileTypeAreUsed()
    {
      string folder = Directory.CreateDirectory(Path.Combine(_dir, "cam")).FullName;
      frmMain form = OpenAndRead();
      ((CheckBox)Get(form, "cbxSaveToSamePath")).Checked = true;
      ((CheckBox)Get(form, "cbxSaveToSamePath")).Checked = false;
      ((TextBox)Get(form, "tbxOutPath")).Text = folder;
      // After cbxSaveToSamePath is ticked and unticked it is off, so the folder committed here by
      // Leave is the one used.
      Call(form, "tbxOutPath_Leave", null, EventArgs.Empty);
      ((ComboBox)Get(form, "cboFileTypes")).SelectedIndex = 1;
      Click(Get(form, "qRibbonItemCheckTol"));
      Choose(form, "radioButtonMin");
      Click(Get(form, "qRibbonItemSaveModel"));

      // File type index 1 gives the .x_t extension, written only to the chosen folder.
      Assert.True(File.Exists(Path.Combine(folder, "Shaft_CAM_Min.x_t")));
      Assert.False(File.Exists(Path.Combine(_dir, "Shaft_CAM_Min.x_t")));
    }

    [Fact]
    public void SettingsAreKeptForTheNextStart()
    {
      frmMain form = OpenAndRead();
      ((ComboBox)Get(form, "cboDecLength")).SelectedIndex = 1;
      // Decimal index 1 gives one decimal, and the DecimalsValue setter rereads every dimension,
      // so Length becomes 50.0.
      Assert.Equal(50.0.ToString("F1"), Row(form, "Length").SubItems[2].Text);
      ((ComboBox)Get(form, "cboFileTypes")).SelectedIndex = 8;
      form.Close();

      // A second tool instance replaces the static options and commands; its form must show the
      // indexes chosen before the close.
      VALRETIATool again = new VALRETIATool();
      object app = _app, doc = _part;
      // With de-DE the ribbon page text comes from the German language file.
      Assert.True(again.InitializeToolEx("de-DE", ref app, ""));
      again.StartCommand(0, ref doc);
      form = System.Windows.Forms.Application.OpenForms.OfType<frmMain>().Single();
      Assert.Equal(1, ((ComboBox)Get(form, "cboDecLength")).SelectedIndex);
      Assert.Equal(8, ((ComboBox)Get(form, "cboFileTypes")).SelectedIndex);
      Assert.Equal("Maße", ((TabPage)Get(form, "qRibbonPageHome")).Text);
    }

    [Fact]
    public void NothingSelectedIsReportedAndTheDialogStaysOpen()
    {
      frmMain form = OpenAndRead();
      ((CheckBox)Get(form, "cbxSaveToSamePath")).Checked = true;
      Click(Get(form, "qRibbonItemCheckClear"));
      Click(Get(form, "qRibbonItemSaveModel"));

      // The report is a message box recorded by DialogCloser; the form stays open and no file is
      // written.
      Assert.Contains(_closer.Shown, m => m.Contains("No dimension is selected"));
      Assert.Single(System.Windows.Forms.Application.OpenForms.OfType<frmMain>());
      Assert.Empty(Directory.GetFiles(_dir, "*_CAM*"));
    }

    [Fact]
    public void AnExistingFileIsOverwrittenOnlyWhenTheUserSaysSo()
    {
      string file = Path.Combine(_dir, "Shaft_CAM_Max.par");
      // DialogCloser closes the overwrite question without Yes, so this content must survive.
      File.WriteAllText(file, "old");
      frmMain form = OpenAndRead();
      ((CheckBox)Get(form, "cbxSaveToSamePath")).Checked = true;
      Click(Get(form, "qRibbonItemCheckClassAndTol"));
      Choose(form, "radioButtonMax");
      Click(Get(form, "qRibbonItemSaveModel"));

      // the question is closed without "Yes"
      Assert.Contains(_closer.Shown, m => m.Contains("exists already") && m.Contains("Shaft_CAM_Max.par"));
      Assert.Equal("old", File.ReadAllText(file));
      Assert.Same(_part, _app.ActiveDocument);
      Assert.Equal(1, _app.Documents.Count);
    }

    [Fact]
    public void TheCommandNeedsAPartDocument()
    {
      Assert.True(Init());
      object none = null;
      // A null document only produces the message box recorded below.
      _tool.StartCommand(0, ref none);
      Assert.Contains(_closer.Shown, m => m.Contains("Keine Referenz"));

      // With a drawing document CamModel.Init fails, so the command is marked done at once: no
      // form opens and no command stays active.
      object draft = _app.Documents.AddDocument(new SolidEdgeDraft_VALRETIA.DraftDocument());
      _tool.StartCommand(0, ref draft);
      Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType<frmMain>());
      Assert.Null(_app.ActiveCommand);
    }
  }
}

Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports System.Windows.Forms
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports VALRETIA.SETool.ExpERP
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Calls the ERP export the way the add-in (012) does after its licence check: tool info, InitializeToolEx
''' with the stand-in Application and the shared settings folder, the command table, StartCommand with the
''' active document, then the command's Terminate as Solid Edge raises it. Asserts on the files written.
''' </summary>
Public Class ExpERPTests
    Implements IDisposable

    ''' <summary>
    ''' Environment catid that the export lists command 0 for; the version-mismatch test expects
    ''' GetEnvironmentCommands to return Nothing for it.
    ''' </summary>
    Private Const PART_ENV As String = "{26618396-09d6-11d1-ba07-080036230602}"
    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so each test gets its own temporary
    ''' folder named with a fresh GUID, and Dispose removes that folder with all its content.
    ''' </summary>
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "ExpERPTests_" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Passed to InitializeToolEx as the global path; the tool reads ExpERP.xml from here, and its
    ''' settings error quotes this path followed by "\ExpERP.xml".
    ''' </summary>
    Private ReadOnly _Global As String = Path.Combine(_Dir, "Global")
    ''' <summary>
    ''' Written into TargetPath by WritePrefs; TargetFiles lists what the export put below it.
    ''' </summary>
    Private ReadOnly _Target As String = Path.Combine(_Dir, "ERP")
    Private _App As SolidEdgeFramework_VALRETIA.Application
    Private _Tool As VALRETIATool
    ''' <summary>Texts of the message boxes the tool showed (each one closed at once).</summary>
    Private ReadOnly _Boxes As New List(Of String)

    ''' <summary>
    ''' Both folders must exist before WritePrefs saves and before the tool checks TargetPath; a
    ''' test that writes no settings leaves _Global empty on purpose.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_Global)
        Directory.CreateDirectory(_Target)
    End Sub

    ''' <summary>
    ''' The tool is terminated before the folder goes, and only when StartTool ran; the recursive
    ''' delete also removes any file a test left in place of a folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If _Tool IsNot Nothing Then _Tool.TerminateTool()
        Directory.Delete(_Dir, True)
    End Sub

#Region "Helpers"

    ''' <summary>The shipped default settings with the test's target path; changes are "Name=Value" of OutputOptions.</summary>
    Private Function WritePrefs(ParamArray Changes As String()) As XDocument
        ' The shipped defaults are read from the Preferences folder beside the test binaries, so
        ' that file has to be copied to the output.
        Dim Doc As XDocument = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Preferences", "ExpERP.xml"))
        Dim Output As XElement = Doc.Root.Element("OutputOptions")
        Output.Element("TargetPath").Value = _Target
        ' Forced to True so every successful run shows its ready box, which the tests compare
        ' through _Boxes.
        Output.Element("ShowReadyMessage").Value = "True"
        For Each Change As String In Changes
            ' A limit of 2 splits only at the first "=", so "NodeFieldSeparator=;" gives name
            ' "NodeFieldSeparator" and value ";", and "NodeSectionName=" gives an empty value; a
            ' change without "=" has no Parts(1) and throws.
            Dim Parts() As String = Change.Split({"="c}, 2)
            ' SetElementValue replaces the value of an existing element and adds the element when
            ' OutputOptions has none.
            Output.SetElementValue(Parts(0), Parts(1))
        Next
        ' The tool only sees this saved copy; callers that edit the returned document further must
        ' save it to the same path again before StartTool.
        Doc.Save(Path.Combine(_Global, "ExpERP.xml"))
        Return Doc
    End Function

    ''' <summary>
    ''' MajorVersion 0 means the version the tool info declares, so host and tool agree; another
    ''' number such as 109 makes the version check fail.
    ''' </summary>
    Private Function StartTool(Optional ByVal MajorVersion As Integer = 0) As Boolean
        ' Init can show boxes for settings or language errors; the catcher closes them so the call
        ' returns, and their texts land in _Boxes.
        Using New MsgBoxCatcher(_Boxes)
            Dim Info As New VALRETIAToolInfo
            Info.SetLanguage("en-US")
            _App = New SolidEdgeFramework_VALRETIA.Application(If(MajorVersion = 0, Info.GetToolSEVersion(), MajorVersion))
            _Tool = New VALRETIATool
            ' _Tool is assigned before the call, so Dispose terminates it even when
            ' InitializeToolEx returns False.
            Return _Tool.InitializeToolEx(Info.GetLanguage(), _App, _Global)
        End Using
    End Function

    ''' <summary>Starts command 0 on the active document; Solid Edge ends a run-and-terminate command after its Activate.</summary>
    Private Sub RunExport()
        Using New MsgBoxCatcher(_Boxes)
            ' When the tool refuses to start, no command exists and ActiveCommand stays Nothing,
            ' so Done is set only on a command that really started; several tests then assert that
            ' ActiveCommand is Nothing again.
            _Tool.StartCommand(0, _App.ActiveDocument)
            If _App.ActiveCommand IsNot Nothing Then _App.ActiveCommand.Done = True
        End Using
    End Sub

    ''' <summary>
    ''' Gives a document its file name, a path under "/models/", the ID as Document Number, revision
    ''' "A" and the title; an empty ID produces a document the export rejects. The tests rely on the
    ''' last document added becoming the active one, which is why some of them set ActiveDocument
    ''' back afterwards.
    ''' </summary>
    Private Function Add(Of T As SolidEdgeDocument)(ByVal Doc As T, ByVal FileName As String, ByVal ID As String, Optional ByVal Title As String = "") As T
        Doc.Name = FileName
        Doc.FullName = "/models/" & FileName
        Doc.Properties.Item("ProjectInformation").Item("Document Number").Value = ID
        Doc.Properties.Item("ProjectInformation").Item("Revision").Value = "A"
        Doc.Properties.Item("SummaryInformation").Item("Title").Value = Title
        _App.Documents.AddDocument(Doc)
        Return Doc
    End Function

    ''' <summary>
    ''' Top.asm (A100): Part1 (P1) twice, Sheet1 (S1, 2 mm steel, hardware-free) and Sub.asm (A200);
    ''' Sub.asm: Part1 once, Part2 (P2, hardware) three times. Top.asm is the active document.
    ''' </summary>
    Private Function BuildAssembly() As AssemblyDocument
        ' Counts traced by ExportsAssemblyTreeAsItemsAndBoms: Top lists P1 twice, so BOM_A100
        ' shows quantity 2; Sub.asm lists P2 three times, giving 3; P1 sits in both assemblies but
        ' is only one of the five items.
        Dim P1 As PartDocument = Add(New PartDocument, "Part1.par", "P1", "Part one")
        P1.GlobalParameters(PartGlobalConstants.igMaterialName) = "Aluminium"
        Dim P2 As PartDocument = Add(New PartDocument With {.HardwareFile = True}, "Part2.par", "P2", "Screw")
        Dim S1 As SheetMetalDocument = Add(New SheetMetalDocument, "Sheet1.psm", "S1", "Cover")
        S1.GlobalParameters(PartGlobalConstants.igMaterialName) = "Steel"
        ' Thickness is given in metres; the export writes 0.002 as "2.0" and 0.0015 as "1.5", so
        ' in millimetres with one decimal.
        S1.GlobalParameters(SheetMetalGlobalConstants.igSheetThickness) = 0.002
        Dim SubAsm As AssemblyDocument = Add(New AssemblyDocument, "Sub.asm", "A200", "Drive")
        SubAsm.Occurrences.Add(P1)
        For i As Integer = 1 To 3
            SubAsm.Occurrences.Add(P2)
        Next
        Dim Top As AssemblyDocument = Add(New AssemblyDocument, "Top.asm", "A100", "Machine")
        Top.Occurrences.Add(P1)
        Top.Occurrences.Add(P1)
        Top.Occurrences.Add(S1)
        Top.Occurrences.Add(SubAsm)
        Return Top
    End Function

    ''' <summary>The records of a node file written one field per line with titles: ItemID -> (title -> value).</summary>
    Private Shared Function ReadItems(ByVal FileName As String) As Dictionary(Of String, Dictionary(Of String, String))
        ' Records go into Items only when their ItemID line is read, so a record without ItemID is
        ' dropped; a second record with the same ItemID makes Dictionary.Add throw, which fails
        ' the test.
        Dim Items As New Dictionary(Of String, Dictionary(Of String, String))
        Dim Current As Dictionary(Of String, String) = Nothing
        For Each Line As String In File.ReadAllLines(FileName)
            ' A key line before the first "[ITEM]" finds Current as Nothing and throws, so the
            ' file is expected to start with a section line.
            If Line = "[ITEM]" Then
                Current = New Dictionary(Of String, String)
            ElseIf Line.Contains("=") Then
                ' Only the first "=" separates title and value, so a value containing "=" stays
                ' whole; lines without "=" other than "[ITEM]" are skipped.
                Dim Parts() As String = Line.Split({"="c}, 2)
                Current.Add(Parts(0), Parts(1))
                If Parts(0) = "ItemID" Then Items.Add(Parts(1), Current)
            End If
        Next
        Return Items
    End Function

    Private Function TargetFiles() As String()
        ' Paths are made relative to _Target with "/" separators and sorted ordinally, so
        ' "A100/A100.txt" comes before "BOM_A100.txt" and "P1/P1.txt", matching the
        ' space-separated lists in the test data.
        Return Directory.GetFiles(_Target, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(_Target.Length + 1).Replace("\", "/")).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

#End Region

    <Fact>
    Public Sub ToolInfoAndCommandTable()
        WritePrefs()
        Assert.True(StartTool())
        Dim Info As New VALRETIAToolInfo
        Using New MsgBoxCatcher(_Boxes)
            ' The info is switched to German inside a catcher; the texts below are then read in
            ' that language, and no box may have appeared.
            Info.SetLanguage("de-DE")
        End Using
        Assert.Equal({"ExpERP", "Export ERP", "Exportiert Metadaten in Dateien für den ERP-Import"}, {Info.GetToolShortName(), Info.GetToolName(), Info.GetToolDescription()})
        ' StartTool builds its application with this declared major version when no other is
        ' given.
        Assert.Equal({12, 110}, {Info.GetToolIndex(), Info.GetToolSEVersion()})
        Assert.Equal("{74DE1C5B-B42A-4EB0-81FE-496BB8003600}", Info.GetToolKey())

        Assert.Equal(1, _Tool.GetCommandCount())
        Assert.Equal({"Export ERP", "ERP", "ExpERP.png"}, {_Tool.GetCommandText(0), _Tool.GetCommandGroup(0), _Tool.GetCommandIconFile(0)})
        Assert.Equal(5, _Tool.GetCommandStyle(0))
        Assert.StartsWith("Writes the item and BOM files", _Tool.GetCommandStatusBar(0))
        Assert.Equal(1, _Tool.GetHelpContext(0))
        ' Command 0 is offered in two environments, and a third catid yields Nothing rather than
        ' an empty collection.
        Assert.Equal({0}, _Tool.GetEnvironmentCommands(PART_ENV))
        Assert.Equal({0}, _Tool.GetEnvironmentCommands("{08244193-b78d-11d2-9216-00c04f79be98}"))
        Assert.Null(_Tool.GetEnvironmentCommands("{26618394-09d6-11d1-ba07-080036230602}"))
        Assert.Empty(_Boxes)
    End Sub

    <Fact>
    Public Sub CommandEnabledForModelsAndDrawingsWithModel()
        WritePrefs()
        StartTool()
        ' With no document the command is disabled; the steps below show it enabled for assembly,
        ' part and sheet metal, disabled for a drawing without model links, and enabled again once
        ' the drawing links a model.
        Assert.Equal(0, _Tool.GetUpdatedUICommand(0))
        Dim Asm As AssemblyDocument = BuildAssembly()
        Assert.Equal(1, _Tool.GetUpdatedUICommand(0))
        Add(New PartDocument, "Part9.par", "P9")
        Assert.Equal(1, _Tool.GetUpdatedUICommand(0))
        Add(New SheetMetalDocument, "Sheet9.psm", "S9")
        Assert.Equal(1, _Tool.GetUpdatedUICommand(0))
        Dim Dft As DraftDocument = Add(New DraftDocument, "Empty.dft", "")
        Assert.Equal(0, _Tool.GetUpdatedUICommand(0))
        Dft.ModelLinks.Add(Asm)
        Assert.Equal(1, _Tool.GetUpdatedUICommand(0))
    End Sub

    <Fact>
    Public Sub ExportsAssemblyTreeAsItemsAndBoms()
        WritePrefs()
        Assert.True(StartTool())
        BuildAssembly()
        RunExport()

        ' Only assemblies get a BOM file, and the node file is named after the active document's
        ' ID.
        Assert.Equal({"A100.txt", "BOM_A100.txt", "BOM_A200.txt"}, TargetFiles())
        Dim Items = ReadItems(Path.Combine(_Target, "A100.txt"))
        ' Five distinct items in the order first met: A100, then Top's P1 and S1, Sub.asm as A200,
        ' then P2; the P1 under Sub.asm adds no second record.
        Assert.Equal({"A100", "P1", "S1", "A200", "P2"}, Items.Keys)
        ' A part that is not sheet metal has an empty Thickness, and the field order follows the
        ' settings.
        Assert.Equal("ItemID=P1|Revision=A|Title=Part one|File=Part1.par|Material=Aluminium|Thickness=|Hardware=False",
                     String.Join("|", Items("P1").Select(Function(kv) kv.Key & "=" & kv.Value)))
        Assert.Equal({"Cover", "Steel", "2.0"}, {Items("S1")("Title"), Items("S1")("Material"), Items("S1")("Thickness")})
        Assert.Equal({"True", "Machine", "Top.asm"}, {Items("P2")("Hardware"), Items("A100")("Title"), Items("A100")("File")})

        ' One line per distinct child with its occurrences counted: the two P1 occurrences
        ' collapse into quantity 2.
        Assert.Equal({"Parent|ItemID|Revision|Quantity|Unit|Title",
                      "A100|P1|A|2|PCS|Part one",
                      "A100|S1|A|1|PCS|Cover",
                      "A100|A200|A|1|PCS|Drive"}, File.ReadAllLines(Path.Combine(_Target, "BOM_A100.txt")))
        Assert.Equal({"Parent|ItemID|Revision|Quantity|Unit|Title",
                      "A200|P1|A|1|PCS|Part one",
                      "A200|P2|A|3|PCS|Screw"}, File.ReadAllLines(Path.Combine(_Target, "BOM_A200.txt")))
        ' The ready box counts 5 items and 2 BOMs, one for each assembly; status bar and active
        ' command are cleared when the command ends.
        Assert.Equal({"Export of A100 done:" & vbNewLine & "5 item(s), 2 assembly BOM(s)."}, _Boxes)
        Assert.Equal("", _App.StatusBar)
        Assert.Null(_App.ActiveCommand)
    End Sub

    <Fact>
    Public Sub ExportsSinglePartWithoutBom()
        WritePrefs()
        StartTool()
        ' A lone sheet metal part: thickness 0.0015 m is written as "1.5", no material was set so
        ' Material is empty, and no BOM file is made.
        Add(New SheetMetalDocument, "Sheet1.psm", "S1", "Cover").GlobalParameters(SheetMetalGlobalConstants.igSheetThickness) = 0.0015
        RunExport()

        Assert.Equal({"S1.txt"}, TargetFiles())
        Assert.Equal({"[ITEM]", "ItemID=S1", "Revision=A", "Title=Cover", "File=Sheet1.psm", "Material=", "Thickness=1.5", "Hardware=False"},
                     File.ReadAllLines(Path.Combine(_Target, "S1.txt")))
        Assert.Equal({"Export of S1 done:" & vbNewLine & "1 item(s), 0 assembly BOM(s)."}, _Boxes)
    End Sub

    <Fact>
    Public Sub ExportsTheAssemblyShownInTheFirstViewOfADrawing()
        WritePrefs()
        StartTool()
        Dim Asm As AssemblyDocument = BuildAssembly()
        Dim Dft As DraftDocument = Add(New DraftDocument, "Top.dft", "D1")
        ' The drawing's first view shows the assembly through its model link; the export then
        ' writes the same files as for the assembly itself.
        Dft.ActiveSheet.DrawingViews.AddDrawingView(Dft.ModelLinks.Add(Asm))
        RunExport()

        Assert.Equal({"A100.txt", "BOM_A100.txt", "BOM_A200.txt"}, TargetFiles())
        Assert.Equal(5, ReadItems(Path.Combine(_Target, "A100.txt")).Count)
    End Sub

    <Theory>
    <InlineData("OutputNodesMode=OneTextfilePerNodeInSubdirectories", "A100/A100.txt A200/A200.txt BOM_A100.txt BOM_A200.txt P1/P1.txt P2/P2.txt S1/S1.txt")>
    <InlineData("OutputGeneralMode=ModelNodeAndBOMinOneFile", "A100.txt")>
    <InlineData("OutputGeneralMode=Basic", "A100.txt")>
    <InlineData("OutputBomMode=BomOneTextFile", "A100.txt BOM_A100.txt")>
    Public Sub OutputModesChooseTheFiles(ByVal Mode As String, ByVal Files As String)
        WritePrefs(Mode)
        StartTool()
        BuildAssembly()
        RunExport()

        ' Each mode is checked against its file list; subdirectory mode gives each node its own
        ' folder, while the one-file modes put everything into A100.txt.
        Assert.Equal(Files.Split(" "c), TargetFiles())
        Dim AllText As String = String.Join(vbLf, TargetFiles().Select(Function(f) File.ReadAllText(Path.Combine(_Target, f))))
        ' every BOM line is written once, unless the mode writes no BOM at all
        Dim BomLines As Integer = AllText.Split({vbLf}, StringSplitOptions.None).Count(Function(l) l.StartsWith("A100|") OrElse l.StartsWith("A200|"))
        Assert.Equal(If(Mode.EndsWith("Basic"), 0, 5), BomLines)
        ' Whatever the layout, each of the five items appears under exactly one "[ITEM]" line.
        Assert.Equal(5, AllText.Split({vbLf}, StringSplitOptions.None).Count(Function(l) l = "[ITEM]"))
    End Sub

    <Fact>
    Public Sub SeparatorHeaderAndTitleSwitches()
        ' An empty NodeSectionName drops the "[ITEM]" line, so the node file starts with the title
        ' header; node separators are ";" with a trailing one, and BOM fields go one per line with
        ' ": " after each title.
        WritePrefs("OneFieldPerLine=False", "EnableFieldTitles=False", "EnableNodeHeader=True", "NodeSectionName=",
                   "NodeFieldSeparator=;", "DoTrailingSeparators=True", "OneBomFieldPerLine=True", "EnableBomTitles=True",
                   "BomTitleSeparator=: ", "BomSectionName=BOM", "EnableBomHeader=False", "DeleteExistingFiles=False")
        StartTool()
        ' Written after StartTool and before the export, so only the export's own cleanup could
        ' remove it; with DeleteExistingFiles False it must survive.
        File.WriteAllText(Path.Combine(_Target, "old.txt"), "kept")
        Add(New PartDocument, "Part1.par", "P1", "Part one")
        Dim SubAsm As AssemblyDocument = Add(New AssemblyDocument, "Sub.asm", "A200", "Drive")
        ' Part1 is fetched back by name from the Documents collection; Sub.asm, added last, is the
        ' active document.
        SubAsm.Occurrences.Add(_App.Documents.Item("Part1.par"))
        RunExport()

        Assert.Equal({"ItemID;Revision;Title;File;Material;Thickness;Hardware;",
                      "A200;A;Drive;Sub.asm;;;False;",
                      "P1;A;Part one;Part1.par;;;False;"}, File.ReadAllLines(Path.Combine(_Target, "A200.txt")))
        ' Expected as asserted: a "[BOM]" line, no header, each field with its title and a
        ' trailing "|", then an empty line.
        Assert.Equal({"[BOM]", "Parent: A200|", "ItemID: P1|", "Revision: A|", "Quantity: 1|", "Unit: PCS|", "Title: Part one|", ""},
                     File.ReadAllLines(Path.Combine(_Target, "BOM_A200.txt")))
        Assert.Equal("kept", File.ReadAllText(Path.Combine(_Target, "old.txt")))
    End Sub

    <Fact>
    Public Sub BomLinesCarryOccurrenceFlagsAndUserProperties()
        Dim Doc As XDocument = WritePrefs()
        Dim Fields As XElement = Doc.Root.Element("TransferOptions").Element("StructureFields")
        ' Two structure fields are added: InBom from the occurrence flag includeinbom as BOOL with
        ' default True, and Pos from the occurrence user property Pos as STRING with an empty
        ' default.
        For Each F As String() In {New String() {"InBom", "BL.OCC", "includeinbom", "BOOL", "True"}, New String() {"Pos", "BL.USER", "Pos", "STRING", ""}}
            Fields.Add(New XElement("TransferField", New XElement("SourceElement", F(1)), New XElement("SourceName", F(2)),
                                    New XElement("SourceType", F(3)), New XElement("SourceDefault", F(4)), New XElement("Name", F(0))))
        Next
        Doc.Save(Path.Combine(_Global, "ExpERP.xml"))
        StartTool()
        Dim P1 As PartDocument = Add(New PartDocument, "Part1.par", "P1", "Part one")
        Dim S1 As SheetMetalDocument = Add(New SheetMetalDocument, "Sheet1.psm", "S1", "Cover")
        Dim SubAsm As AssemblyDocument = Add(New AssemblyDocument, "Sub.asm", "A200", "Drive")
        ' Sub.asm defines only a "Note" property, so its S1 row has no Pos and gets the empty
        ' default, as asserted at the end.
        SubAsm.AssemblyProperties.DefaultCustomOccurrenceProperties.AddProperty("Note", "", "GLOBAL")
        SubAsm.Occurrences.Add(S1).CustomProperties("Note") = "n"
        Dim Top As AssemblyDocument = Add(New AssemblyDocument, "Top.asm", "A100", "Machine")
        Top.AssemblyProperties.DefaultCustomOccurrenceProperties.AddProperty("Pos", "Position", "GLOBAL")
        ' A LOCAL property that no field names; it appears in no output column.
        Top.AssemblyProperties.DefaultCustomOccurrenceProperties.AddProperty("Local", "", "LOCAL")
        Top.Occurrences.Add(P1).CustomProperties("Pos") = "10"
        ' This second P1 occurrence is taken out of the BOM by its flag, yet the expected row
        ' still counts both occurrences as quantity 2 and shows InBom False with Pos 10.
        Top.Occurrences.Add(P1).IncludeInBom = False
        Top.Occurrences.Add(SubAsm).CustomProperties("Pos") = "20"
        Top.Occurrences.Add(S1).CustomProperties("Pos") = "30"
        RunExport()
        Assert.Equal({"Parent|ItemID|Revision|Quantity|Unit|Title|InBom|Pos",
                      "A100|P1|A|2|PCS|Part one|False|10",
                      "A100|A200|A|1|PCS|Drive|True|20",
                      "A100|S1|A|1|PCS|Cover|True|30"}, File.ReadAllLines(Path.Combine(_Target, "BOM_A100.txt")))
        Assert.Equal("A200|S1|A|1|PCS|Cover|True|", File.ReadAllLines(Path.Combine(_Target, "BOM_A200.txt"))(1))
    End Sub

    <Fact>
    Public Sub UserFieldsWithoutValueGiveTheirDefault()
        Dim Doc As XDocument = WritePrefs()
        ' Pos is a STRING with default "0" and no format; Cut is a DOUBLE with default 1.5 and
        ' format "0.0".
        For Each F As String() In {New String() {"Pos", "STRING", "0", ""}, New String() {"Cut", "DOUBLE", "1.5", "0.0"}}
            Doc.Root.Element("TransferOptions").Element("StructureFields").Add(New XElement("TransferField", New XElement("SourceElement", "BL.USER"),
                New XElement("SourceName", F(0)), New XElement("SourceType", F(1)), New XElement("SourceDefault", F(2)), New XElement("TargetFormat", F(3)), New XElement("Name", F(0))))
        Next
        Doc.Save(Path.Combine(_Global, "ExpERP.xml"))
        StartTool()
        Dim P1 As PartDocument = Add(New PartDocument, "Part1.par", "P1")
        Dim S1 As SheetMetalDocument = Add(New SheetMetalDocument, "Sheet1.psm", "S1")
        Dim Top As AssemblyDocument = Add(New AssemblyDocument, "Top.asm", "A100")
        Top.AssemblyProperties.DefaultCustomOccurrenceProperties.AddProperty("Pos", "", "GLOBAL")
        Top.AssemblyProperties.DefaultCustomOccurrenceProperties.AddProperty("Cut", "", "GLOBAL")
        ' P1 sets neither property, so its row shows Pos 0 and Cut 1.5 from the defaults; Title is
        ' empty because Add got none.
        Top.Occurrences.Add(P1)
        ' The two S1 occurrences merge into quantity 2; their Cut values 2 and 0.5 are summed to
        ' 2.5 and formatted "0.0", while Pos keeps 7.
        For Each Cut As String In {"2", "0.5"}
            Dim Occ As Occurrence = Top.Occurrences.Add(S1)
            Occ.CustomProperties("Pos") = "7"
            Occ.CustomProperties("Cut") = Cut
        Next
        RunExport()
        Assert.Equal({"A100|P1|A|1|PCS||0|1.5", "A100|S1|A|2|PCS||7|2.5"}, File.ReadAllLines(Path.Combine(_Target, "BOM_A100.txt")).Skip(1))
    End Sub

    <Fact>
    Public Sub QuantitiesAreWrittenInvariantInTheFormatAsked()
        Dim Doc As XDocument = WritePrefs()
        Dim Quantity As XElement = Doc.Root.Element("TransferOptions").Element("StructureFields").Elements().First(Function(f) f.Element("Name").Value = "Quantity")
        Quantity.Element("TargetFormat").Value = "0.00"
        Doc.Save(Path.Combine(_Global, "ExpERP.xml"))
        StartTool()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' A German culture would write 2.5 as "2,50"; the expected "2.50" shows quantities use the
        ' invariant format. The culture is restored in Finally because the tests share the thread
        ' and run one after another.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim Sub1 As AssemblyDocument = Add(New AssemblyDocument, "Sub.asm", "A200")
            ' Adding Oil.par makes it the active document, so Sub1 is set active again before the
            ' export.
            Dim Oil As Occurrence = Sub1.Occurrences.Add(Add(New PartDocument, "Oil.par", "O1"))
            ' A non-graphic occurrence: its quantity 2.5 becomes the Quantity column and its
            ' description "l" the Unit column.
            Oil.IsNongraphic = True
            Oil.HasNongraphicQuantity = True
            Oil.NongraphicQuantity = 2.5
            Oil.NongraphicDescription = "l"
            _App.ActiveDocument = Sub1
            RunExport()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try

        Assert.Equal("A200|O1|A|2.50|l|", File.ReadAllLines(Path.Combine(_Target, "BOM_A200.txt"))(1))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SettingsMissingOrInvalidBlockTheCommand(ByVal FileThere As Boolean)
        ' False leaves _Global empty; True writes settings whose target folder does not exist.
        If FileThere Then WritePrefs("TargetPath=" & Path.Combine(_Dir, "nowhere"))
        Assert.False(StartTool())

        Dim Expected As String = If(FileThere, "Target Path not found: " & Path.Combine(_Dir, "nowhere"), "Settings file not found")
        ' A single box names the settings file and the reason; the status bar text of command 0
        ' starts with the same reason followed by ".".
        Assert.Single(_Boxes)
        Assert.StartsWith("The settings of Export ERP are not usable:" & vbNewLine & _Global & "\ExpERP.xml", _Boxes(0))
        Assert.Contains(Expected, _Boxes(0))
        Assert.StartsWith(Expected & ".", _Tool.GetCommandStatusBar(0))
        BuildAssembly()
        ' The blocked command is disabled even with an assembly active, and starting it writes
        ' nothing and leaves no active command.
        Assert.Equal(0, _Tool.GetUpdatedUICommand(0))
        RunExport()
        Assert.Null(_App.ActiveCommand)
        Assert.Empty(TargetFiles())
    End Sub

    <Fact>
    Public Sub OtherSolidEdgeVersionBlocksTheCommand()
        WritePrefs()
        ' A major version other than the declared one fails init without any box; the command then
        ' has no environment and an empty group.
        Assert.False(StartTool(109))
        Assert.Null(_Tool.GetEnvironmentCommands(PART_ENV))
        Assert.Equal("", _Tool.GetCommandGroup(0))
        BuildAssembly()
        Assert.Equal(0, _Tool.GetUpdatedUICommand(0))
        RunExport()
        Assert.Empty(TargetFiles())
        Assert.Empty(_Boxes)
    End Sub

    <Fact>
    Public Sub TargetPathThatCannotBeWrittenIsReported()
        WritePrefs()
        StartTool()
        BuildAssembly()
        ' The target folder is replaced by a file of the same name so the export cannot write
        ' there.
        Directory.Delete(_Target)
        File.WriteAllText(_Target, "a file, not a folder")
        RunExport()

        ' Two boxes: the reason, then "Export failed:" with the reason repeated on the next line.
        Assert.Equal(2, _Boxes.Count)
        Assert.StartsWith("Target path """ & _Target & """ not writable", _Boxes(0))
        Assert.Equal("Export failed:" & vbNewLine & _Boxes(0), _Boxes(1))
        ' The folder is put back so the target is a directory again.
        File.Delete(_Target)
        Directory.CreateDirectory(_Target)
    End Sub

    <Fact>
    Public Sub DocumentsWithoutOrWithDuplicateIdStopTheExport()
        WritePrefs()
        StartTool()
        Dim Top As AssemblyDocument = BuildAssembly()
        ' An empty ID and an ID already used by Part2.par; both are listed in one box and no file
        ' is written, so the check runs before any output is made.
        Top.Occurrences.Add(Add(New PartDocument, "NoNumber.par", ""))
        Top.Occurrences.Add(Add(New PartDocument, "Copy.par", "P2"))
        ' The two Adds made Copy.par active, so Top is set active again.
        _App.ActiveDocument = Top
        RunExport()

        Assert.Empty(TargetFiles())
        Assert.Equal({"Export failed:" & vbNewLine & "Found documents with invalid ID." & vbNewLine &
                      " * File NoNumber.par has no unique ID " & vbNewLine &
                      " * ID P2 in Copy.par is already used in Part2.par"}, _Boxes)
    End Sub

    <Fact>
    Public Sub InvalidFieldOrDrawingWithoutViewIsReported()
        Dim Doc As XDocument = WritePrefs()
        ' The first element field is ItemID; the unknown source element "PARTS" makes the settings
        ' unusable at StartTool.
        Doc.Root.Element("TransferOptions").Element("ElementFields").Elements().First().Element("SourceElement").Value = "PARTS"
        Doc.Save(Path.Combine(_Global, "ExpERP.xml"))
        StartTool()
        BuildAssembly()
        ' With the settings unusable this export adds no box; the second box comes only from the
        ' drawing without views exported next.
        RunExport()
        Add(New DraftDocument, "Empty.dft", "")
        RunExport()

        Assert.Empty(TargetFiles())
        Assert.Equal(2, _Boxes.Count)
        Assert.StartsWith("The settings of Export ERP are not usable:", _Boxes(0))
        Assert.Contains("Element source element ""PARTS"" not valid for field ""ItemID""", _Boxes(0))
        Assert.Equal("The drawing has no view.", _Boxes(1))
    End Sub

End Class

''' <summary>Closes each message box the code under test shows and keeps its text, so no test waits on one.</summary>
Friend Class MsgBoxCatcher
    Implements IDisposable

    ''' <summary>
    ''' A Windows Forms timer ticks through the thread's message loop, which a modal message box
    ''' keeps running, so Tick fires while the box waits; 20 ms keeps the tests fast.
    ''' </summary>
    Private WithEvents _Timer As New Timer With {.Interval = 20}
    Private ReadOnly _Texts As List(Of String)

    Public Sub New(ByVal Texts As List(Of String))
        ' The list is shared with the test, which reads the texts after the Using block.
        _Texts = Texts
        _Timer.Start()
    End Sub

    Private Sub CloseBoxes(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
        ' OpenForms is copied with ToList first, because closing a form removes it from that
        ' collection during the loop.
        For Each Box As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
            ' Only forms with a non-public instance field named "msgbox_text" count as message
            ' boxes; other forms stay open.
            Dim Text As FieldInfo = Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If Text IsNot Nothing Then
                _Texts.Add(CStr(Text.GetValue(Box)))
                Box.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the timer stops it, so no box outside a Using block is touched.
        _Timer.Dispose()
    End Sub
End Class

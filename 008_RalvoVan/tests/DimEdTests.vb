Imports System.IO
Imports System.Reflection
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Dimension Editor driven as the add-in (012) drives it once the licence check has passed, with the
''' Solid Edge stand-in raising the command and mouse events. Each test has its own per-user settings folder.
''' </summary>
Public Class DimEdTests
    Implements IDisposable
    Private Const DRAFT_ENV As String = "{08244193-b78d-11d2-9216-00c04f79be98}"
    Private ReadOnly _closer As New ModalCloser()
    Private ReadOnly _configHome As String = Path.Combine(Path.GetTempPath(), "dimed_" & Guid.NewGuid().ToString("N"))
    Private _app As Application
    Private _doc As SolidEdgeDraft_VALRETIA.DraftDocument
    Private _tool As VALRETIATool

    Public Sub New()
        System.Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _configHome)
        _app = New Application(109)
        _doc = CType(_app.Documents.AddDocument(New SolidEdgeDraft_VALRETIA.DraftDocument()), SolidEdgeDraft_VALRETIA.DraftDocument)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Palette() IsNot Nothing Then Palette().Close()
        If _tool IsNot Nothing Then _tool.TerminateTool()
        _closer.Dispose()
        If Directory.Exists(_configHome) Then Directory.Delete(_configHome, True)
    End Sub

    ''' <summary>What 012 does after the licence check: init, then the command on the active document.</summary>
    Private Function StartPalette(Optional ByVal Language As String = "en-US") As Form
        _tool = New VALRETIATool()
        Assert.True(_tool.InitializeToolEx(Language, _app, ""))
        _tool.StartCommand(0, _doc)
        Return Palette()
    End Function

    Private Shared Function Palette() As Form
        Return System.Windows.Forms.Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "frmMainGroups")
    End Function

    Private Shared Function Buttons(ByVal Parent As Control) As IEnumerable(Of Button)
        Return Parent.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is Button, {CType(c, Button)}, Buttons(c)))
    End Function

    Private Shared Function Find(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
        Return CType(Parent.Controls.Find(Name, True).Single(), T)
    End Function

    ''' <summary>A palette button, then a click on the object in the Solid Edge window.</summary>
    Private Sub Apply(ByVal Func As DimFunctions, ByVal Picked As Object)
        Buttons(Palette()).First(Function(b) CInt(b.Tag) = Func).PerformClick()
        _app.ActiveCommand.Mouse.FireClick(0.05, 0, 0, Picked)
    End Sub

    Private Shared Function LinearDimension() As Dimension
        Dim d As New Dimension(DimTypeConstants.igDimTypeLinear, 0.1)
        d.AddTerminator(0, 0, 0)
        d.AddTerminator(0.1, 0, 0)
        Return d
    End Function

    <Fact>
    Public Sub Explore()
        Dim f As Form = StartPalette()
        Dim d As Dimension = LinearDimension()
        _closer.OnModal = Sub(dlg)
                              Find(Of TextBox)(dlg, "Text1").Text = "5"
                              Find(Of Button)(dlg, "CommandOK").PerformClick()
                          End Sub
        Apply(DimFunctions.MultiplyXn, d)
        Console.WriteLine("prefix '" & d.PrefixString & "' suffix '" & d.SuffixString & "' status " & _app.StatusBar & " shown " & String.Join("|", _closer.Shown))
        Console.WriteLine(_configHome & " " & System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData))
        AddHandler f.FormClosing, Sub(o, e) Console.WriteLine("closing event cancel=" & e.Cancel)
        AddHandler f.FormClosed, Sub(o, e) Console.WriteLine("closed event")
        Console.WriteLine("enabled " & f.Enabled & " visible " & f.Visible & " handle " & f.IsHandleCreated & " owned " & f.OwnedForms.Length)
        f.Close()
        Console.WriteLine("active cmd nothing: " & (_app.ActiveCommand Is Nothing) & " disposed " & f.IsDisposed)
        Console.WriteLine(File.ReadAllText(Directory.GetFiles(_configHome, "*.xml", SearchOption.AllDirectories).Single()))
    End Sub
End Class

''' <summary>
''' Closes each modal dialog the moment it opens (a WinForms timer ticks inside its modal loop) and keeps its
''' title and text; OnModal, when set, handles a dialog other than a message box instead.
''' </summary>
Public Class ModalCloser
    Implements IDisposable
    Private WithEvents _timer As New Timer With {.Interval = 50}
    Public ReadOnly Property Shown As New List(Of String)
    Public Property OnModal As Action(Of Form)

    Public Sub New()
        _timer.Start()
    End Sub

    Private Sub Tick() Handles _timer.Tick
        For Each f As Form In System.Windows.Forms.Application.OpenForms
            If f.Modal Then
                Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Shown.Add(f.Text & ": " & If(fi IsNot Nothing, CStr(fi.GetValue(f)), f.GetType().Name))
                If OnModal IsNot Nothing AndAlso fi Is Nothing Then OnModal.Invoke(f) Else f.Close()
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class

' Stand-in for the Solid Edge program: the short example that does Solid Edge's part and no more. It creates
' the stand-in Application, creates the add-in by its ProgId and connects it, connects every environment,
' activates one, and runs the commands typed at it. Message boxes are printed and closed (DialogCloser).
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports SolidEdgeFramework_VALRETIA

Public Module SEHost
    Public Const ADDIN_PROGID As String = "VALRETIATools.Addin"

    ''' <summary>COM activation stand-in: the class of this program's assemblies whose ProgId or full name fits.</summary>
    Public Function CreateObject(ByVal ProgId As String) As Object
        Dim dir As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
        For Each dll As String In Directory.GetFiles(dir, "*.dll")
            Dim asm As Assembly
            Try
                asm = Assembly.LoadFrom(dll)
                For Each t As Type In asm.GetExportedTypes()
                    Dim p As ProgIdAttribute = CType(System.Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
                    If (p IsNot Nothing AndAlso p.Value = ProgId) OrElse t.FullName = ProgId Then Return Activator.CreateInstance(t)
                Next
            Catch ex As BadImageFormatException
            End Try
        Next
        Throw New COMException("Cannot create ActiveX component: " & ProgId)
    End Function

    ''' <summary>Starts Solid Edge's part: application, add-in connection, every environment, the active one.</summary>
    Public Function Connect(ByVal MajorVersion As Integer, ByRef Addin As ISolidEdgeAddIn) As AddIn
        SolidEdgeInstallData_VALRETIA.SEInstallData.MajorVersion = MajorVersion
        ' Solid Edge keeps its user settings under this key; add-ins write below it.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Unigraphics Solutions\Solid Edge\Version " & MajorVersion).Close()
        Dim app As New Application(MajorVersion)
        Dim addinObject As New AddIn(app, "{535F00BD-BC62-472E-9ED2-0F8D397947EF}")
        Addin = CType(CreateObject(ADDIN_PROGID), ISolidEdgeAddIn)
        Addin.OnConnection(app, SeConnectMode.seConnectAtStartup, addinObject)
        For Each env As Environment In app.Environments
            Addin.OnConnectToEnvironment(env.CATID, env, True)
        Next
        Return addinObject
    End Function

    Public Sub Main(ByVal args As String())
        Dim major As Integer = 110
        For i As Integer = 0 To args.Length - 2
            If args(i) = "--version" OrElse args(i) = "-v" Then major = CInt(args(i + 1))
        Next
        Dim closer As New DialogCloser(AddressOf Console.WriteLine)
        Dim addin As ISolidEdgeAddIn = Nothing
        Dim addinObject As AddIn = Connect(major, addin)
        Dim app As Application = CType(addinObject.Application, Application)
        Console.WriteLine("Solid Edge stand-in " & app.Version & ": add-in connected (" & addinObject.Description.Trim() & ")")
        app.ActivateEnvironment("Part")
        Console.WriteLine("Commands: list | ui <id> | run <id> | env <name> | quit")
        Do
            Console.Write("> ")
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then Exit Do
            Dim parts As String() = line.Trim().Split({" "c}, 2)
            ' Solid Edge calls the add-in only for the command ids it registered.
            Dim registered As Boolean = parts.Length > 1 AndAlso app.Environments.Cast(Of Environment).Any(Function(e) e.AddInCommandIDs.Contains(CInt(Val(parts(1)))))
            If (parts(0) = "ui" OrElse parts(0) = "run") AndAlso Not registered Then
                Console.WriteLine("no command with id " & parts(1))
                Continue Do
            End If
            Try
                Select Case parts(0).ToLower()
                    Case "list"
                        For Each env As Environment In app.Environments
                            Console.WriteLine(env.Name & " " & env.CATID & ": " & env.AddInCommandIDs.Count & " command(s)")
                            For i As Integer = 0 To env.AddInCommandIDs.Count - 1
                                Console.WriteLine("  " & env.AddInCommandIDs(i) & "  " & env.AddInCommandNames(i).Replace(vbLf, " | "))
                            Next
                        Next
                    Case "ui"
                        Dim flags As Integer, text As String = "", bmp As Integer
                        For Each s As ISEAddInEventsEx In addinObject.Sinks
                            s.OnCommandUpdateUI(CInt(parts(1)), flags, text, bmp)
                        Next
                        Console.WriteLine("flags=" & flags & If(text <> "", " text=" & text.Replace(vbLf, " | "), ""))
                    Case "run"
                        For Each s As ISEAddInEventsEx In addinObject.Sinks
                            s.OnCommand(CInt(parts(1)))
                        Next
                    Case "env"
                        app.ActivateEnvironment(parts(1))
                        Console.WriteLine("active environment: " & app.ActiveEnvironment)
                    Case "quit", "exit"
                        Exit Do
                    Case ""
                    Case Else
                        Console.WriteLine("unknown command")
                End Select
            Catch ex As Exception
                Console.WriteLine("error: " & ex.Message)
            End Try
        Loop
        addin.OnDisconnection(SeDisconnectMode.seDisconnectAtShutdown)
        Console.WriteLine("add-in disconnected")
    End Sub
End Module

''' <summary>
''' Closes each message box the moment it opens (a WinForms timer ticks inside its modal loop) and hands
''' its title and text to Report, so that nothing waits for a click. The host prints them; tests assert on them.
''' </summary>
Public Class DialogCloser
    Implements IDisposable
    Private WithEvents _timer As New System.Windows.Forms.Timer With {.Interval = 50}
    Private _report As Action(Of String)
    Public ReadOnly Property Shown As New List(Of String)
    ''' <summary>Called with each dialog before it is closed, e.g. to read what it shows; a dialog it answers
    ''' (DialogResult set, e.g. by clicking its OK button) is left to close itself.</summary>
    Public Property Inspect As Action(Of System.Windows.Forms.Form)
    ''' <summary>The button a message box is answered with; None closes it.</summary>
    Public Property Answer As System.Windows.Forms.DialogResult

    Public Sub New(Optional ByVal Report As Action(Of String) = Nothing)
        _report = Report
        _timer.Start()
    End Sub

    Private Sub Tick() Handles _timer.Tick
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
            If f.Modal Then
                If Inspect IsNot Nothing Then Inspect.Invoke(f)
                Dim fi As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Dim text As String = f.Text & ": " & If(fi IsNot Nothing, CStr(fi.GetValue(f)), f.GetType().Name)
                Shown.Add(text)
                If _report IsNot Nothing Then _report("[message] " & text.Replace(vbCrLf, " ").Replace(vbLf, " "))
                If Answer <> System.Windows.Forms.DialogResult.None Then
                    f.DialogResult = Answer
                ElseIf f.DialogResult = System.Windows.Forms.DialogResult.None Then
                    f.Close()
                End If
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class

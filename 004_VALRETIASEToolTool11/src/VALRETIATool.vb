Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports System.Runtime.InteropServices

''' <summary>
''' Entry point the host calls through IPBUTool. The application, NLS texts, options and
''' commands sit in Shared fields so that other classes of the tool can reach them through the
''' Friend properties. A second instance would overwrite them.
''' </summary>
Public Class VALRETIATool
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool

    Public Const VALRETIA_TOOL_INTERFACE As Integer = 1

    ' Interne Variablen
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' Gates StartCommand and GetUpdatedUICommand. While False, commands are ignored or
    ''' reported as disabled.
    ''' </summary>
    Private _CommandsUnlocked As Boolean = False


    'Kompakte Schreibweise: wenn über InitializeTool Application-Objekt übergeben wird, 
    'dann ist dieses Application-Objekt auch für alles andere zuständig.
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    ''' <summary>
    ''' Shared because ToolCommands and the dialogs read the NLS texts and the application
    ''' statically through VALRETIATool, not through an instance.
    ''' </summary>
    Private Shared _ToolCommands As ToolCommands
    Private Shared _SolidEdgeMPack As Integer
    Private Shared _Nls As VALRETIA.Framework.Text.NLS
    Private Shared _ToolOptions As MyProgramOptions
    Private _culture As String

    ''' <summary>
    ''' Stays empty until SetHelpFile is called. It is passed on to ToolCommands at init and at
    ''' every command start.
    ''' </summary>
    Private _HelpFile As String = "" 'i.e. "D:\Program Files (x86)\VALRETIA\Tools\SymCol\SymCol.chm"

    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property

    Friend Shared ReadOnly Property SolidEdgeMPack() As Integer
        Get
            Return _SolidEdgeMPack
        End Get
    End Property

    Friend Shared ReadOnly Property ToolNls() As VALRETIA.Framework.Text.NLS
        Get
            Return _Nls
        End Get
    End Property

    Friend Shared ReadOnly Property ToolOptions() As MyProgramOptions
        Get
            Return _ToolOptions
        End Get
    End Property

    Friend Shared ReadOnly Property MyCommands() As ToolCommands
        Get
            Return _ToolCommands
        End Get
    End Property

    ''' <summary>
    ''' Führt die eigentliche Initialisierung durch.
    ''' </summary>
    ''' <param name="Language">gewünschte Sprache, z.B. "de-DE"</param>
    ''' <param name="SEApplication">Solid Edge Application Objekt.</param>
    ''' <returns>
    ''' Ist die Initialisierung erfolgreich, wird TRUE zurückgegeben, ansonsten FALSE.
    ''' </returns>
    ''' <remarks>
    ''' Die Funktion wird vom LAP-File direkt nach Klick auf das Icon aufgerufen.
    ''' </remarks>
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeTool
        ' Same as InitializeToolEx with an empty GlobalPath, so MyProgramOptions gets no
        ' global preferences path.
        Return InitializeToolEx(Language, SEApplication, "")
    End Function

    ''' <summary>
    ''' Führt die Initialisierung durch (Erweiterung).
    ''' </summary>
    ''' <param name="Language">gewünschte Sprache, z.B. "de-DE"</param>
    ''' <param name="SEAppl">Solid Edge Application Objekt.</param>
    ''' <param name="GlobalPath">der von der Lizenzauflistung (Literature_List) festgelegte globale Pfad.</param>
    ''' <returns>
    ''' Bei erfolgreicher Initialisierung wird TRUE zurückgegeben, ansonsten FALSE.
    ''' </returns>
    Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeToolEx
        Dim Err As Boolean = False
        Dim ErrNum As Integer

        'SolidEdge Application übergeben (zurzeit eventuell noch ohne Version)
        Try
            ' The Object is converted implicitly to the typed Application. If the conversion
            ' throws, the exception is swallowed and the field keeps its previous value.
            _SEApplication = SEAppl
        Catch ex As Exception
        End Try

        'aus sicherheitstechnischen Grunden (z.B. Kopierschutz, SE Version...) muss hier ggf. überprüft werden, ob das Tool als ausführbar deklariert wird.
        If _SEApplication Is Nothing Then
            ' Without an application object no version check is possible, so commands are not
            ' locked on that ground.
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(_SEApplication, 109)
        End If

        'Sprache setzen
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
        ' An empty language falls back to en-US. A language unknown to the NLS files is
        ' handled inside SetMyLanguage.
        If Language = "" Then
            'Default-Sprache setzen
            _culture = "en-US"
        Else
            _culture = Language
        End If
        ' An empty result only marks Err. Initialization still goes on, but InitializeToolEx
        ' then returns False.
        If SetMyLanguage(_culture) = "" Then Err = True

        'ToolOptions initialisieren
        _ToolOptions = New MyProgramOptions(GlobalPath)
        If _ToolOptions.HasGlobalPrefs = False And 0 Then 'HasGlobalPrefs braucht das Tool nicht!
            'Es wurde eine Globale Preferences-Datei gefunden, das Einlesen 
            'ist aber gescheitert. => Fehlermeldung geben und nicht starten.
            _CommandsUnlocked = False
            MsgBox(_Nls.GetNLString("MessageText.ErrorPreferenceFile", ErrNum, _ToolOptions.GlobalPrefsError), MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "SymCol")
        Else 'OK, assume that my VALRETIA file exists
            _CommandsUnlocked = True
        End If

        ' Return early only when a host application exists. Without one the method runs on and
        ' returns the combined result below.
        If Not _CommandsUnlocked And (SEApplication IsNot Nothing) Then
            Return False
        End If

        'Kommandos initialisieren
        If _CommandsUnlocked Then
            _ToolCommands = New ToolCommands
            _ToolCommands.HelpFile = _HelpFile
        End If

        ' True only when a language could be set and the commands are unlocked.
        _IsInitialized = Not Err And _CommandsUnlocked

        'Rückgabe der Initialisierungsergebnisse
        Return _IsInitialized
    End Function

    ''' <summary>
    ''' Wird unmittelbar vor dem Entladen der dll ausgeführt.
    ''' </summary>
    ''' <returns>Booleanwert, für möglichen Gebrauch</returns>
    ''' <remarks>
    ''' Die Funktion dient dem "Aufräumen" der Tool-Variablen.
    ''' </remarks>
    Public Function TerminateTool() As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.TerminateTool

        'Einstellungen sichern
        _ToolOptions.SaveMyUserChanges()

        'Tool Variablen auf Null setzen zwecks "Aufräumen"
        _Nls = Nothing
        _SEApplication = Nothing
        _ToolCommands = Nothing
        ' From here on SetHelpFile no longer passes the help file to ToolCommands.
        _IsInitialized = False

        'Rückgabe des Wertes
        Return True
    End Function
    ''' <summary>
    ''' Gibt die Anzahl der im Tool vorhandenen Kommandos zurück.
    ''' Wird im Ribbonbar benötigt, damit das Tool korrekt geladen wird. 
    ''' </summary>
    ''' <returns>
    ''' Gibt die Anzahl der im Tool vorhandenen Kommandos als Integerwert zurück.
    ''' </returns>
    ''' <remarks>
    ''' Die Kommandos werden über System.Collections.Generic.List&lt;CommandDefinition&gt; _CommandDefinitions definiert und in der 
    ''' Klasse "ToolCommands" initialisiert. In der Prozedur InitCommandList() wird die eigentliche
    ''' Definition und Initialisierung der Kommandos vorgenommen.
    ''' </remarks>
    Public Function GetCommandCount() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandCount
        ' Before initialization, or while locked, the host sees no commands.
        If _ToolCommands Is Nothing Then
            Return 0
        Else
            Return MyCommands.CommandDefinitions.Count
        End If
    End Function

    ''' <summary>
    ''' Gibt als String den Namen des entsprechenden Kommandos zurück.
    ''' Wird im Ribbonbar benötigt. Wird explizit vor dem Anzeigen einer Liste
    ''' der im Tool vorhandenen Kommandos aufgerufen, um die Kommandonamen als Menüpunkte
    ''' anzuzeigen.
    ''' </summary>
    ''' <param name="i">
    ''' Index (CmdID) des Kommandos (von 0 bis Anzahl Kommandos).
    ''' </param>
    ''' <returns>
    ''' Gibt als String den Namen des entsprechenden Kommandos zurück.
    ''' </returns>
    ''' <remarks>
    ''' Der Namen eines Kommandos wird als Eigenschaft der Klasse "CommandDefinitions" festgelegt.
    ''' </remarks>
    Public Function GetCommandText(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandText
        ' Requires a successful initialization and 0 <= i < GetCommandCount. The list index is
        ' the CmdID.
        Return MyCommands.CommandDefinitions.Item(i).CommandText
    End Function

    ''' <summary>
    ''' Gibt als String die Beschreibung eines Kommandos zurück.
    ''' Wird von SE etwa als ToolTipp- oder als Menütext verwendet.
    ''' </summary>
    ''' <param name="i">
    ''' Index (CmdID) des Kommandos (von 0 bis Anzahl Kommandos).
    ''' </param>
    ''' <returns>
    ''' String der die Beschreibung des angegebenen Kommandos enthält.
    ''' </returns>
    ''' <remarks>
    ''' Die Beschreibung des Kommandos wird als Eigenschaft der Klasse "CommandDefinitions" festgelegt.
    ''' </remarks>
    Public Function GetCommandDescription(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandDescription
        Return MyCommands.CommandDefinitions.Item(i).CommandToolTip
    End Function

    ''' <summary>
    ''' Gibt als String den Statusbartext eines Kommandos zurück.
    ''' Wird von SE als Hinweis in der Statusbar verwendet. Wird ähnlich wie ToolTipps angezeigt.
    ''' </summary>
    ''' <param name="i">
    ''' Index (CmdID) des Kommandos (von 0 bis Anzahl Kommandos).
    ''' </param>
    ''' <returns>
    ''' String der den Statusbartext des angegebenen Kommandos enthält.
    ''' </returns>
    ''' <remarks>
    ''' Der Statusbartext des Kommandos wird als Eigenschaft der Klasse "CommandDefinitions" festgelegt.
    ''' </remarks>
    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStatusBar
        Return MyCommands.CommandDefinitions.Item(i).CommandStatusText
    End Function

    ''' <summary>
    ''' Gibt als String den Namen der Kommandogruppe eines Kommandos zurück.
    ''' Wird von SE in der Symbolleiste dazu verwendet die Gruppen abzutrennen.
    ''' </summary>
    ''' <param name="i">
    ''' Index (CmdID) des Kommandos (von 0 bis Anzahl Kommandos).
    ''' </param>
    ''' <returns>
    ''' String der den Namen der Kommandogruppe des angegebenen Kommandos enthält.
    ''' </returns>
    ''' <remarks>
    ''' Der Name der Kommandogruppe des Kommando wird als Eigenschaft der Klasse "CommandDefinitions" festgelegt.
    ''' </remarks>
    Public Function GetCommandGroup(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandGroup
        Return MyCommands.CommandDefinitions.Item(i).CommandGroup
    End Function

    ''' <summary>
    ''' The icon file name comes from the language file key "Cmd{n}.CmdIcon", not from a fixed
    ''' path.
    ''' </summary>
    Public Function GetCommandIconFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandIconFile
        Return MyCommands.CommandDefinitions.Item(i).CommandIcon
    End Function

    ''' <summary>
    ''' Gibt als Long die Darstellungsoption eines Kommandos zurück.
    ''' </summary>
    ''' <param name="i">Index (CmdID) des Kommandos (von 0 bis Anzahl Kommandos).</param>
    ''' <returns>
    ''' Wert der die Dartsellungsoption des angegebenen Kommandos enthält 
    ''' (signifikant im Moment ist Wert 4 für "Text anzeigen")
    ''' </returns>
    ''' <remarks>
    ''' Der Wert der Dartsellungsoption des Kommando wird als Eigenschaft der Klasse "CommandDefinitions" festgelegt.
    ''' </remarks>
    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStyle
        ' Read with GetLangInt from "Cmd{n}.CmdStyle". A missing key is reported through a
        ' message box.
        Return MyCommands.CommandDefinitions.Item(i).CommandStyle
    End Function

    ''' <summary>
    ''' Gibt als Long den HelpContext eines Kommandos zurück.
    ''' </summary>
    ''' <param name="i">
    ''' Index (CmdID) des Kommandos (von 0 bis Anzahl Kommandos).
    ''' </param>
    ''' <returns>
    ''' Wert der den HelpContext des angegebenen Kommandos enthält.
    ''' </returns>
    Public Function GetHelpContext(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpContext
        ' Help contexts are 1-based: command 0 maps to context 1, matching the "Cmd1" key
        ' prefix.
        Return i + 1
    End Function

    ''' <summary>
    ''' Gibt als String den Namen der Hilfedatei zurück.
    ''' </summary>
    ''' <param name="i">
    ''' Index (CmdID) des Kommandos (von 0 bis Anzahl Kommandos).
    ''' </param>
    ''' <returns>
    ''' String der den Name der Hilfedatei enthält.
    ''' </returns>
    ''' <remarks>
    ''' Derzeit bietet das Tool eine eigene Hilfedatei. Dessen Name bzw. Pfad wird als Eigenschaft 
    ''' der Klasse "ToolCommands" festgelegt.
    ''' </remarks>
    Public Function GetHelpFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpFile
        ' Every command shares the one help file, so i is not used.
        Return _HelpFile
    End Function

    ''' <summary>
    ''' Setzt die entsprechende Eigenschaft "_HelpFile" auf den an die Methode übergebenen Wert.
    ''' </summary>
    ''' <param name="HelpFile">
    ''' String der den Pfad und Name vom HelpFile enthält.
    ''' </param>
    ''' <remarks>
    ''' Diese Methode dient vorwiegend dazu, HelpFile von der Toolkonfiguration (Literature_List) 
    ''' zu fernsteuern.
    ''' </remarks>
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.SetHelpFile
        ' The value is always stored. It is passed on only once initialized; otherwise
        ' InitializeToolEx hands it over when it creates ToolCommands.
        _HelpFile = HelpFile
        If _IsInitialized Then
            _ToolCommands.HelpFile = _HelpFile
        End If
    End Sub

    ''' <summary>
    ''' Startet das per Index an die Methode übergebene Kommando.
    ''' </summary>
    ''' <param name="CmdIndex">Index (CmdID) des auszuführenden Kommandos (von 0 bis Anzahl Kommandos).</param>
    ''' <param name="SEDocument">Referenz auf das aktuell offene und fokussierte Dokument in Solid Edge.</param>
    ''' <remarks>
    ''' Diese Funktion wird vom LAP-File direkt nach Klick auf ein Icon im Ribbonbar aufgerufen.
    ''' </remarks>
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.StartCommand
        ' While locked, a click does nothing and shows no message.
        If _CommandsUnlocked = True Then
            ' Only command 0 exists. Higher indices are dropped here and never reach
            ' ToolCommands.StartCommand.
            If CmdIndex >= MY_TOOL_COMMAND_COUNT Then Exit Sub
            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Dokument")
            Else
                'Kommandos initialisieren
                If _ToolCommands Is Nothing Then _ToolCommands = New ToolCommands
                ' The help file is passed again on every start, in case SetHelpFile was called
                ' after initialization.
                _ToolCommands.HelpFile = _HelpFile
                ' ToolCommands.StartCommand ends a command that is still running before it
                ' starts the new one.
                _ToolCommands.StartCommand(CmdIndex)
            End If
        End If
    End Sub

    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetUpdatedUICommand
        Dim Ret As Integer

        If _CommandsUnlocked Then
            Ret = 1 'Enabled
            ' InitCommandList sets TestActivation to True, so GetActivation decides whenever
            ' commands are unlocked.
            If _ToolCommands.TestActivation Then
                Ret = _ToolCommands.GetActivation(i, _SEApplication)
            End If
        Else
            Ret = 0 'Disabled
        End If

        Return Ret
    End Function

    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetEnvironmentCommands
        Dim Ret As Collections.ObjectModel.Collection(Of Integer)

        Ret = Nothing

        ' Returns Nothing when no environment matches the catid.
        For Each env As EnvCommands In _ToolCommands.Environments
            ' The argument is lowercased because InitEnvironmentList stores the catids in
            ' lowercase. Together this makes the match case-insensitive.
            If EnvCatid.ToLower = env.Catid Then
                Ret = env.CommandIDs
                Exit For
            End If
        Next

        Return Ret
    End Function

    ''' <summary>
    ''' A TestVersion of 0 turns the check off and returns True. A missing application returns
    ''' False.
    ''' </summary>
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim Version As String()
        Dim Ret As Boolean

        Ret = False
        If TestVersion Then
            If Application Is Nothing Then
                Ret = False
            Else
                Version = Application.Version.Split(".")
                ' CInt throws if the major part of the version string is not numeric.
                Ret = (CInt(Version(0)) = TestVersion)
            End If
        Else
            Ret = True
        End If

        Return Ret
    End Function

    ''' <summary>
    ''' Returns the language the NLS object ends up with. On any load error it switches to en-US
    ''' without checking again.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        'Quelle für de.restext ermitteln
        _Nls.LangFilePath = ""
        _Nls.AppName = "SymCol"
        ' The language files are looked up relative to the directory of this add-in assembly.
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        If _Nls.LastError <> "" Then _Nls.Language = "en-US"

        'Rückgabe
        Return _Nls.Language
    End Function

    ''' <summary>
    ''' RC 0 means no error and nothing is shown. Codes 1 to 3 get a message. Any other non-zero
    ''' code shows an empty message box but still sets FoundError.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim Tmp As String

        Tmp = ""
        If RC Then
            Select Case RC
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_STRING
                    Tmp = "Key: " & Tip & " not found"
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_INSERT_VALUE
                    Tmp = "Substitute error: " & Tip
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_VALID_NUMBER
                    Tmp = "Value error: " & Tip
            End Select
            MsgBox(Tmp, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "SymCol")
            FoundError = True
        End If
    End Sub
End Class

''' <summary>
''' Klasse die als "InterfaceProvider" für die Tool-Info-Dll verwendet wird.
''' </summary>
''' <remarks>
''' Die Tool-Info-Dll ist eine zentrale Steuerstelle. 
''' Sie stellt Funktionen, Eigenschaften und Metoden für Kopierschutz/Versionsprüfungen bereit.
''' Diese Dll wird aus den Tool-Dlls nur aufgerufen und kann auch themengerecht gebündelt mit 
''' anderen Tool-relevanten Funktionen stehen.
''' </remarks>
Public Class VALRETIAToolInfo
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo

    ''' <summary>
    ''' Default used when no language is loaded or the key lookup fails. Each SetMyLanguage call
    ''' overwrites it.
    ''' </summary>
    Private _ToolName As String = "Surface Texture Summary" 'Dieser Wert dient als Default, wenn beim Einlesen des Namens ein Fehler auftritt.
    Private _ToolDescription As String = "Generates a summary of surface texture symbols on the drawing"
    Private _NLS As VALRETIA.Framework.Text.NLS
    Private _culture As String

    ''' <summary>
    ''' If SetLanguage was never called, the first call loads en-US.
    ''' </summary>
    Public Function GetLanguage() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetLanguage
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
            _culture = SetMyLanguage("en-US")
        End If
        Return _culture
    End Function

    ''' <summary>
    ''' Creates the NLS object on demand, so SetLanguage may come before GetLanguage.
    ''' </summary>
    Public Sub SetLanguage(ByVal Language As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.SetLanguage
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
        End If
        _culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolShortName
        Return "SymCol"
    End Function

    Public Function GetToolName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolName
        Return _ToolName
    End Function

    Public Function GetToolDescription() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolIndex
        Return 11
    End Function

    Public Function GetToolKey() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolKey
        Return "{14B64356-B85F-475F-AE9E-7BE8FDFF6E1B}"
    End Function

    Public Function GetToolSEVersion() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolSEVersion
        ' Has to match the TestVersion that InitializeToolEx passes to CheckSEVersion.
        Return 109
    End Function

    ''' <summary>
    ''' On an error the message is shown and en-US is tried, unless en-US was asked for already.
    ''' Returns "" only when the en-US retry also fails. If en-US itself was asked for and
    ''' fails, the return value is whatever the NLS object reports.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String
        Dim rc As Integer
        Dim MyCulture As String

        'Quelle für de.restext ermitteln
        _NLS.LangFilePath = ""
        _NLS.AppName = "SymCol"
        _NLS.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _NLS.Language = Culture
        ' Captured before the error check, so a successful load returns the NLS language as
        ' set.
        MyCulture = _NLS.Language
        If _NLS.LastError <> "" Then
            MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Surface Texture Summary")
            If Culture <> "en-US" Then
                'Versuch die englische Version
                _NLS.Language = "en-US"
                If _NLS.LastError <> "" Then
                    MsgBox("Language file error: " & _NLS.LastError, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Surface Texture Summary")
                    MyCulture = ""
                Else
                    MyCulture = "en-US"
                End If
            End If
        End If

        'Dinge einlesen
        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", rc)
        ' rc > 0 means the lookup failed, so the built-in English text is kept.
        If rc > 0 Then _ToolName = "Surface Texture Summary"
        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", rc)
        If rc > 0 Then _ToolDescription = "Generates a summary of surface texture symbols on the drawing"

        'Rückgabe
        Return MyCulture
    End Function

    ''' <summary>
    ''' Same codes as the VALRETIATool copy. Only the message box title differs.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim Tmp As String

        Tmp = ""
        If RC Then
            Select Case RC
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_STRING
                    Tmp = "Key: " & Tip & " not found"
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_INSERT_VALUE
                    Tmp = "Substitute error: " & Tip
                Case VALRETIA.Framework.Text.NLS.NLERR_NO_VALID_NUMBER
                    Tmp = "Value error: " & Tip
            End Select
            MsgBox(Tmp, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Surface Texture Summary")
            FoundError = True
        End If
    End Sub

End Class

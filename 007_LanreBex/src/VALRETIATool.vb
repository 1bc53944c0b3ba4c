' Registers the tolerance table tool's three commands with the host and answers the host's queries
' about them. InitializeToolEx attaches the Solid Edge application and decides from its major
' version and the global preferences whether commands are unlocked. It then loads the language
' file and reads the text, tooltip, status text, group, icon and style for each command into
' parallel arrays indexed 0 to 2. The Get methods read those arrays by index, and StartCommand and
' GetUpdatedUICommand forward to the shared ToolCommands instance. TerminateTool saves user
' options and drops the arrays and shared handles.
Imports System.Collections.ObjectModel
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework

Public Class VALRETIATool
	Implements IPBUTool


	''' <summary>
	''' Set only when the language texts loaded without error and the commands are unlocked;
	''' SetHelpFile relies on this meaning _MyCommands exists.
	''' </summary>
	Private _IsInitialized As Boolean = False ' Main controls the availability of command buttons
	Private _CommandsUnlocked As Boolean = False
	''' <summary>
	''' Ties an environment category id to the indexes of the commands shown in that environment.
	''' </summary>
	Private Structure strucEnvCommands
		Friend EnvCatid As String
		Friend CommandIdxs As Collection(Of Integer)
	End Structure
	Private _HelpFile As String = ""
	''' <summary>
	''' Parallel arrays of three entries, one per command index 0 to 2; every Get method indexes
	''' them directly, so an index above 2 is out of range.
	''' </summary>
	Private _CommandTexts(2) As String
	Private _CommandToolTips(2) As String
	Private _CommandStatusTexts(2) As String
	Private _CommandGroups(2) As String
	Private _CommandIcons(2) As String
	Private _CommandStyles(2) As Integer
	Private _Environments(2) As strucEnvCommands

	''' <summary>
	''' Shared so command steps can reach the application through VALRETIATool.SEApplication.
	''' </summary>
	Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application  ' Handle to SolidEdge Application provided by VALRETIA
	Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
		Get
			Return _SEApplication
		End Get
	End Property
	Private Shared _MyCommands As ToolCommands ' Handles the commands for the Tool
	Private Shared _SolidEdgeMPack As Integer
	Private Shared _Nls As VALRETIA.Framework.Text.NLS
	Private Shared _ToolOptions As MyProgramOptions
	Private Shared _Translations As LangTranslations
	Private _culture As String
	Private SE_Teamcenter As Object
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
			Return _MyCommands
		End Get
	End Property


	Friend Shared ReadOnly Property MyTranslations() As LangTranslations
		Get
			Return _Translations
		End Get
	End Property

	''' <summary>
	''' Passes an empty global path, so when an application is present InitializeToolEx returns
	''' False after setting the language and before any command text is loaded.
	''' </summary>
	Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
		Return InitializeToolEx(Language, SEApplication, "")
	End Function
	Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
		Dim FoundError As Boolean = False
		Dim RC As Integer


		Try
			_SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
		Catch EX As Exception
		End Try

		' Without an application no version check is possible and commands stay unlocked; with
		' one, they unlock only for major version 110.
		If _SEApplication Is Nothing Then
			_CommandsUnlocked = True
		Else
			_CommandsUnlocked = CheckSEVersion(_SEApplication, 110)
		End If

		' The NLS object is created once and reused across repeated initialisations.
		If (_Nls Is Nothing) Then _Nls = New VALRETIA.Framework.Text.NLS


		If (Language = "") Then
			_culture = "en-US"
		Else
			_culture = Language
		End If

		' An empty language from SetMyLanguage counts as an error, which later keeps
		' _IsInitialized False.
		If (SetMyLanguage(_culture) = "") Then
			FoundError = True
		End If

		' When the options report no global preferences, commands are locked and the options'
		' error text is shown, but initialisation carries on.
		If (GlobalPath <> "") Then
			_ToolOptions = New MyProgramOptions(GlobalPath)
			If Not _ToolOptions.HasGlobalPrefs Then
				_CommandsUnlocked = False
				MsgBox(_Nls.GetNLString("MessageText.ErrorPreferenceFile", RC, _ToolOptions.GlobalPrefsError), MsgBoxStyle.Exclamation, "ClsTab")
			End If
		Else
			If SEApplication IsNot Nothing Then
				Return False
			End If
		End If

		' Header translations are only loaded here when options exist.
		If _ToolOptions IsNot Nothing Then
			_Translations = ToolTranslations.InitTranslationFile(_ToolOptions.GlobalPath, "ClsTab_HEADERS")  ' Stores only translated texts of SE-Table Header
		End If

		' RC is passed ByRef and overwritten by every lookup, so each ShowLangFileError call
		' checks only the lookup just before it; a single failure leaves FoundError True for the
		' rest of the method.
		_CommandTexts(0) = _Nls.GetNLString("Cmd1.CmdText", RC)
		ShowLangFileError(RC, "Cmd1.CmdText", FoundError)
		_CommandToolTips(0) = _Nls.GetNLString("Cmd1.CmdToolTip", RC)
		ShowLangFileError(RC, "Cmd1.CmdToolTip", FoundError)
		_CommandStatusTexts(0) = _Nls.GetNLString("Cmd1.CmdStatusText", RC)
		ShowLangFileError(RC, "Cmd1.CmdStatusText", FoundError)
		_CommandGroups(0) = _Nls.GetNLString("Cmd1.CmdGroup", RC)
		ShowLangFileError(RC, "Cmd1.CmdGroup", FoundError)
		_CommandIcons(0) = _Nls.GetNLString("Cmd1.CmdIcon", RC)
		ShowLangFileError(RC, "Cmd1.CmdIcon", FoundError)
		_CommandStyles(0) = _Nls.GetNLInt("Cmd1.CmdStyle", RC)
		ShowLangFileError(RC, "Cmd1.CmdStyle", FoundError)

		_CommandTexts(1) = _Nls.GetNLString("Cmd2.CmdText", RC)
		ShowLangFileError(RC, "Cmd2.CmdText", FoundError)
		_CommandToolTips(1) = _Nls.GetNLString("Cmd2.CmdToolTip", RC)
		ShowLangFileError(RC, "Cmd2.CmdToolTip", FoundError)
		_CommandStatusTexts(1) = _Nls.GetNLString("Cmd2.CmdStatusText", RC)
		ShowLangFileError(RC, "Cmd2.CmdStatusText", FoundError)
		_CommandGroups(1) = _Nls.GetNLString("Cmd2.CmdGroup", RC)
		ShowLangFileError(RC, "Cmd2.CmdGroup", FoundError)
		_CommandIcons(1) = _Nls.GetNLString("Cmd2.CmdIcon", RC)
		ShowLangFileError(RC, "Cmd2.CmdIcon", FoundError)
		_CommandStyles(1) = _Nls.GetNLInt("Cmd2.CmdStyle", RC)
		ShowLangFileError(RC, "Cmd2.CmdStyle", FoundError)

		_CommandTexts(2) = _Nls.GetNLString("Cmd3.CmdText", RC)
		ShowLangFileError(RC, "Cmd3.CmdText", FoundError)
		_CommandToolTips(2) = _Nls.GetNLString("Cmd3.CmdToolTip", RC)
		ShowLangFileError(RC, "Cmd3.CmdToolTip", FoundError)
		_CommandStatusTexts(2) = _Nls.GetNLString("Cmd3.CmdStatusText", RC)
		ShowLangFileError(RC, "Cmd3.CmdStatusText", FoundError)
		_CommandGroups(2) = _Nls.GetNLString("Cmd3.CmdGroup", RC)
		ShowLangFileError(RC, "Cmd3.CmdGroup", FoundError)
		_CommandIcons(2) = _Nls.GetNLString("Cmd3.CmdIcon", RC)
		ShowLangFileError(RC, "Cmd3.CmdIcon", FoundError)
		_CommandStyles(2) = _Nls.GetNLInt("Cmd3.CmdStyle", RC)
		ShowLangFileError(RC, "Cmd3.CmdStyle", FoundError)

		' ReDim without Preserve replaces the array with a single environment entry holding all
		' three command indexes.
		ReDim _Environments(0)
		_Environments(0).EnvCatid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower  ' For EnvCatid always use lowercase
		_Environments(0).CommandIdxs = New Collection(Of Integer) From {0, 1, 2}


		' ToolCommands is only built here when commands are unlocked; StartCommand creates it
		' lazily if it is still missing.
		If _CommandsUnlocked Then
			_MyCommands = New ToolCommands()
			MyCommands.HelpFile = _HelpFile
		End If

		' Example: all texts are found but the version check fails, so True And False yields False
		' and the host is told initialisation failed.
		_IsInitialized = (FoundError = False) And (_CommandsUnlocked = True)

		Return _IsInitialized
	End Function

	' --- Terminates the Tool
	Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
		Dim i As Integer

		' User option changes are saved before the shared handles are dropped.
		If _ToolOptions IsNot Nothing Then _ToolOptions.SaveMyUserChanges()

		_CommandTexts = Nothing
		_CommandToolTips = Nothing
		_CommandStatusTexts = Nothing
		_CommandGroups = Nothing
		_CommandIcons = Nothing
		_CommandStyles = Nothing
		For i = 0 To _Environments.Length - 1
			_Environments(i).CommandIdxs = Nothing
		Next
		_Environments = Nothing

		_Nls = Nothing
		_SEApplication = Nothing
		_MyCommands = Nothing
		_IsInitialized = False

		Return True
	End Function

	' --- Get the amount of commands
	Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
		' After TerminateTool the arrays are Nothing, so the count drops to 0.
		If (_CommandTexts Is Nothing) Then Return 0 Else Return _CommandTexts.Length
	End Function

	' --- Get Command Text
	Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText
		Return _CommandTexts(i)
	End Function

	' --- Get Command Tooltip
	Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription
		Return _CommandToolTips(i)
	End Function

	' --- Get Command status bar text
	Public Function GetCommandStatusBar(ByVal i As Short) As String Implements IPBUTool.GetCommandStatusBar
		Return _CommandStatusTexts(i)
	End Function

	' --- Get Command group name
	Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup
		Return _CommandGroups(i)
	End Function

	' --- Get Command icon filename
	Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile
		Return _CommandIcons(i)
	End Function

	' --- Get Command style
	Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle
		Return _CommandStyles(i)
	End Function

	' --- Get Command HelpContext
	Public Function GetHelpContext(ByVal i As Short) As Integer Implements IPBUTool.GetHelpContext
		Return i + 1 ' System assigns 1, 2, ... by itself
	End Function

	' --- Get Tool help file
	Public Function GetHelpFile(ByVal i As Short) As String Implements IPBUTool.GetHelpFile
		Return _HelpFile
	End Function

	' --- Set Tool help file
	Public Sub SetHelpFile(ByVal HelpFile As String) Implements IPBUTool.SetHelpFile
		_HelpFile = HelpFile
		' _IsInitialized implies the commands were unlocked, so _MyCommands was created during
		' initialisation.
		If _IsInitialized Then _MyCommands.HelpFile = _HelpFile
	End Sub

	' --- Start command
	Public Sub StartCommand(CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
		' Start requests are ignored silently while the commands are locked.
		If _CommandsUnlocked Then
			' Indexes past the last command are ignored without a message.
			If CmdIndex < MY_TOOL_COMMAND_COUNT Then
				If SEDocument Is Nothing = True Then
					MsgBox("Keine Referenz auf SE Dokument")
				Else
					If _MyCommands Is Nothing Then _MyCommands = New ToolCommands()
					_MyCommands.HelpFile = _HelpFile
					_MyCommands.StartCommand(CmdIndex)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Locked commands always report 0; unlocked ones report 1 unless ToolCommands asks for
	''' activation testing, in which case GetActivation decides for index i.
	''' </summary>
	Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
		If _CommandsUnlocked Then
			GetUpdatedUICommand = 1 ' Kommando enabled

			If _MyCommands.TestActivation Then
				GetUpdatedUICommand = _MyCommands.GetActivation(i, _SEApplication)
			End If
		Else
			GetUpdatedUICommand = 0 ' Kommando disabled
		End If
	End Function

	''' <summary>
	''' The caller's id is lowercased before comparing because stored ids are kept lowercase; an id
	''' with no match returns Nothing.
	''' </summary>
	Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
		Dim i As Integer

		GetEnvironmentCommands = Nothing

		For i = 0 To _Environments.Length - 1
			If (EnvCatid.ToLower = _Environments(i).EnvCatid) Then
				GetEnvironmentCommands = _Environments(i).CommandIdxs
				Exit For
			End If
		Next
	End Function

#Region "My own private methods and functions"

	''' <summary>
	''' TestVersion 0 accepts any application without reading its version. Only the part before the
	''' first dot is compared, and it must match exactly: 111.00 against 110 returns False, so a
	''' newer major version locks the commands too.
	''' </summary>
	Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
		Dim PartsVersion As String()
		Dim VersionSeparator(0) As Char

		CheckSEVersion = False
		If TestVersion = 0 Then Return True

		If Application Is Nothing Then Return False

		VersionSeparator(0) = "."

		PartsVersion = Application.Version.Split(VersionSeparator)

		Return CInt(PartsVersion(0)) = TestVersion ' i.e. 110.xx.xxx.xxx -> Version = 110
	End Function

	''' <summary>
	''' If the requested culture leaves LastError set, en-US is loaded instead; the returned value
	''' is whatever language NLS then reports, which InitializeToolEx checks for empty.
	''' </summary>
	Private Function SetMyLanguage(ByVal Culture As String) As String
		_Nls.LangFilePath = ""      ' Reset first to directory of APPL/SEWE
		_Nls.AppName = "ClsTab"
		_Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
		_Nls.Language = Culture
		If (_Nls.LastError <> "") Then
			_Nls.Language = "en-US"
		End If

		Return _Nls.Language
	End Function

	''' <summary>
	''' Any nonzero rc marks an error and shows a box; for codes other than the three handled here,
	''' the message text stays empty.
	''' </summary>
	Private Sub ShowLangFileError(ByVal rc As Integer, ByVal tip As String, ByRef foundError As Boolean)

		Dim sError As String = ""
		If (rc <> 0) Then

			If (rc = VALRETIA.Framework.Text.NLS.NLERR_NO_STRING) Then
				sError = "Key: " & tip & " not found"
			ElseIf (rc = VALRETIA.Framework.Text.NLS.NLERR_NO_INSERT_VALUE) Then
				sError = "Substitute error: " & tip
			ElseIf (rc = VALRETIA.Framework.Text.NLS.NLERR_NO_VALID_NUMBER) Then
				sError = "Value error: " & tip
			End If
			MsgBox(sError, MsgBoxStyle.Exclamation, "ClsTab")
			foundError = True
		End If


	End Sub

#End Region
End Class

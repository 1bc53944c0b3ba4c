' Builds the host's command table for the add-in tools and routes UI callbacks back to the tool
' that owns each command. InitCommands loads the tool set, language texts, licenses and
' release-notes help, registers the known environments, then calls SetupEnvironments.
' SetupEnvironments sorts each enabled, licensed tool's commands into named groups per
' environment. GenerateEnvironmentCommands flattens one environment's groups into parallel arrays
' and m_CommandText. Every command is identified by CombinedID (tool index * 100 + command index),
' which CommandByKey splits again for the callback methods. All of this shares the module fields
' m_AddinTools and m_Environments, so InitCommands must run before any other member.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeAddin_VALRETIA
Imports SolidEdgeAddinFramework_VALRETIA
Imports SolidEdgeCommunity_VALRETIA
Imports VALRETIAToolInterface.WindowsMessageHook
Imports System.Text
Imports VALRETIA.Framework
Imports log4net

''' <summary>
''' Collection of environments keyed by lowercased environment ID, each holding the groups and
''' commands shown in that environment.
''' </summary>
Friend Class cEnvironmentInfos
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Being a SortedList, Keys(index) and Values(index) follow ascending key order, not the order
    ''' of AddEnvironment calls.
    ''' </summary>
    Private _SeEnvInfos As SortedList(Of String, cEnvironmentInfo) = New SortedList(Of String, cEnvironmentInfo)
    Public ReadOnly Property Count As Integer
        Get
            Count = _SeEnvInfos.Count
        End Get
    End Property
    ''' <summary>
    ''' A second call with an ID that is already present is ignored, so the first name registered
    ''' for an ID is kept.
    ''' </summary>
    Public Sub AddEnvironment(ByVal EnvironmentName As String, ByVal EnvironmentID As String)
        Dim key As String = EnvironmentID.ToLower
        If _SeEnvInfos.ContainsKey(key) Then Return

        Dim ItemAdd As cEnvironmentInfo = New cEnvironmentInfo

        ItemAdd.ID = key
        ItemAdd.Name = EnvironmentName

        _SeEnvInfos.Add(key, ItemAdd)
        ' Every environment starts with an empty Groups list here, which CommandCount and
        ' AddGroupByKey rely on.
        _SeEnvInfos(key).Groups = New SortedList(Of Integer, cGroupInfo)

    End Sub
    ''' <summary>
    ''' Lowercases the argument, so callers may pass an ID in any casing.
    ''' </summary>
    Public Function ContainsKey(ByVal envKey As String) As Boolean
        Return _SeEnvInfos.ContainsKey(envKey.ToLower)
    End Function
    ''' <summary>
    ''' SortedList.Item throws KeyNotFoundException for an unknown ID; GenerateEnvironmentCommands
    ''' checks ContainsKey first.
    ''' </summary>
    Public Function Item(ByVal envKey As String) As cEnvironmentInfo
        Return _SeEnvInfos.Item(envKey.ToLower)
    End Function
    ''' <summary>
    ''' Positional access in sorted key order; an index outside 0 to Count - 1 throws.
    ''' </summary>
    Public Function Keys(ByVal index As Integer) As String
        Return _SeEnvInfos.Keys(index)
    End Function
    Public Function Values(ByVal index As Integer) As cEnvironmentInfo
        Return _SeEnvInfos.Values(index)
    End Function

    ''' <summary>
    ''' Iterates the module field mod_Commands.m_Environments rather than the instance it is called
    ''' on; InitCommands calls it on that same instance.
    ''' </summary>
    Friend Sub SetupEnvironments()
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        logger.Info("SetupEnvironments...")

        For EnvironmentIndex As Integer = 0 To mod_Commands.m_Environments.Count - 1
            Dim currEnvironment As String = mod_Commands.m_Environments.Keys(EnvironmentIndex)
            logger.Debug("Environment: " & mod_Commands.m_Environments.Values(EnvironmentIndex).ToString)
            For i As Integer = 0 To mod_Commands.m_AddinTools.Count - 1

                ' A tool contributes commands only when it is enabled, licensed and has at least
                ' one command.
                If (mod_Commands.m_AddinTools.Values(i).Enabled And mod_Commands.m_AddinTools.Values(i).IsLicensed) AndAlso mod_Commands.m_AddinTools.Values(i).Commands.Count > 0 Then

                    ' The tool's key in m_AddinTools becomes the tool part of every CombinedID
                    ' built from these commands.
                    Dim ToolIndex As Integer = mod_Commands.m_AddinTools.Keys(i)
                    Dim CommandsInEnvironment As Collections.ObjectModel.Collection(Of Integer) = mod_Commands.m_AddinTools.Values(i).Tool.GetEnvironmentCommands(currEnvironment)


                    ' A tool returning Nothing for this environment simply adds no commands to it.
                    If Not CommandsInEnvironment Is Nothing Then
                        For Each cmdID As Short In CommandsInEnvironment
                            Dim arrInfos() As String = Nothing
                            Dim GroupInEnvironment As Integer
                            Dim GroupIDInEnvironment As Integer
                            Dim CommandIDInGroup As Integer
                            Try

                                ' The tool's group entry reads "name:groupKey:commandKey", and
                                ' missing keys default to 1. A non-numeric key or a command absent
                                ' from Groups throws, and the Catch logs and skips that command.
                                arrInfos = mod_Commands.m_AddinTools.Values(i).Groups(cmdID).Split(":")
                                If arrInfos.Length > 1 Then
                                    GroupIDInEnvironment = CInt(arrInfos(1))
                                Else
                                    GroupIDInEnvironment = 1
                                End If
                                If arrInfos.Length > 2 Then
                                    CommandIDInGroup = CInt(arrInfos(2))
                                Else
                                    CommandIDInGroup = 1
                                End If

                                ' Group entries with an empty name all end up in one shared group
                                ' called "Unknown".
                                If arrInfos(0) = "" Then arrInfos(0) = "Unknown"
                                ' If a group with this name already exists, its key is returned,
                                ' so tools naming the same group share it; the numeric key is only
                                ' a preferred slot.
                                GroupInEnvironment = mod_Commands.m_Environments.Item(currEnvironment).AddGroupByKey(GroupIDInEnvironment, arrInfos(0))
                                mod_Commands.m_Environments.Item(currEnvironment).Groups(GroupInEnvironment).AddCommandByKey(CommandIDInGroup, ToolIndex, cmdID)
                            Catch ex As Exception
                                logger.WarnFormat("Command {0} of tool {1} skipped in environment {2}: {3}", cmdID, ToolIndex, currEnvironment, ex.Message)
                            End Try
                        Next
                    End If
                End If

            Next
        Next
        ' The count logged is the number of environments, not of commands.
        logger.InfoFormat("End Setup Environments ({0}]", mod_Commands.m_Environments.Count)
    End Sub
End Class

''' <summary>
''' One environment: its group tree and, after GenerateEnvironmentCommands, the flattened command
''' data for its UI.
''' </summary>
Friend Class cEnvironmentInfo
    Private _Name As String
    Private _ID As String
    ''' <summary>
    ''' Sorted by group key, which sets the order in which groups are flattened into the arrays
    ''' below.
    ''' </summary>
    Friend Groups As SortedList(Of Integer, cGroupInfo)

    ''' <summary>
    ''' These arrays are parallel: index n in each of them describes the same command. They stay
    ''' Nothing until GenerateEnvironmentCommands sizes them.
    ''' </summary>
    Friend GroupNames() As String
    Friend Buttons() As CommandBarButton
    Friend CommandIds() As Integer
    Friend SECommandIds() As Integer
    Friend CommandIcons() As String
    Friend CommandStyles() As Integer
    Friend CommandHelpFiles() As String
    Friend CommandHelpIndexes() As Integer
    Public Property Name As String
        Get
            Name = _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property ID As String
        Get
            ID = _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property
    ''' <summary>
    ''' Sums the commands in all groups; this total sizes the arrays in GenerateEnvironmentCommands.
    ''' </summary>
    Public ReadOnly Property CommandCount As Integer
        Get
            Dim result As Integer = 0
            For groupnum As Integer = 0 To Groups.Values.Count - 1
                result += Groups.Values(groupnum).CmdList.Count
            Next
            Return result
        End Get
    End Property


    ''' <summary>
    ''' Declared Overloads, so it is used only when called through a cEnvironmentInfo reference, as
    ''' the debug log in SetupEnvironments does.
    ''' </summary>
    Public Overloads Function ToString() As String
        Return Name & "(" & ID & ")"
    End Function
    ''' <summary>
    ''' Looks up the name first. If it is new, probes upward from GroupKey to a free key: with keys
    ''' 1 and 2 taken, a request for 1 gives 3. Probing stops once the key passes 100, and
    ''' SortedList.Add then throws if that key is taken, which SetupEnvironments catches and logs.
    ''' </summary>
    Public Function AddGroupByKey(ByVal GroupKey As Integer, ByVal Groupname As String) As Integer
        ' new: first check if already exists 
        Dim newGroupKey As Integer = GroupKey
        For groupnum As Integer = 0 To Groups.Count - 1
            If (Groups.Values(groupnum).GroupName = Groupname) Then
                Return Groups.Keys(groupnum)
            End If
        Next
        While Groups.ContainsKey(newGroupKey)
            newGroupKey += 1
            If newGroupKey > 100 Then
                Exit While
            End If
        End While
        Groups.Add(newGroupKey, New cGroupInfo)
        Groups(newGroupKey).GroupName = Groupname
        Return newGroupKey
    End Function

End Class


''' <summary>
''' A named group whose commands are ordered by their position key.
''' </summary>
Friend Class cGroupInfo

    Friend GroupName As String
    Friend CmdList As SortedList(Of Integer, cCommandInfo) = New SortedList(Of Integer, cCommandInfo)

    Public Overrides Function ToString() As String
        ToString = GroupName
    End Function

    ''' <summary>
    ''' A command already in the group, compared by CombinedID, keeps its existing key. A new one
    ''' takes the first free key from CommandInGroupKey upward, with the same stop past 100 as
    ''' AddGroupByKey.
    ''' </summary>
    Friend Function AddCommandByKey(ByVal CommandInGroupKey As Integer, ByVal ToolIndex As Integer, ByVal CommandIndex As Short) As Integer
        Dim currKey As Integer = 0
        Dim ItemToAdd As New cCommandInfo
        ItemToAdd.ToolID = ToolIndex
        ItemToAdd.CommandID = CommandIndex
        For i As Integer = 0 To CmdList.Count - 1
            If CmdList.Values(i).CombinedID = ItemToAdd.CombinedID Then
                currKey = CmdList.Keys(i)
                Return currKey
            End If
        Next

        While CmdList.ContainsKey(CommandInGroupKey)
            CommandInGroupKey += 1
            If CommandInGroupKey > 100 Then
                Exit While
            End If
        End While
        CmdList.Add(CommandInGroupKey, ItemToAdd)
        currKey = CommandInGroupKey
        Return currKey
    End Function

End Class


''' <summary>
''' Pairs a tool index with one of its command indexes; CombinedID is the single number the UI uses
''' for it.
''' </summary>
Friend Class cCommandInfo
    Private _ToolID As Integer
    Private _CommandID As Short
    Public Property ToolID As Integer
        Get
            ToolID = _ToolID
        End Get
        Set(ByVal value As Integer)
            _ToolID = value
        End Set
    End Property

    Public Property CommandID As Short
        Get
            CommandID = _CommandID
        End Get
        Set(ByVal value As Short)
            _CommandID = value
        End Set
    End Property

    Public ReadOnly Property CombinedID As Integer
        Get
            CombinedID = CombineCommandID(_ToolID, _CommandID)
        End Get
    End Property
    Public Overrides Function ToString() As String
        ' Tool 3, command 7 gives "T:3C7".
        Return "T:" & _ToolID.ToString & "C" & _CommandID
    End Function
    ''' <summary>
    ''' Tool 3, command 7 gives 307. A negative tool index gives -CommandIndex, which CommandByKey
    ''' reads back as tool 0, command -7 for command 7. The split into tool and command only
    ''' round-trips for command indexes 0 to 99: tool 1, command 105 also gives 205.
    ''' </summary>
    Private Function CombineCommandID(ByVal ToolIndex As Integer, ByVal CommandIndex As Integer) As Integer
        Dim result As Integer = 0
        If ToolIndex < 0 Then
            result = -CommandIndex
        Else
            result = (ToolIndex * 100) + CommandIndex
        End If
        Return result
    End Function

End Class


Module mod_Commands

    ''' <summary>
    ''' Prefix of the internal command name built in GenerateEnvironmentCommands.
    ''' </summary>
    Private Const ADDIN_CMD_NAME = "VALRETIA_TOOLS"
    ''' <summary>
    ''' Base name of the release-notes files searched by GetReleaseNotesHelp.
    ''' </summary>
    Private Const HELP_FILE_NAME = "ReleaseInfo"
    Private Const HELP_URL_BASE = ""
    ''' <summary>
    ''' Fallback icon, relative to the add-in directory, used when no other icon file is found.
    ''' </summary>
    Private Const DEFAULT_ICON = "\Images\Wolke.png"

    ''' <summary>
    ''' Tools keyed by tool index; that key is the tool part of each CombinedID.
    ''' </summary>
    Friend m_AddinTools As SEAddinTools
    Friend m_NLS As VALRETIA.Framework.Text.NLS

    Friend AddinName As String
    Friend m_ReleasenotesHelpFile As String
    Friend m_Environments As cEnvironmentInfos

    ''' <summary>
    ''' Command texts for the environment generated last, indexed like that environment's parallel
    ''' arrays.
    ''' </summary>
    Friend m_CommandText() As String
    Private logger As log4net.ILog

    ''' <summary>
    ''' Replaces the caller's variable with a new collection of the 14 environments listed here.
    ''' Only these environments can receive commands.
    ''' </summary>
    Friend Sub GetMyEnvironments(ByRef myEnvironments As cEnvironmentInfos)
        myEnvironments = New cEnvironmentInfos
        With myEnvironments
            .AddEnvironment("Application", "{26618394-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Part", "{26618396-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync Part", "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower)

            .AddEnvironment("Assembly", "{26618395-09D6-11d1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync Assembly", "{2C3C2A72-3A4A-471d-98B5-E3A8CFA4A2BF}".ToLower)

            .AddEnvironment("SheetMetal", "{26618398-09D6-11D1-BA07-080036230602}".ToLower)
            .AddEnvironment("Sync SheetMetal", "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower)

            .AddEnvironment("Sketch", "{0DDABC90-125E-4cfe-9CB7-DC97FB74CCF4}".ToLower)
            .AddEnvironment("3DSketch", "{07F05BA4-18CD-4B87-8E2F-49864E71B41F}".ToLower)
            .AddEnvironment("Draft", "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower)
            .AddEnvironment("Drawing View Edit", "{8DBC3B5F-02D6-4241-BE96-B12EAF83FAE6}".ToLower)
            .AddEnvironment("2D Model", "{F6031120-7D99-48a7-95FC-EEE8038D7996}".ToLower)

            .AddEnvironment("Edit Block View", "{892A1CDA-12AE-4619-BB69-C5156C929832}".ToLower)
            .AddEnvironment("Edit Block InPlace", "{308A1927-CDCE-4b92-B654-241362608CDE}".ToLower)
        End With
    End Sub

    ''' <summary>
    ''' The order matters: SetupEnvironments reads m_Environments and the loaded tools' Enabled and
    ''' IsLicensed state, so it must follow GetMyEnvironments and LoadPBUSETools.
    ''' </summary>
    Public Sub InitCommands(ByVal CurrentSeVersion As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal SEAddin As SolidEdgeFramework_VALRETIA.ISEAddInEx)
        m_AddinTools = New SEAddinTools(True)
        m_AddinTools.ToolPath = My.Application.Info.DirectoryPath & "\Tools"
        ' Texts are loaded for the culture the tool set reports, from the Languages folder under
        ' the add-in directory.
        m_NLS = New VALRETIA.Framework.Text.NLS("VALRETIAToolsAddin", m_AddinTools.Culture, My.Application.Info.DirectoryPath & "\Languages")
        AddinName = My.Application.Info.Title

        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
        logger.Info("Addin for Solid Edge V" & m_AddinTools.SEVersion & " (" & My.Application.Info.Version.ToString & " )")
        If m_AddinTools.TestMode Then logger.Debug(m_AddinTools.CultureResult)

        logger.Info("Using language: " & m_AddinTools.Culture)
        logger.InfoFormat("Use global Preferences path='{0}' ", m_AddinTools.GlobalPreferencesPath)
        logger.InfoFormat("Saved path: '{0}' ", m_AddinTools.SavedGlobalPreferencesPath)
        logger.InfoFormat("Path exists: {0}, Offline: {1}, since {2} hours(s) ", m_AddinTools.GlobalPathExists, m_AddinTools.GlobalPathIsOffline, m_AddinTools.OfflineHours)

        Dim RC As Integer
        If Not m_AddinTools.GlobalPathExists Then
            MsgBox(m_NLS.GetNLString("VALRETIAToolsAddin.GlobalPrefencesPathNotFound", RC, m_AddinTools.GlobalPreferencesPath), MsgBoxStyle.OkOnly, My.Application.Info.ProductName)
        End If

        ' The offline notice appears only after 24 or more hours offline; shorter outages are only
        ' logged.
        If m_AddinTools.GlobalPathIsOffline AndAlso m_AddinTools.OfflineHours > 23 Then
            MsgBox(m_NLS.GetNLString("VALRETIAToolsAddin.GlobalPrefencesOffline", RC, m_AddinTools.SavedGlobalPreferencesPath, m_AddinTools.OfflineHours), MsgBoxStyle.Information, My.Application.Info.ProductName)
        End If

        GetMyEnvironments(m_Environments)

        Dim Licenses As New VALRETIATools_Licenses
        Licenses.ReadAllLicenses(m_AddinTools.SEVersion)
        logger.Info(Licenses.ToString)

        m_AddinTools.LoadPBUSETools(SEAppl, SEAddin, Licenses, True, m_NLS)


        logger.Info("Help file path: " & m_AddinTools.HelpPath)
        logger.Info("HTML Help URL: " & m_AddinTools.HelpURLBase)
        ' Holds a full path to the release-notes file, or an empty string when none is found.
        m_ReleasenotesHelpFile = GetReleaseNotesHelp(m_AddinTools.HelpPath, m_AddinTools.SetupVersion, m_AddinTools.Culture)

        m_Environments.SetupEnvironments()

    End Sub

    ''' <summary>
    ''' Returns False and leaves every array untouched for an unknown environment ID; the lookup
    ''' ignores case.
    ''' </summary>
    Public Function GenerateEnvironmentCommands(ByVal CurrentEnvironment As String) As Boolean
        Dim result As Boolean = False
        Dim EnvironmentKey As String = CurrentEnvironment
        Dim MaxCommandPosInEnvironment As Integer

        result = m_Environments.ContainsKey(EnvironmentKey)


        Dim CurrentCommandPosInEnvironment As Integer = 0
        If result Then
            Dim statusBarText As String
            Dim i As Integer
            Dim j As Integer
            Dim MacroPath As String
            Dim ToolIndex As Integer
            Dim ToolCommndIndex As Short

            With m_Environments.Item(EnvironmentKey)
                MaxCommandPosInEnvironment = .CommandCount - 1
                ' The module array m_CommandText is rebuilt on every call, so it only holds the environment
                ' generated last. With no commands the upper bound is -1 and each array comes out
                ' empty.
                ReDim m_CommandText(MaxCommandPosInEnvironment)
                ReDim .CommandHelpFiles(MaxCommandPosInEnvironment)
                ReDim .CommandHelpIndexes(MaxCommandPosInEnvironment)

                ReDim .CommandIcons(MaxCommandPosInEnvironment)
                ReDim .CommandStyles(MaxCommandPosInEnvironment)
                ReDim .CommandIds(MaxCommandPosInEnvironment)
                ReDim .SECommandIds(MaxCommandPosInEnvironment)
                ReDim .Buttons(MaxCommandPosInEnvironment)
                ReDim .GroupNames(MaxCommandPosInEnvironment)


                ' Groups are walked in ascending group key and commands in ascending position key.
                ' For example, group 1 with two commands and group 3 with one fill positions 0 and
                ' 1, then 2.
                For i = 0 To .Groups.Count - 1
                    For j = 0 To .Groups.Values(i).CmdList.Count - 1
                        .GroupNames(CurrentCommandPosInEnvironment) = .Groups.Values(i).GroupName
                        .CommandIds(CurrentCommandPosInEnvironment) = .Groups.Values(i).CmdList.Values(j).CombinedID
                        ' Holds the same CombinedID as CommandIds.
                        .SECommandIds(CurrentCommandPosInEnvironment) = .CommandIds(CurrentCommandPosInEnvironment)

                        ToolIndex = .Groups.Values(i).CmdList.Values(j).ToolID
                        ToolCommndIndex = .Groups.Values(i).CmdList.Values(j).CommandID
                        ' The first line is "VALRETIA_TOOLS", the tool short name and the command index
                        ' as two digits: short name "AB" with command 5 gives "VALRETIA_TOOLSAB05". The
                        ' caption follows after a line feed.
                        m_CommandText(CurrentCommandPosInEnvironment) = ADDIN_CMD_NAME & m_AddinTools.Item(ToolIndex).ToolShortName & Format(ToolCommndIndex, "00") & vbLf & m_AddinTools.Item(ToolIndex).Commands(ToolCommndIndex)

                        statusBarText = m_AddinTools.Item(ToolIndex).StatusBarTexts(ToolCommndIndex)
                        MacroPath = ""
                        ' A status text containing a line feed is appended whole, so its lines
                        ' become further lines of the command text, and the directory named on its
                        ' third line is used for the icon search. Otherwise the status text and
                        ' the tooltip are appended as two lines.
                        If statusBarText.Contains(vbLf) Then
                            m_CommandText(CurrentCommandPosInEnvironment) &= vbLf & statusBarText
                            MacroPath = GetExternalProgramPath(statusBarText)
                        Else
                            m_CommandText(CurrentCommandPosInEnvironment) &= vbLf & statusBarText
                            m_CommandText(CurrentCommandPosInEnvironment) &= vbLf & m_AddinTools.Item(ToolIndex).ToolTipTexts(ToolCommndIndex)
                        End If

                        ' The icon is looked up in the add-in Images folder, then in the macro
                        ' directory, then the default icon is used.
                        .CommandIcons(CurrentCommandPosInEnvironment) = GetIconPath(m_AddinTools.Item(ToolIndex).Icons(ToolCommndIndex), MacroPath)
                        .CommandStyles(CurrentCommandPosInEnvironment) = m_AddinTools.Item(ToolIndex).CommandStyles(ToolCommndIndex)


                        ' The help file is per tool; the help context is per command.
                        .CommandHelpFiles(CurrentCommandPosInEnvironment) = m_AddinTools.Item(ToolIndex).ToolHelpFile
                        .CommandHelpIndexes(CurrentCommandPosInEnvironment) = m_AddinTools.Item(ToolIndex).HelpContexts(ToolCommndIndex)

                        CurrentCommandPosInEnvironment += 1
                    Next
                Next

            End With
        End If
        Return result

    End Function

    ''' <summary>
    ''' Only tools that were initialised are terminated. Any exception is swallowed, so one failing
    ''' tool does not stop the rest.
    ''' </summary>
    Public Sub TerminateCommands()
        Dim bResult As Boolean
        For i As Integer = 0 To m_AddinTools.Count - 1
            If m_AddinTools.Values(i).IsInitalised Then
                Try
                    If m_AddinTools.TestMode Then logger.Debug("Terminate Tool: " & m_AddinTools.Values(i).ToolName)
                    bResult = m_AddinTools.Values(i).Tool.TerminateTool
                    If m_AddinTools.TestMode Then logger.Debug("Terminated tool finished: " & m_AddinTools.Values(i).ToolName)
                Catch ex As Exception

                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Nothing happens for an unknown tool index. The Try covers only the debug log, whose cast of
    ''' ActiveDoc to a document can fail; exceptions from StartCommand reach the caller.
    ''' </summary>
    Public Sub CallToolCommand(ByRef ToolCommandID As Integer, ByRef ActiveDoc As Object)
        Dim ToolIndex As Integer
        Dim ToolCommndIndex As Short
        CommandByKey(ToolCommandID, ToolIndex, ToolCommndIndex)
        If m_AddinTools.ContainsKey(ToolIndex) Then
            Try
                If m_AddinTools.TestMode Then logger.Debug("Start Tool " & ToolIndex.ToString & " command " & ToolCommndIndex.ToString & " for " & CType(ActiveDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument).Name)

            Catch ex As Exception
                logger.ErrorFormat("Error start tool {0} command {1}", ToolIndex, ToolCommndIndex)

            End Try
            m_AddinTools.Item(ToolIndex).Tool.StartCommand(ToolCommndIndex, ActiveDoc)

        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when the tool index is unknown.
    ''' </summary>
    Public Function UpdateToolCommand(ByRef ToolCommandID As Integer) As Integer
        Dim ToolIndex As Integer
        Dim ToolCommndIndex As Short
        Dim result As Integer
        CommandByKey(ToolCommandID, ToolIndex, ToolCommndIndex)
        If m_AddinTools.ContainsKey(ToolIndex) Then
            result = m_AddinTools.Item(ToolIndex).Tool.GetUpdatedUICommand(ToolCommndIndex)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Asks the tool for its current texts and reports only those that differ from the cached ones
    ''' as "key=value" lines, then updates the cache so the next call reports only newer changes. A
    ''' changed caption alone yields "caption=&lt;new caption&gt;". An empty image name is ignored.
    ''' The result is empty when the tool is unknown or GetCurrentToolTexts returns False.
    ''' </summary>
    Friend Function GetCommandUpdateText(ByVal ToolCommandID) As String

#Region "Init"
        Dim sResult As New StringBuilder
        Dim CurrCaption As String = ""
        Dim ToolIndex As Integer
        Dim ToolCommndIndex As Short
        Dim CurrDescription As String = ""
        Dim CurrTooltip As String = ""
        Dim CurrImageFile As String = ""
#End Region

        CommandByKey(ToolCommandID, ToolIndex, ToolCommndIndex)
        If m_AddinTools.ContainsKey(ToolIndex) AndAlso m_AddinTools.Item(ToolIndex).GetCurrentToolTexts(ToolCommndIndex, CurrCaption, CurrTooltip, CurrDescription, CurrImageFile) Then
            If CurrCaption <> m_AddinTools.Item(ToolIndex).Commands(ToolCommndIndex) Then
                sResult.AppendFormat("caption={0}", CurrCaption)
                m_AddinTools.Item(ToolIndex).Commands(ToolCommndIndex) = CurrCaption
            End If
            If CurrTooltip <> m_AddinTools.Item(ToolIndex).ToolTipTexts(ToolCommndIndex) Then
                If sResult.Length > 0 Then sResult.Append(vbNewLine)
                sResult.AppendFormat("tooltip={0}", CurrTooltip)
                m_AddinTools.Item(ToolIndex).ToolTipTexts(ToolCommndIndex) = CurrTooltip
            End If
            If CurrDescription <> m_AddinTools.Item(ToolIndex).StatusBarTexts(ToolCommndIndex) Then
                If sResult.Length > 0 Then sResult.Append(vbNewLine)
                sResult.AppendFormat("description={0}", CurrDescription)
                m_AddinTools.Item(ToolIndex).StatusBarTexts(ToolCommndIndex) = CurrDescription
            End If
            If CurrImageFile <> "" And CurrImageFile <> m_AddinTools.Item(ToolIndex).Icons(ToolCommndIndex) Then
                If sResult.Length > 0 Then sResult.Append(vbNewLine)
                ' The reported image is a resolved path, but the cache keeps the bare name so
                ' later comparisons with the tool's value still match.
                sResult.AppendFormat("imagefile={0}", GetIconPath(CurrImageFile, ""))
                m_AddinTools.Item(ToolIndex).Icons(ToolCommndIndex) = CurrImageFile
            End If
        End If
        Return sResult.ToString

    End Function


    ''' <summary>
    ''' Culture "de-DE" becomes "de". For version 10.2 this tries ReleaseInfo10.2_de.chm, then
    ''' ReleaseInfo10.2.chm, then ReleaseInfo10.0.chm, and returns the full path of the first file
    ''' that exists. It returns an empty string if the folder or all three files are missing.
    ''' </summary>
    Friend Function GetReleaseNotesHelp(ByVal HelpPath As String, ByVal ToolsSetupVersion As Version, ByVal CultureName As String) As String
        Dim sHelpFile As String = ""
        Dim sResult As String = ""
        If CultureName.Contains("-") Then
            CultureName = CultureName.Substring(0, CultureName.IndexOf("-"c))
        End If
        If IO.Directory.Exists(HelpPath) Then

            ' search for help files like ReleaseInfo10.0_de.chm
            ' check for Major Release
            sHelpFile = HELP_FILE_NAME & ToolsSetupVersion.Major & "." & ToolsSetupVersion.Minor & "_" & CultureName & ".chm"
            If IO.File.Exists(IO.Path.Combine(HelpPath, sHelpFile)) Then
                sResult = sHelpFile
            Else
                ' search for help files like ReleaseInfo10.0.chm
                sHelpFile = HELP_FILE_NAME & ToolsSetupVersion.Major & "." & ToolsSetupVersion.Minor & ".chm"
                If IO.File.Exists(IO.Path.Combine(HelpPath, sHelpFile)) Then
                    sResult = sHelpFile
                Else
                    ' search for help files like ReleaseInfo10.0.chm
                    sHelpFile = HELP_FILE_NAME & ToolsSetupVersion.Major & ".0" & ".chm"
                    If IO.File.Exists(IO.Path.Combine(HelpPath, sHelpFile)) Then
                        sResult = sHelpFile
                    End If
                End If
            End If

            If sResult <> "" Then
                Return IO.Path.Combine(HelpPath, sResult)
            End If
        End If
        Return ""

    End Function

    ''' <summary>
    ''' The keyword filter "function" plus the help context, such as "function12", is used only when
    ''' the tool has more than one help context; otherwise the tool's short name is the only filter.
    ''' Unknown tools give an empty string.
    ''' </summary>
    Friend Function GetHelpURL(ByVal ToolCommandID As Integer) As String
        Dim ToolIndex As Integer
        Dim ToolCommndIndex As Short
        CommandByKey(ToolCommandID, ToolIndex, ToolCommndIndex)
        If m_AddinTools.ContainsKey(ToolIndex) Then
            Dim sFilterFileOnly As String = m_AddinTools.Item(ToolIndex).ToolShortName
            Dim sFilterKeyWord As String = ""
            If m_AddinTools.Item(ToolIndex).HelpContexts.Count > 1 Then
                sFilterKeyWord = "function" & m_AddinTools.Item(ToolIndex).HelpContexts(ToolCommndIndex).ToString
            End If
            Return m_AddinTools.GetCommandHelpURL(sFilterFileOnly, sFilterKeyWord)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Inverse of CombineCommandID: 307 gives tool 3 and command 7.
    ''' </summary>
    Private Sub CommandByKey(ByVal Key As Integer, ByRef ToolIndex As Integer, ByRef ToolCommandIndex As Short)
        ToolIndex = Key \ 100
        ToolCommandIndex = CShort(Key Mod 100)
    End Sub

    Private Function GetIconPath(ByVal IconName As String, ByVal MacroPath As String) As String
        Dim AddInPath As String = My.Application.Info.DirectoryPath
        Dim MyIconName As String = AddInPath & "\Images\" & IconName
        If Not My.Computer.FileSystem.FileExists(MyIconName) Then
            ' With an empty MacroPath, Path.Combine returns IconName unchanged, so this checks the
            ' name as given.
            MyIconName = IO.Path.Combine(MacroPath, IconName)
            If Not My.Computer.FileSystem.FileExists(MyIconName) Then
                MyIconName = AddInPath & DEFAULT_ICON
            End If
        End If
        GetIconPath = MyIconName
    End Function

    ''' <summary>
    ''' The third line of the status text is taken as a file path. "desc", "tip",
    ''' "D:\Scripts\run.exe" yields "D:\Scripts" if that folder exists; otherwise, or with fewer
    ''' than three lines, the result is an empty string.
    ''' </summary>
    Private Function GetExternalProgramPath(ByVal StatusBarText As String) As String
        Dim allPaths() As String = StatusBarText.Split(vbLf)
        If allPaths.Count >= 3 Then
            Dim sResult As String = IO.Path.GetDirectoryName(allPaths(2))
            If IO.Directory.Exists(sResult) Then
                Return sResult
            Else
                Return ""
            End If
        End If
        Return ""
    End Function
End Module

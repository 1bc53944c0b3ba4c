' Shared helpers for the tool: fixed identity constants, setup of the per-user options store,
' version parsing of the host application, location of the language files, and release of COM
' references. VALRETIATool calls InitToolOptions, GetSEMPVersion and GetLanguageSource while it
' initializes. VALRETIAToolInfo reads the constants and also calls GetLanguageSource. ToolCommands
' calls ReleaseCOM when it ends its command.
Imports System.Runtime.InteropServices
Imports VALRETIA.Framework.Config
Imports VALRETIA.Framework.Text
Imports SolidEdgeFramework_VALRETIA

Module ToolBase

    Public Const MY_SE_VERSION As Int32 = 109
    Public Const MY_SE_VERSION_STR As String = "109"
    Public Const MY_TOOL_INDEX As Int32 = 1 ' counting from 1 ... not from 0
    Public Const MY_SHORT_NAME As String = "DimEd"
    Public Const MY_NAME As String = "Dimension Editor"
    Public Const MY_DESC As String = "Easy change of special dimension display"
    Public Const MY_TOOL_UID As String = "{E4BCB700-2476-40d2-8B57-9B8AB3C25F4E}"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"
    Public Const LOG_FILE_NAME As String = "DimEd.log"
    Public Const MY_TOOL_COMMAND_COUNT As Int32 = 1
    Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Version 109\Tools"
    ''' <summary>
    ''' Relative folder that is joined under the current user's roaming ApplicationData folder to
    ''' hold the private options file.
    ''' </summary>
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

    ''' <summary>
    ''' Called from VALRETIATool.InitializeToolEx right after the ProgramOptions object is built
    ''' with MY_SHORT_NAME.
    ''' </summary>
    Public Sub InitToolOptions(ByVal Opt As ProgramOptions)
        Dim PrivateOptLocation As String

        ' The private options type is set to a per-user file before the branch below runs, so
        ' PrivatePath becomes the ApplicationData folder.
        If True Then
            Opt.PrivateOptType = ProgramOptions.OptTypePrivate.FILE_USER
        End If
        If Opt.PrivateOptType = ProgramOptions.OptTypePrivate.REG_USER Then
            Opt.PrivatePath = PRIVATE_REG_SUB_PATH
            PrivateOptLocation = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), PRIVATE_CONFIG_FILE_SUB_PATH)
        Else
            Opt.PrivatePath = System.IO.Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), PRIVATE_CONFIG_FILE_SUB_PATH)
            PrivateOptLocation = Opt.PrivatePath
        End If

        ' ToolPrivateProperties is registered before InitializePrivate, so the file load and the
        ' later GetPrivateOptionByType(GetType(ToolPrivateProperties)) lookups in ToolCommands can
        ' find it.
        Opt.AddPrivateOption(New ToolPrivateProperties)

        If Not Opt.InitializePrivate Then ' problem with existing private options file: delete it and try again
            System.IO.File.Delete(Opt.PrivateFileName)
            Opt.InitializePrivate()
            ' ReadUserChanges runs only on this retry path, after the old file has been deleted
            ' and the options initialized again.
            Opt.ReadUserChanges()
        End If
    End Sub

    Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Int32
        Dim seVersion As String
        Dim s() As String
        Dim SEMPVersion As Int32
        Dim parseError As Exception

        seVersion = Appl.Version
        s = seVersion.Split(New Char() {"."c})
        If s.Length >= 3 Then
            Try
                SEMPVersion = CInt(s(2))
            Catch ex As Exception
                parseError = ex
                SEMPVersion = -1
            End Try
        Else
            SEMPVersion = -1
        End If
        Return SEMPVersion
    End Function

    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim s As String = ""
        Dim main As System.IO.DirectoryInfo

        main = New System.IO.DirectoryInfo(Startpath)
        Dim languagePath As String
        ' The folder name is compared case-insensitively. For example, "D:\Addin\Tools" gives
        ' "D:\Addin\Languages", while "D:\Addin\Bin" gives "D:\Addin\Bin\Languages".
        If main.Name.ToLower = "tools" Then
            languagePath = main.Parent.FullName ' evtl. bei VS anders --> oberstes Verzeichnis
        Else
            languagePath = main.FullName
        End If
        languagePath = languagePath & "\Languages" ' evtl. bei VS anders
        s = languagePath

        main = Nothing
        Return s
    End Function

    ''' <summary>
    ''' A relative key path with no hive, for example "VALRETIA\SE Tools\Version 109\Tools\DimEd" when
    ''' MY_SE_VERSION is 109.
    ''' </summary>
    Friend Function RegistryPath() As String

        RegistryPath = "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\DimEd"

    End Function

    ''' <summary>
    ''' Calls Marshal.ReleaseComObject only for COM wrappers. Nothing and ordinary .NET objects pass
    ''' through without effect.
    ''' </summary>
    Friend Sub ReleaseCOM(ByVal this As Object)

        If Not this Is Nothing Then
            If Marshal.IsComObject(this) Then Marshal.ReleaseComObject(this)
            this = Nothing
        End If

    End Sub
End Module

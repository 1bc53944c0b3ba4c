Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Module ToolBase
    ' je ein Modul ToolBase.bas und ToolBase.vb !

    'globale Konstanten: 
    Public Const MY_SE_VERSION As Integer = 110
    ''' <summary>
    ''' Must match MY_SE_VERSION, so that RegistryPath lies under UREG_TOOLS_BASE.
    ''' </summary>
    Private Const ADDIN_SE_VERSION As String = "110"
    Public Const MY_TOOL_INDEX As Integer = 9
    Public Const MY_SHORT_NAME As String = "RndTan"
    Public Const MY_NAME As String = "Intersection Point 2D"
    Public Const MY_DESC As String = "Generate reference lines to the intersection point of two lines (dimensioning of rounded edges)"
    Public Const MY_TOOL_UID As String = "{98979CD7-E5FB-4cb8-BB4E-5934A13C2350}"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    Friend Const UREG_TOOLS_BASE As String = "VALRETIA\SE Tools\Version " & ADDIN_SE_VERSION & "\Tools"
    Friend Const UREGV_TOOL_UNLOCK As String = "Unlocked"

    Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

    ' für STATUS BAR Nachricht in SE:
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        ' Status bar failures are ignored so they never break the command.
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception
        End Try
    End Sub

    ' Bestimmen der Language Ressource embedded in Tool - Project:
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim sLanguageSourcePath As String = ""
        Dim toolbasedir As IO.DirectoryInfo
        toolbasedir = New IO.DirectoryInfo(Startpath)          ' bin\....path
        ' AddInDLLDir MUSS wohl der "Tools" Unterordner sein:
        ' jetzt müssen wir für DEBUG mit em Nicht BIN Pfad arbeiten, bei RELEASE der BUILDPath
        Dim LanguageSourcePath As String
        ' A start folder named "tools" (in any case) has Languages beside it. Any other folder has
        ' Languages inside it. For example ...\Tools gives ...\Languages, and ...\bin gives
        ' ...\bin\Languages.
        If toolbasedir.Name.ToLower = "tools" Then
            LanguageSourcePath = toolbasedir.Parent.FullName
        Else
            LanguageSourcePath = toolbasedir.FullName
        End If
        LanguageSourcePath = LanguageSourcePath & "\Languages"
        sLanguageSourcePath = LanguageSourcePath
        toolbasedir = Nothing

        Return sLanguageSourcePath
    End Function

    'Pfad in Registry, immer gleich!
    Friend Function RegistryPath() As String
        ' Built from the integer constant, which gives "Version 110", the same text as
        ' UREG_TOOLS_BASE.
        Return "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\" & MY_SHORT_NAME
    End Function

    ''' <summary>
    ''' Nothing is skipped, so callers may pass fields that were never set.
    ''' </summary>
    Friend Sub ReleaseCOM(ByVal this As Object)
        If Not this Is Nothing AndAlso IsComObject(this) Then
            ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

End Module

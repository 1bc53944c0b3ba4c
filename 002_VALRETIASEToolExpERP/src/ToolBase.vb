Imports SolidEdgeFramework_VALRETIA
Imports System.Runtime.InteropServices

' This file contains some functions useful for all commands

Module ToolBase

    'These constants are the major factors one needs to change when transferring to a new version
    Public Const MY_SE_VERSION As Int32 = 110
    Public Const MY_SE_VERSION_STR As String = "110"

    Public Const MY_TOOL_INDEX As Integer = 12 ' don't change - used for language number

    Public Const MY_SHORT_NAME As String = "ExpERP"
    Public Const MY_NAME As String = "Export ERP"
    Public Const MY_DESC As String = "Exports metadata to files for ERP import"

    Public Const MY_TOOL_UID As String = "{74DE1C5B-B42A-4EB0-81FE-496BB8003600}"

    ' Global Categories of the Toolset (prefs, ...), private -> only this toolset himself uses it
    Friend Const GLOBAL_PREF_CLASS_CAT As String = "VALRETIAToolGlobalPreferences"

    Public Enum CommandId As Integer
        ''' <summary>
        ''' MY_TOOL_COMMAND_COUNT gives the number of commands and has to grow with this enum.
        ''' </summary>
        ExpToFiles = 0
    End Enum

    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "en-US"

    Public Const MY_TOOL_COMMAND_COUNT As Integer = 1        '  Gives the number of Commands in the Toolset
    Public Const MY_TOOL_NEEDS_GLOBAL_PREFS As Boolean = True

    ' Registry Path needed
    Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Version " & MY_SE_VERSION_STR & "\Tools"
    'Configfiles are nested (better readable) one level down
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

    ' A "Dummy logging" class for Loggin Compatibility Base need for all other classes (has no funtionaliy)
    Friend Class DummyLogging
        Friend LoggingModule As String ' <- not needed at the moment

        Friend Sub IndentLog()
        End Sub

        Friend Sub UnindentLog()
        End Sub

        Friend Sub WriteLog(msg As String)
        End Sub

        Friend Sub WriteLog(m As String, l As Integer, msg As String)
        End Sub

        Friend Sub WriteLog(l As Integer, msg As String)
        End Sub

    End Class

    ' static Logging function (does nothing - just to be able to change a toolset to a framework version)
    Friend g_logging As New DummyLogging

    'Returns the third part of the Solid Edge version string, -1 if it is not available
    Friend Function GetSEMPVersion(Appl As SolidEdgeFramework_VALRETIA.Application) As Integer
        Dim SEFullVersionInfo() As String = Appl.Version.Split(CChar("."))
        Dim iSEMPVersion As Integer
        If SEFullVersionInfo.Length >= 3 Then
            Try
                iSEMPVersion = CInt(SEFullVersionInfo(2))
            Catch ex As Exception
                iSEMPVersion = -1
            End Try
        Else
            Return -1
        End If

        Return iSEMPVersion

    End Function

    ''' <summary>
    ''' Write errors are ignored, so callers can clear the status bar during teardown without a
    ''' Try.
    ''' </summary>
    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, _
                                       text As String)
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception

        End Try

    End Sub

    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String

        Dim text As String = ""
        Try
            ' Stays empty when the status bar cannot be read.
            text = SEAppl.StatusBar
        Catch ex As Exception

        End Try

        Return text

    End Function

    ''' <summary>
    ''' Gives the path for language files
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetLanguageSource(Startpath As String) As String
        Dim languagefolder As String = ""

        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Startpath)

        'We walk up one folder, if we are running in a "tools" folder, assuming that 
        'the languages folder is always ONE LEVEL UP from the DLL folder
        If di.Name.ToLower = "tools" Then
            languagefolder = di.Parent.FullName & "\Languages"
        Else
            languagefolder = di.FullName & "\Languages"
        End If

        di = Nothing

        Return languagefolder

    End Function

    ''' <summary>
    ''' This gives you the registry path of the tool as string. It is hardcoded...
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function RegistryPath() As String
        ' Follows MY_SE_VERSION, giving "VALRETIA\SE Tools\Version 110\Tools\ExpERP"; unlike
        ' PRIVATE_REG_SUB_PATH it has no "Software\" prefix.
        Return "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\ExpERP"

    End Function

    ''' <summary>
    ''' Gives the Solid Edge Type of an Object returned from Solid Edge, just a small helper function
    ''' </summary>
    ''' <param name="SEObject"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
        Dim SEObjectType As Integer

        Try
            ' Reads the "Type" property by late binding; an object without it, or with a value
            ' not convertible to Integer, gives 0.
            SEObjectType = CInt(SEObject.GetType().InvokeMember("Type", System.Reflection.BindingFlags.GetProperty, Nothing, SEObject, Nothing))
        Catch ex As Exception
            SEObjectType = 0
        End Try

        Return SEObjectType
    End Function

    Friend Sub ReleaseCOM(ByVal this As Object)
        If Not this Is Nothing Then
            ' Drops the wrapper's reference count by one; the caller must not use the object
            ' afterwards.
            If Marshal.IsComObject(this) Then Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

End Module

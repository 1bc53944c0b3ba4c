Class VALRETIANetwork
    Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer
    ''' <summary>
    ''' Check if pathIn is on a network volume or UNC path
    ''' </summary>
    ''' <param name="pathIn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsNetworkPath(ByVal pathIn As String) As Boolean
        ' Null pathIn throws here. A non-UNC path must start with a drive letter, or DriveInfo
        ' rejects it.
        If pathIn.StartsWith("\\") Then
            Return True
        Else
            Dim dInfo As New System.IO.DriveInfo(pathIn)
            Return dInfo.DriveType = IO.DriveType.Network
        End If
    End Function
    ''' <summary>
    ''' If a path on a mapped network drive is submitted, the function will return a UNC path
    ''' </summary>
    ''' <param name="pathIn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetUNCPath(ByVal pathIn As String) As String
        Dim dirInfo As New System.IO.DirectoryInfo(pathIn)
        Dim root As String = dirInfo.Root.FullName
        'Remove the backslash at end
        Dim tmpStr As String = root.TrimEnd("\")
        If tmpStr.StartsWith("\\") = False Then
            'This is a mapped drive
            Dim dInfo As New System.IO.DriveInfo(pathIn)
            If dInfo.DriveType = IO.DriveType.Network Then
                'Get UNC path for that drive
                Dim tmpUNCPath As String = Space(160)
                ' dInfo.Name is like "Z:\"; the API takes the device name without the trailing
                ' backslash.
                Dim strDriveCut As String = dInfo.Name.Substring(0, 2)
                Dim lengthUNCPath As Integer = tmpUNCPath.Length
                ' Zero means success. On any other result tmpStr stays the drive root without its
                ' backslash, and that root is used for recombining.
                If WNetGetConnection(strDriveCut, tmpUNCPath, lengthUNCPath) = 0 Then
                    tmpStr = tmpUNCPath.Trim
                    'extract last character
                    tmpStr = tmpStr.Remove(tmpStr.Length - 1, 1)
                End If
                'Try to re-create fullname from UNC drive: we simply replace the original drive letter
                Return Recombine(tmpStr, dirInfo)
            Else
                Return pathIn
            End If
        Else
            Return pathIn
        End If
    End Function
    Private Shared Function Recombine(ByVal root As String, ByVal d As System.IO.DirectoryInfo) As String
        Dim stStack As New Stack
        ' Names are pushed from the leaf upward, so popping them rebuilds the path root-first. For
        ' example, "Z:\a\b" pushes "b" and then "a", which gives the share root followed by "a"
        ' and then "b".
        While d.Parent IsNot Nothing
            stStack.Push(d.Name)
            d = d.Parent
        End While
        While stStack.Count > 0
            Try
                ' A part that makes Combine throw is skipped, and the remaining parts are still
                ' appended.
                root = System.IO.Path.Combine(root, stStack.Pop)
            Catch ex As Exception

            End Try

        End While
        Return root
    End Function
End Class
Public Class InternetHelper
    Const VALRETIA_URL_PBUTOOLS = "https://updates.toolvendor.example/tools/SETOOLS{0}.txt"
    ''' <summary>
    ''' Download version file from the vendor into temp directory. Remember to delete it later
    ''' </summary>
    ''' <param name="Major"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetVersionFile(ByVal Major As Integer) As String
        ' A major version of 0 or less never downloads, so the caller reports "?".
        If Major > 0 Then
            'Target URL for major version
            Dim tmpUrl As String = String.Format(VALRETIA_URL_PBUTOOLS, Major)
            'Target temp file
            Dim tmpVersFile As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\valretiaVers.txt"
            If My.Computer.FileSystem.FileExists(tmpVersFile) Then My.Computer.FileSystem.DeleteFile(tmpVersFile)
            Try
                ' The overwrite argument is False, so the delete on the line above must run first.
                ' The 500 ms timeout keeps a missing connection from stalling the caller, and any
                ' download error returns "".
                My.Computer.Network.DownloadFile(tmpUrl, tmpVersFile, "", "", False, 500, False)
            Catch ex As Exception
                Return ""
            End Try
            If My.Computer.FileSystem.FileExists(tmpVersFile) Then
                Return tmpVersFile
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function
    Friend Shared Function NewVersionAvailable(ByVal ThisVersion As Version, ByRef VersionString As String) As Boolean
        'Download current version number
        Dim VersionFileName As String = GetVersionFile(ThisVersion.Major)
        'Default to false
        NewVersionAvailable = False
        ' The empty string means no newer version was found; "?" below means the check could not
        ' be completed.
        VersionString = ""
        If String.IsNullOrEmpty(VersionFileName) = False Then
            'Get line with version number
            Dim VersionLines() As String = IO.File.ReadAllLines(VersionFileName)
            Dim VersionNumberLine As String() = Nothing
            ' Only the last line that does not start with ";" counts. Earlier lines are
            ' overwritten, so the version line must come last in the file.
            For Each line As String In VersionLines
                'Check if we have comment line that needs to be ignored
                If line.StartsWith(";") Then Continue For
                'Check if we have version line
                VersionNumberLine = line.Split(":")
            Next
            If Not VersionNumberLine Is Nothing AndAlso (VersionNumberLine(0).ToLower = "version" And VersionNumberLine.Count > 1) Then
                'Check version
                Dim tmpVers As Version = Nothing
                Version.TryParse(VersionNumberLine(1), tmpVers)
                If Not tmpVers Is Nothing Then
                    If ThisVersion.CompareTo(tmpVers) < 0 Then
                        VersionString = tmpVers.ToString
                        NewVersionAvailable = True
                    End If
                End If
            Else
                'Another file / unable to find version line.
                VersionString = "?"
            End If
            'Remove version file
            System.IO.File.Delete(VersionFileName)
        Else
            'No version file found. Could not connect
            VersionString = "?"
        End If

    End Function

End Class

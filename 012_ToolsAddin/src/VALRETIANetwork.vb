''' <summary>
''' Tells whether a path is on a network share and turns mapped-drive paths into UNC form.
''' GetUNCPath returns UNC-rooted paths and non-network drive paths unchanged. For a mapped drive it
''' asks WNetGetConnection in mpr.dll for the remote name of the drive letter, then Recombine
''' rebuilds the full path under that share.
''' </summary>
Friend Class VALRETIANetwork
    Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer

    Shared Function IsNetworkPath(ByVal pathIn As String) As Boolean
        ' Simple start for network path
        If pathIn.StartsWith("\\") Then
            Return True
        End If
        Dim curDrive As New System.IO.DriveInfo(pathIn)
        Return curDrive.DriveType = IO.DriveType.Network
    End Function

    Shared Function GetUNCPath(ByVal pathIn As String) As String
        Dim curdir As New System.IO.DirectoryInfo(pathIn)
        Dim root As String = curdir.Root.FullName
        root = root.TrimEnd("\"c)
        If root.StartsWith("\\") Then
            Return pathIn
        End If
        Dim curDrive As New System.IO.DriveInfo(pathIn)

        If curDrive.DriveType = IO.DriveType.Network Then
            ' This is a fixed 160-character buffer, and lngSize passes its capacity to the API.
            Dim RemoteName As String = Space(160)

            ' The drive letter and colon, e.g. "Z:" from "Z:\".
            Dim drive As String = curDrive.Name.Substring(0, 2)
            Dim lngSize As Integer = RemoteName.Length

            ' A zero return means success; otherwise root stays the trimmed drive root, e.g. "Z:".
            If WNetGetConnection(drive, RemoteName, lngSize) = 0 Then
                root = RemoteName.Trim
                ' Drops the last character left after the space padding is trimmed.
                root = root.Remove(root.Length - 1, 1)
            End If
            ' For example, "Z:\a\b" with remote name "\\srv\share" gives "\\srv\share\a\b".
            Return Recombine(root, curdir)
        Else
            Return pathIn
        End If
    End Function

    Private Shared Function Recombine(ByVal root As String, ByVal d As IO.DirectoryInfo) As String
        ' Climbing from the leaf pushes child names first, so popping yields them root-first.
        Dim folders As New Stack
        Do Until d.Parent Is Nothing
            folders.Push(d.Name)
            d = d.Parent
        Loop
        Do While folders.Count > 0
            ' If a combine fails, that folder is left out of the result.
            Try
                root = IO.Path.Combine(root, CStr(folders.Pop))
            Catch ex As System.Exception
            End Try
        Loop
        Return root
    End Function

End Class

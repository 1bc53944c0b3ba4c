Imports VALRETIA.Framework
Friend Class InternetHelper
    ''' <summary>
    ''' {0} takes the major version, e.g. 110 gives SETOOLS110.txt.
    ''' </summary>
    Private Const VALRETIA_URL_PBUTOOLS As String = "https://updates.example/tools/SETOOLS{0}.txt"

    ''' <summary>
    ''' Returns True only when the network is up and the download left a file. The file's content is
    ''' never checked.
    ''' </summary>
    Friend Shared Function URLExists(ByVal HelpURL As String) As Boolean

        If My.Computer.Network.IsAvailable Then
            ' Unseres Wissens nach sendet "DownloadFile" einen GET Request analog zum Browser
            ' Problem: Sind webezt Server nicht erreichbar liefert DownloadFile eine Timeout Exception 
            Dim tempfile As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\testhelp.tmp"
            Try
                If My.Computer.FileSystem.FileExists(tempfile) Then
                    IO.File.Delete(tempfile)
                End If
            Catch ex As Exception
                ' An empty path marks that an old file could not be removed, so a stale file
                ' cannot count as success.
                tempfile = ""
            End Try
            If tempfile <> "" Then
                Try
                    My.Computer.Network.DownloadFile(HelpURL, tempfile)
                Catch ex As Exception
                End Try
                ' es existieren eventuell eine ganze Reihe von Exceptions.
                ' ruft sich ein Nutzer beilspielsweise über ein Webportal auf dann
                ' existiert die temp. datei aber nichts hindert einen feindlich gesinnten Nutzer
                ' Falschmeldungen zu senden oder ein WebPortal wie es in Hotels auftritt um User anzumelden.
                ' Hier werden die datei zurückkommen aber ganz was anderes sein och in Text

                If IO.File.Exists(tempfile) Then
                    Return True
                End If
            Else
                Return False
            End If

        End If
        Return False

    End Function

    ''' <summary>
    ''' Returns the local file path, or "" when offline, when Major is zero or less, or when the
    ''' download fails.
    ''' </summary>
    Private Shared Function GetVersionFile(ByVal Major As Integer) As String
        If My.Computer.Network.IsAvailable AndAlso Major > 0 Then
            Dim VersionFileURL As String = String.Format(VALRETIA_URL_PBUTOOLS, Major)
            Dim tempfile As String = My.Computer.FileSystem.SpecialDirectories.Temp & "\valretiaVers.txt"
            Try
                If My.Computer.FileSystem.FileExists(tempfile) Then
                    IO.File.Delete(tempfile)
                End If
            Catch ex As Exception
            End Try
            Try
                My.Computer.Network.DownloadFile(VersionFileURL, tempfile)
            Catch ex As Exception
                Return ""
            End Try
            If My.Computer.FileSystem.FileExists(tempfile) Then
                Return tempfile
            End If
        End If
        Return ""
    End Function

    Friend Shared Function NewVersionAvailable(ByVal ThisVersion As Version, ByRef VersionString As String) As Boolean
        Dim tempfile As String = InternetHelper.GetVersionFile(ThisVersion.Major)
        NewVersionAvailable = False
        VersionString = ""
        If Not String.IsNullOrEmpty(tempfile) Then
            Dim TextLines() As String = IO.File.ReadAllLines(tempfile)
            ' TextLines is a collection of strings 
            ' Each string should contain a pair of key:value
            ' ignore and comment lines must start with a semicolon ";"
            ' check the given file for keys "version"
            ' so far the content of the file should look like
            ' ;some comment lines
            ' version:110.0.0.5

            Dim vparts() As String = Nothing
            ' Only the last non-comment line is used, because earlier lines are overwritten. A
            ' trailing blank line yields {""} and fails the key check.
            For Each line In TextLines
                If line.StartsWith(";") Then Continue For
                vparts = line.Split(":"c)
            Next
            ' with the small datafile here the vparts should contain to string
            ' vparts(0) is "version"
            ' vparts(1) is "110.0.0.5"
            If vparts IsNot Nothing AndAlso (vparts(0).ToLower = "version" And vparts.Count > 1) Then
                Dim version As System.Version = Nothing
                ' On a malformed number version stays Nothing, so the result is False and
                ' VersionString stays empty.
                System.Version.TryParse(vparts(1), version)
                If version IsNot Nothing Then
                    ' This is set whenever parsing succeeds, even if the version is not newer.
                    VersionString = version.ToString
                    If ThisVersion.CompareTo(version) < 0 Then
                        NewVersionAvailable = True
                    End If
                End If
            End If
            IO.File.Delete(tempfile)

        End If

    End Function


End Class

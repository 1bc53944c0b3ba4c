Imports System.Diagnostics
Imports System.IO
Imports Microsoft.Win32
Imports Xunit

''' <summary>
''' The licence utility run from the deployed folder with its arguments, as a user runs it. No valid
''' licence exists; the jobs tested are those that run without one.
''' </summary>
Public Class LicenseToolTests
    ''' <summary>
    ''' The deployed tools folder: four levels up from the test assembly, then bin/SETools.
    ''' </summary>
    Private Shared ReadOnly DeployDir As String =
        Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(LicenseToolTests).Assembly.Location), "..", "..", "..", "..", "bin", "SETools"))

    Private Shared Function Run(ByVal ParamArray args() As String) As String
        ' The utility is run under mono. Each argument is wrapped in double quotes so that paths
        ' with spaces stay one argument; quotes inside an argument are not escaped.
        Dim psi As New ProcessStartInfo("mono", "LicenseCommandVB.exe " & String.Join(" ", args.Select(Function(a) """" & a & """"))) With {
            .WorkingDirectory = DeployDir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(psi)
            ' Both streams are read asynchronously before waiting, so the child cannot stall on a
            ' full output pipe.
            Dim err As Threading.Tasks.Task(Of String) = p.StandardError.ReadToEndAsync()
            Dim out As Threading.Tasks.Task(Of String) = p.StandardOutput.ReadToEndAsync()
            ' After 60 seconds the child is killed and the test fails with a TimeoutException
            ' naming the arguments.
            If Not p.WaitForExit(60000) Then
                p.Kill()
                Throw New TimeoutException("LicenseCommandVB " & String.Join(" ", args))
            End If
            ' Standard output is returned before standard error, so tests search the combined text
            ' without relying on the order between the two streams.
            Return out.Result & err.Result
        End Using
    End Function

    <Fact>
    Public Sub HelpForQuestionMarkUnknownArgumentsAndNoJob()
        Dim help As String = Run("-?")
        Assert.StartsWith("VALRETIA License Utility", help)
        Assert.Contains("-f, --filename <Path to license file>", help)
        Assert.Contains("-?, --help", help)
        Assert.DoesNotContain("Query Licenses", help)

        ' "-x" is not registered and "query" has no dash, so both are reported as invalid, and the
        ' help text is printed as well.
        Dim unknown As String = Run("-x", "query")
        Assert.Contains("Invalid command: -x", unknown)
        Assert.Contains("Invalid command: query", unknown)
        Assert.Contains("VALRETIA License Utility", unknown)

        ' neither query nor licence file: help
        Assert.Contains("-q, --query", Run("-v"))
    End Sub

    <Fact>
    Public Sub ParserTakesLongFormsInAnyCaseValuesAndReportsAMissingValue()
        ' The long form in upper case is accepted, and the verbose flag changes the query heading.
        Assert.Contains("Query Licenses (verbose)", Run("--QUERY", "--verbose"))

        ' "-f" comes last with no value, so its usage is reported and the query job does not run.
        Dim missing As String = Run("-q", "-f")
        Assert.Contains("ERROR: Missing argument: -f, --filename <Path to license file>", missing)
        Assert.DoesNotContain("Query Licenses", missing)

        ' The variable set here is inherited by the child process started afterwards. GetTempPath
        ' ends in a separator, so "%LICTEST_DIR%none.lic" expands to a full file path.
        Environment.SetEnvironmentVariable("LICTEST_DIR", Path.GetTempPath())
        Assert.Contains("LicenseFile = " & Path.Combine(Path.GetTempPath(), "none.lic"), Run("-f", "%LICTEST_DIR%none.lic"))
    End Sub

    <Fact>
    Public Sub QueryListsTheToolsFoundAndNoLicences()
        Dim q As String = Run("-q")
        Assert.Contains("Query Licenses", q)
        Assert.Contains("installed Solid Edge Version: 110", q)
        Assert.Matches("Found [1-9][0-9]* SE Tools", q)
        Assert.Contains("No licenses installed", q)
    End Sub

    <Fact>
    Public Sub LicenceFilesThatAreMissingOrNotValidAreRefused()
        Dim lic As String = Path.Combine(Path.GetTempPath(), "lic_" & Guid.NewGuid().ToString("N") & ".txt")
        Assert.Contains("File not found:  " & lic, Run("-f", lic))

        ' A file with a comment line, a data line and a tool line, laid out like a licence file
        ' but not a valid licence.
        File.WriteAllText(lic, "; VALRETIA licence" & vbLf & "bm90IGEgbGljZW5jZQ==" & vbLf & "9:RndTan:Intersection Point 2D" & vbLf)
        Try
            Dim o As String = Run("-f", lic, "-o", "9")
            Assert.Contains("Wrong license file:", o)
            Assert.DoesNotContain("Licenses stored", o)
            ' A later query still shows no licences, so nothing from the refused file was stored.
            Assert.Contains("No licenses installed", Run("-q"))
        Finally
            File.Delete(lic)
        End Try
    End Sub

    <Fact>
    Public Sub GlobalPathIsSetWhenTheFolderExists()
        Const KEY As String = "HKEY_LOCAL_MACHINE\Software\VALRETIA\SE Tools\Version 110"
        ' The current registry value is saved so the test can restore the machine's setting
        ' afterwards.
        Dim before As Object = Registry.GetValue(KEY, "GlobalPreferencesPath", Nothing)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "glob_" & Guid.NewGuid().ToString("N"))
        Try
            ' The folder does not exist yet, so setting it must be refused.
            Assert.Contains("Global preference path not found!!  " & dir, Run("-g", dir))

            Directory.CreateDirectory(dir)
            Dim o As String = Run("-g", dir)
            Assert.Contains("Global preference path set to:  " & dir, o)
            Assert.Contains("VALRETIA License Utility", o)
            Assert.Contains("Global Path: """ & dir & """", Run("-q"))
        Finally
            ' If there was no value before, it is deleted instead of writing Nothing back.
            If before Is Nothing Then
                Using k As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\VALRETIA\SE Tools\Version 110", True)
                    If k IsNot Nothing Then k.DeleteValue("GlobalPreferencesPath", False)
                End Using
            Else
                Registry.SetValue(KEY, "GlobalPreferencesPath", before)
            End If
            ' The folder is deleted only if the test got as far as creating it.
            If Directory.Exists(dir) Then Directory.Delete(dir)
        End Try
    End Sub
End Class

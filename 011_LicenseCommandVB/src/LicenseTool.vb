Imports System.IO
Imports log4net.Config
Imports log4net
Imports LicenseCommandVB.VALRETIA.Common

''' <summary>
''' Collection of common helper functions
''' </summary>
''' <remarks></remarks>
Module LicenseTool
    ''' <summary>
    ''' Set by the help callback. When true, Main prints the help text instead of running a mode,
    ''' and missing required arguments are not reported.
    ''' </summary>
    Private showHelp As Boolean
    ''' <summary>
    ''' Chooses the mode Main runs. When true it reports the installed licenses; otherwise it
    ''' installs licenses from LicenseFile.
    ''' </summary>
    Private query As Boolean
    ''' <summary>
    ''' Adds the tool file and assembly version to each license line. It also prints the tool count,
    ''' the header and the listing of the new licenses before they are stored, and reports tool
    ''' version mismatches while tools are switched off.
    ''' </summary>
    Private verbose As Boolean
    ''' <summary>
    ''' Path given with the filename option. It stays Nothing when the option is absent, and the
    ''' install branch then prints the help text instead of reading a file.
    ''' </summary>
    Private LicenseFile As String
    ''' <summary>
    ''' Raw colon-separated list of tool numbers, for example "3:12". StoreNewLicenses splits it;
    ''' Nothing means no tool is switched off.
    ''' </summary>
    Private SwitchOff As String
    ''' <summary>
    ''' Starts as an empty string so Main can tell that no global path was given. Only a non-empty
    ''' value naming an existing directory reaches SetGlobalPath.
    ''' </summary>
    Private globalPath As String = ""

    ''' <summary>
    ''' Registers the options with callbacks that fill the module fields, then parses the command
    ''' line. It reports unknown or missing arguments, or shows help, or else creates SEAddinTools,
    ''' applies the global path, loads the tools and runs either query or install mode. The global
    ''' path is set before ToolPath and LoadPBUSETools are called.
    ''' </summary>
    Public Sub Main()

        Dim ShortCulture As String = System.Globalization.CultureInfo.CurrentUICulture.Name

        ' filename key:
        ' relative Path in current directory or path + file name
        ' we support environment variables and the usual shorthands .. and ~
        Dim argParser As New VALRETIA.Common.CommandParser("VALRETIA License Utility")
        ' Stays Nothing in the error and help branches; it is created only when a mode is about to
        ' run.
        Dim Tools As SEAddinTools = Nothing
        ' put IO parameters into the command line parser
        argParser.Argument("f", "filename", "License File Name", "Path to license file", 1, AddressOf setFilename)
        argParser.Argument("q", "query", "Query existing licenses", AddressOf setQuery)
        argParser.Argument("v", "Verbose", "Verbose output", AddressOf setVerbose)
        argParser.Argument("o", "off", "switch off tools, format <x>[:<y>:...] (x, y are tool numbers)", "switch off tool", 1, AddressOf setSwitchOff)
        argParser.Argument("g", "global", "path to global preference files", "global preferences path", 1, AddressOf setGlobalPreferencePath)
        argParser.Argument("?", "help", "Shows the help screen.", VALRETIA.Common.CommandParser.Flags.Optional, AddressOf setHelp)
        ' parse and run
        argParser.Parse()

        ' Unknown commands are checked first, so an invalid switch prints the help text even when
        ' the help switch is also given.
        If argParser.UnknownCommands.Count > 0 Then
            ' show invalid commands
            For Each s In argParser.UnknownCommands
                Console.WriteLine(("Invalid command: " & s))
            Next

            Console.WriteLine(argParser.GetHelp())
        ElseIf (((argParser.MissingRequiredCommands.Count > 0) _
                    And (Not showHelp))) Then
            ' show required arguments that where not supplied
            For Each s In argParser.MissingRequiredCommands
                Console.WriteLine(("ERROR: Missing argument: " & s))
            Next

            Console.WriteLine(argParser.GetHelp())
        ElseIf Not showHelp Then


            ' Check if Solid Edge is installed
            Tools = New SEAddinTools()
            ' A version greater than zero is the installation check. Otherwise Main prints a
            ' message and returns before either mode runs.
            If (Tools.SEVersion > 0) Then
                If globalPath <> "" Then
                    ' A global path that is given but does not exist ends the whole run; there is
                    ' no fallback to the saved path.
                    If Directory.Exists(globalPath) Then
                        Tools.SetGlobalPath(globalPath)
                        Console.WriteLine("Global preference path set to:  " & globalPath)
                    Else
                        Console.WriteLine("Global preference path not found!!  " & globalPath)
                        Return
                    End If
                End If
                ' Points the tool folder at "Tools" beside the executable. The property is read
                ' back right away: an empty value is reported as no tools found in that folder,
                ' and loading is skipped.
                Tools.ToolPath = (My.Application.Info.DirectoryPath _
                            & "\Tools")
                ' Read all tools, too, sets the language
                If (Tools.ToolPath = "") Then
                    Console.WriteLine("No VALRETIA SE Tools found in " + My.Application.Info.DirectoryPath + "\Tools")
                Else
                    ' The language object is built from the assembly name, a "Languages" folder
                    ' beside the executable and the culture reported by Tools, then handed to
                    ' LoadPBUSETools.
                    Dim NLS As New Global.VALRETIA.Framework.Text.NLS()

                    NLS.AppName = My.Application.Info.AssemblyName
                    NLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
                    NLS.Language = Tools.Culture
                    ' read tool data
                    ' we always load all tools installed, configuration available
                    ' will not be considered
                    Tools.LoadPBUSETools(Nothing, Nothing, Nothing, False, NLS)
                    ' Load errors are printed but do not stop the run. The selected mode still
                    ' works with whatever tools were loaded.
                    If (Tools.ToolErrors <> "") Then

                        Console.WriteLine("Errors while loading VALRETIA SE Tools" & ControlChars.Cr & ControlChars.Lf & Tools.ToolErrors)
                    End If
                End If
            Else
                Console.WriteLine("Install Solid Edge first")
                Return
            End If
            If query Then
                ' show current VALRETIA license
                Dim s As String = "Query Licenses" + IIf(verbose, " (verbose)", "")
                Console.WriteLine(s)
                ' datafile version of MireMex
                Console.WriteLine(VersionMessage(Tools))
                ' Already guaranteed by the earlier version check, since Main returned otherwise.
                ' Licenses are read for that installed version.
                If Tools.SEVersion > 0 Then
                    ' next: read actual licenses file
                    Dim LicenseTools As New VALRETIATools_Licenses
                    LicenseTools.ReadAllLicenses(Tools.SEVersion)
                    If Tools.ToolErrors = "" AndAlso Tools IsNot Nothing Then
                        Console.WriteLine("Language:    " + Tools.CultureResult)
                        ' Three reports are possible. For a network path that is offline, it
                        ' prints the saved path, the offline hours and the offline folder in use.
                        ' For a network path that is online, it prints the saved path only. For a
                        ' local path, it prints the saved path and, if that path is missing, the
                        ' path used instead.
                        If (Tools.GlobalPathIsOnNetwork) Then
                            If Tools.GlobalPathIsOffline Then
                                Console.WriteLine(String.Format("Global Path (network): ""{0}"" ", Tools.SavedGlobalPreferencesPath))
                                Console.WriteLine(String.Format("Offline since {0} hour(s)", Tools.OfflineHours))
                                Console.WriteLine(String.Format("Use offline files in  ""{0}""", Tools.GlobalPreferencesPath))
                            Else
                                Console.WriteLine(String.Format("Global Path (network): ""{0}""", Tools.SavedGlobalPreferencesPath))
                            End If
                        Else
                            Console.WriteLine(String.Format("Global Path: ""{0}""", Tools.SavedGlobalPreferencesPath))
                            If (Not Tools.GlobalPathExists) Then
                                Console.WriteLine(String.Format("Saved global path not found, use  ""{0}"".", Tools.GlobalPreferencesPath))
                            End If
                        End If
                        Console.WriteLine("Found " + Tools.Count.ToString() + " SE Tools")
                        ' The header is printed before the empty check, so it appears even when no
                        ' licenses are installed.
                        Console.WriteLine(LicenseHeaderString(LicenseTools))
                        If (LicenseTools Is Nothing) Then

                            Console.WriteLine("No licenses installed")
                        ElseIf (LicenseTools.LicenseToolCount = 0) Then

                            Console.WriteLine("No licenses installed")
                        Else
                            ' Licenses are applied to the tools before listing, so the ON/OFF
                            ' state in each line reflects them.
                            Tools.SetAllToolLicenses(LicenseTools)
                            Console.WriteLine("Licenses for VALRETIA SE Tools:")
                            Dim i As Integer
                            ' Walks indices 0 to MaxIndex-1. Entries whose LicIndex is zero or
                            ' less are skipped; each listed entry gets a 78-dash separator above
                            ' it.
                            For i = 0 To (LicenseTools.MaxIndex - 1)

                                If (LicenseTools(i).LicIndex > 0) Then
                                    Console.WriteLine(StrDup(78, "-"))
                                    Console.WriteLine(LicenseLineString(i, LicenseTools, Tools))
                                End If
                            Next
                        End If
                    End If
                End If
            Else
                ' store a new license set, use initial as template
                If LicenseFile Is Nothing Then
                    ' show help if file name is missing
                    Console.WriteLine(argParser.GetHelp())
                Else
                    ' Install mode: read the file, evaluate it against the installed version,
                    ' apply the licenses to the tools and store them.
                    Console.WriteLine("Set VALRETIA SE Tools Licenses" & IIf(verbose, " (verbose)", ""))
                    Console.WriteLine("LicenseFile = " & LicenseFile.ToString())
                    ' new license file
                    Dim NewLicenses As FileInfo
                    Dim licenseString As String
                    Dim NewLicenseTools As VALRETIATools_Licenses
                    Try
                        ' Any exception inside this block, including one from reading, evaluating
                        ' or storing, is reported as "File not found".
                        NewLicenses = New FileInfo(LicenseFile)
                        If NewLicenses.Exists Then
                            If Tools.SEVersion > 0 Then
                                NewLicenseTools =
                                    New VALRETIATools_Licenses()
                                ' read and evaluate new licenses
                                licenseString = ReadLicenseFile(LicenseFile)
                                ' if any valid lics found and stored, set the actual license file
                                If (NewLicenseTools.EvaluateLicenseString(licenseString, Tools.SEVersion) > 0) Then
                                    ' ensure license version
                                    NewLicenseTools.ForceSEVersion(Tools.SEVersion)
                                    If NewLicenseTools.ValidLicenses Then
                                        Tools.SetAllToolLicenses(NewLicenseTools)

                                        ' A False result is always reported as missing admin
                                        ' rights. StoreNewLicenses also returns False when the
                                        ' license version is zero or less.
                                        If StoreNewLicenses(NewLicenseTools, Tools, SwitchOff) Then
                                            Console.WriteLine("Licenses stored")
                                        Else
                                            Console.WriteLine("Need to be admin to store licenses")
                                        End If
                                    End If
                                Else
                                    Console.WriteLine("Wrong license file:")
                                    ' Distinguishes the two failures. With the installed version
                                    ' at 12 and a file version of 11, the version message is
                                    ' printed; an equal or higher file version means the file
                                    ' itself is rejected.
                                    If NewLicenseTools.LicenseFileVersion < Tools.SEVersion Then
                                        Console.WriteLine(String.Format("Invalid Solid Edge Version ({0}), License only valid up to version: {1} ", Tools.SEVersion.ToString(), NewLicenseTools.LicenseFileVersion.ToString()))
                                    Else

                                        Console.WriteLine("This is no valid VALRETIA license file: " + LicenseFile)
                                    End If
                                End If
                            End If
                        Else
                            Console.WriteLine("File not found:  " + LicenseFile)
                        End If
                    Catch ex As Exception
                        Console.WriteLine("File not found:  " + LicenseFile)
                    End Try
                End If
            End If
        Else
            Console.WriteLine(argParser.GetHelp())
        End If
    End Sub

    ''' <summary>
    ''' Builds the computer name line, saying "unknown" when SEVersion is zero.
    ''' </summary>
    Private Function VersionMessage(ByVal MyTools As SEAddinTools) As String
        If MyTools.SEVersion = 0 Then
            Return "Computer: " + My.Computer.Name + ", installed Solid Edge Version unknown"
        Else
            Return "Computer: " + My.Computer.Name + ", installed Solid Edge Version: " +
                    MyTools.SEVersion.ToString()
        End If
    End Function

    ''' <summary>
    ''' First line is the license version, second the form name. Demo licenses add their validity
    ''' range, formatted as short dates in the current culture.
    ''' </summary>
    Private Function LicenseHeaderString(ByVal thisLic As VALRETIATools_Licenses) As String
        Dim strRet As String = "Licenses for: " _
                    + thisLic.LicenseVersion.ToString() + ControlChars.CrLf
        strRet += thisLic.LicenseFormName
        If thisLic.LicenseForm = VALRETIATools_Licenses.eLicenseForm.Demo Then
            strRet += ": " + FormatDateTime(thisLic.LicenseValidFrom, DateFormat.ShortDate) + " - " + FormatDateTime(thisLic.LicenseValidTo, DateFormat.ShortDate)
        End If
        Return strRet
    End Function

    ''' <summary>
    ''' Builds one tab-separated line: index, short name, then either "Tool not found!" or ON/OFF,
    ''' tool name, tool version and OK when it equals the installed version. An empty LicName yields
    ''' an empty string, though callers still print the separator. An exception is returned as text
    ''' instead of being thrown.
    ''' </summary>
    Private Function LicenseLineString(ByVal Idx As Integer, ByRef thisLics As VALRETIATools_Licenses, ByVal myTools As SEAddinTools) As String
        Dim strRet As String = ""
        Dim thisLic As VALRETIATools_Licenses.tLicense = thisLics(Idx)
        If thisLic.LicName <> "" Then
            Try
                strRet = thisLic.LicIndex.ToString() + ControlChars.Tab + thisLic.LicShortName
                If Not (myTools.ContainsKey(thisLic.LicIndex)) Then
                    strRet += " Tool not found!"
                Else
                    If myTools.Item(thisLic.LicIndex).Enabled Then
                        strRet += ControlChars.Tab + "ON  "
                    Else
                        strRet += ControlChars.Tab + "OFF "
                    End If
                    strRet += ControlChars.Tab + "Name: " + myTools.Item(thisLic.LicIndex).ToolName
                    strRet += ControlChars.Tab + "SEVersion: " + myTools.Item(thisLic.LicIndex).ToolSEVersion.ToString()
                    ' A tool is only marked OK when its own version equals the installed version
                    ' exactly; any other value shows the warning.
                    If myTools.SEVersion = myTools.Item(thisLic.LicIndex).ToolSEVersion Then
                        strRet += ControlChars.Tab + "OK"
                    Else
                        strRet += ControlChars.Tab + "! wrong version !"
                    End If
                    ' Verbose mode adds two indented lines, separated by CR LF, with the assembly
                    ' file name and version.
                    If verbose Then
                        strRet += ControlChars.Cr + ControlChars.Lf + ControlChars.Tab + "Tool File: " + myTools.Item(thisLic.LicIndex).AsmName
                        strRet += ControlChars.Cr + ControlChars.Lf + ControlChars.Tab + "Version: " + myTools.Item(thisLic.LicIndex).AsmVersion
                    End If
                End If
            Catch e As Exception
                Return "Exception: " + e.Message
            End Try
        End If
        Return strRet
    End Function

    ''' <summary>
    ''' The first line not starting with ";" is passed through DecryptText. Every later line is
    ''' appended unchanged, each prefixed with "#". For example, lines ";c", "A", "B" and "C" give
    ''' DecryptText("A") &amp; "#B#C". Only leading comment lines are skipped.
    ''' </summary>
    Private Function ReadLicenseFile(ByVal FileName As String) As String
        Dim fs As New FileStream(FileName, FileMode.Open, FileAccess.Read)
        Dim srd As New StreamReader(fs)
        Dim LicString As String = ""
        Dim CryptString As String = ""

        ' ignore comments
        Dim LicLine As String
        ' Leaves LicLine holding the first non-comment line.
        Do
            LicLine = srd.ReadLine()
        Loop Until Not LicLine.StartsWith(";")
        ' the comment marker for license files
        While Not srd.EndOfStream
            ' The "#" prefix marks where each later line begins in the combined string handed to
            ' EvaluateLicenseString.
            CryptString += "#" + srd.ReadLine()
        End While
        srd.Close()
        fs.Close()
        ' Both the stream reader and the file stream are closed before this point.
        LicString = DecryptText(LicLine) + CryptString
        Return LicString


    End Function

    ''' <summary>
    ''' Saves only when LicenseVersion is above zero, and returns the result of SaveAllLicenses;
    ''' otherwise ret stays False. After a successful save it enables every tool that needs a
    ''' license, disables the tools in the switch-off list, and finally reports each tool that ends
    ''' up disabled.
    ''' </summary>
    Private Function StoreNewLicenses(ByRef thisFileLics As VALRETIATools_Licenses, ByRef thisTools As SEAddinTools, ByVal SwitchOff As String) As Boolean

        Dim ret As Boolean
        Dim i As Integer
        Dim switchOffElements() As String
        If thisTools Is Nothing Then
            Return False
        End If
        ' for testing
        If verbose Then
            Console.WriteLine(thisTools.Count & " tools installed")
            Console.WriteLine(LicenseHeaderString(thisFileLics))
            ' Same listing as query mode, printed before saving so the file contents can be
            ' compared with the installed tools.
            For i = 0 To (thisFileLics.MaxIndex - 1)

                    If (thisFileLics(i).LicIndex > 0) Then
                        Console.WriteLine(StrDup(78, "-"))
                    Console.WriteLine(LicenseLineString(i, thisFileLics, thisTools))
                End If
            Next
        End If
        If thisFileLics.LicenseVersion > 0 Then
            ' store new licenses
            ret = thisFileLics.SaveAllLicenses()
            If ret Then
                ' set all tool licenses according to version in license file and switch enabled
                ' (except those to be switched off)
                For i = 0 To thisTools.Count() - 1
                    ' Everything is enabled first so the switch-off list processed next can
                    ' override individual tools.
                    If thisTools.Values(i).NeedsLicense Then
                        ' may be switched off later
                        thisTools.Values(i).SetEnabled(True)
                    End If
                Next
                If SwitchOff IsNot Nothing Then
                    ' A value of "3:12" gives the elements "3" and "12". Each element is handled
                    ' on its own, so one bad entry does not stop the rest.
                    switchOffElements = SwitchOff.Split(New Char() {":"c})
                    Dim toolNumber As Integer
                    Dim SEVersion As Integer
                    Console.WriteLine("Switch tools off= " & SwitchOff)
                    For i = 0 To switchOffElements.Count() - 1
                        Try
                            Try
                                ' A non-numeric entry becomes -1 and then goes through the same
                                ' ContainsKey check as any other number.
                                toolNumber = CInt(switchOffElements(i))
                            Catch e As Exception
                                toolNumber = -1
                            End Try
                            If thisTools.ContainsKey(toolNumber) Then
                                SEVersion = thisTools.Item(toolNumber).ToolSEVersion
                                ' The 1-99 range check runs only for numbers that ContainsKey
                                ' found; numbers not found get the "not found" message instead.
                                If toolNumber <= 0 Or toolNumber >= 100 Then

                                    Console.WriteLine("Wrong Tool Number: """ + switchOffElements(i) + """")
                                ElseIf ((SEVersion = 0) Or (SEVersion = thisTools.SEVersion)) Then
                                    thisTools.GetToolInfoByIndex(toolNumber).SetEnabled(False)
                                Else
                                    If verbose Then
                                        Console.WriteLine(String.Format("Wrong Tool Version: {0} ""{1}"", Solid Edge Version is {2}", thisTools.Item(toolNumber).ToolName, SEVersion, thisTools.SEVersion))
                                    End If
                                End If
                            Else
                                Console.WriteLine(String.Format("Tool with number {0} not found", switchOffElements(i)))
                            End If
                        Catch e As Exception
                            Console.WriteLine("Wrong Tool Number: """ + switchOffElements(i) + """")
                        End Try
                    Next
                End If
                ' Tools with a valid version are reported only when disabled. Tools without a
                ' valid version are always reported as disabled, whatever their Enabled state.
                For i = 0 To thisTools.Count - 1
                    If thisTools.Values(i).HasValidVersion Then
                        If Not thisTools.Values(i).Enabled Then
                            Console.WriteLine(String.Format("Tool {0} ""{1}"" disabled", thisTools.Values(i).ToolKeyIndex, thisTools.Values(i).ToolShortName))
                        End If
                    Else
                        Console.WriteLine(String.Format("Tool {0} ""{1}"" has wrong version {2}, disabled", thisTools.Values(i).ToolKeyIndex, thisTools.Values(i).ToolShortName, thisTools.Values(i).ToolSEVersion))
                    End If
                Next
            End If
        End If
        Return ret
    End Function

    '''
    ''' Helper function for Command Parser that gets called when the -f or --filename argument is supplied.
    '''
    Private Sub setFilename(ByVal p As VALRETIA.Common.CommandParser, ByVal v As String)
        LicenseFile = v
    End Sub

    Private Sub setQuery(ByVal p As VALRETIA.Common.CommandParser, ByVal v As String)

        ' Plain switch; the value argument is ignored.
        query = True
    End Sub

    Private Sub setVerbose(ByVal p As VALRETIA.Common.CommandParser, ByVal v As String)

        verbose = True
    End Sub

    Private Sub setSwitchOff(ByVal p As VALRETIA.Common.CommandParser, ByVal v As String)
        ' Stored unparsed; it is split and checked in StoreNewLicenses.
        SwitchOff = v
    End Sub

    Private Sub setGlobalPreferencePath(ByVal p As VALRETIA.Common.CommandParser, ByVal v As String)
        ' Not checked here. Main tests that the directory exists before using it.
        globalPath = v
    End Sub


    Private Sub setHelp(ByVal p As VALRETIA.Common.CommandParser, ByVal v As String)

        ' Plain switch; Main checks it after parsing.
        showHelp = True
    End Sub

End Module

Imports Microsoft.Win32
Imports VALRETIA.OS

Friend Class VALRETIATools_Licenses
    ''' <summary>
    ''' The numeric order of these values matters: ReadAllLicenses treats any form at or below
    ''' Unknown as having no usable license, so Undefined and Unknown both end the read early.
    ''' </summary>
    Friend Enum eLicenseForm
        Undefined = 0
        Unknown = 1
        Normal = 2
        Demo = 3
        Subscription = 4
    End Enum
    ''' <summary>
    ''' One entry per licensed tool. The start and end dates and the count are filled only by
    ''' ReadLicense; EvaluateLicenseString sets the index, UID, version and names.
    ''' </summary>
    Friend Structure tLicense
        Friend LicIndex As Integer
        Friend LicUID As String
        Friend LicName As String
        Friend LicShortName As String
        Friend LicSEVersion As Integer
        Friend LicenseCount As Integer
        Friend LicStartDate As Date
        Friend LicEndDate As Date
    End Structure

    ''' <summary>
    ''' Zero-based array where slot i-1 holds tool number i. Slots without a license keep a Nothing
    ''' UID, which TestLicense1 and SaveAllLicenses use to skip them.
    ''' </summary>
    Private _Licenses As tLicense()
    Private _ValidLicenses As Boolean = False
    Private _LicenseErrorText As String = ""
    Private _LicenseToolCount As Integer = 0
    Private _LicenseVersion As Integer = 0
    Private _LicenseFileVersion As Integer = 0
    ''' <summary>
    ''' Holds the license form from the most recent Evaluate or Read call. CheckToolDateInterval can
    ''' also downgrade it to Unknown.
    ''' </summary>
    Private _LicenseForm As eLicenseForm = eLicenseForm.Unknown
    Private _LicenseDatumVon As Date = #1/2/1800#
    Private _LicenseDatumBis As Date = #1/3/1800#
    Private _LicenseCount As Integer = 1

    Const MACHINE_ROOT As String = "HKEY_LOCAL_MACHINE"
    Const USER_ROOT As String = "HKEY_CURRENT_USER"
    ''' <summary>
    ''' The base path is completed with the SE version number and placed under Software in
    ''' HKEY_LOCAL_MACHINE, so each SE version keeps its own license set.
    ''' </summary>
    Const REG_KEY_LIC_BASE As String = "VALRETIA\SE Tools\Version "   ' + SE version
    ''' <summary>
    ''' Followed by a two-digit tool index, so tool 7 is stored under the Lic\07 subkey.
    ''' </summary>
    Const REG_KEY_LIC As String = "\Lic\"   ' + NN (tool index )
    Const REG_LIC_PROPS As String = "ToolLicProps"
    Const REG_TOOL_COUNT As String = "ToolCount"
    Const REG_MODE As String = "LicenseMode"
    Const REG_LIC_COUNT As String = "LicenseCount"
    Const REG_TEST_START As String = "TestStartDate"
    Const REG_TEST_END As String = "TestEndDate"
    Const REG_TOOL_SHORT_NAME As String = "ShortName"
    Const REG_TOOL_NAME As String = "Name"
    Const REG_TOOL_KEY As String = "Key"

    Public ReadOnly Property ValidLicenses As Boolean
        Get
            Return _ValidLicenses
        End Get
    End Property

    Public ReadOnly Property LicenseErrorText As String
        Get
            Return _LicenseErrorText
        End Get
    End Property

    Public ReadOnly Property LicenseCount As Integer
        Get
            Return _LicenseCount
        End Get
    End Property

    Public ReadOnly Property LicenseToolCount As Integer
        Get
            Return _LicenseToolCount
        End Get
    End Property

    ''' <summary>
    ''' Returns the array length, which is also the highest tool number that TestLicense1 accepts,
    ''' because tool numbers are one-based.
    ''' </summary>
    Public ReadOnly Property MaxIndex As Integer
        Get
            Return _Licenses.Length
        End Get
    End Property

    Public ReadOnly Property LicenseVersion As Integer
        Get
            Return _LicenseVersion
        End Get
    End Property

    Public ReadOnly Property LicenseFileVersion As Integer
        Get
            Return _LicenseFileVersion
        End Get
    End Property

    Public ReadOnly Property LicenseForm As eLicenseForm
        Get
            Return _LicenseForm
        End Get
    End Property

    Public ReadOnly Property LicenseFormName As String
        Get
            Return [Enum].GetName(GetType(eLicenseForm), _LicenseForm)
        End Get
    End Property

    ''' <summary>
    ''' The index here is zero-based, unlike the one-based ToolIndex used by the Test and Save
    ''' methods.
    ''' </summary>
    Default Friend ReadOnly Property License(index As Integer) As tLicense
        Get
            Return _Licenses(index)
        End Get
    End Property

    Public ReadOnly Property LicenseValidFrom As Date
        Get
            Return _LicenseDatumVon
        End Get
    End Property

    Public ReadOnly Property LicenseValidTo As Date
        Get
            Return _LicenseDatumBis
        End Get
    End Property

    ''' <summary>
    ''' Builds the text from the current state; for Demo and Subscription it also computes the
    ''' remaining days against the current clock.
    ''' </summary>
    Public Overrides Function ToString() As String
        If _ValidLicenses Then
            If _LicenseForm = eLicenseForm.Normal Then
                Return String.Format("License for {0}, file version: {1}, Tools Licensed: {2}",
                                     _LicenseVersion, _LicenseFileVersion, _LicenseToolCount)
            ElseIf _LicenseForm = eLicenseForm.Demo Then
                Return String.Format("Demo license for {0}, file version: {1}, tools licensed: {2} period from {3} to {4}, {5} days left",
                                     _LicenseVersion, _LicenseFileVersion, _LicenseToolCount, _LicenseDatumVon.ToString("d"), _LicenseDatumBis.ToString("d"),
                                     DaysToLicenseEnd(Now).ToString)
            ElseIf _LicenseForm = eLicenseForm.Subscription Then
                Return String.Format("Subscription license for {0}, file version: {1}, license count: {2}, tools licensed: {3} period from {4} to {5}, {6} days left",
                                     _LicenseVersion, _LicenseFileVersion, _LicenseCount, _LicenseToolCount, _LicenseDatumVon.ToString("d"), _LicenseDatumBis.ToString("d"),
                                     DaysToLicenseEnd(Now).ToString)
            Else
                Return "Unknown license form: " & LicenseErrorText
            End If
        End If
        Return "No valid Licenses: " & LicenseErrorText
    End Function

    ''' <summary>
    ''' Parses a '#'-separated license string. The first section is colon-separated: file version,
    ''' license form, two form-dependent fields, then one UID per tool position, with "0" meaning
    ''' unlicensed. Each later section describes one licensed tool as "number:shortname:name", in
    ''' the same order as the nonzero UIDs. The method returns the number of licensed tools, or 0 on
    ''' any failure.
    ''' </summary>
    Friend Function EvaluateLicenseString(InputString As String, ThisVersion As Integer) As Integer
        Dim LicList As String() = Nothing
        Dim index As Integer
        Dim idx As Integer
        ' This local flag is set to True on any mismatch or exception, and when set the method
        ' returns 0 with _ValidLicenses False.
        Dim ValidLicenses As Boolean = False
        _ValidLicenses = False
        Dim retval As Integer = 0
        _LicenseToolCount = 0
        Try
            Dim temp() As String = InputString.Split("#"c)
            Dim CryptText As String = temp(0)
            LicList = CryptText.Split(":"c)
            ' Allocates one slot per UID field after the four header fields; for example, seven
            ' header fields give upper bound 2, so three slots for positions 4 to 6.
            _Licenses = New tLicense(LicList.Length - 4 - 1) {}
            ' Cursor into the '#' sections. It advances only when a nonzero UID consumes a tool
            ' section.
            idx = 1
            ValidLicenses = False
            ' Implicit string-to-integer conversion; a non-numeric value throws and is caught by
            ' the outer handler, which marks the string as failed.
            _LicenseFileVersion = LicList(0)
            Dim CheckFormOK As Boolean = [Enum].TryParse(LicList(1), _LicenseForm)
            If _LicenseForm = eLicenseForm.Demo Then
                _LicenseDatumVon = CompactDateToDate(LicList(2))
                _LicenseDatumBis = CompactDateToDate(LicList(3))
            ElseIf _LicenseForm = eLicenseForm.Subscription Then
                ' For Subscription, field 2 is the license count and only the end date is read;
                ' the start date keeps its previous value.
                [Integer].TryParse(LicList(2), _LicenseCount)
                _LicenseDatumBis = CompactDateToDate(LicList(3))

            End If
            ' A zero version is checked only after the header has been parsed, so the form and
            ' dates are already overwritten when the method returns 0.
            If ThisVersion = 0 Then
                _LicenseVersion = 0
                _LicenseFileVersion = 0
                retval = 0
                _ValidLicenses = False
                Return retval
            End If

            ' The string must cover at least the requested version; for example, file version 12
            ' with ThisVersion 11 licenses version 11, while ThisVersion 13 fails.
            If _LicenseFileVersion >= ThisVersion Then
                _LicenseVersion = ThisVersion
            Else
                _LicenseVersion = 0
                retval = 0
                _ValidLicenses = False
                Return retval
            End If


            For index = 4 To LicList.GetUpperBound(0)
                ' Unlicensed positions do not consume a '#' section, so idx stays aligned with the
                ' nonzero UIDs.
                If LicList(index) = "0" Then Continue For
                Try
                    Dim ToolData As String() = temp(idx).Split(":"c)
                    ' Field position 4 is tool 1, so index - 3 must equal the tool number written
                    ' in the tool section; otherwise the string is rejected.
                    If index - 3 = CType(ToolData(0), Integer) Then
                        _Licenses(index - 4).LicIndex = CType(ToolData(0), Integer)
                        _LicenseToolCount += 1
                    Else
                        ValidLicenses = True
                    End If

                    ' These fields are written even after a number mismatch; the earlier flag
                    ' still makes the overall result 0.
                    _Licenses(index - 4).LicUID = LicList(index)
                    _Licenses(index - 4).LicSEVersion = _LicenseVersion
                    _Licenses(index - 4).LicShortName = ToolData(1)
                    _Licenses(index - 4).LicName = ToolData(2)

                    idx += 1
                Catch ex As Exception
                    ' A missing section or a too-short tool record lands here through an index
                    ' exception.
                    ValidLicenses = True
                End Try
            Next
        Catch ex As Exception
            ValidLicenses = True
        End Try
        If ValidLicenses Then
            _ValidLicenses = False
            retval = 0
        Else
            _ValidLicenses = True
            retval = LicenseToolCount
        End If
        Return retval

    End Function

    ''' <summary>
    ''' Overrides the version used to build registry paths in SaveAllLicenses, SaveLicense and
    ''' ReadLicense.
    ''' </summary>
    Friend Sub ForceSEVersion(SEVersion As Integer)
        _LicenseVersion = SEVersion
    End Sub

    ''' <summary>
    ''' Checks one tool in a fixed order: overall validity, index range, presence of a UID,
    ''' case-insensitive UID match, and version. Only then are the form's date rules applied.
    ''' ToolIndex is one-based.
    ''' </summary>
    Friend Function TestLicense1(ToolIndex As Integer, ToolVersion As Integer, ToolID As String, TestDate As Date) As SEAddinToolInfo.LicenseStatusEnum
        Dim retval As SEAddinToolInfo.LicenseStatusEnum = SEAddinToolInfo.LicenseStatusEnum.LicenseNotFound

        If Not _ValidLicenses Then Return retval
        ' The index is checked against the array length, so for a three-slot array only tools 1 to
        ' 3 are accepted.
        If (ToolIndex < 1) Or (ToolIndex > _Licenses.Length) Then Return SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid
        If _Licenses(ToolIndex - 1).LicUID Is Nothing Then Return SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid
        If ToolID.ToLower <> _Licenses(ToolIndex - 1).LicUID.ToLower Then Return SEAddinToolInfo.LicenseStatusEnum.LicenseInvalid
        ' A tool built for a newer SE version than the one stored for its license fails with a
        ' version error.
        If ToolVersion > _Licenses(ToolIndex - 1).LicSEVersion Then Return SEAddinToolInfo.LicenseStatusEnum.LicenseVersionFail
        If _LicenseForm = eLicenseForm.Demo Then
            Try
                ' Adding a day makes the end date inclusive; an end date at midnight still accepts
                ' any time later that same day.
                If (TestDate >= _LicenseDatumVon) And (TestDate < _LicenseDatumBis.AddDays(1)) Then
                    Return SEAddinToolInfo.LicenseStatusEnum.LicenseOK
                Else
                    Return SEAddinToolInfo.LicenseStatusEnum.LicenseDateFail
                End If
            Catch ex As Exception
            End Try
        ElseIf _LicenseForm = eLicenseForm.Subscription Then
            Try
                If (TestDate < _LicenseDatumBis.AddDays(1)) Then
                    Return SEAddinToolInfo.LicenseStatusEnum.LicenseOK
                Else
                    Return SEAddinToolInfo.LicenseStatusEnum.LicenseDateFail
                End If
            Catch ex As Exception
            End Try
        ElseIf _LicenseForm = eLicenseForm.Normal Then
            Return SEAddinToolInfo.LicenseStatusEnum.LicenseOK
        End If
        ' Reached for forms other than Demo, Subscription and Normal, and returns LicenseNotFound.
        Return retval

    End Function

    ''' <summary>
    ''' Collapses the detailed status to True only for LicenseOK.
    ''' </summary>
    Friend Function TestLicense(ToolIndex As Integer, ToolVersion As Integer, ToolID As String, TestDate As Date) As Boolean

        Dim Retval As Boolean
        Dim LicenseStatus1 As SEAddinToolInfo.LicenseStatusEnum = TestLicense1(ToolIndex, ToolVersion, ToolID, TestDate)
        Retval = (LicenseStatus1 = SEAddinToolInfo.LicenseStatusEnum.LicenseOK)
        Return Retval
    End Function

    ''' <summary>
    ''' Loads licenses for one SE version from HKEY_LOCAL_MACHINE. The encrypted properties value is
    ''' preferred, and the plain mode, count and date values act as a fallback and cross-check. Tool
    ''' keys are then read one by one, and CheckLicenseValues compares both sources at the end.
    ''' Returns the number of tools accepted.
    ''' </summary>
    Friend Function ReadAllLicenses(ThisVersion As Integer) As Integer
        Dim LicList As String
        Dim CryptChecked As Boolean = False
        Dim CryptLicForm As eLicenseForm = eLicenseForm.Unknown
        Dim CryptLicCount As Integer = 0
        Dim CryptLicStart As Date = #1/1/1800#
        Dim CryptLicEnd As Date = #1/1/1800#
        _ValidLicenses = False

        _LicenseVersion = ThisVersion
        _LicenseFileVersion = 0
        _LicenseToolCount = 0
        ' Resets the dates to the 1800 sentinel, which CompactDateToDate also returns for missing
        ' or unreadable dates.
        _LicenseDatumVon = #1/1/1800#
        _LicenseDatumBis = #1/1/1800#
        If ThisVersion = 0 Then Return 0

        Dim RegVersionPath As String = "Software\" & REG_KEY_LIC_BASE & ThisVersion.ToString
        _LicenseForm = eLicenseForm.Undefined
        CryptChecked = False
        Try
            LicList = Registry.GetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_LIC_PROPS, "")
            ' An empty or missing value means no encrypted properties exist, so the plain values
            ' below must supply the form and dates.
            CryptChecked = Not String.IsNullOrEmpty(LicList)
            If CryptChecked Then
                If Not SplitLicenseProps(DecryptText(LicList), _LicenseForm, _LicenseCount, _LicenseDatumVon, _LicenseDatumBis) Then
                    AddErrorText("Invalid License Properties")
                    _LicenseForm = eLicenseForm.Unknown
                End If
            End If

        Catch ex As Exception
            _LicenseForm = eLicenseForm.Undefined
        End Try
        Dim CryptLicMode As String
        Try
            ' Plain-text form name, for example "Demo". A name that does not parse leaves
            ' CryptLicForm at Unknown.
            CryptLicMode = Registry.GetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_MODE, "")
            If CryptLicMode <> "" Then
                [Enum].TryParse(CryptLicMode, CryptLicForm)
                ' An Undefined mode is mapped to Unknown so it is never mistaken for a missing
                ' value.
                If CryptLicForm = eLicenseForm.Undefined Then CryptLicForm = eLicenseForm.Unknown
            End If
        Catch ex As Exception
        End Try
        If Not CryptChecked Then
            _LicenseForm = CryptLicForm
        End If
        Dim LicCount As Integer = 0
        ' Covers both Undefined and Unknown, which leaves a one-slot empty array and returns 0.
        If _LicenseForm <= eLicenseForm.Unknown Then
            ReDim _Licenses(0)
            _LicenseVersion = 0
            _LicenseCount = 0
            _LicenseDatumVon = #1/1/1800#
            _LicenseDatumBis = #1/1/1800#
            Return LicCount
        End If
        Try
            ReDim _Licenses(0)
            ' Implicit conversion of the registry value; a non-numeric value throws before
            ' validity is set, so _ValidLicenses stays False.
            _LicenseToolCount = Registry.GetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_TOOL_COUNT, "0")
            [Integer].TryParse(Registry.GetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_LIC_COUNT, "1"), CryptLicCount)
            ' Normal licenses carry no period, so their plain dates are not read and stay at the
            ' sentinel.
            If _LicenseForm <> eLicenseForm.Normal Then
                CryptLicStart = CompactDateToDate(Registry.GetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_TEST_START, "18000101"))
                CryptLicEnd = CompactDateToDate(Registry.GetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_TEST_END, "18000101"))
                If CryptChecked = False Then
                    _LicenseDatumVon = CryptLicStart
                    _LicenseDatumBis = CryptLicEnd

                End If
            End If
            ' Set before the loop so that a per-tool date mismatch can turn it off again.
            _ValidLicenses = True
            Dim index As Integer = 1
            Do
                If ReadLicense(index) Then
                    ' Calls the property, which reads the field. For Normal, the Or short-circuits
                    ' and CheckToolDateInterval is not called. For other forms, each tool's dates
                    ' must equal the global period.
                    If LicenseForm = eLicenseForm.Normal OrElse CheckToolDateInterval(_Licenses(index - 1)) Then
                        LicCount += 1
                    Else
                        ' Zeroing the tool count also ends the loop, because the exit condition
                        ' then compares LicCount 0 against a count of 0.
                        _ValidLicenses = False
                        _LicenseCount = 0
                        LicCount = 0
                        _LicenseToolCount = 0
                    End If
                End If
                index += 1
            Loop Until index > 99 Or LicCount >= LicenseToolCount
        Catch ex As Exception
        End Try
        ' Runs even after an exception in the block above, so mismatches between the encrypted and
        ' plain sources are still recorded.
        CheckLicenseValues(CryptChecked, CryptLicForm, CryptLicCount, CryptLicStart, CryptLicEnd)
        Return LicCount
    End Function

    ''' <summary>
    ''' Rewrites the whole license set for the current version. The mode and tool count are blanked
    ''' first and the Lic subtree is deleted, then every tool with a UID is written, followed by the
    ''' encrypted properties and the plain values. Returns True once this sequence finishes without
    ''' an exception.
    ''' </summary>
    Friend Function SaveAllLicenses() As Boolean
        Dim RegVersionPath As String
        Dim Retval As Boolean = False
        If _LicenseVersion = 0 Then Return False
        RegVersionPath = "Software\" & REG_KEY_LIC_BASE & _LicenseVersion
        Try
            Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_MODE, "")
            Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_TOOL_COUNT, "0")
            ' DeleteKey resolves this path under SOFTWARE, the same location the other calls
            ' address through the Software prefix.
            Retval = DeleteKey(MACHINE_ROOT, REG_KEY_LIC_BASE & _LicenseVersion, "Lic")
            For index = 1 To _Licenses.Length
                If _Licenses(index - 1).LicUID = "" Then Continue For
                Retval = SaveLicense(index)
                If Retval = False Then
                    Exit For
                End If
            Next
            ' CombineLicenseProps yields an empty string when the licenses are not valid.
            Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_LIC_PROPS, CryptText(CombineLicenseProps))

            Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_MODE, LicenseFormName)
            Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_LIC_COUNT, LicenseCount.ToString)
            Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_TOOL_COUNT, LicenseToolCount.ToString)
            Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_TEST_START, DateToCompactDate(_LicenseDatumVon))
            Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_TEST_END, DateToCompactDate(_LicenseDatumBis))
            Retval = True
        Catch ex As Exception
            Retval = False
        End Try
        Return Retval

    End Function

    ''' <summary>
    ''' Writes the names in plain text and the UID, version, period and count as one encrypted
    ''' colon-joined key. Returns False when the licenses are invalid or the slot has no UID.
    ''' </summary>
    Friend Function SaveLicense(ToolIndex As Integer) As Boolean
        Dim Retval As Boolean
        Dim ToolIndexString As String
        Dim RegToolKeyPath As String
        If ValidLicenses And _Licenses(ToolIndex - 1).LicUID <> "" Then
            Try

                ' Two-digit formatting matches the key names that ReadLicense builds, such as 07
                ' for tool 7.
                ToolIndexString = Format(ToolIndex, "00")
                RegToolKeyPath = "Software\" & REG_KEY_LIC_BASE & _LicenseVersion & REG_KEY_LIC & ToolIndexString
                Registry.SetValue(MACHINE_ROOT & "\" & RegToolKeyPath, REG_TOOL_SHORT_NAME, _Licenses(ToolIndex - 1).LicShortName)
                Registry.SetValue(MACHINE_ROOT & "\" & RegToolKeyPath, REG_TOOL_NAME, _Licenses(ToolIndex - 1).LicName)

                Registry.SetValue(MACHINE_ROOT & "\" & RegToolKeyPath, REG_TOOL_KEY, CryptText(CombineToolKey(_Licenses(ToolIndex - 1).LicUID,
                                                 _Licenses(ToolIndex - 1).LicSEVersion,
                                                DateToCompactDate(_LicenseDatumVon), DateToCompactDate(_LicenseDatumBis), _LicenseCount)))
                Retval = True
            Catch ex As Exception
                Retval = False
            End Try
        End If
        Return Retval
    End Function

    ''' <summary>
    ''' Counts calendar days including the end day. For an end date at midnight and today at noon
    ''' two days earlier, 1.5 days truncates to 1, plus 1 gives 2. One day after the end gives -1.5,
    ''' which truncates to -1, plus 1 gives 0. Normal licenses report a fixed 1000.
    ''' </summary>
    Friend Function DaysToLicenseEnd(today As Date) As Integer
        If _LicenseForm = eLicenseForm.Normal Then Return 1000
        Dim daysleft As Integer = (_LicenseDatumBis - today).Days + 1
        If daysleft < 0 Then Return 0
        Return daysleft
    End Function

    '
    '   Methods
    '
    Private Function ReadLicense(ToolIndex As Integer) As Boolean
        Dim FromDateCompact As String
        Dim LicCount As Integer
        Dim ToDateCompact As String
        Dim Retval As Boolean = False
        Dim SEVersion As Integer = 0
        Dim LicID As String = ""
        Dim CryptLicID As String
        Dim RegToolKeyPath As String
        FromDateCompact = ""
        ToDateCompact = ""
        Retval = False
        ' Ensures the array exists so its length can be compared below.
        If _Licenses Is Nothing Then ReDim _Licenses(0)
        Try
            RegToolKeyPath = "Software\" & REG_KEY_LIC_BASE & _LicenseVersion.ToString & REG_KEY_LIC & Format(ToolIndex, "00")
            CryptLicID = Registry.GetValue(MACHINE_ROOT & "\" & RegToolKeyPath, REG_TOOL_KEY, "")
            If Not String.IsNullOrEmpty(CryptLicID) Then
                If ToolIndex > _Licenses.Length Then
                    ' Grows the array to hold this tool while keeping the entries already read, so
                    ' the array length tracks the highest tool number found.
                    ReDim Preserve _Licenses(ToolIndex - 1)
                End If
                ' The split result is not checked; fields it could not fill keep their initial
                ' values, and the method still returns True because the key existed.
                SplitToolKey(DecryptText(CryptLicID), LicID, SEVersion, FromDateCompact, ToDateCompact, LicCount)
                With _Licenses(ToolIndex - 1)
                    .LicUID = LicID
                    .LicSEVersion = SEVersion
                    .LicIndex = ToolIndex
                    .LicStartDate = CompactDateToDate(FromDateCompact)
                    .LicEndDate = CompactDateToDate(ToDateCompact)
                    .LicenseCount = LicCount
                    .LicShortName = Registry.GetValue(MACHINE_ROOT & "\" & RegToolKeyPath, REG_TOOL_SHORT_NAME, "")
                    .LicName = Registry.GetValue(MACHINE_ROOT & "\" & RegToolKeyPath, REG_TOOL_NAME, "")

                End With
                Retval = True
            End If
        Catch ex As Exception
        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Produces "form:count:start:end" with the form written by name and the dates as yyyyMMdd,
    ''' which is the layout SplitLicenseProps expects.
    ''' </summary>
    Private Function CombineLicenseProps() As String
        If ValidLicenses Then
            Return String.Join(":", LicenseForm, LicenseCount, DateToCompactDate(LicenseValidFrom), DateToCompactDate(LicenseValidTo))

        Else
            Return ""
        End If


    End Function

    ''' <summary>
    ''' Reverses CombineLicenseProps. Fewer than four fields, or a non-numeric count, throws, sets
    ''' the form to Unknown and records an error.
    ''' </summary>
    Private Function SplitLicenseProps(LicProps As String, ByRef LicForm As eLicenseForm, ByRef LicCount As Integer, ByRef FromDate As String, ByRef ToDate As String) As Boolean
        Dim Retval As Boolean
        Dim CSplit As String() = LicProps.Split(":"c)
        Try
            Dim FormOK As Boolean = [Enum].TryParse(CSplit(0), LicForm)
            LicCount = CType(CSplit(1), Integer)
            FromDate = CompactDateToDate(CSplit(2))
            ToDate = CompactDateToDate(CSplit(3))
            Retval = True
        Catch ex As Exception
            LicForm = eLicenseForm.Unknown
            AddErrorText("License Manipulated!!")
            Retval = False
        End Try
        Return Retval

    End Function

    ''' <summary>
    ''' Builds "uid:version:start:end:count"; SplitToolKey reads it back.
    ''' </summary>
    Private Function CombineToolKey(UID As String, Version As Integer, FromDate As String, ToDate As String, LicenseCount As Integer) As String
        Dim Retval As String
        Retval = UID & ":" & Version.ToString & ":" & FromDate & ":" & ToDate & ":" & LicenseCount.ToString
        Return Retval
    End Function

    Private Function SplitToolKey(Key As String, ByRef UID As String, ByRef Version As Integer, ByRef FromDate As String, ByRef ToDate As String, ByRef LicenseCount As Integer) As Boolean
        Dim Retval As Boolean
        Dim CSplit As String() = Key.Split(":"c)
        Try
            UID = CSplit(0)
            Version = CType(CSplit(1), Integer)
            FromDate = CSplit(2)
            ToDate = CSplit(3)
            ' Older keys with only four fields default to a count of 1.
            If CSplit.Count > 4 Then
                LicenseCount = CType(CSplit(4), Integer)
            Else
                LicenseCount = 1
            End If
            Retval = True
        Catch ex As Exception
            Retval = False

        End Try
        Return Retval
    End Function

    ''' <summary>
    ''' Converts yyyyMMdd text by rearranging it to dd.MM.yyyy and parsing it with the de-DE
    ''' culture, whose date order matches that text. "0", input of six or fewer characters, and
    ''' unparsable text all give the 1800 sentinel.
    ''' </summary>
    Private Function CompactDateToDate(DateIn As String) As Date
        If DateIn = "0" Then Return #1/1/1800#
        Dim RetDate As Date
        Dim uscult As New System.Globalization.CultureInfo("de-DE", True)
        Dim RetDateString As String
        If DateIn.Length > 6 Then
            RetDateString = DateIn.Substring(6, 2) & "." & DateIn.Substring(4, 2) & "." & DateIn.Substring(0, 4)
        Else
            RetDateString = "01.01.1800"
        End If

        Try
            RetDate = Date.Parse(RetDateString, uscult, Globalization.DateTimeStyles.NoCurrentDateDefault)
        Catch ex As Exception
            RetDate = #1/1/1800#
        End Try

        Return RetDate
    End Function

    ''' <summary>
    ''' Inverse of CompactDateToDate, producing yyyyMMdd.
    ''' </summary>
    Private Function DateToCompactDate(DateIn As Date) As String
        Return Format(DateIn, "yyyy") & Format(DateIn, "MM") & Format(DateIn, "dd")
    End Function

    ''' <summary>
    ''' Opens SOFTWARE under the chosen root with write access and deletes the subtree named by
    ''' ValueName below SubKey. Any other root leaves the base key Nothing, and the resulting
    ''' exception makes the method return False.
    ''' </summary>
    Private Function DeleteKey(Root As String, SubKey As String, ValueName As String) As Boolean
        Dim Retval As Boolean
        Dim RegBaseKey As Microsoft.Win32.RegistryKey = Nothing
        Dim RegLicKey As Microsoft.Win32.RegistryKey = Nothing
        Retval = False
        Try
            If Root = USER_ROOT Then
                RegBaseKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
            ElseIf Root = MACHINE_ROOT Then
                RegBaseKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
            End If
            Try
                RegLicKey = RegBaseKey.OpenSubKey(SubKey, True)
                If RegLicKey IsNot Nothing Then
                    RegLicKey.DeleteSubKeyTree(ValueName)
                    Retval = True
                End If
            Catch ex As Exception
                Retval = False
            End Try
            ' Both keys are closed whether or not the delete succeeded.
            If RegLicKey IsNot Nothing Then RegLicKey.Close()
            If RegBaseKey IsNot Nothing Then RegBaseKey.Close()
        Catch ex As Exception
            Retval = False
        End Try
        Return Retval

    End Function

    ''' <summary>
    ''' Compares the state loaded from the encrypted properties with the plain registry values. The
    ''' checks run in the order form, count, start date, end date, and the first difference records
    ''' an error and clears validity. If no encrypted value existed and everything matches, the
    ''' encrypted properties are written so later reads have them to compare against.
    ''' </summary>
    Private Sub CheckLicenseValues(FoundCryptLic As Boolean, ClearLicForm As eLicenseForm, ClearLicCount As Integer, ClearLicStart As Date, ClearLicEnd As Date)
        If _LicenseForm <> ClearLicForm Then
            AddErrorText("License form changed")
            _ValidLicenses = False
        Else
            If _LicenseCount <> ClearLicCount Then
                AddErrorText("License count changed")
                _ValidLicenses = False
            Else
                ' Dates are compared only for non-Normal forms, matching ReadAllLicenses, which
                ' reads plain dates only for those forms.
                If _LicenseForm <> eLicenseForm.Normal Then
                    If _LicenseDatumVon <> ClearLicStart Then
                        AddErrorText("License start date changed")
                        _ValidLicenses = False
                    Else
                        If _LicenseDatumBis <> ClearLicEnd Then
                            AddErrorText("License end date changed")
                            _ValidLicenses = False
                        Else
                            If Not FoundCryptLic And ValidLicenses Then
                                Dim RegVersionPath As String = "Software\" & REG_KEY_LIC_BASE & _LicenseVersion.ToString
                                Try
                                    Registry.SetValue(MACHINE_ROOT & "\" & RegVersionPath, REG_LIC_PROPS, CryptText(CombineLicenseProps))
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Appends with a comma separator. The text is never cleared in this class, so messages
    ''' accumulate across calls.
    ''' </summary>
    Private Sub AddErrorText(Err As String)
        If Not String.IsNullOrEmpty(_LicenseErrorText) Then
            _LicenseErrorText &= ", "
        End If
        _LicenseErrorText &= Err

    End Sub

    ''' <summary>
    ''' For Normal licenses, a tool must carry sentinel dates for both ends; otherwise the form is
    ''' downgraded to Unknown. For other forms, the tool's period must equal the global period
    ''' exactly.
    ''' </summary>
    Private Function CheckToolDateInterval(Lic As tLicense) As Boolean
        If _LicenseForm = eLicenseForm.Normal Then
            If Lic.LicStartDate = #1/1/1800# And Lic.LicEndDate = #1/1/1800# Then
                Return True
            Else
                _LicenseForm = eLicenseForm.Unknown
                Return False
            End If
        Else
            If (Lic.LicStartDate <> _LicenseDatumVon) Or (Lic.LicEndDate <> _LicenseDatumBis) Then
                AddErrorText(String.Format("Tool {0} has different license date interval", Lic.LicShortName))
                Return False
            Else
                Return True
            End If
        End If
    End Function

End Class

' Loads a per-application, per-culture table of strings from text files named like
' App_lan_de-DE.txt in one directory and hands them out by key. The two-argument-plus-path
' constructor and the AppName and Language setters all run BuildLangFileName and then
' LoadLangStrings, so the path must be set before a name or culture can be resolved.
' LoadLangStrings fills the sorted list with keys of the form section.key. GetNLString and
' GetNLInt read from that list, and GetNLString expands backslash escapes and numbered inserts.
' Problems are collected as text in LastError, which each setter and lookup clears first.
Imports Microsoft.VisualBasic.FileIO

Public Class NLS
    Private Const DEFAULT_LANG As String = "de-DE"
    Private _AppName As String
    Private _Language As String
    Private _LangFileName As String
    Private _LangFilePath As String

    Private _LastError As String

    ' Error codes 
    Public Const NLERR_NO_ERROR = 0
    Public Const NLERR_NO_STRING = 1
    Public Const NLERR_NO_INSERT_VALUE = 2
    Public Const NLERR_NO_VALID_NUMBER = 3

    ' Strings for application
    Private _MyStrings As New SortedList

    ' constructor
    Public Sub New()
        _Language = DEFAULT_LANG
        _LangFileName = ""
        _LangFilePath = ""
        _LastError = ""
    End Sub

    Public Sub New(ByVal App As String, _
             ByVal Language As String, _
                  ByVal Path As String)

        _LastError = ""
        _AppName = App
        _Language = Language
        ' Goes through the property setter so the trailing backslash is added; it must run before
        ' BuildLangFileName, which returns Nothing while the path is empty.
        LangFilePath = Path
        _LangFileName = BuildLangFileName()
        LoadLangStrings()
    End Sub

    Public Property AppName() As String
        Get
            Return _AppName
        End Get
        Set(ByVal value As String)
            _LastError = ""
            _AppName = value
            ' Comparing a VB string with Nothing treats Nothing as "", so an unresolved file name
            ' (returned as "") also skips the reload.
            If BuildLangFileName() <> Nothing Then
                LoadLangStrings()
            End If
        End Set
    End Property

    Public Property Language() As String
        Get
            Return _Language
        End Get
        Set(ByVal value As String)
            _LastError = ""
            _Language = value
            If BuildLangFileName() = Nothing Then
                Exit Property
            End If

            If _LangFilePath = "" Then Exit Property

            ' A return of -1 means no path or no file. The language then falls back to de-DE once,
            ' and the result of that second load is not checked.
            Dim iRC As Integer = LoadLangStrings()
            If iRC = -1 Then
                _Language = DEFAULT_LANG

                If BuildLangFileName() = Nothing Then Exit Property
                LoadLangStrings()
            End If
        End Set
    End Property

    Public ReadOnly Property LangFileName() As String
        Get
            Return _LangFileName
        End Get
    End Property

    Public Property LangFilePath() As String
        Get
            ' The setter always stores a trailing backslash, so the getter strips one character;
            ' e.g. setting "C:\lang" stores "C:\lang\" and returns "C:\lang".
            If String.IsNullOrEmpty(_LangFilePath) Then Return _LangFilePath
            Return _LangFilePath.Substring(0, _LangFilePath.Length - 1)
        End Get
        Set(ByVal value As String)
            _LastError = ""
            _LangFilePath = value

            'control the ending backslash
            If _LangFilePath <> "" Then
                If Right(_LangFilePath, 1) <> "\" Then
                    _LangFilePath &= "\"
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property LastError() As String
        Get
            Return _LastError
        End Get
    End Property

    Public Function BuildLangFileName() As String
        Dim Culture As String = ""

        'build the file name
        If _AppName = Nothing Or _LangFilePath = Nothing Then
            _LangFileName = Nothing
            Return Nothing
        End If

        ' Culture may be replaced by the one actually found; e.g. asking for de-AT when only
        ' App_lan_de-DE.txt exists changes _Language to de-DE.
        If _Language = Nothing Then _Language = DEFAULT_LANG

        ' now build the filename (an error is possible here)
        _LangFileName = GetLangFilename(_AppName, _Language, _LangFilePath, Culture)
        If Culture <> "" Then
            _Language = Culture
        End If

        Return _LangFileName
    End Function

    ''' <summary>
    ''' Key must include its section prefix, e.g. "msg.hello", and is lowercased to match the stored
    ''' keys. RC is 0 on success, NLERR_NO_STRING for an unknown key (result "?Key?"), or the code
    ''' of the last insert processed.
    ''' </summary>
    Public Function GetNLString(ByVal Key As String, ByRef RC As Integer, ByVal ParamArray SubData() As String) As String
        _LastError = ""
        Dim res As String = ""
        ' check inputs
        Dim iSubCount As Integer = If(SubData Is Nothing, 0, SubData.Length)

        RC = 0

        'does the key exist?
        Dim sKey As String = Key.ToLower()
        Dim sData As String
        If _MyStrings.ContainsKey(sKey) Then
            sData = _MyStrings.GetByIndex(_MyStrings.IndexOfKey(sKey))
        Else
            RC = NLERR_NO_STRING
            res = "?" & Key & "?"
            Return res
        End If

        ' Each segment after the first starts with an escape letter. E.g. "Hello\sWorld\nBye"
        ' splits into Hello, sWorld, nBye and yields "Hello World", a newline, then "Bye".
        Dim lSubs() As String = sData.Split("\")

        For i As Integer = 0 To lSubs.Length - 1
            ' An empty interior segment comes from a doubled backslash. E.g. "a\\b" splits into a,
            ' "", b, which appends "\". The next branch then sees res ending in "\" and adds "b"
            ' literally, giving "a\b".
            If lSubs(i) = "" And (i > 0 And i < lSubs.Length - 1) Then
                res &= "\"
            ElseIf i > 0 And Not res.EndsWith("\") Then
                If lSubs(i).StartsWith("n") Then
                    res &= vbNewLine & lSubs(i).Substring(1)
                ElseIf lSubs(i).StartsWith("s") Then
                    res &= " " & lSubs(i).Substring(1)
                ElseIf lSubs(i).StartsWith("t") Then
                    res &= vbTab & lSubs(i).Substring(1)
                ElseIf lSubs(i).StartsWith("l") Then
                    res &= vbLf & lSubs(i).Substring(1)
                ElseIf lSubs(i).StartsWith("r") Then
                    res &= vbCr & lSubs(i).Substring(1)
                ElseIf lSubs(i).StartsWith("(") Then
                    ' "\(0)kg" passes "0)kg" to getInsert, which yields SubData(0) followed by
                    ' "kg". Each insert resets RC, so an earlier insert error can be overwritten
                    ' by a later success.
                    res &= getInsert(lSubs(i).Substring(1), SubData, RC)
                ElseIf lSubs(i).StartsWith("*") Then
                    'commented out, so not visible
                    Return res
                Else
                    res &= lSubs(i)
                End If
            Else
                res &= lSubs(i)
            End If
        Next

        Return res
    End Function

    Public Function GetNLInt(ByVal Key As String, ByRef RC As Integer) As Integer
        _LastError = ""
        GetNLInt = 0
        RC = 0

        'does the key exist?
        Dim sKey As String = Key.ToLower()
        Dim sData As String
        If _MyStrings.ContainsKey(sKey) Then
            sData = _MyStrings.GetByIndex(_MyStrings.IndexOfKey(sKey)).ToString
        Else
            RC = NLERR_NO_STRING
            GetNLInt = 0
            Exit Function
        End If

        Try
            ' Any parse failure leaves the result at 0 with RC set to NLERR_NO_VALID_NUMBER.
            GetNLInt = Integer.Parse(sData)
        Catch ex As Exception
            RC = NLERR_NO_VALID_NUMBER
        End Try
    End Function

    Private Function LangFileString(ByVal App As String, ByVal Culture As String) As String
        Return App & "_lan_" & Culture & ".txt"
    End Function

    Private Function LangSearchFileString(ByVal App As String, ByVal Culture As String) As String
        ' The culture needs at least two characters; "de-AT" gives the pattern
        ' "App_lan_de-??.txt", where each ? matches one character.
        Return App & "_lan_" & Culture.Substring(0, 2).ToLower() & "-??.txt"
    End Function

    Private Function GetLangFilename(ByVal Appl As String, ByVal Culture As String, ByVal Path As String, ByRef ResultCulture As String) As String
        ResultCulture = ""
        Dim nlFile As String = ""

        ' A missing directory returns "" without setting LastError.
        If IO.Directory.Exists(Path) = True Then
            'First: try to find the complete version like APP_lan_<lang-Country>.txt
            Dim s As String = LangFileString(Appl, Culture)
            If IO.File.Exists(Path & s) Then
                ResultCulture = Culture
                nlFile = s
            Else
                ' can't find it, try to find a file which equals to the first two digits (language part like de or en)
                Try
                    Dim aFiles() As String = IO.Directory.GetFiles(Path, LangSearchFileString(Appl, Culture), IO.SearchOption.TopDirectoryOnly)

                    For Each f As String In aFiles
                        Dim fi As New IO.FileInfo(f)
                        nlFile = fi.Name
                        ' Takes the five characters before ".txt", e.g. "de-DE" from
                        ' "App_lan_de-DE.txt". When several files match, the last one listed wins.
                        ResultCulture = f.Substring(f.IndexOf(".txt") - 5, 5)
                    Next

                    If nlFile = "" Then
                        _LastError = "No file found, looking for:" & vbCrLf & s & " or " & LangSearchFileString(Appl, Culture) & vbCrLf & "in" & vbCrLf & Path
                    End If
                Catch ex As Exception

                End Try
            End If
        End If

        Return nlFile
    End Function

    ''' <summary>
    ''' sData is the text after "(". Results: "" gives "("; ")x" gives "(?)x"; "ab)x" gives
    ''' "(?ab?)x"; "5)x" with two values gives "?(5)&lt;-Data?x". Every failure sets
    ''' NLERR_NO_INSERT_VALUE.
    ''' </summary>
    Private Function getInsert(ByVal sData As String, ByVal Subs() As String, ByRef RC As Integer) As String
        RC = NLERR_NO_ERROR

        Try
            If sData = "" Then
                RC = NLERR_NO_INSERT_VALUE
                Return "("
            End If

            Dim sSub() As String = Split(sData, ")")
            If sSub(0) = "" Then
                RC = NLERR_NO_INSERT_VALUE
                Return "(?)" & sData.Substring(1)
            End If

            Dim iNum As Integer
            Try
                iNum = Integer.Parse(sSub(0))
            Catch ex As Exception
                iNum = -1
            End Try

            ' Check for numeric index on insert value
            If iNum < 0 Then
                RC = NLERR_NO_INSERT_VALUE
                Return "(?" & sSub(0) & "?" & sData.Substring(sSub(0).Length)
            End If

            ' Ok, we have a valid index, so check if it is available
            If iNum <= Subs.Length - 1 Then
                ' Yes, the replace value is available
                Return Subs(iNum) & sData.Substring(sSub(0).Length + 1)
            Else
                ' No, the replace value is not available
                RC = NLERR_NO_INSERT_VALUE
                Return "?(" & sSub(0) & ")<-Data?" & sData.Substring(sSub(0).Length + 1)
            End If
        Catch ex As Exception
            RC = NLERR_NO_INSERT_VALUE
            getInsert = "Fehler in Method getInsert(): " & Err.Description
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of stored entries, or -1 when the path is empty or the file is missing.
    ''' In the -1 case the previously loaded strings stay in place, because the list is only cleared
    ''' once the file is open.
    ''' </summary>
    Private Function LoadLangStrings() As Integer
        ' Check path
        If _LangFilePath = Nothing Then
            _LastError &= vbCrLf & "no path to language file "
            Return -1
        End If

        ' Check if file exists and process it
        If My.Computer.FileSystem.FileExists(_LangFilePath & _LangFileName) Then
            Using LangFile As New TextFieldParser(_LangFilePath & _LangFileName)
                LangFile.TextFieldType = FieldType.Delimited
                LangFile.SetDelimiters("=")
                ' Lines starting with ' or ; are skipped as comments. Each remaining line is split
                ' at every "=", so for "a=b=c" only "b" is kept as the value.
                LangFile.CommentTokens = {"'", ";"}

                ' Entries that appear before any [section] header are stored under this default
                ' section name.
                Dim CurrentSectionName As String = "Msg"

                If _MyStrings.Count > 0 Then _MyStrings.Clear()

                While Not LangFile.EndOfData
                    Try
                        Dim sData As String() = LangFile.ReadFields()
                        ' A single field starting with "[" is a section header; "[Err]" becomes
                        ' "err". Without a closing bracket, everything after "[" is used.
                        If sData.Length = 1 And sData(0).StartsWith("[") Then
                            Dim iPos As Integer = sData(0).IndexOf("]")
                            If iPos <= 0 Then
                                CurrentSectionName = sData(0).Substring(1, sData(0).Length - 1).ToLower
                            Else
                                CurrentSectionName = sData(0).Substring(1, iPos - 1).ToLower
                            End If

                        ElseIf sData.Length > 1 Then
                            Dim ikey As String = sData(0).ToLower
                            Dim v As String = sData(1)
                            Try
                                ' A duplicate section.key makes Add throw; the first value is kept
                                ' and the clash is logged.
                                _MyStrings.Add(CurrentSectionName & "." & ikey, v)
                            Catch ex As Exception
                                ' LineNumber already points past the line just read, hence the
                                ' minus one.
                                _LastError &= vbNewLine & "Line " & LangFile.LineNumber - 1 & " in " & LangFileName & vbNewLine & ex.Message
                            End Try
                        End If

                    Catch ex As MalformedLineException
                        _LastError &= vbNewLine & "Line " & ex.Message & " is not valid and will be skipped."
                        ' Besides logging, this shows a modal message box for each malformed line,
                        ' which blocks until it is dismissed.
                        MsgBox("Line " & ex.Message & "is not valid and will be skipped.")

                    End Try

                End While
            End Using

            Return _MyStrings.Count

        Else
            ' File does not exist
            _LastError &= vbNewLine & "no file for culture: " & _Language & " in" & vbNewLine & _LangFilePath & vbNewLine & vbNewLine & "looking for file: " & _LangFileName
            Return -1
        End If

    End Function
End Class

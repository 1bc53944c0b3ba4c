Namespace Global.VALRETIA.Common

    ''' <summary>
    ''' Command line parser. An argument has a short form "-x" and a long form "--name" (any case),
    ''' takes a number of values or none, and calls its handler with each value ("" for none).
    ''' Values may hold environment variables (%NAME%) and a leading "~" for the user's folder.
    ''' </summary>
    Public Class CommandParser

        ''' <summary>
        ''' Only Required changes behaviour: Parse reports missing required arguments, and the help
        ''' text marks them "(required)".
        ''' </summary>
        Public Enum Flags
            [Optional] = 0
            Required = 1
        End Enum

        ''' <summary>
        ''' One registered argument. ValueCount is how many following tokens Parse takes as values,
        ''' and Handler is called once per value.
        ''' </summary>
        Private Class ArgumentDefinition
            Friend ShortName As String
            Friend LongName As String
            Friend Description As String
            Friend ValueName As String
            Friend ValueCount As Integer
            Friend Flag As Flags
            Friend Handler As Action(Of CommandParser, String)
        End Class

        Private _Title As String
        ''' <summary>
        ''' Kept in registration order, which sets the help order. When names repeat, Find returns
        ''' the first match.
        ''' </summary>
        Private _Arguments As New List(Of ArgumentDefinition)
        ''' <summary>
        ''' This list and the next are cleared at the start of each Parse call, so they hold only
        ''' the last parse's results.
        ''' </summary>
        Private _UnknownCommands As New List(Of String)
        Private _MissingRequiredCommands As New List(Of String)

        Public Sub New(ByVal Title As String)
            _Title = Title
        End Sub

        Public ReadOnly Property UnknownCommands() As List(Of String)
            Get
                Return _UnknownCommands
            End Get
        End Property

        ''' <summary>
        ''' Required arguments not given, and arguments given without their values.
        ''' </summary>
        Public ReadOnly Property MissingRequiredCommands() As List(Of String)
            Get
                Return _MissingRequiredCommands
            End Get
        End Property

        ''' <summary>
        ''' The only overload that takes values; arguments registered through it are always
        ''' Optional.
        ''' </summary>
        Public Sub Argument(ByVal ShortName As String, ByVal LongName As String, ByVal Description As String, ByVal ValueName As String, ByVal ValueCount As Integer, ByVal Handler As Action(Of CommandParser, String))
            _Arguments.Add(New ArgumentDefinition With {.ShortName = ShortName, .LongName = LongName, .Description = Description,
                                                        .ValueName = ValueName, .ValueCount = ValueCount, .Flag = Flags.Optional, .Handler = Handler})
        End Sub

        ''' <summary>
        ''' Argument without values that is Optional.
        ''' </summary>
        Public Sub Argument(ByVal ShortName As String, ByVal LongName As String, ByVal Description As String, ByVal Handler As Action(Of CommandParser, String))
            Argument(ShortName, LongName, Description, Flags.Optional, Handler)
        End Sub

        ''' <summary>
        ''' The only way to register a Required argument, and such an argument takes no values.
        ''' </summary>
        Public Sub Argument(ByVal ShortName As String, ByVal LongName As String, ByVal Description As String, ByVal Flag As Flags, ByVal Handler As Action(Of CommandParser, String))
            _Arguments.Add(New ArgumentDefinition With {.ShortName = ShortName, .LongName = LongName, .Description = Description,
                                                        .ValueName = "", .ValueCount = 0, .Flag = Flag, .Handler = Handler})
        End Sub

        ''' <summary>
        ''' Parses the command line of this process and calls the handlers in the order given.
        ''' </summary>
        Public Sub Parse()
            ' Element 0 of GetCommandLineArgs is the program itself, so scanning starts at index
            ' 1.
            Dim args() As String = Environment.GetCommandLineArgs()
            Dim given As New List(Of ArgumentDefinition)
            Dim i As Integer = 1
            _UnknownCommands.Clear()
            _MissingRequiredCommands.Clear()
            While i < args.Length
                Dim arg As ArgumentDefinition = Find(args(i))
                ' A token that is not a registered argument is recorded and skipped. This includes
                ' extra tokens after an argument's values; for example, "-q extra" makes "extra"
                ' unknown.
                If arg Is Nothing Then
                    _UnknownCommands.Add(args(i))
                    i += 1
                Else
                    given.Add(arg)
                    i += 1
                    ' An argument without values still calls its handler once, with "".
                    If arg.ValueCount = 0 Then
                        arg.Handler(Me, "")
                    Else
                        For n As Integer = 1 To arg.ValueCount
                            ' A value is missing when the tokens run out or the next token is
                            ' itself a registered argument. For "-q -f", with -f taking one value,
                            ' i reaches the end after -f, so its usage is recorded and its handler
                            ' is not called. An unregistered dash token is taken as a value.
                            If i >= args.Length OrElse Find(args(i)) IsNot Nothing Then
                                _MissingRequiredCommands.Add(Usage(arg))
                                ' Values already handed over stay with the handler; the remaining
                                ' ones are neither read nor counted.
                                Exit For
                            End If
                            arg.Handler(Me, ExpandValue(args(i)))
                            i += 1
                        Next
                    End If
                End If
            End While
            ' The given list holds the definitions that were actually met, so a Required argument
            ' counts as present even when its values were missing.
            For Each arg As ArgumentDefinition In _Arguments
                If arg.Flag = Flags.Required AndAlso Not given.Contains(arg) Then
                    _MissingRequiredCommands.Add(Usage(arg))
                End If
            Next
        End Sub

        Public Function GetHelp() As String
            Dim sb As New System.Text.StringBuilder
            sb.AppendLine(_Title)
            sb.AppendLine("Arguments:")
            For Each arg As ArgumentDefinition In _Arguments
                ' PadRight(44) aligns the descriptions. A longer usage string pushes its
                ' description right and is not cut off.
                sb.AppendLine("  " & Usage(arg).PadRight(44) & " " & arg.Description & If(arg.Flag = Flags.Required, " (required)", ""))
            Next
            Return sb.ToString()
        End Function

        Private Function Find(ByVal Token As String) As ArgumentDefinition
            ' "--" is tested first because a long form also starts with "-". Long names match
            ' ignoring case; short names are compared with =, so under the default Option Compare
            ' Binary case matters.
            If Token.StartsWith("--") Then
                Return _Arguments.Find(Function(a) String.Equals(a.LongName, Token.Substring(2), StringComparison.OrdinalIgnoreCase))
            ElseIf Token.StartsWith("-") Then
                Return _Arguments.Find(Function(a) a.ShortName = Token.Substring(1))
            End If
            ' A token without a leading dash never matches, so it ends up as unknown or is taken
            ' as a value.
            Return Nothing
        End Function

        Private Function Usage(ByVal Arg As ArgumentDefinition) As String
            ' With ShortName "f", LongName "filename", ValueName "Path to license file" and one
            ' value, this gives "-f, --filename <Path to license file>".
            Dim s As String = "-" & Arg.ShortName & ", --" & Arg.LongName
            For n As Integer = 1 To Arg.ValueCount
                s &= " <" & Arg.ValueName & ">"
            Next
            Return s
        End Function

        Private Function ExpandValue(ByVal Value As String) As String
            ' Environment variables are expanded first; names that are not defined stay as
            ' written. "~" is replaced only on its own or before a slash, so "~/lic.txt" becomes
            ' the profile folder plus "/lic.txt", while "~x" is left alone.
            Value = Environment.ExpandEnvironmentVariables(Value)
            If Value = "~" OrElse Value.StartsWith("~/") OrElse Value.StartsWith("~\") Then
                Value = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & Value.Substring(1)
            End If
            Return Value
        End Function

    End Class

End Namespace

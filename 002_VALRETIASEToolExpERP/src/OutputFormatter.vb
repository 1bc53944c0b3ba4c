Imports System.IO
Imports System.Text
Imports log4net
Imports VALRETIA.Framework.Interfaces

''' <summary>
''' Writes the transfer as text files for the ERP import: node (item) files with the element fields
''' and BOM files with the structure fields, as the output options say.
''' </summary>
''' <remarks>File names come from NodeFilePattern/BomFilePattern, where {0} is the element ID and {1}
''' its revision (the top element's for a file that holds all nodes or all BOMs). Every record may
''' start with a [section] line; a file starts with a header line of the field titles. The fields of
''' a record go on one line, joined by the field separator, or one per line; with titles each value is
''' written as title, title separator, value.</remarks>
Public Class OutputFormatter
    Implements ITransferOutputFormatter

    Private logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Private Const DEFAULT_NODE_FILE_PATTERN As String = "N_{0}.txt"
    Private Const DEFAULT_BOM_FILE_PATTERN As String = "B_{0}.txt"

    Private _Options As ITransferOutputOptions
    Private _Encoding As Encoding
    Private _TopElement As ITransferOptions.TransferElement
    'Files written in this run, to write the header line only once per file
    Private _StartedFiles As New List(Of String)

    Public Property ErrText As String = "" Implements ITransferOutputFormatter.ErrText

    ''' <summary>
    ''' Checks the target path (created when missing) and the encoding; deletes the files found in the
    ''' target path and its subdirectories when DeleteExistingFiles is set.
    ''' </summary>
    Public Function InitOutput(ByVal OutputOptions As ITransferOutputOptions, ByVal Parser As ITransferInputParser) As Boolean Implements ITransferOutputFormatter.InitOutput
        _Options = OutputOptions
        _TopElement = Parser.TopElement
        _StartedFiles.Clear()
        ErrText = ""
        Try
            _Encoding = Encoding.GetEncoding(_Options.OutputEncoding)
        Catch ex As Exception
            ErrText = String.Format("Output encoding ""{0}"" not valid: {1}", _Options.OutputEncoding, ex.Message)
            Return False
        End Try
        Try
            Directory.CreateDirectory(_Options.TargetPath)
            If _Options.DeleteExistingFiles Then
                For Each OldFile As String In Directory.GetFiles(_Options.TargetPath, "*", SearchOption.AllDirectories)
                    File.Delete(OldFile)
                Next
            End If
            ' Proves that the folder can be written before the first file is started
            Dim TestFile As String = Path.Combine(_Options.TargetPath, Path.GetRandomFileName())
            File.WriteAllText(TestFile, "")
            File.Delete(TestFile)
        Catch ex As Exception
            ErrText = String.Format("Target path ""{0}"" not writable: {1}", _Options.TargetPath, ex.Message)
            Return False
        End Try
        logger.InfoFormat("Output to {0} ({1})", _Options.TargetPath, _Encoding.WebName)
        Return True
    End Function

    ''' <summary>One record per element: into its own file (in a subdirectory named after its ID) or all into one file.</summary>
    Public Function WriteNodes(ByVal TConfig As ITransferOptions, ByVal Parser As ITransferInputParser) As Boolean Implements ITransferOutputFormatter.WriteNodes
        Dim Titles As List(Of String) = TConfig.ElementFields.Select(Function(f) f.Name).ToList()
        Try
            For Each Element As ITransferOptions.TransferElement In Parser.ElementList
                Dim Values As List(Of ITransferOptions.TransferFieldData) = Parser.ReadInputNodeValuesForItem(Element)
                If Parser.ErrText <> "" Then Return False
                Dim Text As New StringBuilder
                With _Options
                    AppendSection(Text, .NodeSectionName)
                    AppendFields(Text, Titles, Values, .OneFieldPerLine, .EnableFieldTitles, .NodeTitleSeparator, .NodeFieldSeparator)
                    WriteRecord(NodeFileName(Element), Text.ToString, .EnableNodeHeader, Titles, .NodeFieldSeparator)
                End With
            Next
        Catch ex As Exception
            ErrText = ex.Message
            logger.Error(ErrText)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' One record per assembly, with a line (or block) per child: into a file per assembly or one file
    ''' for all, or into the assembly's node file. Nothing is written in the Basic mode.
    ''' </summary>
    Public Function WriteBom(ByVal TConfig As ITransferOptions, ByVal Parser As ITransferInputParser) As Boolean Implements ITransferOutputFormatter.WriteBom
        If _Options.OutputGeneralMode = ITransferOutputOptions.eOutputMode.Basic Then Return True
        Dim Titles As List(Of String) = TConfig.StructureFields.Select(Function(f) f.Name).ToList()
        Try
            For Each Asm As ITransferOptions.TransferElement In Parser.UniqueAsmElementList
                Dim Lines As List(Of List(Of ITransferOptions.TransferFieldData)) = Parser.ReadInputBomValuesForItem(Asm)
                If Parser.ErrText <> "" Then Return False
                Dim Text As New StringBuilder
                With _Options
                    AppendSection(Text, .BomSectionName)
                    For Each Line As List(Of ITransferOptions.TransferFieldData) In Lines
                        AppendFields(Text, Titles, Line, .OneBomFieldPerLine, .EnableBomTitles, .BomTitleSeparator, .BomFieldSeparator)
                        ' an empty line parts the children when each field has its own line
                        If .OneBomFieldPerLine Then Text.AppendLine()
                    Next
                    WriteRecord(BomFileName(Asm), Text.ToString, .EnableBomHeader, Titles, .BomFieldSeparator)
                End With
            Next
        Catch ex As Exception
            ErrText = ex.Message
            logger.Error(ErrText)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>Every record is written when it is complete, so there is nothing left open.</summary>
    Public Function FinalizeOuput() As Boolean Implements ITransferOutputFormatter.FinalizeOuput
        logger.InfoFormat("{0} file(s) written", _StartedFiles.Count)
        Return True
    End Function

#Region "Private"

    Private Function NodeFileName(ByVal Element As ITransferOptions.TransferElement) As String
        Dim Pattern As String = If(String.IsNullOrEmpty(_Options.NodeFilePattern), DEFAULT_NODE_FILE_PATTERN, _Options.NodeFilePattern)
        If _Options.OutputNodesMode = ITransferOutputOptions.eOutputNodeMode.OneTextfilePerNodeInSubdirectories Then
            Return Path.Combine(_Options.TargetPath, CleanName(Element.ID), FileName(Pattern, Element))
        End If
        Return Path.Combine(_Options.TargetPath, FileName(Pattern, _TopElement))
    End Function

    Private Function BomFileName(ByVal Asm As ITransferOptions.TransferElement) As String
        If _Options.OutputGeneralMode = ITransferOutputOptions.eOutputMode.ModelNodeAndBOMinOneFile Then
            Return NodeFileName(Asm)
        End If
        Dim Pattern As String = If(String.IsNullOrEmpty(_Options.BomFilePattern), DEFAULT_BOM_FILE_PATTERN, _Options.BomFilePattern)
        If _Options.OutputBomMode = ITransferOutputOptions.eOutputBomMode.BomSeparateTextFiles Then
            Return Path.Combine(_Options.TargetPath, FileName(Pattern, Asm))
        End If
        Return Path.Combine(_Options.TargetPath, FileName(Pattern, _TopElement))
    End Function

    Private Shared Function FileName(ByVal Pattern As String, ByVal Element As ITransferOptions.TransferElement) As String
        Return CleanName(String.Format(Pattern, Element.ID, Element.Rev))
    End Function

    Private Shared Function CleanName(ByVal Name As String) As String
        For Each c As Char In Path.GetInvalidFileNameChars().Concat({"\"c, "/"c, ":"c})
            Name = Name.Replace(c, "_"c)
        Next
        Return Name
    End Function

    Private Shared Sub AppendSection(ByVal Text As StringBuilder, ByVal SectionName As String)
        If Not String.IsNullOrEmpty(SectionName) Then Text.AppendLine("[" & SectionName & "]")
    End Sub

    Private Sub AppendFields(ByVal Text As StringBuilder, ByVal Titles As List(Of String), ByVal Values As List(Of ITransferOptions.TransferFieldData),
                             ByVal OnePerLine As Boolean, ByVal WithTitles As Boolean, ByVal TitleSeparator As String, ByVal FieldSeparator As String)
        Dim Trailer As String = If(_Options.DoTrailingSeparators, FieldSeparator, "")
        Dim Fields As New List(Of String)
        For Each Value As ITransferOptions.TransferFieldData In Values
            Dim Field As String = If(Value.OutValue, "")
            If WithTitles Then Field = Titles(Value.FieldID) & TitleSeparator & Field
            Fields.Add(Field)
        Next
        If OnePerLine Then
            For Each Field As String In Fields
                Text.AppendLine(Field & Trailer)
            Next
        Else
            Text.AppendLine(String.Join(FieldSeparator, Fields) & Trailer)
        End If
    End Sub

    ''' <summary>Appends the record to the file; a file started in this run first gets its header line.</summary>
    Private Sub WriteRecord(ByVal FileName As String, ByVal Record As String, ByVal WithHeader As Boolean, ByVal Titles As List(Of String), ByVal FieldSeparator As String)
        If Not _StartedFiles.Contains(FileName) Then
            _StartedFiles.Add(FileName)
            Directory.CreateDirectory(Path.GetDirectoryName(FileName))
            If WithHeader Then
                Record = String.Join(FieldSeparator, Titles) & If(_Options.DoTrailingSeparators, FieldSeparator, "") & Environment.NewLine & Record
            End If
        End If
        File.AppendAllText(FileName, Record, _Encoding)
    End Sub

#End Region

End Class

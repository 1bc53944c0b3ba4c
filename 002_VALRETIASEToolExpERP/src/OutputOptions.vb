' Holds the export output settings behind ITransferOutputOptions, grouped into general output,
' model node files and BOM files. Each group pairs a file pattern and an output mode with section
' name, header, title and field-separator switches. The constructor sets the defaults; only the
' two extra General properties are outside the interface, and they carry Category and Description
' attributes for display in a property grid.
Imports VALRETIA.Framework.Interfaces

<System.ComponentModel.Category("VALRETIAToolGlobalPreferences")> Public Class OutputOptions
    Implements VALRETIA.Framework.Interfaces.ITransferOutputOptions

#Region "Output preferences"

    Public Property TargetPath As String Implements ITransferOutputOptions.TargetPath

    Public Property DeleteExistingFiles As Boolean Implements ITransferOutputOptions.DeleteExistingFiles

    Public Property OutputGeneralMode As ITransferOutputOptions.eOutputMode Implements ITransferOutputOptions.OutputGeneralMode

    Public Property OutputEncoding As String Implements ITransferOutputOptions.OutputEncoding

    Public Property DoTrailingSeparators As Boolean Implements ITransferOutputOptions.DoTrailingSeparators

    ''' <summary>
    ''' Not part of ITransferOutputOptions, so it is reachable only through this class, not through
    ''' the interface.
    ''' </summary>
    <System.ComponentModel.Category("General")> _
    <System.ComponentModel.Description("Show Message after export")> _
    Public Property ShowReadyMessage As Boolean
    <System.ComponentModel.Description("No output of parts/sub assemblies with Reports/BOM=no (Occurrence properties)")> _
    <System.ComponentModel.Category("General")> _
    Public Property SkipElementsWithBOMExclude As Boolean
#End Region

#Region "ModelNodes"

    ''' <summary>
    ''' No default is set for either file pattern, so both stay Nothing until configured, unlike the
    ''' section names, which start as empty strings.
    ''' </summary>
    Public Property NodeFilePattern As String Implements ITransferOutputOptions.NodeFilePattern
    Public Property OutputNodesMode As ITransferOutputOptions.eOutputNodeMode Implements ITransferOutputOptions.OutputNodesMode

    Public Property NodeSectionName As String Implements ITransferOutputOptions.NodeSectionName
    ''' <summary>
    ''' None of the header, one-per-line or title switches in this region or the BOM region is set
    ''' by the constructor, so each starts False.
    ''' </summary>
    Public Property EnableNodeHeader As Boolean Implements ITransferOutputOptions.EnableNodeHeader
    Public Property OneFieldPerLine As Boolean Implements ITransferOutputOptions.OneFieldPerLine
    Public Property EnableFieldTitles As Boolean Implements ITransferOutputOptions.EnableFieldTitles
    ''' <summary>
    ''' Neither title separator gets a default, so both remain Nothing; only the field separators
    ''' are initialised.
    ''' </summary>
    Public Property NodeTitleSeparator As String Implements ITransferOutputOptions.NodeTitleSeparator
    Public Property NodeFieldSeparator As String Implements ITransferOutputOptions.NodeFieldSeparator
#End Region

#Region "BOM"

    Public Property BomFilePattern As String Implements ITransferOutputOptions.BomFilePattern
    Public Property OutputBomMode As ITransferOutputOptions.eOutputBomMode Implements ITransferOutputOptions.OutputBomMode

    Public Property BomSectionName As String Implements ITransferOutputOptions.BomSectionName
    Public Property EnableBomHeader As Boolean Implements ITransferOutputOptions.EnableBomHeader
    Public Property OneBomFieldPerLine As Boolean Implements ITransferOutputOptions.OneBomFieldPerLine
    Public Property EnableBomTitles As Boolean Implements ITransferOutputOptions.EnableBomTitles
    Public Property BomTitleSeparator As String Implements ITransferOutputOptions.BomTitleSeparator
    Public Property BomFieldSeparator As String Implements ITransferOutputOptions.BomFieldSeparator
#End Region

#Region "Constructors"

    ''' <summary>
    ''' Defaults produce separate node and BOM text files, UTF-8, written under a fixed folder whose
    ''' existing files are deleted first.
    ''' </summary>
    Sub New()
        ShowReadyMessage = True

        ' A fixed absolute Windows path; it is used as given, with no check here that it exists.
        TargetPath = "c:\temp\ERP"
        SkipElementsWithBOMExclude = False
        OutputGeneralMode = ITransferOutputOptions.eOutputMode.ModelNodeAndBOMinSeparateFiles ' 2
        OutputEncoding = "UTF-8"
        OutputNodesMode = ITransferOutputOptions.eOutputNodeMode.OneTextfilePerNodeInSubdirectories
        '1

        OutputBomMode = ITransferOutputOptions.eOutputBomMode.BomSeparateTextFiles
        '1

        NodeSectionName = ""
        BomSectionName = ""
        ' Both field separators default to "|", so a record of fields A, B and C is written as
        ' A|B|C with DoTrailingSeparators False.
        NodeFieldSeparator = "|"
        BomFieldSeparator = "|"
        DoTrailingSeparators = False
        ' True by default, so earlier export files in TargetPath are removed unless this is turned
        ' off.
        DeleteExistingFiles = True

    End Sub

#End Region

End Class

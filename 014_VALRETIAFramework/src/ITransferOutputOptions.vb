Namespace VALRETIA.Framework.Interfaces

    ''' <summary>How and where the values of a transfer are written.</summary>
    Public Interface ITransferOutputOptions

        ''' <summary>What is written: nodes only, or nodes and BOMs.</summary>
        Enum eOutputMode
            ''' <summary>Node files only, no BOM.</summary>
            Basic = 0
            ''' <summary>The BOM of an assembly is written into its node file.</summary>
            ModelNodeAndBOMinOneFile = 1
            ''' <summary>Node files and BOM files apart.</summary>
            ModelNodeAndBOMinSeparateFiles = 2
        End Enum

        Enum eOutputNodeMode
            ''' <summary>All nodes in one file, named after the top element.</summary>
            OneTextfileForAllNodes = 0
            ''' <summary>One file per node, each in a subdirectory named after the node ID.</summary>
            OneTextfilePerNodeInSubdirectories = 1
        End Enum

        Enum eOutputBomMode
            ''' <summary>All BOMs in one file, named after the top element.</summary>
            BomOneTextFile = 0
            ''' <summary>One file per assembly.</summary>
            BomSeparateTextFiles = 1
        End Enum

        Property TargetPath As String
        Property DeleteExistingFiles As Boolean
        Property OutputGeneralMode As eOutputMode
        Property OutputEncoding As String
        Property DoTrailingSeparators As Boolean

        Property NodeFilePattern As String
        Property OutputNodesMode As eOutputNodeMode
        Property NodeSectionName As String
        Property EnableNodeHeader As Boolean
        Property OneFieldPerLine As Boolean
        Property EnableFieldTitles As Boolean
        Property NodeTitleSeparator As String
        Property NodeFieldSeparator As String

        Property BomFilePattern As String
        Property OutputBomMode As eOutputBomMode
        Property BomSectionName As String
        Property EnableBomHeader As Boolean
        Property OneBomFieldPerLine As Boolean
        Property EnableBomTitles As Boolean
        Property BomTitleSeparator As String
        Property BomFieldSeparator As String

    End Interface

End Namespace

Namespace VALRETIA.Framework.Interfaces

    ''' <summary>Writes the values an input parser reads, as the output options say.</summary>
    Public Interface ITransferOutputFormatter
        Property ErrText As String
        Function InitOutput(ByVal OutputOptions As ITransferOutputOptions, ByVal Parser As ITransferInputParser) As Boolean
        Function WriteNodes(ByVal TConfig As ITransferOptions, ByVal Parser As ITransferInputParser) As Boolean
        Function WriteBom(ByVal TConfig As ITransferOptions, ByVal Parser As ITransferInputParser) As Boolean
        Function FinalizeOuput() As Boolean
    End Interface

End Namespace

Imports System.Globalization

Namespace VALRETIA.Framework.Interfaces

    ''' <summary>Reads the elements of a transfer and the field values of each element and BOM.</summary>
    Public Interface ITransferInputParser
        ''' <summary>
        ''' Read-only here; WriteNodes and WriteBom of the output formatter get it alongside the
        ''' parser, and its field lists set the FieldIDs the read values carry.
        ''' </summary>
        ReadOnly Property TConfig As ITransferOptions
        Property TopElement As ITransferOptions.TransferElement
        Property ElementList As List(Of ITransferOptions.TransferElement)
        Property UniqueAsmElementList As List(Of ITransferOptions.TransferElement)
        Property NodeCount As Integer
        Property BomLevelMax As Integer
        Property FormatProvider As CultureInfo
        Property ErrText As String
        ReadOnly Property DoPropertyValues As Boolean
        ReadOnly Property DoMaterialValues As Boolean
        ReadOnly Property DoBomValues As Boolean
        ReadOnly Property DoBomExtraValues As Boolean

        Function ReadInputItems() As Boolean
        ''' <summary>
        ''' One TransferFieldData per value read for Item, matched to its field by FieldID.
        ''' </summary>
        Function ReadInputNodeValuesForItem(ByVal Item As ITransferOptions.TransferElement) As List(Of ITransferOptions.TransferFieldData)
        ''' <summary>
        ''' The BOM result nests one more list level than the node result.
        ''' </summary>
        Function ReadInputBomValuesForItem(ByVal Item As ITransferOptions.TransferElement) As List(Of List(Of ITransferOptions.TransferFieldData))
    End Interface

End Namespace

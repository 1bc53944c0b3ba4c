Imports System.Xml.Serialization

Namespace VALRETIA.Framework.Interfaces

    ''' <summary>
    ''' The field set of a transfer: where the identifier and revision of an element come from, and
    ''' which values are written for each element (node) and for each structure (BOM) line.
    ''' </summary>
    Public Interface ITransferOptions

        Property IdentifierSource As SourceField
        Property RevisionSource As SourceField
        Property ElementFields As List(Of TransferField)
        Property StructureFields As List(Of TransferField)
        ReadOnly Property IDFields As List(Of TransferField)

        ''' <summary>Checks the fields against the valid names; returns "" or the error text.</summary>
        Function InitLists(ByVal ValidNodeElements As List(Of String), ByVal ValidBOMElements As List(Of String), ByVal ValidSourceTypes As List(Of String)) As String

        ''' <summary>Where a value is read (element and name), its type, default and output format.</summary>
        Class SourceField
            Public Property SourceElement As String = ""
            Public Property SourceName As String = ""
            Public Property SourceType As String = ""
            Public Property SourceDefault As String = ""
            Public Property TargetFormat As String = ""

            ''' <summary>The name the readers look up.</summary>
            <XmlIgnore()>
            Public ReadOnly Property SourceNameString As String
                Get
                    Return SourceName
                End Get
            End Property
        End Class

        ''' <summary>A named output field with its position in the field list.</summary>
        Class TransferField
            Inherits SourceField

            Public Property Name As String = ""
            Public Property FieldID As Integer

            ''' <summary>Built from TargetFormat by InitLists for the TRANSLATE type.</summary>
            <XmlIgnore()>
            Public Property Translator As Dictionary(Of String, String)

            Public Sub New()
            End Sub

            Public Sub New(ByVal Source As SourceField)
                SourceElement = Source.SourceElement
                SourceName = Source.SourceName
                SourceType = Source.SourceType
                SourceDefault = Source.SourceDefault
                TargetFormat = Source.TargetFormat
                Dim Field As TransferField = TryCast(Source, TransferField)
                If Field IsNot Nothing Then
                    Name = Field.Name
                    FieldID = Field.FieldID
                    Translator = Field.Translator
                End If
            End Sub

            Public Overrides Function ToString() As String
                Return String.Format("{0} ({1}): {2}.{3} [{4}]", Name, FieldID, SourceElement, SourceName, SourceType)
            End Function
        End Class

        ''' <summary>One value read for a field: as read (InValue) and as written (OutValue).</summary>
        Class TransferFieldData
            Public Property FieldID As Integer
            Public Property InValue As String = ""
            Public Property OutValue As String = ""
        End Class

        ''' <summary>An element (node) of the transfer, known by its ID and revision.</summary>
        Class TransferElement
            Public Property ID As String = ""
            Public Property Rev As String = ""
            Public Property HasBom As Boolean
        End Class

    End Interface

End Namespace

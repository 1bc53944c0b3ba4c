' Stand-in: the members of Solid Edge's Framework, Part, Assembly and Draft interop that the ERP export
' (002) calls. Assemblies hold the occurrences a host adds (with their documents and BOM flags), parts
' and sheet metal their global parameters (material, thickness), drawings their views and model links.
Namespace SolidEdgeFramework_VALRETIA

    Partial Public Class Application
        Public ReadOnly Property MaterialTable As New MatTable

        Public Function GetMaterialTable() As MatTable
            Return MaterialTable
        End Function
    End Class

    Partial Public Class SolidEdgeDocument
        ''' <summary>Values of the document's global parameters (PartGlobalConstants, SheetMetalGlobalConstants, ...);
        ''' a new document has an empty material name and a sheet thickness of 1 mm.</summary>
        Public ReadOnly Property GlobalParameters As New Dictionary(Of Object, Object) From {{SolidEdgePart_VALRETIA.PartGlobalConstants.igMaterialName, ""},
                                                                                               {SolidEdgePart_VALRETIA.SheetMetalGlobalConstants.igSheetThickness, 0.001}}

        Public ReadOnly Property Parent As Object
            Get
                Return Application
            End Get
        End Property

        Public Sub GetGlobalParameter(ByVal Parameter As Object, ByRef Value As Object)
            ' The keys are boxed enum members, so the two constants that are both 1 stay apart,
            ' but a plain Integer 1 finds neither and throws here, while Solid Edge takes the
            ' constant's number.
            If Not GlobalParameters.TryGetValue(Parameter, Value) Then Throw New ArgumentException("Parameter not set: " & Parameter.ToString())
        End Sub
    End Class

    ''' <summary>The material table; the gage of a sheet-metal document is its SheetMetalGage value.</summary>
    Partial Public Class MatTable
        Public Sub GetCurrentGageName(ByVal Document As Object, ByRef GageName As String)
            GageName = CType(Document, SolidEdgePart_VALRETIA.SheetMetalDocument).SheetMetalGage
        End Sub
    End Class

End Namespace

Namespace SolidEdgePart_VALRETIA

    Public Enum PartGlobalConstants
        igMaterialName = 1
    End Enum

    Public Enum SheetMetalGlobalConstants
        igSheetThickness = 1
    End Enum

    Public Enum PropertyTypeConstants
        igPropertyTypeString = 0
        igPropertyTypeBoolean = 1
        igPropertyTypeInteger = 2
        igPropertyTypeDouble = 3
    End Enum

    Partial Public Class PartDocument
        Public Property HardwareFile As Boolean
    End Class

    Partial Public Class SheetMetalDocument
        Public Property HardwareFile As Boolean
        Public Property SheetMetalGage As String = ""
    End Class

End Namespace

Namespace SolidEdgeAssembly_VALRETIA

    Partial Public Class AssemblyDocument
        Public Property WeldmentAssembly As Boolean
        Public Property IsFileFamilyByDocument As Boolean
        Public ReadOnly Property Occurrences As New Occurrences
        Public ReadOnly Property AssemblyProperties As New AssemblyProperties
    End Class

    ''' <summary>The occurrences of an assembly; the host places documents with Add.</summary>
    Partial Public Class Occurrences
        Implements IEnumerable
        Private _list As New List(Of Occurrence)

        ''' <summary>Places the document (a part, or an assembly as subassembly); the name is "file:n".</summary>
        Public Function Add(ByVal Document As SolidEdgeFramework_VALRETIA.SolidEdgeDocument) As Occurrence
            Dim n As Integer = _list.Where(Function(o) o.OccurrenceFileName = Document.FullName).Count() + 1
            Dim occ As New Occurrence With {.OccurrenceFileName = Document.FullName, .OccurrenceDocument = Document,
                                            .Subassembly = TypeOf Document Is AssemblyDocument,
                                            .Name = IO.Path.GetFileName(Document.FullName) & ":" & n}
            _list.Add(occ)
            Return occ
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Partial Public Class Occurrence
        Private _subs As SubOccurrences

        Public Property OccurrenceFileName As String
        Public Property Name As String
        Public Property Quantity As Integer = 1
        Public Property IsNongraphic As Boolean
        Public Property HasNongraphicQuantity As Boolean
        Public Property NongraphicQuantity As Double
        Public Property NongraphicDescription As String = ""
        Public Property IsStructuralFrameItem As Boolean
        Public Property IsTube As Boolean
        Public Property IsPipeFitting As Boolean
        Public Property IsPipeSegment As Boolean
        Public Property IncludeInBom As Boolean = True
        Public Property DisplayInSubAssembly As Boolean = True
        Public Property DisplayAsReference As Boolean
        Public Property DisplayInDrawings As Boolean = True
        Public Property IncludeInPhysicalProperties As Boolean = True
        Public Property IncludeInInterference As Boolean = True
        Public Property Locatable As Boolean = True
        ''' <summary>Values of the occurrence's custom properties, by name.</summary>
        Public ReadOnly Property CustomProperties As New Dictionary(Of String, String)

        Public Function CustomPropertyValue(ByVal Name As String) As String
            Return CustomProperties(Name)
        End Function

        ''' <summary>The occurrences of the subassembly as seen from this assembly.</summary>
        Public ReadOnly Property SubOccurrences As SubOccurrences
            Get
                ' Built at first read and kept: occurrences added to the subassembly afterwards
                ' are missing here, while Solid Edge's collection reflects the assembly as it
                ' stands.
                If _subs Is Nothing Then _subs = New SubOccurrences(OccurrenceDocument)
                Return _subs
            End Get
        End Property
    End Class

    Partial Public Class SubOccurrences
        Implements IEnumerable
        Private _list As New List(Of SubOccurrence)

        Friend Sub New(ByVal Document As Object)
            Dim asm As AssemblyDocument = TryCast(Document, AssemblyDocument)
            If asm Is Nothing Then Return
            For Each occ As Occurrence In asm.Occurrences
                _list.Add(New SubOccurrence(occ))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Partial Public Class SubOccurrence
        Private _occ As Occurrence

        Friend Sub New(ByVal Occ As Occurrence)
            _occ = Occ
        End Sub

        Public ReadOnly Property ThisAsOccurrence As Occurrence
            Get
                Return _occ
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return _occ.Name
            End Get
        End Property
        Public ReadOnly Property SubOccurrenceFileName As String
            Get
                Return _occ.OccurrenceFileName
            End Get
        End Property
        Public ReadOnly Property SubOccurrenceDocument As Object
            Get
                Return _occ.OccurrenceDocument
            End Get
        End Property
        Public ReadOnly Property Subassembly As Boolean
            Get
                Return _occ.Subassembly
            End Get
        End Property
        Public ReadOnly Property SubOccurrences As SubOccurrences
            Get
                Return _occ.SubOccurrences
            End Get
        End Property
    End Class

    Partial Public Class AssemblyProperties
        ''' <summary>The custom occurrence properties an assembly defines for its occurrences.</summary>
        Public ReadOnly Property DefaultCustomOccurrenceProperties As New DefaultCustomOccurrenceProperties
    End Class

    Partial Public Class DefaultCustomOccurrenceProperties
        Inherits List(Of AssemblyProperty)

        ''' <summary>Host side: defines a custom occurrence property (behavior e.g. "GLOBAL" or "LOCAL").</summary>
        Public Function AddProperty(ByVal Name As String, ByVal Description As String, ByVal Behavior As String) As AssemblyProperty
            Dim prop As New AssemblyProperty
            prop.Items.Add(New KeyValuePair(Of String, Object)("NAME", Name))
            prop.Items.Add(New KeyValuePair(Of String, Object)("DESCRIPTION", Description))
            prop.Items.Add(New KeyValuePair(Of String, Object)("PROPERTYBEHAVIOR", Behavior))
            Add(prop)
            Return prop
        End Function
    End Class

    ''' <summary>One custom occurrence property definition: named items (NAME, DESCRIPTION, PROPERTYBEHAVIOR).</summary>
    Partial Public Class AssemblyProperty
        Friend ReadOnly Items As New List(Of KeyValuePair(Of String, Object))

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetNameByIndex(ByVal Index As Integer) As String
            Return Items(Index - 1).Key
        End Function

        Public Function GetItemValue(ByVal Name As String) As Object
            Return Items.First(Function(i) i.Key = Name).Value
        End Function

        Public Function GetItemType(ByVal Name As String) As SolidEdgePart_VALRETIA.PropertyTypeConstants
            ' Always the string type, whatever the item holds, unlike Solid Edge, which reports
            ' each item's own type.
            Return SolidEdgePart_VALRETIA.PropertyTypeConstants.igPropertyTypeString
        End Function
    End Class

End Namespace

Namespace SolidEdgeDraft_VALRETIA

    Partial Public Class Sheet
        Public ReadOnly Property DrawingViews As New DrawingViews
    End Class

    ''' <summary>The views of a sheet, 1-based as in Solid Edge.</summary>
    Partial Public Class DrawingViews
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of DrawingView)

        ''' <summary>Host side: places a view of the model the link points to.</summary>
        Public Function AddDrawingView(ByVal ModelLink As ModelLink) As DrawingView
            Dim dv As New DrawingView With {.ModelLink = ModelLink}
            Add(dv)
            Return dv
        End Function
    End Class

    Partial Public Class DrawingView
        Public Property ModelLink As ModelLink
    End Class

End Namespace

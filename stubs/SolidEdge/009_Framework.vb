' Stand-in: the document property sets, attribute sets and variables of Solid Edge's Framework interop that
' the helper library 009 calls. Not Solid Edge; no COM. Each document holds its own in-memory property sets
' (the six standard sets with their built-in properties), its variables and the attribute sets of an object.
Namespace SolidEdgeFramework_VALRETIA

    Public Enum KeyPointType
        igKeyPointNone = 0
        igKeyPointEnd = 1
        igKeyPointMiddle = 2
        igKeyPointCenter = 3
        igArcCenter = 4
    End Enum

    Public Enum AttributeTypeConstants
        igAttrTypeInteger = 3
        igAttrTypeDouble = 5
        igVariantStringAttribute = 8
    End Enum

    Public Enum Expose
        igExposeNoExposed = 0
        igExposeExposed = 1
    End Enum

    ''' <summary>One document property. Type follows the value: 3 Long, 5 Double, 11 Boolean, 31 String, 64 Date.</summary>
    Public Class [Property]
        Private _owner As Properties

        Friend Sub New(ByVal Owner As Properties, ByVal ID As Integer, ByVal Name As String, ByVal Value As Object)
            _owner = Owner
            Me.ID = ID
            Me.Name = Name
            Me.Value = Value
        End Sub

        Public ReadOnly Property ID As Integer
        Public ReadOnly Property Name As String
        Public Property Value As Object

        Public ReadOnly Property Type As Integer
            Get
                If TypeOf Value Is Integer OrElse TypeOf Value Is Short OrElse TypeOf Value Is Long Then Return 3
                If TypeOf Value Is Double OrElse TypeOf Value Is Single Then Return 5
                If TypeOf Value Is Boolean Then Return 11
                If TypeOf Value Is Date Then Return 64
                Return 31
            End Get
        End Property

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class

    ''' <summary>One property set: its properties by name (a missing name raises, as Solid Edge does) or by id.</summary>
    Public Class Properties
        Implements IEnumerable
        Private _list As New List(Of [Property])

        Public Sub New(ByVal Name As String)
            Me.Name = Name
        End Sub

        Public ReadOnly Property Name As String

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Object) As [Property]
            If TypeOf Index Is String Then
                Dim p As [Property] = _list.FirstOrDefault(Function(x) x.Name = CStr(Index))
                If p Is Nothing Then Throw New ArgumentException("Property not found: " & CStr(Index))
                Return p
            End If
            Return _list(CInt(Index) - 1)
        End Function

        Public Function PropertyByID(ByVal ID As Integer) As [Property]
            Dim p As [Property] = _list.FirstOrDefault(Function(x) x.ID = ID)
            If p Is Nothing Then Throw New ArgumentException("Property id not found: " & ID)
            Return p
        End Function

        ''' <summary>Adds a custom property; a property of the same name is replaced.</summary>
        Public Function Add(ByVal Name As String, ByVal Value As Object) As [Property]
            Dim id As Integer = If(_list.Count = 0, 2, _list.Max(Function(x) x.ID) + 1)
            Dim old As [Property] = _list.FirstOrDefault(Function(x) x.Name = Name)
            If old IsNot Nothing Then
                id = old.ID
                _list.Remove(old)
            End If
            Dim p As New [Property](Me, id, Name, Value)
            _list.Add(p)
            Return p
        End Function

        ''' <summary>Host side: a built-in property with its id.</summary>
        Public Function AddBuiltIn(ByVal ID As Integer, ByVal Name As String, ByVal Value As Object) As [Property]
            Dim p As New [Property](Me, ID, Name, Value)
            _list.Add(p)
            Return p
        End Function

        ''' <summary>The stand-in keeps its values in memory; there is nothing to write.</summary>
        Public Sub Save()
        End Sub

        Friend Sub Remove(ByVal p As [Property])
            _list.Remove(p)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The property sets of a document, by name or 1-based index, filled with Solid Edge's built-in properties.</summary>
    Public Class PropertySets
        Implements IEnumerable
        Private _list As New List(Of Properties)

        Public Sub New()
            BuiltIns("SummaryInformation", "2 Title", "3 Subject", "4 Author", "5 Keywords", "6 Comments", "7 Template", "8 Last Author", "18 Application Name")
            Item("SummaryInformation").AddBuiltIn(12, "Creation Date", Now)
            Item("SummaryInformation").AddBuiltIn(13, "Last Save Date", Now)
            BuiltIns("DocumentSummaryInformation", "2 Category", "9 Manager", "10 Company")
            BuiltIns("ExtendedSummaryInformation", "2 SavingApplication", "6 DocumentID", "7 Status", "8 Username", "9 CreationLocale")
            Item("ExtendedSummaryInformation").AddBuiltIn(14, "Hardware", False)
            BuiltIns("ProjectInformation", "2 Document Number", "3 Revision", "4 Project Name")
            BuiltIns("MechanicalModeling", "3 Material")
            BuiltIns("Custom")
        End Sub

        ''' <summary>A set with empty text properties, each given as "id name".</summary>
        Private Sub BuiltIns(ByVal Name As String, ParamArray IdNames As String())
            Dim s As New Properties(Name)
            For Each p As String In IdNames
                s.AddBuiltIn(CInt(p.Substring(0, p.IndexOf(" "c))), p.Substring(p.IndexOf(" "c) + 1), "")
            Next
            _list.Add(s)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Object) As Properties
            If TypeOf Index Is String Then Return _list.First(Function(s) s.Name = CStr(Index))
            Return _list(CInt(Index) - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Partial Public Class Attribute
        Public Property Name As String
        Public Property Value As Object
        Public Property Type As Integer
    End Class

    Partial Public Class AttributeSet
        Implements IEnumerable
        Private _list As New List(Of Attribute)

        Public Property SetName As String

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Add(ByVal Name As String, ByVal Type As AttributeTypeConstants) As Attribute
            Dim a As New Attribute With {.Name = Name, .Type = Type}
            _list.Add(a)
            Return a
        End Function

        Public Sub Remove(ByVal Name As String)
            _list.RemoveAll(Function(a) a.Name = Name)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The attribute sets of one object (sheet, document, ...).</summary>
    Partial Public Class AttributeSets
        Implements IEnumerable
        Private _list As New List(Of AttributeSet)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Function Add(ByVal Name As String) As AttributeSet
            Dim s As New AttributeSet With {.SetName = Name}
            _list.Add(s)
            Return s
        End Function

        Public Sub Remove(ByVal Name As String)
            _list.RemoveAll(Function(s) s.SetName = Name)
        End Sub

        Public Function Contains(ByVal Name As String) As Boolean
            Return _list.Any(Function(s) s.SetName = Name)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>A user variable of a document.</summary>
    Public Class variable
        Private _owner As Variables
        Private _comment As String = ""

        Friend Sub New(ByVal Owner As Variables, ByVal Name As String, ByVal Formula As String, ByVal UnitType As Integer)
            _owner = Owner
            Me.Name = Name
            Me.Formula = Formula
            Dim v As Double
            ' Only a plain number is read here, with the invariant culture. Any other formula,
            ' such as an expression or a reference to another variable, fails to parse and leaves
            ' Value at 0. Solid Edge instead evaluates the formula in its variable table.
            Double.TryParse(Formula, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v)
            Value = v
        End Sub

        Public ReadOnly Property Type As SolidEdgeConstants_VALRETIA.ObjectType = SolidEdgeConstants_VALRETIA.ObjectType.igGlobalVariableObject
        Public Property Name As String
        Public Property Formula As String
        Public Property Value As Double
        Public Property ExposeName As String = ""
        Public Property Expose As Integer = SolidEdgeFramework_VALRETIA.Expose.igExposeNoExposed

        Public Function GetComment() As String
            Return _comment
        End Function

        Public Sub SetComment(ByVal Comment As String)
            _comment = Comment
        End Sub

        Public Sub Delete()
            _owner.Items.Remove(Me)
        End Sub
    End Class

    ''' <summary>The variables and dimensions of a document.</summary>
    Partial Public Class Variables
        Private _items As New List(Of Object)

        Public Sub New(ByVal Parent As Object)
            Me.Parent = Parent
        End Sub

        Public ReadOnly Property Parent As Object

        Friend ReadOnly Property Items As List(Of Object)
            Get
                Return _items
            End Get
        End Property

        ''' <summary>Host side: adds a dimension to the document's variables.</summary>
        Public Function AddDimension(ByVal Dimension As SolidEdgeFrameworkSupport_VALRETIA.Dimension) As SolidEdgeFrameworkSupport_VALRETIA.Dimension
            Dimension.Parent = Parent
            _items.Add(Dimension)
            Return Dimension
        End Function

        Public Function Add(ByVal pName As String, ByVal pFormula As String, Optional ByVal UnitsType As Object = Nothing) As variable
            Dim v As New variable(Me, pName, pFormula, If(UnitsType Is Nothing, 0, CInt(UnitsType)))
            _items.Add(v)
            Return v
        End Function

        ''' <summary>Entries whose name fits the criteria (wildcards * and ?); VarType igDimension gives dimensions only.</summary>
        Public Function Query(ByVal pFindCriterium As String, Optional ByVal NamedBy As Object = Nothing, Optional ByVal VarType As Object = Nothing, Optional ByVal CaseInsensitive As Object = Nothing) As Object
            Dim result As New VariableList
            Dim noCase As Boolean = CaseInsensitive IsNot Nothing AndAlso CBool(CaseInsensitive)
            Dim pattern As String = If(noCase, pFindCriterium.ToLower(), pFindCriterium)
            For Each o As Object In _items
                Dim name As String = CallByName(o, "Name", CallType.Get)
                If noCase Then name = name.ToLower()
                If Not (name Like pattern) Then Continue For
                If VarType IsNot Nothing AndAlso CInt(VarType) = SolidEdgeConstants_VALRETIA.VariableVarType.igDimension AndAlso
                   Not TypeOf o Is SolidEdgeFrameworkSupport_VALRETIA.Dimension Then Continue For
                result.Add(o)
            Next
            Return result
        End Function

        ''' <summary>The variable or dimension of exactly this name, else Nothing.</summary>
        Public Function Translate(ByVal Name As String) As Object
            Return _items.FirstOrDefault(Function(o) CStr(CallByName(o, "Name", CallType.Get)) = Name)
        End Function
    End Class

    Public Class VariableList
        Implements IEnumerable
        Private _items As New List(Of Object)

        Friend Sub Add(ByVal Item As Object)
            _items.Add(Item)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function Item(ByVal Index As Integer) As Object
            Return _items(Index - 1)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Partial Public Class SolidEdgeDocument
        Private _properties As PropertySets
        Private _variables As Variables

        Public ReadOnly Property Properties As PropertySets
            Get
                If _properties Is Nothing Then _properties = New PropertySets
                Return _properties
            End Get
        End Property

        Public ReadOnly Property Variables As Variables
            Get
                If _variables Is Nothing Then _variables = New Variables(Me)
                Return _variables
            End Get
        End Property
    End Class

End Namespace

Namespace SolidEdgeConstants_VALRETIA

    Public Enum ObjectType
        igDimensionVariableObject = 488188096
        igGlobalVariableObject = 488188097
    End Enum

    Public Enum VariableVarType
        igVariable = 1
        igDimension = 2
        igCVariableType = 3
    End Enum

End Namespace

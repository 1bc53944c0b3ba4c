' Stand-in: the Solid Edge members the TC Drawing Manager (001) calls: application events around a command,
' window state, Documents.Open of a draft file, and assemblies with occurrences and sub-occurrences.
' Not Solid Edge; the Fire* methods let a host (or a test) raise what Solid Edge would raise.
Namespace SolidEdgeFramework_VALRETIA

    Partial Public Class ApplicationEvents
        Public Event AfterDocumentOpen(ByVal theDocument As Object) Implements ISEApplicationEvents_Event.AfterDocumentOpen
        Public Event BeforeCommandRun(ByVal theCommandID As Integer) Implements ISEApplicationEvents_Event.BeforeCommandRun
        Public Event AfterCommandRun(ByVal theCommandID As Integer) Implements ISEApplicationEvents_Event.AfterCommandRun

        Friend Sub FireAfterDocumentOpen(ByVal theDocument As Object)
            RaiseEvent AfterDocumentOpen(theDocument)
        End Sub
        Friend Sub FireBeforeCommandRun(ByVal theCommandID As Integer)
            RaiseEvent BeforeCommandRun(theCommandID)
        End Sub
        Friend Sub FireAfterCommandRun(ByVal theCommandID As Integer)
            RaiseEvent AfterCommandRun(theCommandID)
        End Sub
    End Class

    Partial Public Class Application
        Private _tce As SolidEdgeTCE

        ''' <summary>1 = minimised.</summary>
        Public Property WindowState As Integer
        Public Property hWnd As Integer
        Public Property ScreenUpdating As Boolean = True
        Public ReadOnly Property SolidEdgeTCE As SolidEdgeTCE
            Get
                If _tce Is Nothing Then _tce = New SolidEdgeTCE
                Return _tce
            End Get
        End Property

        ''' <summary>Solid Edge raises this before it runs a command (also an add-in's command).</summary>
        Public Sub FireBeforeCommandRun(ByVal CommandID As Integer)
            _events.FireBeforeCommandRun(CommandID)
        End Sub

        ''' <summary>Solid Edge raises this once the command has ended (after its Terminate).</summary>
        Public Sub FireAfterCommandRun(ByVal CommandID As Integer)
            _events.FireAfterCommandRun(CommandID)
        End Sub

        Friend Sub FireAfterDocumentOpen(ByVal Document As Object)
            _events.FireAfterDocumentOpen(Document)
        End Sub
    End Class

    Partial Public Class Documents
        ''' <summary>Opens a draft file: a new DraftDocument named after it becomes the active document.</summary>
        Public Function Open(ByVal Filename As String) As Object
            If Not IO.File.Exists(Filename) Then Throw New IO.FileNotFoundException("File not found", Filename)
            Dim local As String = Filename.Replace("\"c, IO.Path.DirectorySeparatorChar)
            Dim doc As New SolidEdgeDraft_VALRETIA.DraftDocument With {
                .FullName = Filename, .Name = IO.Path.GetFileName(local), .Path = IO.Path.GetDirectoryName(local)}
            AddDocument(doc)
            _app.FireAfterDocumentOpen(doc)
            Return doc
        End Function
    End Class

    Partial Public Class SolidEdgeDocument
        Public Property InPlaceActivated As Boolean
    End Class

End Namespace

Namespace SolidEdgeConstants_VALRETIA
    ''' <summary>The same values as SolidEdgeFramework_VALRETIA.DocumentTypeConstants.</summary>
    Public Enum DocumentTypeConstants
        igDraftDocument = 2
        igAssemblyDocument = 3
    End Enum
End Namespace

Namespace SolidEdgeAssembly_VALRETIA

    Partial Public Class AssemblyDocument
        Public ReadOnly Property Occurrences As New Occurrences
    End Class

    ''' <summary>The occurrences of an assembly; the host adds documents with Add.</summary>
    Partial Public Class Occurrences
        Implements IEnumerable
        Private _list As New List(Of Occurrence)

        ''' <summary>Places the document (a part, or an assembly as subassembly) into the assembly.</summary>
        Public Function Add(ByVal Document As SolidEdgeFramework_VALRETIA.SolidEdgeDocument) As Occurrence
            Dim occ As New Occurrence With {.OccurrenceFileName = Document.FullName, .OccurrenceDocument = Document,
                                            .Subassembly = TypeOf Document Is AssemblyDocument}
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
        Public Property OccurrenceDocument As Object
        Public Property Subassembly As Boolean
        Public Property Visible As Boolean = True

        ''' <summary>The occurrences of the subassembly as seen from this assembly (each with its own visibility).</summary>
        Public ReadOnly Property SubOccurrences As SubOccurrences
            Get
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
        Private _subs As SubOccurrences

        Friend Sub New(ByVal Occ As Occurrence)
            _occ = Occ
        End Sub

        Public ReadOnly Property SubOccurrenceFileName As String
            Get
                Return _occ.OccurrenceFileName
            End Get
        End Property
        Public ReadOnly Property Subassembly As Boolean
            Get
                Return _occ.Subassembly
            End Get
        End Property
        Public Property Visible As Boolean = True

        Public ReadOnly Property SubOccurrences As SubOccurrences
            Get
                If _subs Is Nothing Then _subs = New SubOccurrences(_occ.OccurrenceDocument)
                Return _subs
            End Get
        End Property
    End Class

End Namespace

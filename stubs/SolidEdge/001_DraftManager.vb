' Stand-in: the Solid Edge members the TC Drawing Manager (001) calls beyond the other files: application events
' around a command, the Teamcenter interface, Documents.Open of a draft file, the visibility of occurrences and
' sub-occurrences.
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
        ''' <summary>Documents.Open of a draft file: a new DraftDocument named after it becomes the active document.</summary>
        Friend Function OpenDraft(ByVal Filename As String) As Object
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

' SolidEdgeConstants_VALRETIA.DocumentTypeConstants.igDraftDocument ... as 001 writes them, with the values of
' SolidEdgeFramework_VALRETIA.DocumentTypeConstants (both are compared with a document's Type). Constants of a
' module in a namespace, not an enum, so that C# code importing both namespaces (006) still sees one enum.
Namespace SolidEdgeConstants_VALRETIA.DocumentTypeConstants
    Public Module DocumentTypes
        Public Const igDraftDocument As Integer = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument
        Public Const igAssemblyDocument As Integer = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument
    End Module
End Namespace

Namespace SolidEdgeAssembly_VALRETIA

    Partial Public Class Occurrence
        Public Property Visible As Boolean = True
    End Class

    ''' <summary>Each sub-occurrence (an occurrence as seen from the top assembly) has a visibility of its own.</summary>
    Partial Public Class SubOccurrence
        Public Property Visible As Boolean = True
    End Class

End Namespace

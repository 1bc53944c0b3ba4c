' Builds a snapshot of one node in an assembly structure (a top assembly, a part or sheet metal
' document, an occurrence or a sub-occurrence), recording its file name, its kind flags and the
' level where it was first met. Two shared switches are read only inside the constructors, so they
' must be set before objects are built, and they apply to every instance created afterwards. Each
' constructor except the parameterless one starts TotalOccCount at 1, and any later change is left
' to callers through its setter. The occurrence constructors catch failures and record them in
' IsValid and OccError instead of throwing, so callers should check IsValid. OccUserProperty picks
' the name, description and behavior entries out of an assembly property set.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.Base
Imports VALRETIA.SETool

Public Class OccElementInfo

#Region "Static Data"
    ''' <summary>
    ''' When True, constructors store the node's document in NodeDocument, and the Occurrence
    ''' constructor also reads the weldment or hardware flag from that document.
    ''' </summary>
    Public Shared Property GetOccDocuments() As Boolean
        Get
            Return _GetOccDocuments
        End Get
        Set(ByVal value As Boolean)
            _GetOccDocuments = value
        End Set
    End Property
    Private Shared _GetOccDocuments As Boolean = False
    ''' <summary>
    ''' Read only by the Occurrence constructor; while False, IsNonGraphic and HasNonGraphicQuantity
    ''' stay False for every node.
    ''' </summary>
    Public Shared Property FollowOccurrences() As Boolean
        Get
            Return _FollowOccurrences
        End Get
        Set(ByVal value As Boolean)
            _FollowOccurrences = value
        End Set
    End Property
    Private Shared _FollowOccurrences As Boolean = False
#End Region

#Region "Member Data"
    Private _IsValid As Boolean
    Private _OccError As String = ""
    Private _OccFullFileName As String
    Private _OccFileName As String
    Private _TotalOccCount As Integer
    Private _IsAssembly As Boolean
    Private _IsNonGraphic As Boolean
    Private _HasNonGraphicQuantity As Boolean
    ''' <summary>
    ''' Stays 0 for the top-level document constructors; the occurrence constructors copy their
    ''' Level argument here.
    ''' </summary>
    Private _AsmLevelFirstFound As Integer = 0
    Private _IsWeldAssembly As Boolean = False
    Private _IsHardwarePart As Boolean = False
    Private _IsStructuralFrameElement As Boolean = False
    Private _IsTubeElement As Boolean = False
    Private _IsPipeFittingElement As Boolean = False
    Private _IsPipeSegmentElement As Boolean = False

#End Region
#Region "Constructors"
    ''' <summary>
    ''' Leaves the object invalid with TotalOccCount 0 and both file names Nothing, since none of
    ''' the fields are filled.
    ''' </summary>
    Public Sub New()
        IsValid = False
    End Sub
    ''' <summary>
    ''' Root node for an assembly: the weldment flag is read straight from the document whatever
    ''' GetOccDocuments says, and the level stays 0.
    ''' </summary>
    Public Sub New(ByVal TopAsm As AssemblyDocument)
        _IsAssembly = True
        _HasNonGraphicQuantity = False
        _TotalOccCount = 1
        IsValid = True
        _OccFullFileName = TopAsm.FullName
        _OccFileName = System.IO.Path.GetFileName(_OccFullFileName)
        _IsWeldAssembly = TopAsm.WeldmentAssembly
        If (GetOccDocuments) Then
            NodeDocument = TopAsm
        End If
    End Sub
    ''' <summary>
    ''' Root node for a part: neither the hardware flag nor the weldment flag is read, so both stay
    ''' False.
    ''' </summary>
    Public Sub New(ByVal TopPart As SolidEdgePart_VALRETIA.PartDocument)
        _IsAssembly = False
        _HasNonGraphicQuantity = False
        _TotalOccCount = 1
        IsValid = True
        _OccFullFileName = TopPart.FullName
        _OccFileName = System.IO.Path.GetFileName(_OccFullFileName)
        If (GetOccDocuments) Then
            NodeDocument = TopPart
        End If
    End Sub
    ''' <summary>
    ''' Same as the PartDocument overload, applied to a sheet metal document.
    ''' </summary>
    Public Sub New(ByVal TopPart As SolidEdgePart_VALRETIA.SheetMetalDocument)
        _IsAssembly = False
        _HasNonGraphicQuantity = False
        _TotalOccCount = 1
        IsValid = True
        _OccFullFileName = TopPart.FullName
        _OccFileName = System.IO.Path.GetFileName(_OccFullFileName)
        If (GetOccDocuments) Then
            NodeDocument = TopPart
        End If
    End Sub
    ''' <summary>
    ''' If any property access throws, the outer Catch marks the object invalid and stores the
    ''' message, while the fields assigned before the failing line keep their values.
    ''' </summary>
    Public Sub New(ByVal ThisOcc As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal Level As Integer)
        Try
            _AsmLevelFirstFound = Level
            _OccFullFileName = ThisOcc.OccurrenceFileName
            _OccFileName = System.IO.Path.GetFileName(_OccFullFileName)

            _IsAssembly = ThisOcc.Subassembly
            _IsNonGraphic = False
            _HasNonGraphicQuantity = False
            _IsStructuralFrameElement = ThisOcc.IsStructuralFrameItem
            _IsTubeElement = ThisOcc.IsTube
            _IsPipeFittingElement = ThisOcc.IsPipeFitting
            _IsPipeSegmentElement = ThisOcc.IsPipeSegment

            ' Non-graphic data is collected only when FollowOccurrences is set. Otherwise the
            ' False values assigned just above remain.
            If (FollowOccurrences) Then
                _IsNonGraphic = ThisOcc.IsNongraphic
                _HasNonGraphicQuantity = ThisOcc.HasNongraphicQuantity
            End If
            _TotalOccCount = 1
            If (GetOccDocuments) Then
                ' Failures while fetching the document or its flags are swallowed here, so the
                ' node stays valid even when NodeDocument or the weldment or hardware flag could
                ' not be filled.
                Try
                    NodeDocument = ThisOcc.OccurrenceDocument
                    ' A subassembly's document is cast to AssemblyDocument for the weldment flag.
                    ' Any other document is tried first as a part and then as sheet metal to get
                    ' the hardware flag.
                    If Me.IsAssembly Then
                        _IsWeldAssembly = CType(NodeDocument, AssemblyDocument).WeldmentAssembly
                    Else
                        Me.IsHardwarePart = False
                        Dim PartDoc As SolidEdgePart_VALRETIA.PartDocument = TryCast(Me.NodeDocument, SolidEdgePart_VALRETIA.PartDocument)

                        If PartDoc IsNot Nothing Then
                            Me.IsHardwarePart = PartDoc.HardwareFile
                        Else
                            ' For a document that is neither kind, TryCast gives Nothing and the
                            ' property access throws. The inner Catch handles that, and
                            ' IsHardwarePart keeps the False set above.
                            Dim SheetMetalDoc As SolidEdgePart_VALRETIA.SheetMetalDocument = TryCast(Me.NodeDocument, SolidEdgePart_VALRETIA.SheetMetalDocument)
                            Me.IsHardwarePart = SheetMetalDoc.HardwareFile
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
            IsValid = True
        Catch ex As Exception
            IsValid = False
            OccError = ex.Message
        End Try

    End Sub
    ''' <summary>
    ''' Unlike the Occurrence overload, this one never reads FollowOccurrences, the weldment flag or
    ''' the hardware flag. The kind flags come from ThisAsOccurrence, and a failure to fetch the
    ''' document has no inner handler, so it makes the whole node invalid.
    ''' </summary>
    Public Sub New(ByVal thisOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal Level As Integer)
        Try
            _AsmLevelFirstFound = Level
            _OccFullFileName = thisOcc.SubOccurrenceFileName
            _OccFileName = System.IO.Path.GetFileName(_OccFullFileName)
            _IsAssembly = thisOcc.Subassembly
            _HasNonGraphicQuantity = False
            _IsStructuralFrameElement = thisOcc.ThisAsOccurrence.IsStructuralFrameItem
            _IsTubeElement = thisOcc.ThisAsOccurrence.IsTube
            _IsPipeFittingElement = thisOcc.ThisAsOccurrence.IsPipeFitting
            _IsPipeSegmentElement = thisOcc.ThisAsOccurrence.IsPipeSegment
            _TotalOccCount = 1
            If (GetOccDocuments) Then
                NodeDocument = thisOcc.SubOccurrenceDocument
            End If
            IsValid = True
        Catch ex As Exception
            IsValid = False
            OccError = ex.Message
        End Try
    End Sub
#End Region

#Region "Public Properties"
    Public Property IsValid() As Boolean
        Get
            Return _IsValid
        End Get
        Set(ByVal value As Boolean)
            _IsValid = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the exception message from a failed occurrence constructor; it is not cleared when
    ''' IsValid is later set to True.
    ''' </summary>
    Public Property OccError() As String
        Get
            Return _OccError
        End Get
        Set(ByVal value As String)
            _OccError = value
        End Set
    End Property
    Public Property OccFullFileName() As String
        Get
            Return _OccFullFileName
        End Get
        Set(ByVal value As String)
            _OccFullFileName = value
        End Set
    End Property
    Public Property OccFileName() As String
        Get
            Return _OccFileName
        End Get
        Set(ByVal value As String)
            _OccFileName = value
        End Set
    End Property
    Public Property TotalOccCount() As Integer
        Get
            Return _TotalOccCount
        End Get
        Set(ByVal value As Integer)
            _TotalOccCount = value
        End Set
    End Property
    Public Property IsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
        Set(ByVal value As Boolean)
            _IsAssembly = value
        End Set
    End Property
    Public Property IsNonGraphic() As Boolean
        Get
            Return _IsNonGraphic
        End Get
        Set(ByVal value As Boolean)
            _IsNonGraphic = value
        End Set
    End Property
    Public Property HasNonGraphicQuantity() As Boolean
        Get
            Return _HasNonGraphicQuantity
        End Get
        Set(ByVal value As Boolean)
            _HasNonGraphicQuantity = value
        End Set
    End Property
    ''' <summary>
    ''' Tells how deep in the traversal the node was first met: the value passed to an occurrence
    ''' constructor, or 0 for a top-level document.
    ''' </summary>
    Public Property AsmLevelFirstFound() As Integer
        Get
            Return _AsmLevelFirstFound
        End Get
        Set(ByVal value As Integer)
            _AsmLevelFirstFound = value
        End Set
    End Property
    Public Property IsWeldAssembly() As Boolean
        Get
            Return _IsWeldAssembly
        End Get
        Set(ByVal value As Boolean)
            _IsWeldAssembly = value
        End Set
    End Property
    Public Property IsHardwarePart() As Boolean
        Get
            Return _IsHardwarePart
        End Get
        Set(ByVal value As Boolean)
            _IsHardwarePart = value
        End Set
    End Property
    Public Property IsStructuralFrameElement() As Boolean
        Get
            Return _IsStructuralFrameElement
        End Get
        Set(ByVal value As Boolean)
            _IsStructuralFrameElement = value
        End Set
    End Property
    Public Property IsTubeElement() As Boolean
        Get
            Return _IsTubeElement
        End Get
        Set(ByVal value As Boolean)
            _IsTubeElement = value
        End Set
    End Property
    Public Property IsPipeFittingElement() As Boolean
        Get
            Return _IsPipeFittingElement
        End Get
        Set(ByVal value As Boolean)
            _IsPipeFittingElement = value
        End Set
    End Property
    Public Property IsPipeSegmentElement() As Boolean
        Get
            Return _IsPipeSegmentElement
        End Get
        Set(ByVal value As Boolean)
            _IsPipeSegmentElement = value
        End Set
    End Property
    ''' <summary>
    ''' Filled only when GetOccDocuments was True at construction time and is Nothing otherwise, so
    ''' callers must check it before use.
    ''' </summary>
    Public Property NodeDocument() As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        Get
            Return _NodeDocument
        End Get
        Set(ByVal value As SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
            _NodeDocument = value
        End Set
    End Property
    Private _NodeDocument As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
    ''' <summary>
    ''' Nothing in this class assigns it. It stays Nothing until a caller sets it.
    ''' </summary>
    Public Property TransferElement() As SETransferElement
        Get
            Return _TransferElement
        End Get
        Set(ByVal value As SETransferElement)
            _TransferElement = value
        End Set
    End Property
    Private _TransferElement As SETransferElement
#End Region


End Class
''' <summary>
''' Gathers three named values from a Solid Edge assembly property set, and any entry it does not
''' recognise is ignored.
''' </summary>
Friend Class OccUserProperty
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property
    Private _Name As String
    Public Property Behavior() As String
        Get
            Return _Behavior
        End Get
        Set(ByVal value As String)
            _Behavior = value
        End Set
    End Property
    Private _Behavior As String
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Private _Description As String


    Public Sub New(ByVal SEAProp As SolidEdgeAssembly_VALRETIA.AssemblyProperty)

        ' The property set is indexed from 1 through Count. Names are upper-cased before matching,
        ' so "Name" and "NAME" both fill Name, and if a name appears twice the later entry wins. A
        ' property that is never matched stays Nothing.
        For i As Integer = 1 To SEAProp.Count
            Dim Name As String = SEAProp.GetNameByIndex(i).ToUpper
            ' The value is looked up again by its original name, not by the upper-cased copy, and
            ' converted with ToString.
            Dim Val As String = SEAProp.GetItemValue(SEAProp.GetNameByIndex(i)).ToString
            Dim EType As SolidEdgePart_VALRETIA.PropertyTypeConstants = SEAProp.GetItemType(SEAProp.GetNameByIndex(i))
            Select Case Name
                Case "NAME"
                    Me.Name = Val
                Case "DESCRIPTION"
                    Me.Description = Val
                Case "PROPERTYBEHAVIOR"
                    Me.Behavior = Val
            End Select
        Next
    End Sub
End Class

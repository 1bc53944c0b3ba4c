' Walks a Solid Edge assembly's occurrence tree recursively and runs registered callbacks at each
' node. Subassemblies get callbacks before and after their children are walked, and parts get leaf
' callbacks. TraverseOccurrenceTree resets the per-file dictionary and counters and builds the
' level-0 top node. It then hands control to TraverseOccurrences, which either opens each
' subassembly's own document or, when FollowOccurrences is False, switches to
' TraverseSubOccurrences on the occurrence's SubOccurrences. Along the way it links OccInfo nodes
' into parent/child maps and shares one OccElementInfo per file among all occurrences of that
' file. A callback returning False stops the rest of the walk, which is reported through
' TraverseAborted.
Imports SolidEdgeAssembly_VALRETIA

Friend Class SEAsmTree

#Region "Constructors"

#End Region '/Constructors

#Region "Delegates and Events"

    ''' <summary>
    ''' Callback given the OccInfo node built for the current item; returning False skips the
    ''' remaining callbacks of that stage and unwinds the whole traversal.
    ''' </summary>
    Delegate Function OccActionDel(ByVal OccInfo As OccInfo) As Boolean
    ''' <summary>
    ''' Leaf lists run for parts, pre-branch lists before a subassembly's children are walked,
    ''' post-branch lists after; each list runs in registration order.
    ''' </summary>
    Private _LeafDelegates As New List(Of OccActionDel)
    Private _PreBranchDelegates As New List(Of OccActionDel)
    Private _PostBranchDelegates As New List(Of OccActionDel)

    ''' <summary>
    ''' Same stages, but the callback receives the Solid Edge Occurrence itself (on the
    ''' SubOccurrences path, ThisAsOccurrence); these run after the OccInfo callbacks of the same
    ''' stage and only if all of those returned True.
    ''' </summary>
    Delegate Function OccActionObjDel(ByVal OccObj As SolidEdgeAssembly_VALRETIA.Occurrence) As Boolean
    Private _LeafObjDelegates As New List(Of OccActionObjDel)
    Private _PreBranchObjDelegates As New List(Of OccActionObjDel)
    Private _PostBranchObjDelegates As New List(Of OccActionObjDel)

#End Region '/Delegates and Events

#Region "Public Members And Properties"

#End Region '/Public Members And Properties

#Region "Private Globals And Properties"
    ''' <summary>
    ''' Delegates are appended, so registering the same delegate twice makes it run twice per node.
    ''' </summary>
    Public Sub AddLeafDelegate(ByVal op As OccActionDel)
        _LeafDelegates.Add(op)
    End Sub
    Public Sub AddPreBranchDelegate(ByVal op As OccActionDel)
        _PreBranchDelegates.Add(op)
    End Sub
    Public Sub AddPostBranchDelegate(ByVal op As OccActionDel)
        _PostBranchDelegates.Add(op)
    End Sub
    Public Sub AddLeafObjDelegate(ByVal op As OccActionObjDel)
        _LeafObjDelegates.Add(op)
    End Sub
    Public Sub AddPreBranchObjDelegate(ByVal op As OccActionObjDel)
        _PreBranchObjDelegates.Add(op)
    End Sub
    Public Sub AddPostBranchObjDelegate(ByVal op As OccActionObjDel)
        _PostBranchObjDelegates.Add(op)
    End Sub

    ''' <summary>
    ''' The lists survive across TraverseOccurrenceTree calls, so this is the way to drop callbacks
    ''' from an earlier run.
    ''' </summary>
    Public Sub ClearAllDelegates()
        _LeafDelegates.Clear()
        _PreBranchDelegates.Clear()
        _PostBranchDelegates.Clear()
        _LeafObjDelegates.Clear()
        _PreBranchObjDelegates.Clear()
        _PostBranchObjDelegates.Clear()
    End Sub

    ''' <summary>
    ''' Nothing is walked when TopAsmDoc is Nothing, but the dictionary and counters are still
    ''' reset; the parameter is ByRef yet never reassigned.
    ''' </summary>
    Public Sub TraverseOccurrenceTree(ByRef TopAsmDoc As AssemblyDocument)
        Dim ThisTopOccs As Occurrences
        Dim ThisLevel As Integer = 0
        Dim TopNode As OccElementInfo
        Dim ThisPath As String

        ThisPath = ""

        _NodeDict.Clear()
        _AsmOccCount = 0
        _LeafOccCount = 0
        _AsmTotalOccCount = 0
        _LeafTotalOccCount = 0
        _Levels = 0

        ' OccInfo's constructor and Add read this shared flag, so it must be copied before any
        ' node is created.
        OccElementInfo.FollowOccurrences = Me.FollowOccurrences

        If TopAsmDoc IsNot Nothing Then
            TopNode = New OccElementInfo(TopAsmDoc)
            ' Keys are lowercased so later lookups, which lowercase OccurrenceFileName, match
            ' regardless of case.
            _NodeDict.Add(TopNode.OccFullFileName.ToLower, TopNode)
            ' Level 0 makes the OccInfo constructor use the file name as OccName; the empty path
            ' makes child paths start with "/".
            _TopNode = New OccInfo(TopNode, 0, "")
            ThisTopOccs = TopAsmDoc.Occurrences

            ' User property names come from the top document's default custom occurrence
            ' properties; below major version 109 the existing shared list is left as is.
            If OccInfo.DoOccUserProperties Then
                If Me.SEVersion.Major >= 109 Then
                    OccInfo.UserOccNames = GetUserOccNames(TopAsmDoc)
                End If
            End If

            ' Top-down order puts the top node first; the False branch below appends it after
            ' every subassembly, giving bottom-up order.
            If Me.UniqueAssembliesTopDown Then
                _UniqueAsmTopDownList.Add(_TopNode)
            End If

            ' Start with the top node's sub-nodes
            _TraverseAborted = Not TraverseOccurrences(ThisTopOccs, ThisLevel, _TopNode)

            If Me.UniqueAssembliesTopDown = False Then
                _UniqueAsmTopDownList.Add(_TopNode)
            End If

            ' The Occurrences wrapper is released once the whole walk has returned.
            ReleaseCOM(ThisTopOccs)

        End If
    End Sub

    ''' <summary>
    ''' Level is the parent's level, so items of this collection sit at Level + 1 (children of the
    ''' top are at 1). Returns False as soon as any callback here or deeper returns False.
    ''' </summary>
    Private Function TraverseOccurrences(ByVal ThisOccurrences As Occurrences, ByVal Level As Integer, ByVal ParentInfo As OccInfo) As Boolean
        Dim ActionResult As Boolean
        Dim ThisOccInfo As OccInfo
        Dim SubAsmDoc As AssemblyDocument = Nothing
        Dim ThisOcc As Occurrence = Nothing
        Dim SubAsmOccs As Occurrences = Nothing
        Dim ThisFilePath As String
        Dim IsNewOcc As Boolean = False
        Dim bSubAsmTraverseAborted As Boolean = False

        Level += 1
        ActionResult = True

        ' Update deepest level, if necessary
        If Level > _Levels Then
            _Levels = Level
        End If

        ThisFilePath = ParentInfo.OccPath & "/" & ParentInfo.OccName

        With ThisOccurrences
            ' Traverse the sub-list
            For Each ThisOcc In ThisOccurrences
                ' With VisitEachNode False, callbacks fire only the first time a file is met, i.e.
                ' while it is not yet in _NodeDict; repeats are still counted and linked into the
                ' tree. Example: a part placed in three subassemblies gets leaf callbacks once.
                Dim DoProcess As Boolean = Me.VisitEachNode
                Dim ThisFileName As String = ThisOcc.OccurrenceFileName
                Dim ThisOccElement As OccElementInfo

                ' Total counts include every occurrence, repeats and BOM-excluded ones too.
                If ThisOcc.Subassembly Then
                    _AsmTotalOccCount += 1
                Else
                    _LeafTotalOccCount += 1
                End If

                If DoProcess = False Then
                    IsNewOcc = Not _NodeDict.ContainsKey(ThisFileName.ToLower)
                    DoProcess = IsNewOcc
                Else
                    IsNewOcc = Not _NodeDict.ContainsKey(ThisFileName.ToLower)
                End If

                If ThisOcc.Subassembly Then
                    ' With SkipBomExclusions True, an occurrence whose IncludeInBom is False gets
                    ' no node and no callbacks, and a subassembly's contents are not walked.
                    If Me.SkipBomExclusions = False Or (Me.SkipBomExclusions = True And ThisOcc.IncludeInBom = True) Then
                        ' A file already in the dictionary bumps that element's TotalOccCount; an
                        ' unseen file adds to the distinct count instead.
                        If _NodeDict.ContainsKey(ThisFileName.ToLower) Then
                            ThisOccElement = _NodeDict(ThisFileName.ToLower)
                            ThisOccElement.TotalOccCount += 1
                        Else
                            _AsmOccCount += 1
                        End If

                        ' The node is built and attached to its parent before callbacks run, so
                        ' callbacks can already see it in the tree.
                        ThisOccInfo = OccElemetInfoToParentList(ThisOcc, Level, ParentInfo)

                        If DoProcess Then
                            ' Upon entering, process delegates in order
                            For Each del As OccActionDel In _PreBranchDelegates
                                ActionResult = del(ThisOccInfo)
                                If ActionResult = False Then Exit For
                            Next

                            If ActionResult Then
                                For Each dels As OccActionObjDel In _PreBranchObjDelegates
                                    ActionResult = dels(ThisOcc)
                                    If ActionResult = False Then Exit For
                                Next
                            End If

                            ' If we got the OK to process, traverse sub-occurrence tree
                            If ActionResult And (_MaxLevel = 0 Or Level < _MaxLevel) Then
                                ' In top-down mode a newly seen subassembly is listed before its
                                ' children; in bottom-up mode it is listed further down, after its
                                ' post-branch callbacks.
                                If Me.UniqueAssembliesTopDown And IsNewOcc Then
                                    _UniqueAsmTopDownList.Add(ThisOccInfo)
                                End If

                                ' Following occurrences opens the referenced document and walks
                                ' its own Occurrences. Otherwise the walk goes through this
                                ' occurrence's SubOccurrences.
                                If _FollowOccurrences Then
                                    SubAsmDoc = ThisOcc.OccurrenceDocument
                                    SubAsmOccs = SubAsmDoc.Occurrences
                                    ' The shared name list is swapped to the subdocument's names
                                    ' for the recursion and restored afterwards, so later siblings
                                    ' are read against this parent document's names.
                                    Dim ParentUserOccNames As List(Of String) = OccInfo.UserOccNames
                                    If OccInfo.DoOccUserProperties Then
                                        If Me.SEVersion.Major >= 109 Then
                                            OccInfo.UserOccNames = GetUserOccNames(SubAsmDoc)
                                        End If
                                    End If
                                    ActionResult = TraverseOccurrences(SubAsmOccs, Level, ThisOccInfo)
                                    OccInfo.UserOccNames = ParentUserOccNames
                                    ' The subdocument wrappers are released only after the
                                    ' recursion has finished using them.
                                    ReleaseCOM(SubAsmOccs)
                                    ReleaseCOM(SubAsmDoc)
                                Else

                                    ' The Occurrence is passed as the start item, and the
                                    ' SubOccurrence argument stays Nothing for this first level.
                                    ActionResult = TraverseSubOccurrences(ThisOcc, Nothing, Level, ThisOccInfo)

                                End If

                            End If


                            ' Upon leaving, process delegates in order
                            If ActionResult Then
                                For Each del As OccActionDel In _PostBranchDelegates
                                    ActionResult = del(ThisOccInfo)
                                    If ActionResult = False Then Exit For
                                Next
                            End If

                            If ActionResult Then
                                For Each dels As OccActionObjDel In _PostBranchObjDelegates
                                    ActionResult = dels(ThisOcc)
                                    If ActionResult = False Then Exit For
                                Next
                            End If

                            If Me.UniqueAssembliesTopDown = False And IsNewOcc Then
                                _UniqueAsmTopDownList.Add(ThisOccInfo)
                            End If
                        End If
                    End If
                Else
                    ' Final component
                    If Me.SkipBomExclusions = False Or (Me.SkipBomExclusions = True And ThisOcc.IncludeInBom = True) Then
                        If _NodeDict.ContainsKey(ThisFileName.ToLower) Then
                            ThisOccElement = _NodeDict(ThisFileName.ToLower)
                            ThisOccElement.TotalOccCount += 1
                        Else
                            _LeafOccCount += 1
                        End If
                        ThisOccInfo = OccElemetInfoToParentList(ThisOcc, Level, ParentInfo)
                        ' Always report part details...

                        If DoProcess Then
                            ' Upon entering, process delegates in order
                            For Each del As OccActionDel In _LeafDelegates
                                ActionResult = del(ThisOccInfo)
                                If ActionResult = False Then Exit For
                            Next
                        End If

                        If DoProcess Then
                            If ActionResult Then
                                For Each dels As OccActionObjDel In _LeafObjDelegates
                                    ActionResult = dels(ThisOcc)
                                    If ActionResult = False Then Exit For
                                Next
                            End If
                        End If
                    End If
                End If

                ' The occurrence is released after its callbacks return, so an Occurrence handed
                ' to object callbacks is not kept alive by this walker.
                ReleaseCOM(ThisOcc)

                ' Stops the sibling loop; the False return makes every caller up the chain stop
                ' too.
                If ActionResult = False Then Exit For
            Next

        End With

        Return ActionResult

    End Function

    ''' <summary>
    ''' SubOccurrences counterpart used when FollowOccurrences is False. The first call passes an
    ''' Occurrence and the recursion passes a SubOccurrence, with the other argument Nothing. Unlike
    ''' TraverseOccurrences, it applies no BOM filter and swaps no user property names. It also
    ''' lists subassemblies after their children whatever UniqueAssembliesTopDown is.
    ''' </summary>
    Private Function TraverseSubOccurrences(ByVal ThisStartOccurrence As Occurrence, ByVal ThisSubOccurrence As SubOccurrence, ByVal Level As Integer, ByVal ParentInfo As OccInfo) As Boolean
        Dim ActionResult As Boolean
        Dim ThisOccInfo As OccInfo
        Dim ThisOcc As SubOccurrence = Nothing
        Dim SubOccs As SubOccurrences = Nothing
        Dim ThisFilePath As String
        Dim IsNewOcc As Boolean = False

        Level += 1
        ActionResult = True

        ' Update deepest level, if necessary
        If Level > _Levels Then
            _Levels = Level
        End If

        ' Exactly one of the two start arguments is expected to be set; the Occurrence takes
        ' precedence.
        If ThisStartOccurrence IsNot Nothing Then
            SubOccs = ThisStartOccurrence.SubOccurrences
        Else
            SubOccs = ThisSubOccurrence.SubOccurrences
        End If
        ThisFilePath = ParentInfo.OccPath & "/" & ParentInfo.OccName

        With SubOccs
            ' Traverse the sub-list
            For Each ThisOcc In SubOccs
                Dim DoProcess As Boolean = Me.VisitEachNode
                Dim ThisFileName As String = ThisOcc.SubOccurrenceFileName
                Dim ThisOccElement As OccElementInfo

                If ThisOcc.Subassembly Then
                    _AsmTotalOccCount += 1
                Else
                    _LeafTotalOccCount += 1
                End If

                If DoProcess = False Then
                    IsNewOcc = Not _NodeDict.ContainsKey(ThisFileName.ToLower)
                    DoProcess = IsNewOcc
                Else
                    IsNewOcc = Not _NodeDict.ContainsKey(ThisFileName.ToLower)
                End If

                ' No SkipBomExclusions check on this path, so BOM-excluded sub-occurrences are
                ' counted, linked and passed to callbacks.
                If ThisOcc.Subassembly Then
                    If _NodeDict.ContainsKey(ThisFileName.ToLower) Then
                        ThisOccElement = _NodeDict(ThisFileName.ToLower)
                        ThisOccElement.TotalOccCount += 1
                    Else
                        _AsmOccCount += 1
                    End If

                    ThisOccInfo = InfoToList(ThisOcc, Level, ParentInfo)
                    If DoProcess Then
                        ' Upon entering, process delegates in order
                        For Each del As OccActionDel In _PreBranchDelegates
                            ActionResult = del(ThisOccInfo)
                            If ActionResult = False Then Exit For
                        Next

                        If ActionResult Then
                            For Each dels As OccActionObjDel In _PreBranchObjDelegates
                                ' Object callbacks get the sub-occurrence seen as an Occurrence.
                                ActionResult = dels(ThisOcc.ThisAsOccurrence)
                                If ActionResult = False Then Exit For
                            Next
                        End If

                        ' If we got the OK to process, traverse sub-occurrence tree
                        If ActionResult And (_MaxLevel = 0 Or Level < _MaxLevel) Then
                            ActionResult = TraverseSubOccurrences(Nothing, ThisOcc, Level, ThisOccInfo)
                        End If


                        ' Upon leaving, process delegates in order
                        If ActionResult Then
                            For Each del As OccActionDel In _PostBranchDelegates
                                ActionResult = del(ThisOccInfo)
                                If ActionResult = False Then Exit For
                            Next
                        End If

                        If ActionResult Then
                            For Each dels As OccActionObjDel In _PostBranchObjDelegates
                                ActionResult = dels(ThisOcc.ThisAsOccurrence)
                                If ActionResult = False Then Exit For
                            Next
                        End If

                        ' Added after the post-branch callbacks, so on this path new subassemblies
                        ' end up in bottom-up order.
                        If IsNewOcc Then
                            _UniqueAsmTopDownList.Add(ThisOccInfo)
                        End If
                    End If
                Else
                    ' Final component
                    If _NodeDict.ContainsKey(ThisFileName.ToLower) Then
                        ThisOccElement = _NodeDict(ThisFileName.ToLower)
                        ThisOccElement.TotalOccCount += 1
                    Else
                        _LeafOccCount += 1
                    End If
                    ThisOccInfo = InfoToList(ThisOcc, Level, ParentInfo)
                    ' Always report part details...

                    If DoProcess Then
                        ' Upon entering, process delegates in order
                        For Each del As OccActionDel In _LeafDelegates
                            ActionResult = del(ThisOccInfo)
                            If ActionResult = False Then Exit For
                        Next
                    End If

                    If DoProcess Then
                        If ActionResult Then
                            For Each dels As OccActionObjDel In _LeafObjDelegates
                                ActionResult = dels(ThisOcc.ThisAsOccurrence)
                                If ActionResult = False Then Exit For
                            Next
                        End If
                    End If
                End If

                ReleaseCOM(ThisOcc)

                If ActionResult = False Then Exit For
            Next

        End With

        ' This method owns the SubOccurrences collection it fetched, so it releases it itself.
        ReleaseCOM(SubOccs)

        Return ActionResult

    End Function

    ''' <summary>
    ''' Finds or creates the per-file element and wraps the occurrence in a new OccInfo attached to
    ''' ParentInfo. The lookup key is the lowercased OccurrenceFileName, but the stored key is the
    ''' lowercased OccFullFileName.
    ''' </summary>
    Private Function OccElemetInfoToParentList(ByVal ThisOcc As Occurrence, ByVal Level As Integer, ByVal ParentInfo As OccInfo) As OccInfo
        Dim node As OccInfo = Nothing

        Dim ThisOccElement As OccElementInfo = Nothing

        If _NodeDict.ContainsKey(ThisOcc.OccurrenceFileName.ToLower) = False Then
            ThisOccElement = New OccElementInfo(ThisOcc, Level)
            ' An element with an empty full file name is not stored, so every occurrence of it
            ' builds a fresh element.
            If ThisOccElement.OccFullFileName <> String.Empty Then
                _NodeDict.Add(ThisOccElement.OccFullFileName.ToLower, ThisOccElement)
            End If
        Else
            ThisOccElement = _NodeDict(ThisOcc.OccurrenceFileName.ToLower)
        End If

        node = New OccInfo(ThisOcc, ThisOccElement, Level, ParentInfo)

        ' AllChildren is keyed by occurrence name; a duplicate name makes SortedList.Add throw,
        ' the exception is swallowed, and the first node stays.
        Try
            ParentInfo.AllChildren.Add(node.OccName, node)
        Catch ex As Exception
        End Try

        ' Children keeps one node per distinct file under a parent, keyed case-sensitively by full
        ' file name; the first occurrence wins.
        If ParentInfo.Children.ContainsKey(ThisOccElement.OccFullFileName) = False Then
            ParentInfo.Children.Add(ThisOccElement.OccFullFileName, node)
        End If

        Return node
    End Function

    ''' <summary>
    ''' SubOccurrence variant: it stores the element without the empty-name check and does not fill
    ''' AllChildren.
    ''' </summary>
    Private Function InfoToList(ByVal ThisOcc As SubOccurrence, ByVal Level As Integer, ByVal ParentInfo As OccInfo) As OccInfo
        Dim node As OccInfo = Nothing

        Dim ThisOccElement As OccElementInfo = Nothing

        If _NodeDict.ContainsKey(ThisOcc.SubOccurrenceFileName.ToLower) = False Then
            ThisOccElement = New OccElementInfo(ThisOcc, Level)
            _NodeDict.Add(ThisOccElement.OccFullFileName.ToLower, ThisOccElement)
        Else
            ThisOccElement = _NodeDict(ThisOcc.SubOccurrenceFileName.ToLower)
        End If

        node = New OccInfo(ThisOcc, ThisOccElement, Level, ParentInfo)

        If ParentInfo.Children.ContainsKey(ThisOccElement.OccFullFileName) = False Then
            ParentInfo.Children.Add(ThisOccElement.OccFullFileName, node)
        End If

        Return node
    End Function

    ''' <summary>
    ''' Returns the names of default custom occurrence properties whose Behavior starts with
    ''' "GLOBAL", ignoring case; the result is an empty list when there are none.
    ''' </summary>
    Private Function GetUserOccNames(ByVal AsmDoc As AssemblyDocument) As List(Of String)
        Dim OccProp As OccUserProperty
        Dim DefOccProps As DefaultCustomOccurrenceProperties
        Dim AsmProps As AssemblyProperties
        Dim UserOccPropNames As New List(Of String)

        AsmProps = AsmDoc.AssemblyProperties
        DefOccProps = AsmProps.DefaultCustomOccurrenceProperties
        For Each Prop As SolidEdgeAssembly_VALRETIA.AssemblyProperty In DefOccProps
            OccProp = New OccUserProperty(Prop)
            If OccProp.Behavior.ToUpper.StartsWith("GLOBAL") Then
                UserOccPropNames.Add(OccProp.Name)
            End If
        Next

        Return UserOccPropNames
    End Function

    ''' <summary>
    ''' Decrement the reference count for an interface on a Runtime Callable Wrapper.
    ''' Typically this will result in calling Release in the C++ code.
    ''' </summary>
    ''' <remarks>When using COM Interop, it is imperative to call ReleaseComObject or Finalize code for every RCW you get or create.</remarks>
    Private Sub ReleaseCOM(ByVal [this] As Object)
        ' Nothing and non-COM values are ignored, so any field can be passed here.
        If [this] IsNot Nothing Then
            If System.Runtime.InteropServices.Marshal.IsComObject([this]) Then System.Runtime.InteropServices.Marshal.ReleaseComObject([this])
        End If
    End Sub

    ''' <summary>
    ''' Lowercased file name to the element shared by all occurrences of that file; exposed live
    ''' through FileInfos.
    ''' </summary>
    Private _NodeDict As New Dictionary(Of String, OccElementInfo)
    Private _TopNode As OccInfo
    ''' <summary>
    ''' Holds the top node and each first-seen subassembly, in the order set by
    ''' UniqueAssembliesTopDown; exposed live through UniqueAsmNodes.
    ''' </summary>
    Private _UniqueAsmTopDownList As New List(Of OccInfo)
    Private _ProcessDocs As Boolean = False
    ''' <summary>
    ''' Distinct subassembly and part files, counted when a file is not yet in _NodeDict.
    ''' </summary>
    Private _AsmOccCount As Integer = 0
    Private _LeafOccCount As Integer = 0
    ''' <summary>
    ''' Every subassembly and part occurrence encountered, repeats included.
    ''' </summary>
    Private _AsmTotalOccCount As Integer = 0
    Private _LeafTotalOccCount As Integer = 0
    Private _Levels As Integer = 0
    ''' <summary>
    ''' Set when the walk from the top returned False because a callback refused.
    ''' </summary>
    Private _TraverseAborted As Boolean = False

#End Region '/Private Members And Properties

#Region "Global Properties"

    ''' <summary>
    ''' Must be set before traversing while OccInfo.DoOccUserProperties is True, since its Major
    ''' value is read then.
    ''' </summary>
    Private _SEVersion As Version

    Public Property SEVersion() As Version
        Get
            Return _SEVersion
        End Get
        Set(value As Version)
            _SEVersion = value
        End Set
    End Property

    Public ReadOnly Property AsmOccCount() As Integer
        Get
            Return _AsmOccCount
        End Get
    End Property

    Public ReadOnly Property LeafOccCount() As Integer
        Get
            Return _LeafOccCount
        End Get
    End Property

    Public ReadOnly Property AsmTotalOccCount() As Integer
        Get
            Return _AsmTotalOccCount
        End Get
    End Property

    Public ReadOnly Property LeafTotalOccCount() As Integer
        Get
            Return _LeafTotalOccCount
        End Get
    End Property

    Public ReadOnly Property LevelCount() As Integer
        Get
            Return _Levels
        End Get
    End Property

    Public ReadOnly Property TraverseAborted() As Boolean
        Get
            Return _TraverseAborted
        End Get
    End Property

    Public ReadOnly Property FileInfos() As Dictionary(Of String, OccElementInfo)
        Get
            Return _NodeDict
        End Get
    End Property

    Public ReadOnly Property TopAsm() As OccInfo
        Get
            Return _TopNode
        End Get
    End Property

    Public ReadOnly Property UniqueAsmNodes() As List(Of OccInfo)
        Get
            Return _UniqueAsmTopDownList
        End Get
    End Property

    Private _UniqueAssembliesTopDown As Boolean = True

    ''' <summary>
    ''' Specifies whether unique assemblies are listed top-down (True) or bottom-up (False). The default value is True.
    ''' </summary>
    Public Property UniqueAssembliesTopDown() As Boolean
        Get
            Return _UniqueAssembliesTopDown
        End Get
        Set(ByVal value As Boolean)
            _UniqueAssembliesTopDown = value
        End Set
    End Property

    Private _VisitEachNode As Boolean = False

    ''' <summary>
    ''' Specifies whether or not every node will be visited.  If when FollowOccurrences is True, then a node could be repeated for each occurence.
    ''' </summary>
    Public Property VisitEachNode() As Boolean
        Get
            Return _VisitEachNode
        End Get
        Set(ByVal value As Boolean)
            _VisitEachNode = value
        End Set
    End Property

    Private _SkipBomExclusions As Boolean = False

    ''' <summary>
    ''' Specifies whether occurrences that are excluded from the BOM will be skipped.
    ''' </summary>
    Public Property SkipBomExclusions() As Boolean
        Get
            Return _SkipBomExclusions
        End Get
        Set(ByVal value As Boolean)
            _SkipBomExclusions = value
        End Set
    End Property

    Private _FollowOccurrences As Boolean = False

    ''' <summary>
    ''' Indicates whether occurrences of a node will be followed down through all sub-occurrences or if the default SubOccurrences definitions will be used.
    ''' </summary>
    Public Property FollowOccurrences() As Boolean
        Get
            Return _FollowOccurrences
        End Get
        Set(ByVal value As Boolean)
            _FollowOccurrences = value
        End Set
    End Property

    ''' <summary>
    ''' 0 means no depth limit; with N, subassemblies at level N are not descended into.
    ''' </summary>
    Private _MaxLevel As Integer = 0

    Public Property MaxLevel As Integer
        Get
            Return _MaxLevel
        End Get
        Set(value As Integer)
            _MaxLevel = value
        End Set
    End Property

#End Region '/Global Properties

End Class

''' <summary>
''' One node per occurrence: it links to its parent and to the OccElementInfo shared by its file,
''' and holds quantity, BOM and display flags read from the Occurrence plus user property values.
''' </summary>
Public Class OccInfo

#Region "Globals and Properties"

    ''' <summary>
    ''' Shared by all instances; SEAsmTree swaps UserOccNames per assembly, so each constructor
    ''' reads the list current when the node is created.
    ''' </summary>
    Friend Shared Property DoOccUserProperties As Boolean = False
    Friend Shared Property DoOccUserQuantity As Boolean = False
    Friend Shared Property UserOccNames As New List(Of String)

    ''' <summary>
    ''' Children holds one node per distinct file; AllChildren holds one per occurrence name, sorted
    ''' by name.
    ''' </summary>
    Private _Children As New Dictionary(Of String, OccInfo)
    Private _AllChildren As New SortedList(Of String, OccInfo)
    Private _Parent As OccInfo = Nothing

    Private _OccElement As OccElementInfo = Nothing
    Private _OccName As String
    Private _AsmLevel As Integer = 0
    Private _OccPath As String = ""
    Private _Quantity As Integer = 1
    Private _QuantityDescription As String = ""
    Private _QuantityValue As Double = 0
    Private _IncludeInBom As Boolean = True
    Private _ShowHigherLevel As Boolean = True
    Private _DraftShowAsReference As Boolean = False
    Private _DraftShowInViews As Boolean = True
    Private _IncludeInPhysical As Boolean = True
    Private _IncludeInInterference As Boolean = True
    Private _IsSelectable As Boolean = True
    Private _UserProps As New Dictionary(Of String, String)

#End Region '/Globals and Properties

#Region "Constructors"

    ''' <summary>
    ''' OccName is set here only for level 0, where it becomes the file name; the other constructors
    ''' overwrite it with the occurrence name.
    ''' </summary>
    Public Sub New(ByVal OccElement As OccElementInfo, ByVal Level As Integer, ByVal OccPath As String)
        _OccElement = OccElement
        _AsmLevel = Level
        _OccPath = OccPath
        If Level = 0 Then
            _OccName = OccElement.OccFileName
        End If

        _UserProps = New Dictionary(Of String, String)
    End Sub

    ''' <summary>
    ''' Path is the parent's path plus "/" plus the parent's name. Example: parent path "" and name
    ''' "A" gives "/A"; a child of the node named "B" under it gets "/A/B".
    ''' </summary>
    Public Sub New(ByVal ThisOcc As Occurrence, ByVal OccElement As OccElementInfo, ByVal Level As Integer, ByVal parent As OccInfo)
        Me.New(OccElement, Level, parent.OccPath & "/" & parent.OccName)
        _OccName = ThisOcc.Name
        _OccPath = OccPath
        _Parent = parent
        ' Quantity rules: an invalid element gives 0; FollowOccurrences False gives 1; a
        ' non-graphic element gives 0 with its value and description read; otherwise the
        ' occurrence's Quantity. A Nothing element keeps the default 1.
        If OccElement IsNot Nothing Then
            If OccElement.IsValid Then
                If OccElementInfo.FollowOccurrences Then
                    If OccElement.IsNonGraphic Then
                        _Quantity = 0
                        ' Errors reading non-graphic data are swallowed, leaving the value 0 and
                        ' the description empty.
                        Try
                            If OccElement.HasNonGraphicQuantity Then
                                _QuantityValue = ThisOcc.NongraphicQuantity
                                _QuantityDescription = ThisOcc.NongraphicDescription
                            Else
                                _QuantityDescription = ThisOcc.NongraphicDescription
                            End If
                        Catch ex As Exception

                        End Try
                    Else
                        _Quantity = ThisOcc.Quantity
                    End If
                Else
                    _Quantity = 1
                End If
            Else
                _Quantity = 0
            End If
        End If

        _IncludeInBom = ThisOcc.IncludeInBom
        _ShowHigherLevel = ThisOcc.DisplayInSubAssembly
        _DraftShowAsReference = ThisOcc.DisplayAsReference
        _DraftShowInViews = ThisOcc.DisplayInDrawings
        _IncludeInPhysical = ThisOcc.IncludeInPhysicalProperties
        _IncludeInInterference = ThisOcc.IncludeInInterference
        _IsSelectable = ThisOcc.Locatable

        ' A value is stored only when it is not Nothing and differs from the property name; a read
        ' failure skips that name, and a duplicate name throws on Add and is skipped too.
        If OccInfo.DoOccUserProperties Then
            For Each userName As String In UserOccNames
                Try
                    Dim value As String = ""
                    value = ThisOcc.CustomPropertyValue(userName)
                    If value IsNot Nothing AndAlso value <> userName Then
                        _UserProps.Add(userName, value)
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets only name, path and parent, so quantity stays 1, flags keep their defaults and no user
    ''' properties are read.
    ''' </summary>
    Public Sub New(ByVal ThisOcc As SubOccurrence, ByVal OccElement As OccElementInfo, ByVal Level As Integer, ByVal parent As OccInfo)
        Me.New(OccElement, Level, parent.OccPath & "/" & parent.OccName)
        _OccName = ThisOcc.Name
        _OccPath = OccPath
        _Parent = parent
    End Sub

    ''' <summary>
    ''' Merges another node's quantity into this one. Non-graphic elements without a quantity value
    ''' add nothing. Example: graphic occurrences of quantity 1 and 2 sum to 3.
    ''' </summary>
    Public Sub Add(ByVal NextOcc As OccInfo)
        If OccElementInfo.FollowOccurrences Then
            If OccElement.IsNonGraphic Then
                If OccElement.HasNonGraphicQuantity Then
                    _QuantityValue += NextOcc.QuantityValue
                End If
            Else
                _Quantity += NextOcc.Quantity
            End If
        Else
            _Quantity += NextOcc.Quantity
        End If
    End Sub

#End Region '/Constructors

#Region "Public Members And Properties"

#End Region '/Public Members And Properties

#Region "Private Members And Properties"

    Public Property Children() As Dictionary(Of String, OccInfo)
        Get
            Return _Children
        End Get
        Set(ByVal value As Dictionary(Of String, OccInfo))
            _Children = value
        End Set
    End Property

    Public Property AllChildren() As SortedList(Of String, OccInfo)
        Get
            Return _AllChildren
        End Get
        Set(ByVal value As SortedList(Of String, OccInfo))
            _AllChildren = value
        End Set
    End Property

    ''' <summary>
    ''' Gives level and name, e.g. "2-&gt;X".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return AsmLevel.ToString & "->" & _OccName
    End Function

    Public Property Parent() As OccInfo
        Get
            Return _Parent
        End Get
        Set(ByVal Value As OccInfo)
            _Parent = Value
        End Set
    End Property

    Public ReadOnly Property OccElement() As OccElementInfo
        Get
            Return _OccElement
        End Get
    End Property

    Public ReadOnly Property OccName() As String
        Get
            Return _OccName
        End Get
    End Property

    Public ReadOnly Property AsmLevel() As Integer
        Get
            Return _AsmLevel
        End Get
    End Property

    Public ReadOnly Property OccPath() As String
        Get
            Return _OccPath
        End Get
    End Property

    Public ReadOnly Property Quantity() As Integer
        Get
            Return _Quantity
        End Get
    End Property

    Public ReadOnly Property QuantityDescription() As String
        Get
            Return _QuantityDescription
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored value when Quantity is 0 (non-graphic or invalid), else the integer
    ''' quantity as a Double. The setter adds instead of replacing: setting 2.5 on 1.0 yields 3.5.
    ''' </summary>
    Public Property QuantityValue() As Double
        Get
            If Me.Quantity = 0 Then
                Return _QuantityValue
            Else
                Return _Quantity
            End If
        End Get
        Set(value As Double)
            _QuantityValue += value
        End Set
    End Property

    Public ReadOnly Property IncludeInBom() As Boolean
        Get
            Return _IncludeInBom
        End Get
    End Property

    Public ReadOnly Property ShowHigherLevel() As Boolean
        Get
            Return _ShowHigherLevel
        End Get
    End Property

    Public ReadOnly Property DraftShowAsReference() As Boolean
        Get
            Return _DraftShowAsReference
        End Get
    End Property

    Public ReadOnly Property DraftShowInViews() As Boolean
        Get
            Return _DraftShowInViews
        End Get
    End Property

    Public ReadOnly Property IncludeInPhysical() As Boolean
        Get
            Return _IncludeInPhysical
        End Get
    End Property

    Public ReadOnly Property IncludeInInterference() As Boolean
        Get
            Return _IncludeInInterference
        End Get
    End Property

    Public ReadOnly Property IsSelectable() As Boolean
        Get
            Return _IsSelectable
        End Get
    End Property

    Public ReadOnly Property UserOccValues() As Dictionary(Of String, String)
        Get
            Return _UserProps
        End Get
    End Property

#End Region '/Private Members And Properties

#Region "Global Properties"

#End Region '/Global Properties

End Class

' Reads the structure of the active model document, records each part or subassembly and its
' drawing and PDF files from the data-management server, and shows them in a ListView. The flow
' starts with ReadAllInfosAndList, which calls TraverseOccurrenceTree in FillLists mode; that
' walks the occurrences and calls FileToLists for each new file, filling the module-level OccList,
' DftList and PdfList. FillListView then turns those lists into rows, with one row per draft and,
' for an item with no draft, one row of its own. Later actions use the user's checked rows:
' caching or opening drafts, and showing or hiding parts through the traversal in ShowParts mode.
' InitListView must run before any of this, because it creates the three lists.
Imports VALRETIA
Imports VALRETIA.Base
Imports VALRETIA.Framework.Text
Imports System.IO

#Disable Warning IDE1006 ' Naming Styles

Module ModelDraftList

    ''' <summary>
    ''' Picks what TraverseOccurrenceTree does at each node: record files, or set occurrence
    ''' visibility from the checked rows.
    ''' </summary>
    Private Enum TraverseFunction As Integer
        FillLists
        ShowParts
        HideParts
    End Enum

    ''' <summary>
    ''' Logical column ids. ListColIndex maps each one to its display position in the ListView.
    ''' </summary>
    Public Const LIST_COL_ID As Integer = 0
    Public Const LIST_COL_TYPE As Integer = 1
    Public Const LIST_COL_MODEL_FILENAME As Integer = 2
    Public Const LIST_COL_DRAFTNAME As Integer = 3
    Public Const LIST_COL_DRAFT_FILENAME As Integer = 4
    Public Const LIST_COL_ITEMNAME As Integer = 5
    Public Const LIST_COL_STATUS As Integer = 6
    ''' <summary>
    ''' Indexed by a LIST_COL_ constant, gives the column position; for example,
    ''' ListColIndex(LIST_COL_STATUS) is 4 and ListColIndex(LIST_COL_TYPE) is 2. Each value 0..6
    ''' appears once, so Array.IndexOf gives the reverse map.
    ''' </summary>
    Friend ListColIndex() As Integer = {LIST_COL_ID, LIST_COL_MODEL_FILENAME, LIST_COL_DRAFTNAME, LIST_COL_STATUS, LIST_COL_ITEMNAME, LIST_COL_TYPE, LIST_COL_DRAFT_FILENAME}
    ''' <summary>
    ''' Maps an item type to a display name, used by FileToLists only when the side file gives no
    ''' display name. It stays Nothing until assigned.
    ''' </summary>
    Friend TCTypeDictionary As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Data for one model file in the structure, keyed in OccList by its lower-cased full path.
    ''' AsmLevel is the depth at which the traversal first met it, and TCTimeSeconds is compared
    ''' with a draft's value to colour stale rows.
    ''' </summary>
    Friend Class ItemInfo
        Public AsmLevel As Integer
        Public ItemID As String
        Public RevID As String
        Public ItemType As String
        Public ItemTypeDisplayName As String
        Public ItemName As String
        Public RevisionObjInfo As String
        Public RevisionType As String
        Public Status As String
        Public FullOccFileName As String
        Public OccFileExtension As String
        Public OccFileName As String
        Public IsCheckedOut As Boolean
        Public IsCheckedOutOther As Boolean
        Public DatasetName As String
        Public HasDraft As Boolean
        Public IsAssembly As Boolean
        Public TCTimeSeconds As Integer
    End Class

    ''' <summary>
    ''' Data for one draft or PDF dataset file of an item; InCache tells whether the file exists
    ''' under sCachePath.
    ''' </summary>
    Friend Class ItemFileInfo
        Public ItemID As String
        Public RevID As String
        Public Extension As String
        Public FullFileName As String
        Public FileName As String
        Public DatasetName As String
        Public IsCheckedOut As Boolean
        Public IsCheckedOutOther As Boolean
        Public InCache As Boolean
        Public TCTimeSeconds As Integer
    End Class

    ''' <summary>
    ''' Pairs a ListViewItem with a column index so that an ArrayList of rows can be sorted by that
    ''' column's text.
    ''' </summary>
    Public Class SortWrapper
        Friend sortItem As ListViewItem
        Friend sortColumn As Integer

        Public Class SortComparer
            Implements IComparer

            Private ascending As Boolean

            Public Sub New(ByVal asc As Boolean)
                ascending = asc
            End Sub

            ''' <summary>
            ''' Orders by the sub-item text with String.CompareTo and flips the sign for descending
            ''' order.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim item1 As SortWrapper = CType(x, SortWrapper)
                Dim item2 As SortWrapper = CType(y, SortWrapper)
                Dim text1 As String = item1.sortItem.SubItems(item1.sortColumn).Text
                Dim text2 As String = item2.sortItem.SubItems(item2.sortColumn).Text
                Return text1.CompareTo(text2) * IIf(ascending, 1, -1)
            End Function
        End Class

        Public Sub New(ByVal Item As ListViewItem, ByVal iColumn As Integer)
            sortItem = Item
            sortColumn = iColumn
        End Sub

        Public ReadOnly Property Text() As String
            Get
                Return sortItem.SubItems(sortColumn).Text
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Column header that stores a sort direction per column; InitListView creates every header as
    ''' ascending.
    ''' </summary>
    Public Class ColHeader
        Inherits ColumnHeader

        Public ascending As Boolean
        Public Sub New(ByVal text As String, ByVal width As Integer, ByVal align As HorizontalAlignment, ByVal asc As Boolean)
            Me.Text = text
            Me.Width = width
            TextAlign = align
            ascending = asc
        End Sub
    End Class

    ''' <summary>
    ''' Keyed by lower-cased model path, so a file that occurs several times in an assembly is
    ''' stored once.
    ''' </summary>
    Private OccList As SortedList(Of String, ItemInfo)
    ''' <summary>
    ''' Keyed "ItemID/RevID/filename", so all drafts of one revision sort next to each other and
    ''' share the "ItemID/RevID" prefix that FillListView looks for.
    ''' </summary>
    Private DftList As SortedList(Of String, ItemFileInfo)
    Private PdfList As SortedList(Of String, ItemFileInfo)
    ''' <summary>
    ''' TypeFilter holds the distinct type display names. HideTypeInList is parallel to it, with
    ''' True meaning that type's rows are left out when the list is filtered.
    ''' </summary>
    Private TypeFilter() As String
    Private HideTypeInList() As Boolean
    ''' <summary>
    ''' Depth limit for reading the structure; 0 means no limit, as tested in
    ''' TraverseOccurrenceTree.
    ''' </summary>
    Friend ReadAsmLevels As Integer
    Friend CurrentDisplayedAsmLevels As Integer
    Friend sCachePath As String
    Friend TopIsAssembly As Boolean

    ''' <summary>
    ''' Builds the seven column headers in display order and creates the three lists once, so later
    ''' calls keep their contents.
    ''' </summary>
    Sub InitListView(ByVal LV As ListView, ByVal UseNLS As NLS)

        Dim ColName(6) As String
        Dim iDmy As Integer

        For i As Integer = 0 To ColName.Length - 1
            ColName(i) = UseNLS.GetNLString("Cmd1.ListCol" & CStr(i), iDmy)
        Next

        ' Stored widths are replaced as a set by defaults when fewer than seven exist, so the
        ' ListColWidth(i) lookups below stay in range.
        If MyOptions.Config.ListColWidth.Count < 7 Then
            Dim ColW() As Integer = {110, 110, 110, 100, 130, 120, 120}

            MyOptions.Config.ListColWidth.Clear()

            For i As Integer = 0 To 6
                MyOptions.Config.ListColWidth.Add(ColW(i))
            Next
        End If

        LV.View = View.Details
        Dim indx As Integer
        ' For display position i, the header text comes from the logical column shown there; for
        ' example, at i = 2, IndexOf gives 1, the type column's text. The width is taken by
        ' display position.
        For i As Integer = 0 To 6
            indx = Array.IndexOf(ListColIndex, i)
            LV.Columns.Add(New ColHeader(ColName(Array.IndexOf(ListColIndex, i)), MyOptions.Config.ListColWidth(i), HorizontalAlignment.Left, True))
        Next

        If OccList Is Nothing Then OccList = New SortedList(Of String, ItemInfo)
        If DftList Is Nothing Then DftList = New SortedList(Of String, ItemFileInfo)
        If PdfList Is Nothing Then PdfList = New SortedList(Of String, ItemFileInfo)

    End Sub

    ''' <summary>
    ''' Clears all lists and rows, reads the structure of the active document and fills the
    ''' ListView, returning the number of distinct files recorded. EnableFunctions becomes True only
    ''' when something was found and the document is not in-place activated.
    ''' </summary>
    Function ReadAllInfosAndList(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ByVal ListV As ListView, ByVal Progress As ToolStripProgressBar, ByRef EnableFunctions As Boolean) As Integer
        Dim VisibilityChanged As Boolean
        Dim Count As Integer
        Dim oModel As Object = Nothing

        oModel = SEAppl.ActiveDocument
        ListV.Items.Clear()
        OccList.Clear()
        DftList.Clear()
        PdfList.Clear()
        Progress.Minimum = 0
        Progress.Maximum = 1
        Progress.Value = 0
        Progress.Visible = True
        EnableFunctions = False

        ' An active draft document is not traversed, so the count stays 0 and no rows are added.
        If oModel.Type = SolidEdgeConstants_VALRETIA.DocumentTypeConstants.igDraftDocument Then
            TopIsAssembly = False
            Count = 0
        Else
            TopIsAssembly = (oModel.Type = SolidEdgeConstants_VALRETIA.DocumentTypeConstants.igAssemblyDocument)
            ' The top call starts at level 0 with the document itself; the same flag variable
            ' receives the visibility result, which is not used in FillLists mode.
            Count = TraverseOccurrenceTree(TraverseFunction.FillLists, False, 0, ReadAsmLevels, oModel, Nothing, oTC, ListV, Progress, VisibilityChanged)
            CurrentDisplayedAsmLevels = ReadAsmLevels
        End If

        ' The type filter is rebuilt from the new data, and HideTypeInList is reset to all False
        ' with one slot per type.
        Dim DistinctTypeFilter = (From o In OccList.Values Select o.ItemTypeDisplayName).Distinct()
        TypeFilter = DistinctTypeFilter.ToArray()
        ReDim HideTypeInList(TypeFilter.Length - 1)

        If Count > 0 Then
            If Not oModel.InPlaceActivated Then EnableFunctions = True
            FillListView(ListV, Progress, False)
        End If

        ReleaseCOM(oModel)
        Progress.Visible = False

        Return Count

    End Function

    ''' <summary>
    ''' Rebuilds the rows from OccList and DftList, optionally leaving out hidden types, and then
    ''' sorts the rows by the ID/Rev column.
    ''' </summary>
    Sub FillListView(ByVal ListV As ListView, ByRef Progress As ToolStripProgressBar, ByVal DoFilter As Boolean)

        Dim colText(6) As String
        ListV.Items.Clear()

        Dim FilteredOccList As IList(Of ItemInfo) = OccList.Values
        ' Each hidden type narrows the list again, so several hidden types are all removed.
        If DoFilter Then
            For i As Integer = 0 To HideTypeInList.Count - 1
                If HideTypeInList(i) Then
                    Dim TypeToSkip As String = TypeFilter(i)
                    FilteredOccList = (From o In FilteredOccList Where o.ItemTypeDisplayName <> TypeToSkip).ToList
                End If
            Next
        End If

        For Each item As DraftManager.ModelDraftList.ItemInfo In FilteredOccList
            With item
                ' The "ItemID/RevID" prefix that links this item to its entries in DftList.
                Dim key As String = (.ItemID + "/" + .RevID)
                If DraftManager.ModelDraftList.FilterThisElement(item) Then Continue For

                colText(ListColIndex(LIST_COL_ID)) = (.ItemID + "/" + .RevID)
                colText(ListColIndex(LIST_COL_ITEMNAME)) = .ItemName
                colText(ListColIndex(LIST_COL_TYPE)) = .ItemTypeDisplayName
                colText(ListColIndex(LIST_COL_MODEL_FILENAME)) = .OccFileName
                colText(ListColIndex(LIST_COL_STATUS)) = .Status
                colText(ListColIndex(LIST_COL_DRAFTNAME)) = ""
                colText(ListColIndex(LIST_COL_DRAFT_FILENAME)) = ""

                Dim IsDrawn As Boolean = False
                Dim LvItem As ListViewItem

                ' Adds one row for each draft key that starts with the prefix; each such row
                ' repeats the model columns and adds that draft's name and file name.
                For ndx As Integer = 0 To DftList.Count - 1
                    If DftList.Keys(ndx).StartsWith(key) Then
                        IsDrawn = True
                        colText(ListColIndex(LIST_COL_DRAFTNAME)) = DftList.Values(ndx).DatasetName
                        colText(ListColIndex(LIST_COL_DRAFT_FILENAME)) = DftList.Values(ndx).FileName
                        LvItem = ListV.Items.Add(New ListViewItem(colText))

                        ' Colouring applies only to drafts found in the cache. A checkout by
                        ' another user wins over one's own checkout, which wins over the age test.
                        ' The age test colours the row when the model's time value is greater than
                        ' the draft's: for example, 500 against 400 is marked.
                        If DftList.Values(ndx).InCache Then
                            LvItem.BackColor = Color.LightGreen
                            If (.IsCheckedOutOther) Or (DftList.Values(ndx).IsCheckedOutOther) Then
                                LvItem.ForeColor = Color.FromArgb(&HFFFF8B1B)
                                LvItem.BackColor = Color.WhiteSmoke
                            ElseIf (.IsCheckedOut) Or (DftList.Values(ndx).IsCheckedOut) Then
                                LvItem.ForeColor = Color.Green
                                LvItem.BackColor = Color.WhiteSmoke
                            ElseIf .TCTimeSeconds > DftList.Values(ndx).TCTimeSeconds Then
                                LvItem.BackColor = Color.LightCoral
                            End If
                        End If
                    End If
                Next
                ' An item with no draft still gets one row, with empty draft columns.
                If Not IsDrawn Then
                    LvItem = ListV.Items.Add(New ListViewItem(colText))
                End If
            End With
        Next

        Dim LCount As Integer = ListV.Items.Count

        ' Rows are taken out, sorted ascending on sub-item 0 (ID/Rev text) and added back inside
        ' BeginUpdate/EndUpdate, so the control redraws once.
        ListV.BeginUpdate()
        Dim sortArray As New ArrayList()
        For I As Integer = 0 To LCount - 1
            sortArray.Add(New SortWrapper(ListV.Items(I), 0))
        Next

        sortArray.Sort(0, sortArray.Count, New SortWrapper.SortComparer(True))

        ListV.Items.Clear()
        For I As Integer = 0 To LCount - 1
            ListV.Items.Add(CType(sortArray(I), SortWrapper).sortItem)
        Next

        ListV.EndUpdate()

    End Sub

    ''' <summary>
    ''' For every draft whose row is checked and whose file is not in the cache, asks the server to
    ''' check the file out with download. InCache is left unchanged here.
    ''' </summary>
    Sub LoadAllCheckedFilesToCache(ByRef ListV As ListView, ByRef Progress As ToolStripProgressBar, ByVal oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE)

        Progress.Minimum = 0
        Progress.Maximum = DftList.Count
        Progress.Visible = True
        Dim ListEntry As ItemFileInfo
        For indx = 0 To DftList.Count - 1
            Progress.Value = indx + 1
            ListEntry = DftList.Values(indx)
            With ListEntry
                ' Rows are matched by ID/Rev and draft file name, so unchecked rows and rows
                ' without a draft are skipped.
                If IsDraftLineChecked(ListV, .ItemID, .RevID, .FileName) Then
                    If Not .InCache Then
                        oTC.CheckOutDocumentsFromTeamCenterServer(.ItemID, .RevID, True, .FileName, SolidEdgeFramework_VALRETIA.DocumentDownloadLevel.DownLoad_Default)
                    End If
                End If
            End With
        Next
        Progress.Visible = False

    End Sub

    ''' <summary>
    ''' Downloads checked drafts that are missing from the cache, marks them as cached, and gathers
    ''' the full paths of all checked drafts into gDraftsToOpen, which is emptied first.
    ''' </summary>
    Sub OpenAllCheckedDrafts(ByVal ListV As ListView, ByRef Progress As ToolStripProgressBar, ByVal oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE)

        Progress.Minimum = 0
        Progress.Maximum = DftList.Count
        Progress.Visible = True
        gDraftsToOpen.Clear()
        Dim ListEntry As ItemFileInfo
        For indx = 0 To DftList.Count - 1
            Progress.Value = indx + 1
            ListEntry = DftList.Values(indx)
            With ListEntry
                If IsDraftLineChecked(ListV, .ItemID, .RevID, .FileName) Then
                    If Not .InCache Then
                        oTC.CheckOutDocumentsFromTeamCenterServer(.ItemID, .RevID, True, .FileName, SolidEdgeFramework_VALRETIA.DocumentDownloadLevel.DownLoad_Default)
                        .InCache = True
                    End If
                    gDraftsToOpen.Add(.FullFileName)
                End If
            End With
        Next
        Progress.Visible = False

    End Sub

    ''' <summary>
    ''' Applies the checked rows to part visibility in the active assembly, down to the depth last
    ''' read. Other document types, and any exception, leave the model unchanged.
    ''' </summary>
    Sub ShowAllMarkedParts(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal ListV As ListView, ByVal Progress As ToolStripProgressBar)

        Dim oAsmModel As SolidEdgeAssembly_VALRETIA.AssemblyDocument = Nothing
        Dim VisibilityChanged As Boolean

        Try
            oAsmModel = SEAppl.ActiveDocument
            If (oAsmModel.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument) Then
                ' VisitEachNode is True here so that repeated files are handled at every place
                ' they occur, not only the first time.
                TraverseOccurrenceTree(TraverseFunction.ShowParts, True, 0, CurrentDisplayedAsmLevels, oAsmModel, Nothing, Nothing, ListV, Progress, VisibilityChanged)
            End If
        Catch ex As Exception
        End Try

        ReleaseCOM(oAsmModel)

    End Sub

    ''' <summary>
    ''' Fills the drop-down with a title item, a separator and one entry per type. The image shows
    ''' whether the type is shown or hidden, and the Tag "TF" plus the index links the entry back to
    ''' TypeFilter.
    ''' </summary>
    Sub InitFilterDropDown(ByVal SplitBnt As ToolStripSplitButton, ByVal UseNLS As NLS)
        Dim iDmy As Integer

        SplitBnt.DropDownItems.Clear()
        SplitBnt.DropDownItems.Add(UseNLS.GetNLString("Cmd1.FilterTypes", iDmy))
        SplitBnt.DropDownItems.Add("-")

        Dim item As ToolStripMenuItem
        For type As Integer = 0 To TypeFilter.Length - 1
            item = CType(SplitBnt.DropDownItems.Add(TypeFilter(type)), ToolStripMenuItem)
            item.Image = My.Resources.Check
            If HideTypeInList(type) Then item.Image = My.Resources.Uncheck
            item.Tag = "TF" & type.ToString()
        Next

    End Sub

    ''' <summary>
    ''' Flips the hidden state of the named type and returns the new state; a name not in TypeFilter
    ''' changes nothing and returns False.
    ''' </summary>
    Function ToggleFilter(ByVal FilterName As String) As Boolean
        Dim Pos As Integer
        Dim NewState As Boolean

        Pos = Array.IndexOf(TypeFilter, FilterName)
        If Pos >= 0 Then
            HideTypeInList(Pos) = Not HideTypeInList(Pos)
            NewState = HideTypeInList(Pos)
        End If

        Return NewState

    End Function

    ''' <summary>
    ''' Joins the values with commas and removes the last comma; for example, {110, 120} gives
    ''' "110,120".
    ''' </summary>
    Function IntArrayToString(ByVal Arr As Integer()) As String

        Dim SBuilder As New System.Text.StringBuilder()

        For Each item As Integer In Arr
            SBuilder.Append(item).Append(","c)
        Next
        SBuilder = SBuilder.Remove(SBuilder.Length - 1, 1)

        Return SBuilder.ToString()

    End Function

    ''' <summary>
    ''' Walks the occurrence tree recursively, starting either from a document (oModelDoc) or, below
    ''' the top, from an occurrence whose children are SubOccurrences (oAsmOcc). Level counts depth:
    ''' it is raised before children are visited, and children are visited while Level &lt;=
    ''' MaxLevel, or always when MaxLevel is 0. For example, with MaxLevel 1 the top document's
    ''' children are visited at level 1, and a subassembly's recursive call raises Level to 2, so it
    ''' visits nothing below. RetVisibilityChanged is OR-ed with changes found below. The return
    ''' value is the size of OccList, not the number of nodes visited by this call.
    ''' </summary>
    Private Function TraverseOccurrenceTree(ByVal ExcecuteFunction As TraverseFunction, ByVal VisitEachNode As Boolean, ByVal Level As Integer, ByVal MaxLevel As Integer _
                                            , ByVal oModelDoc As Object, ByVal oAsmOcc As Object, ByVal oTC As Object, ByVal ListV As ListView, ByVal Progress As ToolStripProgressBar, ByRef RetVisibilityChanged As Boolean) As Integer
        Dim DocIsValid As Boolean = False
        Dim oAssemblyDocument As SolidEdgeAssembly_VALRETIA.AssemblyDocument = Nothing
        Dim oAsmModel As SolidEdgeAssembly_VALRETIA.AssemblyDocument = Nothing
        Dim AsmOcc As SolidEdgeAssembly_VALRETIA.Occurrence = Nothing
        Dim SubAsmOccs As SolidEdgeAssembly_VALRETIA.Occurrences = Nothing
        Dim SubOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences = Nothing
        Dim SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence = Nothing
        Dim VisibilityChanged As Boolean = False
        Dim OccFileName As String = ""

        Try
            Try
                ' A document that cannot be cast to an assembly leaves DocIsValid False.
                ' FileToLists then records it as a non-assembly and the walk stops below it.
                If oModelDoc IsNot Nothing Then
                    oAssemblyDocument = CType(oModelDoc, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
                    DocIsValid = True
                Else
                    DocIsValid = oAsmOcc IsNot Nothing
                End If
            Catch ex As Exception
            End Try

            If ExcecuteFunction = TraverseFunction.FillLists Then
                If oAssemblyDocument IsNot Nothing Then
                    OccFileName = oAssemblyDocument.FullName
                Else
                    OccFileName = oModelDoc.FullName
                End If

                ' The node's own file is recorded once. For a subassembly this happens inside its
                ' own recursive call, with the parent's level and IsAsm True.
                If Not OccList.ContainsKey(OccFileName.ToLower) Then
                    FileToLists(Level, OccFileName, DocIsValid, oTC, sCachePath)
                End If
            End If

            If oModelDoc IsNot Nothing Then
                If Not DocIsValid Then Exit Try

                Level += 1

                If ((MaxLevel > 0) And (Level <= MaxLevel)) Or (MaxLevel = 0) Then
                    SubAsmOccs = oAssemblyDocument.Occurrences
                    For Each AsmOcc In SubAsmOccs
                        Dim bDoThis As Boolean
                        VisibilityChanged = False
                        OccFileName = AsmOcc.OccurrenceFileName
                        bDoThis = VisitEachNode
                        ' Unless VisitEachNode is set, occurrences whose file is already in
                        ' OccList are skipped; this keeps FillLists from reading a shared file
                        ' twice.
                        If Not bDoThis Then bDoThis = Not OccList.ContainsKey(OccFileName.ToLower)
                        If bDoThis Then
                            If (AsmOcc.Subassembly) Then
                                Select Case ExcecuteFunction
                                    Case TraverseFunction.FillLists
                                        oAsmModel = CType(AsmOcc.OccurrenceDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
                                        TraverseOccurrenceTree(ExcecuteFunction, VisitEachNode, Level, MaxLevel, oAsmModel, Nothing, oTC, ListV, Progress, VisibilityChanged)
                                        ReleaseCOM(oAsmModel)
                                    Case TraverseFunction.ShowParts, TraverseFunction.HideParts
                                        ' At the depth limit, a subassembly is shown or hidden as
                                        ' a whole. Above it, the walk goes into its
                                        ' SubOccurrences, and the subassembly is made visible when
                                        ' anything below changed, so the changed children can be
                                        ' seen.
                                        If Level = MaxLevel Then
                                            ShowHide(ListV, AsmOcc, ExcecuteFunction = TraverseFunction.ShowParts, OccList, VisibilityChanged)
                                        Else
                                            TraverseOccurrenceTree(ExcecuteFunction, VisitEachNode, Level, MaxLevel, Nothing, AsmOcc, oTC, ListV, Progress, VisibilityChanged)
                                            If VisibilityChanged Then AsmOcc.Visible = True
                                        End If
                                        RetVisibilityChanged = RetVisibilityChanged Or VisibilityChanged
                                End Select
                            Else
                                Select Case ExcecuteFunction
                                    Case TraverseFunction.FillLists
                                        ' Parts are recorded at the raised level and with IsAsm
                                        ' False.
                                        FileToLists(Level, OccFileName, False, oTC, sCachePath)
                                    Case TraverseFunction.ShowParts, TraverseFunction.HideParts
                                        ShowHide(ListV, AsmOcc, ExcecuteFunction = TraverseFunction.ShowParts, OccList, VisibilityChanged)
                                        RetVisibilityChanged = RetVisibilityChanged Or VisibilityChanged
                                End Select
                            End If
                        End If
                        ' Each occurrence is released as soon as it is handled, and the collection
                        ' after the loop.
                        ReleaseCOM(AsmOcc)
                        If VisibilityChanged Then RetVisibilityChanged = True
                    Next
                    ReleaseCOM(SubAsmOccs)
                End If
            ElseIf oAsmOcc IsNot Nothing Then
                Level += 1

                ' The same depth rule as above, applied to sub-occurrences. There is no FillLists
                ' case on this branch, because reading only starts from documents.
                If ((MaxLevel > 0) And (Level <= MaxLevel)) Or (MaxLevel = 0) Then
                    SubOccs = CType(oAsmOcc.SubOccurrences, SolidEdgeAssembly_VALRETIA.SubOccurrences)
                    For Each SubOcc In SubOccs
                        Dim bDoThis As Boolean
                        VisibilityChanged = False
                        OccFileName = SubOcc.SubOccurrenceFileName
                        bDoThis = VisitEachNode
                        If Not bDoThis Then bDoThis = Not OccList.ContainsKey(OccFileName.ToLower)
                        If bDoThis Then
                            If (SubOcc.Subassembly) Then
                                Select Case ExcecuteFunction
                                    Case TraverseFunction.ShowParts, TraverseFunction.HideParts
                                        If Level = MaxLevel Then
                                            ShowHide(ListV, SubOcc, ExcecuteFunction = TraverseFunction.ShowParts, OccList, VisibilityChanged)
                                        Else
                                            TraverseOccurrenceTree(ExcecuteFunction, VisitEachNode, Level, MaxLevel, Nothing, SubOcc, oTC, ListV, Progress, VisibilityChanged)
                                            If VisibilityChanged Then SubOcc.Visible = True
                                        End If
                                        RetVisibilityChanged = RetVisibilityChanged Or VisibilityChanged
                                End Select
                            Else
                                Select Case ExcecuteFunction
                                    Case TraverseFunction.ShowParts, TraverseFunction.HideParts
                                        ShowHide(ListV, SubOcc, ExcecuteFunction = TraverseFunction.ShowParts, OccList, VisibilityChanged)
                                        RetVisibilityChanged = RetVisibilityChanged Or VisibilityChanged
                                End Select
                            End If
                        End If
                        If VisibilityChanged Then RetVisibilityChanged = True
                        ReleaseCOM(SubOcc)
                    Next
                    ReleaseCOM(SubOccs)
                End If

            End If
        Catch ex As Exception
        End Try
        oAssemblyDocument = Nothing
        Return OccList.Count

    End Function

    ''' <summary>
    ''' Builds one ItemInfo for a model file from the server's id, revision and checkout state and
    ''' from the side file read by IxfInfo. It then lists the revision's dataset files and adds each
    ''' draft and PDF to DftList or PdfList under "ItemID/RevID/filename". Any exception ends the
    ''' method without a message, so an item that fails before the OccList.Add is not listed.
    ''' </summary>
    Private Sub FileToLists(ByVal Level As Integer, ByVal ModelFilePath As String, ByVal IsAsm As Boolean, ByVal oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ByVal Cache As String)
        Dim IxfInfo As New SE_Teamcenter.IxfInfo
        Dim DSCount As Long
        Dim ObjColl As Object = Nothing
        Dim dft As String
        Dim aInfo As ItemInfo = Nothing
        Dim dInfo As ItemFileInfo = Nothing
        Dim pdfInfo As ItemFileInfo = Nothing

        ' The side-file extension depends on the version value: "xml" from 106 up, "ixf" below it.
        If SE_Teamcenter.SEVersion >= 106 Then
            IxfInfo.IXFFileExt = "xml"
        Else
            IxfInfo.IXFFileExt = "ixf"
        End If

        Try
            aInfo = New ItemInfo
            With aInfo
                .AsmLevel = Level
                .IsAssembly = IsAsm
                .FullOccFileName = ModelFilePath
                .OccFileName = GetFilenameFromPath(ModelFilePath)

                oTC.GetDocumentUID(ModelFilePath, .ItemID, .RevID)
                Select Case oTC.IsTeamCenterFileCheckedOut(ModelFilePath)
                    Case SolidEdgeFramework_VALRETIA.TeamCenterFileStatusConstants.igTeamCenterFileCheckedOutByMe
                        .IsCheckedOut = True
                    Case SolidEdgeFramework_VALRETIA.TeamCenterFileStatusConstants.igTeamCenterFileCheckedOutByOther
                        .IsCheckedOutOther = True
                End Select

                IxfInfo.ReadInfo(.FullOccFileName)
                .ItemType = IxfInfo.ItemType
                ' The display name from the side file is preferred; without it, TCTypeDictionary
                ' is consulted, and an unknown type leaves the name Nothing.
                If IxfInfo.ItemTypeDisplayName = "" Then
                    If TCTypeDictionary.ContainsKey(IxfInfo.ItemType) Then .ItemTypeDisplayName = TCTypeDictionary.Item(IxfInfo.ItemType)
                Else
                    .ItemTypeDisplayName = IxfInfo.ItemTypeDisplayName
                End If
                .ItemName = IxfInfo.ItemName
                .RevisionObjInfo = IxfInfo.RevisionObjString
                .RevisionType = IxfInfo.RevisionType
                .DatasetName = IxfInfo.DSName
                .Status = IxfInfo.RevisionStatus
                .TCTimeSeconds = IxfInfo.FileTCDateSeconds
                ' Fills ObjColl with the file names of this item revision and DSCount with how
                ' many there are.
                oTC.GetListOfFilesFromTeamcenterServer(.ItemID, .RevID, ObjColl, DSCount)
            End With
            OccList.Add(ModelFilePath.ToLower, aInfo)

            dft = ""
            For i As Long = 0 To DSCount - 1
                ' Files are sorted by the ending of their names ("dft" or "pdf", case ignored);
                ' other files are ignored.
                If ObjColl(i).ToString.ToLower.EndsWith("dft") Then
                    aInfo.HasDraft = True
                    dft = ObjColl(i).ToString
                    dInfo = New ItemFileInfo
                    With dInfo
                        .ItemID = aInfo.ItemID
                        .RevID = aInfo.RevID
                        .Extension = "dft"
                        ' The cache location is taken from sCachePath. Dataset name, checkout
                        ' state and time are read only for files present in the cache, so uncached
                        ' drafts keep empty or default values.
                        .FullFileName = sCachePath & "\" & dft
                        .FileName = dft
                        .InCache = File.Exists(.FullFileName)
                        If .InCache Then
                            oTC.GetDatasetNameFromCookie(.FullFileName, .DatasetName)

                            Select Case oTC.IsTeamCenterFileCheckedOut(.FullFileName)
                                Case SolidEdgeFramework_VALRETIA.TeamCenterFileStatusConstants.igTeamCenterFileCheckedOutByMe
                                    .IsCheckedOut = True
                                Case SolidEdgeFramework_VALRETIA.TeamCenterFileStatusConstants.igTeamCenterFileCheckedOutByOther
                                    .IsCheckedOutOther = True
                            End Select

                            IxfInfo.ReadInfo(.FullFileName)
                            .TCTimeSeconds = IxfInfo.FileTCDateSeconds
                        End If
                    End With
                    DftList.Add(aInfo.ItemID + "/" + aInfo.RevID + "/" + dft, dInfo)
                ElseIf ObjColl(i).ToString.ToLower.EndsWith("pdf") Then
                    dft = ObjColl(i).ToString
                    pdfInfo = New ItemFileInfo
                    With pdfInfo
                        .ItemID = aInfo.ItemID
                        .RevID = aInfo.RevID
                        .Extension = "pdf"
                        .FullFileName = sCachePath & "\" & dft
                        .FileName = dft
                        .InCache = File.Exists(.FullFileName)
                        If .InCache Then
                            oTC.GetDatasetNameFromCookie(.FullFileName, .DatasetName)
                        End If
                    End With
                    PdfList.Add(aInfo.ItemID + "/" + aInfo.RevID + "/" + dft, pdfInfo)
                End If
            Next
            ObjColl = Nothing

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sets a top-level occurrence's visibility from its rows: visible state DoShow when a matching
    ''' row is checked, and the opposite otherwise. VisibilityChanged is set only when a checked row
    ''' changes the state. Files not in OccList are left as they are.
    ''' </summary>
    Private Sub ShowHide(ByVal ListV As ListView, ByVal ThisOccurrence As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal DoShow As Boolean, ByVal OccList As SortedList(Of String, ItemInfo), ByRef VisibilityChanged As Boolean)
        Dim ext As ItemInfo = Nothing
        Dim ListEntry As ItemInfo

        VisibilityChanged = False
        If OccList.TryGetValue(ThisOccurrence.OccurrenceFileName.ToLower, ext) Then
            ListEntry = ext
            With ListEntry
                If IsModelLineChecked(ListV, .ItemID, .RevID, .OccFileName) Then
                    If ThisOccurrence.Visible <> DoShow Then
                        ThisOccurrence.Visible = DoShow
                        VisibilityChanged = True
                    End If
                Else
                    ThisOccurrence.Visible = Not DoShow
                End If
            End With
        End If

    End Sub


    ''' <summary>
    ''' Same rule for a sub-occurrence, except that VisibilityChanged is set to True whenever the
    ''' file is found in OccList, even if the state did not change.
    ''' </summary>
    Private Sub ShowHide(ByVal ListV As ListView, ByVal ThisOccurrence As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal DoShow As Boolean, ByRef OccList As SortedList(Of String, ItemInfo), ByRef VisibilityChanged As Boolean)
        Dim ext As ItemInfo = Nothing
        Dim ListEntry As ItemInfo

        If OccList.TryGetValue(ThisOccurrence.SubOccurrenceFileName.ToLower, ext) Then
            ListEntry = ext
            With ListEntry
                If IsModelLineChecked(ListV, .ItemID, .RevID, .OccFileName) Then
                    ThisOccurrence.Visible = DoShow
                    VisibilityChanged = True
                Else
                    ThisOccurrence.Visible = Not DoShow
                    VisibilityChanged = True
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' True when any checked row has the same "Id/Rev" text and model file name; LINQ errors give
    ''' False.
    ''' </summary>
    Private Function IsModelLineChecked(ByRef ListV As ListView, ByVal Id As String, ByVal Rev As String, ByVal Filename As String) As Boolean

        Dim RetVal As Boolean = False

        Dim LinqResults = From row As ListViewItem In ListV.Items.Cast(Of ListViewItem)() _
                          Let checked As Boolean = row.Checked _
                          Let IDCol As String = row.SubItems(ListColIndex(LIST_COL_ID)).Text _
                          Let ModelFile As String = row.SubItems(ListColIndex(LIST_COL_MODEL_FILENAME)).Text _
                          Where checked And
                                        (IDCol = (Id + "/" + Rev)) And
                                        (ModelFile = Filename) _
                          Select New With {Key .Checked = checked, Key .IDCol = IDCol, Key .ModelFile = ModelFile}

        Try
            Dim TestList = LinqResults.ToList()
            RetVal = (TestList.Count > 0)
        Catch ex As Exception
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Returns the checked state of the first row whose ID/Rev and draft file name match, or False
    ''' when no row matches.
    ''' </summary>
    Private Function IsDraftLineChecked(ByRef ListV As ListView, ByVal Id As String, ByVal Rev As String, ByVal DftFilename As String) As Boolean

        Dim RetVal As Boolean = False

        For Ndx As Integer = 0 To ListV.Items.Count - 1
            If (ListV.Items(Ndx).SubItems(ListColIndex(LIST_COL_ID)).Text = (Id + "/" + Rev)) And (ListV.Items(Ndx).SubItems(ListColIndex(LIST_COL_DRAFT_FILENAME)).Text = DftFilename) Then
                RetVal = ListV.Items(Ndx).Checked
                Exit For
            End If

        Next

        Return RetVal

    End Function

    ''' <summary>
    ''' Parses a comma list into the given array in place. Extra values are ignored, and a value
    ''' that fails to parse leaves that slot unchanged; for example, "10,x,30" into a 2-slot array
    ''' sets only slot 0 to 10.
    ''' </summary>
    Private Sub IntegerArrayFromString(ByVal IntArr As Integer(), ByVal IntegersString As String)

        Dim Divided() As String = IntegersString.Split(","c)

        For I As Integer = 0 To Divided.Length - 1
            Try
                If I < IntArr.Length Then
                    IntArr(I) = CInt(Divided(I))
                End If
            Catch ex As Exception
            End Try
        Next

    End Sub

    ''' <summary>
    ''' InStrRev gives the 1-based position of the last backslash, so Substring(0, fpos) keeps the
    ''' backslash in the directory. For example, "C:\a\b.par" gives fpos 5, the directory "C:\a\"
    ''' and the file "b.par". A path with no backslash is taken as a bare file name.
    ''' </summary>
    Private Sub SplitFullPath(ByVal FullPath As String, ByRef DirOnly As String, ByRef FileOnly As String)
        Dim fpos As Integer = InStrRev(FullPath, "\")
        If (fpos = 0) Then
            DirOnly = ""
            FileOnly = FullPath
        Else
            DirOnly = FullPath.Substring(0, fpos)
            FileOnly = FullPath.Substring(fpos)
        End If
    End Sub

    ''' <summary>
    ''' FillListView skips an item when this returns True; it returns False, so every item is kept.
    ''' </summary>
    Private Function FilterThisElement(ByRef ThisElement As ItemInfo) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Returns the part after the last backslash, or the whole string when there is none.
    ''' </summary>
    Private Function GetFilenameFromPath(ByVal FullPath As String) As String

        Dim Dir As String = ""
        Dim File As String = ""

        SplitFullPath(FullPath, Dir, File)

        Return File

    End Function

End Module

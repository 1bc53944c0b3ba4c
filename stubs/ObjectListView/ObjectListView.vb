' Stand-in for ObjectListView (BrightIdeasSoftware): a plain WinForms ListView that shows a list of objects,
' one row each, a column per AspectName (the object's property of that name), and keeps its column widths.
Imports System.Windows.Forms

Namespace BrightIdeasSoftware

    Public Delegate Function AspectToStringConverterDelegate(ByVal value As Object) As String

    Public Class OLVColumn
        Inherits ColumnHeader

        Public Sub New(ByVal title As String, ByVal aspectName As String)
            Text = title
            Me.AspectName = aspectName
        End Sub

        Public Property AspectName As String
        Public Property CheckBoxes As Boolean
        Public Property MinimumWidth As Integer
        Public Property Sortable As Boolean = True
        Public Property Hyperlink As Boolean
        Public Property AspectToStringConverter As AspectToStringConverterDelegate

        ''' <summary>The text of this column for one row object.</summary>
        Public Function GetStringValue(ByVal rowObject As Object) As String
            ' Only a property of exactly this name is read, so a dotted path such as "Owner.Name"
            ' gives an empty cell here, unlike ObjectListView, which follows it.
            Dim p = rowObject.GetType().GetProperty(AspectName)
            Dim value As Object = If(p Is Nothing, Nothing, p.GetValue(rowObject, Nothing))
            If AspectToStringConverter IsNot Nothing Then Return AspectToStringConverter(value)
            Return If(value Is Nothing, "", value.ToString())
        End Function
    End Class

    Public Class ObjectListView
        Inherits ListView
        Implements System.ComponentModel.ISupportInitialize

        Public ReadOnly Property AllColumns As New List(Of OLVColumn)
        Public ReadOnly Property Objects As New List(Of Object)
        Public Property UseHyperlinks As Boolean
        Public Property ShowSortIndicators As Boolean
        Public Property UseExplorerTheme As Boolean
        Public Property UseSubItemCheckBoxes As Boolean
        Public Property CellEditUseWholeCell As Boolean
        Public Property HighlightBackgroundColor As Drawing.Color
        Public Property HighlightForegroundColor As Drawing.Color

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        Public Sub RebuildColumns()
            Columns.Clear()
            For Each c As OLVColumn In AllColumns
                If c.Width < c.MinimumWidth Then c.Width = c.MinimumWidth
                Columns.Add(c)
            Next
            BuildRows()
        End Sub

        ''' <summary>
        ''' preserveState is ignored: each call rebuilds every row and so loses the selection,
        ''' unlike ObjectListView, which keeps it when True.
        ''' </summary>
        Public Sub SetObjects(ByVal collection As IEnumerable, Optional ByVal preserveState As Boolean = True)
            Objects.Clear()
            If collection IsNot Nothing Then Objects.AddRange(collection.Cast(Of Object)())
            BuildRows()
        End Sub

        Private Sub BuildRows()
            Items.Clear()
            If Columns.Count = 0 Then Exit Sub
            For Each o As Object In Objects
                Dim item As New ListViewItem(AllColumns(0).GetStringValue(o)) With {.Tag = o}
                For i As Integer = 1 To Columns.Count - 1
                    item.SubItems.Add(AllColumns(i).GetStringValue(o))
                Next
                Items.Add(item)
            Next
        End Sub

        ''' <summary>The column widths, as text bytes "w1;w2;...".</summary>
        Public Function SaveState() As Byte()
            Return System.Text.Encoding.ASCII.GetBytes(String.Join(";", AllColumns.Select(Function(c) c.Width.ToString())))
        End Function

        Public Function RestoreState(ByVal state As Byte()) As Boolean
            Dim widths As String() = System.Text.Encoding.ASCII.GetString(state).Split(";"c)
            For i As Integer = 0 To System.Math.Min(widths.Length, AllColumns.Count) - 1
                Dim w As Integer
                If Integer.TryParse(widths(i), w) Then AllColumns(i).Width = w
            Next
            ' Always True, even for a state saved with a different number of columns, where
            ' ObjectListView returns False.
            Return True
        End Function
    End Class

End Namespace

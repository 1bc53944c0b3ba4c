' A templated control that carries the data for one column of a table preview. It holds two lists
' of sample cell strings, two header texts, the visibility of its left grid line and a row height.
' Its look comes from a style keyed to its own type, which the static constructor registers, so
' the template can bind to these dependency properties. Changing any of them except RowHeight
' remeasures the parent and rerenders the control.
Imports System.Windows
Imports System.Windows.Controls

Public Class CustomPreviewColumn
    Inherits Control

    ''' <summary>
    ''' Only assigning a new list raises a property change; adding items to the list already set
    ''' does not remeasure or rerender.
    ''' </summary>
    Public Shared ReadOnly SampleDataProperty As DependencyProperty = DependencyProperty.Register("SampleData", GetType(List(Of String)), GetType(CustomPreviewColumn), New FrameworkPropertyMetadata() With {
    .AffectsParentMeasure = True,
    .AffectsRender = True})

    Public Property SampleData() As List(Of String)
        Get
            Return CType(Me.GetValue(SampleDataProperty), List(Of String))
        End Get
        Set(ByVal value As List(Of String))
            Me.SetValue(SampleDataProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The same rule as for SampleData applies: replace the list to refresh the column.
    ''' </summary>
    Public Shared ReadOnly SampleData2Property As DependencyProperty = DependencyProperty.Register("SampleData2", GetType(List(Of String)), GetType(CustomPreviewColumn), New FrameworkPropertyMetadata() With {
    .AffectsParentMeasure = True,
    .AffectsRender = True})

    Public Property SampleData2() As List(Of String)
        Get
            Return CType(Me.GetValue(SampleData2Property), List(Of String))
        End Get
        Set(ByVal value As List(Of String))
            Me.SetValue(SampleData2Property, value)
        End Set
    End Property

    Public Shared ReadOnly HeaderTextProperty As DependencyProperty = DependencyProperty.Register("HeaderText", GetType(String), GetType(CustomPreviewColumn), New FrameworkPropertyMetadata() With {
    .AffectsParentMeasure = True,
    .AffectsRender = True})

    Public Property HeaderText() As String
        Get
            Return CType(Me.GetValue(HeaderTextProperty), String)
        End Get
        Set(ByVal value As String)
            Me.SetValue(HeaderTextProperty, value)
        End Set
    End Property

    Public Shared ReadOnly Header2TextProperty As DependencyProperty = DependencyProperty.Register("Header2Text", GetType(String), GetType(CustomPreviewColumn), New FrameworkPropertyMetadata() With {
    .AffectsParentMeasure = True,
    .AffectsRender = True})

    Public Property Header2Text() As String
        Get
            Return CType(Me.GetValue(Header2TextProperty), String)
        End Get
        Set(ByVal value As String)
            Me.SetValue(Header2TextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to Collapsed, so a column shows no left grid line unless a caller sets it.
    ''' </summary>
    Public Shared ReadOnly LeftGridLineVisibilityProperty As DependencyProperty = DependencyProperty.Register("LeftGridLineVisibility", GetType(Visibility), GetType(CustomPreviewColumn), New FrameworkPropertyMetadata() With {
    .AffectsParentMeasure = True,
    .AffectsRender = True, .DefaultValue = Visibility.Collapsed})

    Public Property LeftGridLineVisibility() As Visibility
        Get
            Return CType(Me.GetValue(LeftGridLineVisibilityProperty), Visibility)
        End Get
        Set(ByVal value As Visibility)
            Me.SetValue(LeftGridLineVisibilityProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Registered without metadata, so it defaults to 0.0, and a change does not itself start a
    ''' measure or render pass.
    ''' </summary>
    Public Shared ReadOnly RowHeightProperty As DependencyProperty = DependencyProperty.Register("RowHeight", GetType(Double), GetType(CustomPreviewColumn))

    Public Property RowHeight() As Double
        Get
            Return CType(Me.GetValue(RowHeightProperty), Double)
        End Get
        Set(ByVal value As Double)
            Me.SetValue(RowHeightProperty, value)
        End Set
    End Property

    Shared Sub New()
        ' Without this override, the control would keep the Control default style key and would
        ' not find a template for its own type.
        FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(GetType(CustomPreviewColumn), New FrameworkPropertyMetadata(GetType(CustomPreviewColumn)))
    End Sub


End Class

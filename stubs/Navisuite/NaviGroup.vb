' Stand-in for the NaviGroup control of Guifreaks NaviSuite: a panel with a caption header that
' collapses to the header height or expands to ExpandedHeight. A left click on the header toggles
' it; a right click opens HeaderContextMenuStrip.
Imports System.ComponentModel

Public Class NaviGroup
    Inherits Panel
    Implements ISupportInitialize

    Private _Expanded As Boolean = True
    Private _ExpandedHeight As Integer = 100
    Private _Caption As String

    Public Sub New()
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Sub New(ByVal container As IContainer)
        Me.New()
        If container IsNot Nothing Then container.Add(Me)
    End Sub

    Public Property Caption As String
        Get
            Return _Caption
        End Get
        Set(value As String)
            _Caption = value
            Invalidate()
        End Set
    End Property

    ''' <summary>Height of the caption bar; a collapsed group is this high.</summary>
    Public ReadOnly Property HeaderHeight As Integer
        Get
            Return 20
        End Get
    End Property

    ''' <summary>The height the group takes when expanded.</summary>
    Public Property ExpandedHeight As Integer
        Get
            Return _ExpandedHeight
        End Get
        Set(value As Integer)
            _ExpandedHeight = value
        End Set
    End Property

    Public Property Expanded As Boolean
        Get
            Return _Expanded
        End Get
        Set(value As Boolean)
            If value Then Expand() Else Collapse()
        End Set
    End Property

    Public Property HeaderContextMenuStrip As ContextMenuStrip

    Public Sub Expand()
        _Expanded = True
        Height = _ExpandedHeight
    End Sub

    Public Sub Collapse()
        _Expanded = False
        Height = HeaderHeight
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        If Not _Expanded Then Height = HeaderHeight
    End Sub

    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        If e.Y < HeaderHeight Then
            If e.Button = MouseButtons.Left Then
                Expanded = Not _Expanded
            ElseIf e.Button = MouseButtons.Right AndAlso HeaderContextMenuStrip IsNot Nothing Then
                HeaderContextMenuStrip.Show(Me, e.Location)
            End If
        End If
        MyBase.OnMouseClick(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim header As New Rectangle(0, 0, Width, HeaderHeight)
        e.Graphics.FillRectangle(SystemBrushes.ControlDark, header)
        TextRenderer.DrawText(e.Graphics, If(_Expanded, "- ", "+ ") & _Caption, Font, header, SystemColors.ControlLightLight, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left)
    End Sub
End Class

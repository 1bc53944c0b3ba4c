' Stand-in: the Solid Edge application members, window and object type that the Dimension Editor
' (008) calls. Not Solid Edge; a host or test sets the window state, the handle and the select set.
Namespace SolidEdgeFramework_VALRETIA

    Public Enum ObjectType
        igDimension = 488188096
        igLine2d = 1252379340
        igReference3d = -1594685440
        igDrawingView = -1614236216
    End Enum

    Partial Public Class Application
        Private _window As New SolidEdgeDraft_VALRETIA.SheetWindow

        Public ReadOnly Property ActiveWindow As Object
            Get
                Return _window
            End Get
        End Property
    End Class

    ''' <summary>A document window; its select set holds what the user (or a test) has selected.</summary>
    Partial Public Class Window
        Public ReadOnly Property SelectSet As New SelectSet
    End Class

    Partial Public Class SelectSet
        Private _list As New List(Of Object)

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        ''' <summary>1-based, as in Solid Edge.</summary>
        Public Function Item(ByVal Index As Object) As Object
            Return _list(CInt(Index) - 1)
        End Function

        ''' <summary>Selects an object, as a click in Solid Edge would.</summary>
        Public Sub Add(ByVal Dispatch As Object)
            _list.Add(Dispatch)
        End Sub
    End Class

End Namespace

Namespace SolidEdgeFramework_VALRETIA.SolidEdgeFramework
    Public Enum SeWindowState
        seWindowStateNormal = 0
        seWindowStateMinimize = 1
        seWindowStateMaximize = 2
    End Enum
End Namespace

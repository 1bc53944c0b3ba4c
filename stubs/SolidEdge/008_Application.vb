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

    ''' <summary>What is selected; Add selects an object, as a click in Solid Edge would.</summary>
    Partial Public Class SelectSet
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of Object)
    End Class

End Namespace

Namespace SolidEdgeFramework_VALRETIA.SolidEdgeFramework
    Public Enum SeWindowState
        seWindowStateNormal = 0
        seWindowStateMinimize = 1
        seWindowStateMaximize = 2
    End Enum
End Namespace

''' <summary>
''' Axis-aligned rectangle on top of Area2D whose constructors take the extent of drawing objects,
''' such as block occurrences, text boxes, balloons and lines, from their Range or key points.
''' Placement code builds these and tests them against one another.
''' </summary>
Class MyRectangle
    Inherits VALRETIA.Framework.Geometry.Area2D

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Copies the extent of another area.
    ''' </summary>
    Public Sub New(a As VALRETIA.Framework.Geometry.Area2D)
        MyBase.New()
        MyBase.AddArea(a) ' Hinzufügen einer Area
    End Sub


    Public Sub New(xmin As Double, ymin As Double, xmax As Double, ymax As Double)
        MyBase.New()
        MyBase.AddPoint(xmin, ymin) ' hinzufügen der Koordinaten
        MyBase.AddPoint(xmax, ymax) ' hinzufügen der Koordinaten
    End Sub

    Public Sub New(ByVal BOcc As SolidEdgeDraft_VALRETIA.BlockOccurrence)
        MyBase.New()
        Dim minX As Double
        Dim minY As Double
        Dim maxX As Double
        Dim maxY As Double
        ' If Range fails, the exception is swallowed and the rectangle keeps no points.
        If BOcc IsNot Nothing Then
            Try
                BOcc.Range(minX, minY, maxX, maxY)
                MyBase.AddPoint(minX, minY)
                MyBase.AddPoint(maxX, maxY)
            Catch ex As Exception
            End Try
        End If
    End Sub


    Public Sub New(ByVal TBox As SolidEdgeFrameworkSupport_VALRETIA.TextBox)
        MyBase.New()
        Dim minX As Double
        Dim minY As Double
        Dim maxX As Double
        Dim maxY As Double
        Dim ptIndex As Integer
        Dim ptType As SolidEdgeFramework_VALRETIA.KeyPointType
        Dim rot As Double
        If TBox IsNot Nothing Then
            Try
                ' Key points 0 and 4 are taken as the box's opposite corners.
                TBox.GetKeyPoint(0, minX, minY, rot, ptType, ptIndex)
                MyBase.AddPoint(minX, minY)
                TBox.GetKeyPoint(4, maxX, maxY, rot, ptType, ptIndex)
                MyBase.AddPoint(maxX, maxY)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public Sub New(ByVal Balln As SolidEdgeFrameworkSupport_VALRETIA.Balloon)
        MyBase.New()
        Dim minX As Double
        Dim minY As Double
        Dim maxX As Double
        Dim maxY As Double
        If Balln IsNot Nothing Then
            Try
                Balln.Range(minX, minY, maxX, maxY)
                MyBase.AddPoint(minX, minY)
                MyBase.AddPoint(maxX, maxY)
            Catch ex As Exception
            End Try
        End If
    End Sub


    Public Sub New(ByVal Line As SolidEdgeFrameworkSupport_VALRETIA.Line2d)
        MyBase.New()
        Dim minX As Double
        Dim minY As Double
        Dim maxX As Double
        Dim maxY As Double
        If Line IsNot Nothing Then
            Try
                Line.Range(minX, minY, maxX, maxY)
                MyBase.AddPoint(minX, minY)
                MyBase.AddPoint(maxX, maxY)
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Extends the rectangle along one axis only. A horizontal line adds its lowest y together with
    ''' the current XMin, and a vertical line adds its lowest x together with the current YMin, so
    ''' the other extent stays as it was. GetDrawingRect relies on this to build a frame one side at
    ''' a time.
    ''' </summary>
    Public Sub AddLine(ByVal Line As SolidEdgeFrameworkSupport_VALRETIA.Line2d, ByVal IsHorizontal As Boolean)
        Dim minX As Double
        Dim minY As Double
        Dim maxX As Double
        Dim maxY As Double
        If Line IsNot Nothing Then
            Try
                Line.Range(minX, minY, maxX, maxY)
                If IsHorizontal Then
                    MyBase.AddPoint(XMin, minY)
                Else
                    MyBase.AddPoint(minX, YMin)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

End Class

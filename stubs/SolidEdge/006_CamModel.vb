' Stand-in: the Solid Edge members the CAM Modeler (006) calls. Part documents hold their dimensions in
' Variables, with tolerances, fit class, status and type; SaveCopyAs/SaveAs write the part (dimensions and
' reference planes) to a plain XML file whatever the extension, and Documents.Open reads it back.
' Text properties are kept too. Not Solid Edge; the host (or a test) builds a part with AddDimension.
Imports System.Globalization
Imports System.Xml.Linq

Namespace SolidEdgeFramework_VALRETIA

    ''' <summary>
    ''' Keeps a part document in memory and round-trips it through Write and Load: reference plane
    ''' visibility, every Dimension among Variables with its tolerances, style flags and comment,
    ''' and string properties that are not empty. Documents.Open sends a name ending in .dft to
    ''' OpenDraft and any other to a new PartDocument loaded from XML. Close may first save to
    ''' FullName, then drops the document, and if it was active the last remaining document becomes
    ''' active.
    ''' </summary>
    Public Enum ApplicationGlobalConstants
        seDimColor = 1
        seDrivenDimColor = 2
        msoColNotDrvDim = 3
        seConnectHighlightColor = 4
        appGlobalParameterClassTable = 5
    End Enum

    Partial Public Class Application
        ''' <summary>Global parameters by constant; colours are BGR values, 4294967295 means "not set".</summary>
        Public ReadOnly Property GlobalParameters As New Dictionary(Of ApplicationGlobalConstants, Object) From {
            {ApplicationGlobalConstants.seDimColor, CLng(&HC00000)},
            {ApplicationGlobalConstants.seDrivenDimColor, CLng(&H8000)},
            {ApplicationGlobalConstants.msoColNotDrvDim, 4294967295L},
            {ApplicationGlobalConstants.seConnectHighlightColor, CLng(&HFFFF)}}

        Public Sub GetGlobalParameter(ByVal Parameter As ApplicationGlobalConstants, ByRef Value As Object)
            Value = If(GlobalParameters.ContainsKey(Parameter), GlobalParameters(Parameter), "")
        End Sub
    End Class

    Partial Public Class Documents
        ''' <summary>Opens a part file written by SaveAs/SaveCopyAs (a draft file: OpenDraft, 001) and makes it the active document.</summary>
        Public Function Open(ByVal Filename As String) As Object
            ' Unlike Solid Edge, which opens its own document formats, this stub parses every file
            ' not ending in .dft as its own XML, so a real part file cannot be opened here.
            If Filename.ToLower().EndsWith(".dft") Then Return OpenDraft(Filename)
            Dim doc As New SolidEdgePart_VALRETIA.PartDocument
            doc.Load(Filename)
            Return AddDocument(doc)
        End Function

        Friend Sub Remove(ByVal Document As SolidEdgeDocument)
            _list.Remove(Document)
            If _app.ActiveDocument Is Document Then _app.ActiveDocument = _list.LastOrDefault()
        End Sub
    End Class

    Public Class Windows
        Inherits SolidEdgeFrameworkSupport_VALRETIA.ItemList(Of Window)

        Public Sub New()
            Add(New Window)
        End Sub
    End Class

    Partial Public Class Window
        Public ReadOnly Property View As New View
    End Class

    Public Class View
        ''' <summary>How often Fit was called.</summary>
        Public Property FitCount As Integer

        ''' <summary>
        ''' In this stub Fit only counts calls; in Solid Edge it zooms the view so the whole model
        ''' shows.
        ''' </summary>
        Public Sub Fit()
            FitCount += 1
        End Sub
    End Class

    Partial Public Class UnitsOfMeasure
        ''' <summary>Distances (metres) as millimetres, angles (radians) as degrees, with two decimals and the unit.</summary>
        Public Function FormatUnit(ByVal UnitType As Integer, ByVal Value As Double, Optional ByVal PrecisionConstant As Object = Nothing) As Object
            Dim decimals As Integer = If(PrecisionConstant Is Nothing, 2, CInt(PrecisionConstant))
            If UnitType = SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitAngle Then
                Return (Value * 180.0 / Math.PI).ToString("F" & decimals) & " °"
            End If
            If PrecisionConstant Is Nothing AndAlso Item(UnitType).Units = 17 Then Return (Value * 1000).ToString("0.##", CultureInfo.InvariantCulture) & " mm"
            Return (Value * 1000.0).ToString("F" & decimals) & " mm"
        End Function
    End Class

End Namespace

Namespace SolidEdgeConstants_VALRETIA
    Public Enum UnitTypeConstants
        igUnitDistance = 1
        igUnitAngle = 10
    End Enum
End Namespace

Namespace SolidEdgeFrameworkSupport_VALRETIA

    Public Enum DimDispTypeConstants
        igDimDispNominal = 0
        igDimDispTypeNoParen = 1
        igDimDispTypeBaseNoParen = 2
        igDimDispTypeRefNoParen = 3
        igDimDispTypeDimNP = 4
        igDimDispTypeDimPlusMin = 5
        igDimDispTypeNoParenPlusMin = 6
        igDimDispTypeClass = 7
        igDimDispTypeNoParenClass = 8
        igDimDispTypeHoleShaftNoParenDimPlusMin = 9
        seDimDispAddTolAlpha = 10
        seDimDispAddTolAlphaPlusMinus = 11
        seDimDispDimAndClassTolAlpha = 12
        seDimDispProjectedAndNoParen = 13
        seDimDispTypeNoParenSS = 14
    End Enum

End Namespace

Namespace SolidEdgePart_VALRETIA

    Public Class RefPlane
        Public Property Name As String
        Public Property Visible As Boolean = True
    End Class

    Public Class RefPlanes
        Inherits List(Of RefPlane)

        Public Function Item(ByVal Index As Integer) As RefPlane
            Return Me(Index - 1)
        End Function
    End Class

    Partial Public Class PartDocument
        Public ReadOnly Property RefPlanes As New RefPlanes From {New RefPlane With {.Name = "Top"}, New RefPlane With {.Name = "Right"}, New RefPlane With {.Name = "Front"}}
        Public ReadOnly Property Windows As New SolidEdgeFramework_VALRETIA.Windows
        Public ReadOnly Property UnitsOfMeasure As New SolidEdgeFramework_VALRETIA.UnitsOfMeasure

        ''' <summary>Host side: adds a dimension to the part.</summary>
        Public Function AddDimension(ByVal Name As String, ByVal Value As Double, Optional ByVal UpperTolerance As String = "", Optional ByVal LowerTolerance As String = "", Optional ByVal FitClass As String = "", Optional ByVal Status As SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants = SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDriving, Optional ByVal Type As SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants = SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igLinearDistance) As SolidEdgeFrameworkSupport_VALRETIA.Dimension
            Dim d As New SolidEdgeFrameworkSupport_VALRETIA.Dimension With {
                .Name = Name, .SystemName = "D" & (Variables.Items.Count + 1).ToString(), .Value = Value,
                .PrimaryUpperTolerance = UpperTolerance, .PrimaryLowerTolerance = LowerTolerance, .PrimaryToleranceSymbol = FitClass,
                .StatusEx = Status, .DimensionType = Type}
            If UpperTolerance <> "" OrElse FitClass <> "" Then d.DisplayType = SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igDimDispTypeNoParenPlusMin
            Return Variables.AddDimension(d)
        End Function

        Public Sub Activate()
            CType(Application, SolidEdgeFramework_VALRETIA.Application).ActiveDocument = Me
        End Sub

        Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then SaveAs(FullName)
            CType(Application, SolidEdgeFramework_VALRETIA.Application).Documents.Remove(Me)
        End Sub

        Public Sub SaveCopyAs(ByVal NewName As String)
            Write(NewName)
        End Sub

        Public Sub SaveAs(ByVal NewName As String)
            Write(NewName)
            FullName = NewName
            Path = IO.Path.GetDirectoryName(NewName)
            Name = IO.Path.GetFileName(NewName)
        End Sub

        Private Sub Write(ByVal FileName As String)
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Dim root As New XElement("StandInPart")
            For Each p As RefPlane In RefPlanes
                root.Add(New XElement("RefPlane", New XAttribute("Name", p.Name), New XAttribute("Visible", p.Visible)))
            Next
            For Each d As SolidEdgeFrameworkSupport_VALRETIA.Dimension In Variables.Items.OfType(Of SolidEdgeFrameworkSupport_VALRETIA.Dimension)()
                root.Add(New XElement("Dimension", New XAttribute("Name", d.Name), New XAttribute("SystemName", d.SystemName),
                    New XAttribute("Value", d.Value.ToString("R", inv)), New XAttribute("Type", CInt(d.DimensionType)),
                    New XAttribute("Status", CInt(d.StatusEx)), New XAttribute("DisplayType", CInt(d.DisplayType)),
                    New XAttribute("Upper", d.PrimaryUpperTolerance), New XAttribute("Lower", d.PrimaryLowerTolerance),
                    New XAttribute("Class", d.PrimaryToleranceSymbol), New XAttribute("UseStandard", d.UseStandardLimitAndFitTolerance),
                    New XAttribute("TrailingZeros", d.Style.PrimaryTrailingZeros), New XAttribute("RoundOff", CInt(d.Style.PrimaryDecimalRoundOff)),
                    New XAttribute("Comment", d.GetComment())))
            Next
            For Each ps As SolidEdgeFramework_VALRETIA.Properties In Properties
                For Each p As SolidEdgeFramework_VALRETIA.Property In ps
                    If TypeOf p.Value Is String AndAlso CStr(p.Value) <> "" Then root.Add(New XElement("Property", New XAttribute("Set", ps.Name), New XAttribute("Name", p.Name), New XAttribute("Value", p.Value)))
                Next
            Next
            root.Save(FileName)
        End Sub

        Friend Sub Load(ByVal FileName As String)
            Dim inv As CultureInfo = CultureInfo.InvariantCulture
            Dim root As XElement = XElement.Load(FileName)
            FullName = FileName
            Path = IO.Path.GetDirectoryName(FileName)
            Name = IO.Path.GetFileName(FileName)
            For Each p As XElement In root.Elements("RefPlane")
                RefPlanes.First(Function(r) r.Name = p.@Name).Visible = CBool(p.@Visible)
            Next
            For Each e As XElement In root.Elements("Dimension")
                Dim d As New SolidEdgeFrameworkSupport_VALRETIA.Dimension With {
                    .Name = e.@Name, .SystemName = e.@SystemName, .Value = Double.Parse(e.@Value, inv),
                    .DimensionType = CInt(e.@Type), .StatusEx = CInt(e.@Status), .DisplayType = CInt(e.@DisplayType),
                    .PrimaryUpperTolerance = e.@Upper, .PrimaryLowerTolerance = e.@Lower, .PrimaryToleranceSymbol = e.@Class,
                    .UseStandardLimitAndFitTolerance = CBool(e.@UseStandard)}
                d.Style.PrimaryTrailingZeros = CBool(e.@TrailingZeros)
                d.Style.PrimaryDecimalRoundOff = CInt(e.@RoundOff)
                d.SetComment(e.@Comment)
                Variables.AddDimension(d)
            Next
            For Each e As XElement In root.Elements("Property")
                Dim ps As SolidEdgeFramework_VALRETIA.Properties = Properties.Item(e.@Set)
                Dim p As SolidEdgeFramework_VALRETIA.Property = ps.Cast(Of SolidEdgeFramework_VALRETIA.Property)().FirstOrDefault(Function(x) x.Name = e.@Name)
                If p Is Nothing Then ps.Add(e.@Name, e.@Value) Else p.Value = e.@Value
            Next
        End Sub
    End Class

End Namespace

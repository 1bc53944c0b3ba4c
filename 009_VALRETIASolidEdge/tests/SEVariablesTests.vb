Imports Xunit
Imports VALRETIA.SolidEdge.Basic
Imports VALRETIA.SolidEdge.Model
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA

''' <summary>
''' Tests for the SEVariables helpers on a fresh PartDocument: creating, exposing, finding, setting
''' and deleting plain variables, and how dimensions are handled differently.
''' </summary>
Public Class SEVariablesTests

    <Fact>
    Public Sub Variable_CreatedExposedFoundSetAndDeleted()
        Dim doc As New PartDocument
        ' A custom property is created first under the name the variable will be exposed as, so
        ' the test can check that exposing the variable removes it.
        SEProperties.SetDocCustomProperty(doc, "Laenge", "alt")
        ' The last argument allows creation. With False, a missing variable is not created and
        ' Nothing is returned, as the third test shows.
        Dim v = SEVariables.CreateVariable(doc, "L1", 1, "Laenge", "Gesamtlaenge", True)
        Assert.NotNull(v)
        Assert.Equal("Laenge", v.ExposeName)
        Assert.Equal(CInt(SolidEdgeFramework_VALRETIA.Expose.igExposeExposed), v.Expose)
        Assert.Equal("Gesamtlaenge", v.GetComment())
        ' The custom property of the exposed name makes way for the variable.
        Assert.False(SEProperties.TestDocCustomPropertyExists(doc, "Laenge"))
        Assert.True(SEVariables.bTestVariableExists(doc, "L1"))
        SEVariables.SetVariableValue(doc, "L1", 0.25)
        Dim value As Double
        ' The return code gives the kind of match: 1 for a plain variable, 2 for a dimension, 0
        ' when nothing is found and -1 when the object passed is not a document. The value goes
        ' back through the ByRef argument.
        Assert.Equal(1, SEVariables.TestVariableTypeAndReturnValue(doc, "L1", value))
        Assert.Equal(0.25, value)
        ' A second call finds the variable; an empty expose name stops exposing it.
        Assert.Same(v, SEVariables.CreateVariable(doc, "L1", 1, "", "Gesamtlaenge", True))
        Assert.Equal(CInt(SolidEdgeFramework_VALRETIA.Expose.igExposeNoExposed), v.Expose)
        ' A leading "!" on the name deletes the variable and returns Nothing; the next assertion
        ' confirms that it is gone.
        Assert.Null(SEVariables.CreateVariable(doc, "!L1", 1, "", "", True))
        Assert.False(SEVariables.bTestVariableExists(doc, "L1"))
    End Sub

    <Fact>
    Public Sub Dimension_IsFoundAsDimensionExposedButNeverDeleted()
        Dim doc As New PartDocument
        ' The dimension is added directly through the document's variable collection, not through
        ' CreateVariable, so it can only be found, not created.
        Dim d = doc.Variables.AddDimension(New Dimension With {.Name = "V12", .Value = 0.04})
        Dim value As Double
        Assert.Equal(2, SEVariables.TestVariableTypeAndReturnValue(doc, "V12", value))
        Assert.Equal(0.04, value)
        SEVariables.SetVariableValue(doc, "V12", 0.05)
        Assert.Equal(0.05, d.Value)
        ' For a dimension, CreateVariable returns Nothing but still applies the expose name, as
        ' the next line checks.
        Assert.Null(SEVariables.CreateVariable(doc, "V12", 1, "Breite", "", True))
        Assert.Equal("Breite", d.ExposeName)
        ' The "!" delete form has no effect on a dimension; the dimension is still found
        ' afterwards.
        Assert.Null(SEVariables.CreateVariable(doc, "!V12", 1, "", "", True))
        Assert.True(SEVariables.bTestVariableExists(doc, "V12"))
    End Sub

    <Fact>
    Public Sub MissingOrAmbiguousVariable_IsNotFoundAndNotCreatedUnlessAsked()
        Dim doc As New PartDocument
        ' The value is preset to 7 so the test can show that a failed lookup leaves the ByRef
        ' argument untouched.
        Dim value As Double = 7
        Assert.Equal(0, SEVariables.TestVariableTypeAndReturnValue(doc, "Fehlt", value))
        Assert.Equal(7, value)
        Assert.Null(SEVariables.CreateVariable(doc, "Fehlt", 1, "", "", False))
        Assert.False(SEVariables.bTestVariableExists(doc, "Fehlt"))
        SEVariables.CreateVariable(doc, "A1", 1, "", "", True)
        SEVariables.CreateVariable(doc, "A2", 1, "", "", True)
        ' The pattern "A*" matches both A1 and A2, and that ambiguity is reported as 0 (not found)
        ' rather than returning either variable.
        Assert.Equal(0, SEVariables.TestVariableTypeAndReturnValue(doc, "A*", value))
        Assert.Equal(-1, SEVariables.TestVariableTypeAndReturnValue(New Object, "A1", value))
    End Sub

End Class

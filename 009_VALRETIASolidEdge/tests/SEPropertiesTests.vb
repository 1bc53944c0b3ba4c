Imports Xunit
Imports VALRETIA.SolidEdge.Basic
Imports SolidEdgePart_VALRETIA

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SEPropertiesTests

    <Fact>
    Public Sub BuiltInProperty_WrittenByGermanName_ReadByIdAndEnglishName()
        Dim doc As New PartDocument
        Assert.True(SEProperties.SetDocPropertyByName(doc, "Titel", "Welle"))
        Assert.True(SEProperties.SetDocPropertyByName(doc, "Projektname", "P-17"))
        Dim name As String = Nothing
        Assert.Equal("Welle", SEProperties.GetDocPropertyByID(doc, SEProperties.eFileProperties.sePropsTitle, name))
        Assert.Equal("Title", name)
        Assert.Equal("P-17", SEProperties.GetDocPropertyByName(doc, "Project Name"))
        ' The set and name lookup retries with the other language's name.
        Assert.Equal("Welle", SEProperties.GetDocPropertyByName(doc, "SummaryInformation", "Titel"))
        Assert.Equal("P-17", doc.Properties.Item("ProjectInformation").Item("Project Name").Value)
    End Sub

    <Fact>
    Public Sub CustomProperty_CreatedChangedRetypedAndDeleted()
        Dim doc As New PartDocument
        Assert.True(SEProperties.SetDocCustomProperty(doc, "Kunde", "ACME"))
        Assert.True(SEProperties.TestDocCustomPropertyExists(doc, "Kunde"))
        Assert.Equal("ACME", SEProperties.GetDocCustomProperty(doc, "Kunde"))
        Assert.True(SEProperties.SetDocCustomProperty(doc, "Kunde", "XYZ"))
        Assert.Equal("XYZ", SEProperties.GetDocCustomProperty(doc, "Kunde"))
        ' A value of another type recreates the property with that type (5 = Double).
        Assert.True(SEProperties.SetDocCustomProperty(doc, "Kunde", 2.5))
        Assert.Equal(5, doc.Properties.Item("Custom").Item("Kunde").Type)
        ' A leading "!" deletes.
        Assert.True(SEProperties.SetDocCustomProperty(doc, "!Kunde", ""))
        Assert.False(SEProperties.TestDocCustomPropertyExists(doc, "Kunde"))
        SEProperties.SetDocCustomProperty(doc, "Farbe", "rot")
        SEProperties.DeleteDocCustomProperty(doc, "Farbe")
        Assert.Equal(0, doc.Properties.Item("Custom").Count)
    End Sub

    <Fact>
    Public Sub MissingProperty_GivesEmptyOrFalse_AndReadByIdRaisesExceptForHardware()
        Dim doc As New PartDocument
        Assert.Equal("", SEProperties.GetDocCustomProperty(doc, "Fehlt"))
        Assert.False(SEProperties.TestDocCustomPropertyExists(doc, "Fehlt"))
        Assert.False(SEProperties.TestDocCustomPropertyExists(doc, " "))
        Assert.Equal("", SEProperties.GetDocPropertyByName(doc, "Unbekannt"))
        Assert.False(SEProperties.SetDocPropertyByName(doc, "Unbekannt", "x"))
        ' A missing empty custom property is not created, and the call reports the failure.
        Assert.False(SEProperties.SetDocCustomProperty(doc, "Leer", ""))
        Dim name As String = Nothing
        Assert.ThrowsAny(Of Exception)(Function() SEProperties.GetDocPropertyByID(New Object, SEProperties.eFileProperties.sePropsTitle, name))
        Assert.Equal("", SEProperties.GetDocPropertyByID(New Object, SEProperties.eFileProperties.sePropsHardware, name))
        Assert.Equal("False", SEProperties.GetDocPropertyByID(doc, SEProperties.eFileProperties.sePropsHardware, name))
    End Sub

End Class

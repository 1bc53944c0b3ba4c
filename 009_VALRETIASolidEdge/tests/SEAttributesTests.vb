Imports Xunit
Imports VALRETIA.SolidEdge.Model
Imports SolidEdgeDraft_VALRETIA

Public Class SEAttributesTests

    <Fact>
    Public Sub AttributeList_OnSheet_CreatedWrittenReadTestedAndDeleted()
        Dim sheet As New Sheet
        Dim attrs As New SEAttributes With {.AttributeListName = "PBUSETools"}
        attrs.SetAttributeByName(sheet, "TolTabAttr", "<xml/>")
        attrs.SetAttributeByName(sheet, "Version", "2")
        attrs.SetAttributeByName(sheet, "Version", "3")
        Assert.True(sheet.IsAttributeSetPresent("PBUSETools"))
        Assert.Equal(2, attrs.AttributesCount(sheet))
        Assert.Equal(New ArrayList From {"TolTabAttr", "Version"}, attrs.AttributeNames(sheet))
        Assert.Equal("3", attrs.GetAttributeByName(sheet, "Version"))
        ' The two-argument form, as 007 calls it.
        Assert.True(attrs.IsAttributePresent(sheet, "TolTabAttr"))
        Dim attrType As Integer
        Assert.True(attrs.IsAttributePresent(sheet, "Version", attrType))
        Assert.Equal(CInt(SolidEdgeFramework_VALRETIA.AttributeTypeConstants.igVariantStringAttribute), attrType)
        attrs.DeleteAttributeByName(sheet, "Version")
        Assert.False(attrs.IsAttributePresent(sheet, "Version"))
        attrs.DeleteAttributeSetByName(sheet, "PBUSETools")
        Assert.False(sheet.IsAttributeSetPresent("PBUSETools"))
    End Sub

    <Fact>
    Public Sub MissingAttributeSet_GivesDefaults()
        Dim sheet As New Sheet
        Dim attrs As New SEAttributes
        sheet.AttributeSets.Add("Other").Add("Name", SolidEdgeFramework_VALRETIA.AttributeTypeConstants.igVariantStringAttribute).Value = "x"
        Assert.Equal(0, attrs.AttributesCount(sheet))
        Assert.Null(attrs.AttributeNames(sheet))
        Assert.False(attrs.IsAttributePresent(sheet, "Name"))
        Assert.Equal("", attrs.GetAttributeByName(sheet, "Name"))
        attrs.DeleteAttributeByName(sheet, "Name")
        Assert.Equal("x", New SEAttributes With {.AttributeListName = "Other"}.GetAttributeByName(sheet, "Name"))
    End Sub

End Class

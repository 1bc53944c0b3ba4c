' Sets one built-in summary property of a Solid Edge document. The method maps the eFileProperties
' value to a number inside its property set, lets GetPropCollByID pick the set from the same
' value, writes the text and saves that set. A value outside the Select throws before any COM
' object is fetched. Every COM object it obtains is released in Finally, even when a call fails.
Imports SEInterop = SolidEdgeFramework_VALRETIA

Namespace Basic
Partial Public NotInheritable Class SEProperties

    ''' <summary>
    ''' Sets Built-in property in document summary collection using PropID; the write mirror of
    ''' GetDocPropertyByID, with the same set and the same ID within it.
    ''' </summary>
    ''' <param name="SEDocument">Document or part</param>
    ''' <param name="PropID">PropertyID</param>
    ''' <param name="PropValue">New value</param>
    Public Shared Sub SetDocPropertyByID(ByVal SEDocument As Object, ByVal PropID As eFileProperties, ByVal PropValue As String)
        ' All three start as Nothing so that Finally can release whichever objects were obtained
        ' before an exception.
        Dim SEPropertySets As SEInterop.PropertySets = Nothing
        Dim SEPropSet As SEInterop.Properties = Nothing
        Dim SEProperty As SEInterop.Property = Nothing
        Dim ID As Integer

        ' The number is only unique within a set: sePropsTitle and sePropsCategory both give 2,
        ' and the set chosen from PropID by GetPropCollByID tells them apart.
        Select Case PropID
            Case eFileProperties.sePropsCategory, eFileProperties.sePropsSavingApplication, eFileProperties.sePropsDocumentNumber, eFileProperties.sePropsTitle
                ID = 2
            Case eFileProperties.sePropsMaterial, eFileProperties.sePropsRevision, eFileProperties.sePropsSubject
                ID = 3
            Case eFileProperties.sePropsProjectName, eFileProperties.sePropsAuthor
                ID = 4
            Case eFileProperties.sePropsKeywords
                ID = 5
            Case eFileProperties.sePropsDocumentID, eFileProperties.sePropsComments
                ID = 6
            Case eFileProperties.sePropsStatus, eFileProperties.sePropsTemplate
                ID = 7
            Case eFileProperties.sePropsUsername, eFileProperties.sePropsLastAuthor
                ID = 8
            Case eFileProperties.sePropsManager, eFileProperties.sePropsCreationLocale
                ID = 9
            Case eFileProperties.sePropsCompany
                ID = 10
            Case eFileProperties.sePropsCreationDate
                ID = 12
            Case eFileProperties.sePropsLastSaveDate
                ID = 13
            Case eFileProperties.sePropsHardware
                ID = 14
            Case eFileProperties.sePropsApplicationName
                ID = 18
            Case Else
                Throw New ArgumentException("Wrong ID: " + PropID.ToString)
        End Select

        Try
            SEPropertySets = SEDocument.Properties
            SEPropSet = GetPropCollByID(SEPropertySets, PropID)
            ' A missing set is only logged, and nothing is written.
            If SEPropSet Is Nothing Then
                logger.Info("Property NOT available: " + PropID.ToString)
            Else
                ' Exceptions from PropertyByID, the assignment or Save reach the caller, after
                ' Finally has run.
                SEProperty = SEPropSet.PropertyByID(ID)
                SEProperty.Value = PropValue
                SEPropSet.Save()
                logger.Debug("Property set: " + PropID.ToString + "=" + SEProperty.Name + "(" + PropValue + ")")
            End If
        Finally
            ' The objects are released in reverse order of acquisition: property, its set, then
            ' the collection of sets.
            ReleaseCOM(SEProperty)
            ReleaseCOM(SEPropSet)
            ReleaseCOM(SEPropertySets)
        End Try
    End Sub

End Class
End Namespace

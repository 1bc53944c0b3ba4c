' Reads, writes and deletes properties of documents reached as late-bound COM objects whose
' Properties member yields a PropertySets collection. Built-in properties are named by a German or
' English display name, which PropNameDict turns into an eFileProperties value, or are given by
' that value directly. GetPropCollByID then picks the matching property set, and
' GetDocPropertyByID reads a fixed numeric property ID inside it. Custom properties live in the
' "Custom" set and are read, tested, created, retyped, updated or deleted by name, with a leading
' "!" stripped before lookup. COM objects fetched from the document are handed to ReleaseCOM
' before the methods return, and the public methods other than GetDocPropertyByID swallow
' exceptions, reporting failure through "", Nothing or False.
Imports System.Runtime.InteropServices
Imports log4net
Imports SEInterop = SolidEdgeFramework_VALRETIA

Namespace Basic
Partial Public NotInheritable Class SEProperties


    ''' <summary>
    ''' Private so no instance can be created; every member of the class is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Constants"

    ''' <summary>
    ''' Property set names and property display names: the _D constants hold the German spelling and
    ''' the _E constants the English one, and lookups by name accept either.
    ''' </summary>
    Private Const SUMMARY_COLLECTION As String = "SummaryInformation"
    Private Const SUMMARY_TITEL_D As String = "Titel"
    Private Const SUMMARY_TITEL_E As String = "Title"
    Private Const SUMMARY_THEMA_D As String = "Thema"
    Private Const SUMMARY_THEMA_E As String = "Subject"
    Private Const SUMMARY_AUTOR_D As String = "Autor"
    Private Const SUMMARY_AUTOR_E As String = "Author"
    Private Const SUMMARY_KEYWORDS_D As String = "Stichwörter"
    Private Const SUMMARY_KEYWORDS_E As String = "Keywords"
    Private Const SUMMARY_COMMENTS_D As String = "Kommentare"
    Private Const SUMMARY_COMMENTS_E As String = "Comments"

    Private Const DOC_SUMMARY_COLLECTION As String = "DocumentSummaryInformation"
    Private Const DOC_SUMMARY_KATEGORIE_D As String = "Kategorie"
    Private Const DOC_SUMMARY_KATEGORIE_E As String = "Category"
    ''' <summary>
    ''' Both spellings are identical here, so PropNameDict lists only the _D key for Manager; the
    ''' same holds for Revision and Material.
    ''' </summary>
    Private Const DOC_SUMMARY_MANAGER_D As String = "Manager"
    Private Const DOC_SUMMARY_MANAGER_E As String = "Manager"
    Private Const DOC_SUMMARY_FIRMA_D As String = "Firma"
    Private Const DOC_SUMMARY_FIRMA_E As String = "Company"

    Private Const PROJECT_COLLECTION As String = "ProjectInformation"
    Private Const PROJECT_DOKUMENTNUMMER_D As String = "Dokumentnummer"
    Private Const PROJECT_DOKUMENTNUMMER_E As String = "Document Number"
    Private Const PROJECT_REVISION_D As String = "Revision"
    Private Const PROJECT_REVISION_E As String = "Revision"
    Private Const PROJECT_PROJECT_D As String = "Projektname"
    Private Const PROJECT_PROJECT_E As String = "Project Name"

    Private Const MECHANICAL_COLLECTION As String = "MechanicalModeling"
    Private Const MECHANICAL_MATERIAL_D As String = "Material"
    Private Const MECHANICAL_MATERIAL_E As String = "Material"


    ''' <summary>
    ''' Set holding user-defined properties; GetDocPropertyByName compares a caller's set name
    ''' against it case-insensitively, while the custom-property methods pass it to Item as written.
    ''' </summary>
    Private Const CUSTOM_COLLECTION As String = "Custom"

    ''' <summary>
    ''' Stored type codes compared with Property.Type in SetDocCustomProperty, to decide whether an
    ''' existing custom property's type matches the .NET type of a new value.
    ''' </summary>
    Private Const SE_Proptype_Long As Integer = 3
    Private Const SE_Proptype_Double As Integer = 5
    Private Const SE_Proptype_Boolean As Integer = 11
    Private Const SE_Proptype_String As Integer = 31
    Private Const SE_Proptype_Date As Integer = 64

    ''' <summary>
    ''' Type.Name strings of .NET values that SetDocCustomProperty maps onto the stored type codes
    ''' above.
    ''' </summary>
    Private Const TYPE_NAME_Long As String = "Long"
    Private Const TYPE_NAME_Short As String = "Int16"
    Private Const TYPE_NAME_Integer As String = "Int32"
    Private Const TYPE_NAME_Double As String = "Double"
    Private Const TYPE_NAME_Single As String = "Single"
    Private Const TYPE_NAME_Boolean As String = "Boolean"
    Private Const TYPE_NAME_String As String = "String"
    Private Const TYPE_NAME_Date As String = "DateTime"
#End Region


    ''' <summary>
    ''' Identifies a built-in property independently of the display language; GetPropCollByID maps
    ''' each value to its property set and GetDocPropertyByID to a numeric ID inside that set, so a
    ''' new member needs a case in both.
    ''' </summary>
    Public Enum eFileProperties
        sePropsCategory
        sePropsManager
        sePropsCompany
        sePropsSavingApplication
        sePropsStatus
        sePropsUsername
        sePropsCreationLocale
        sePropsDocumentID
        sePropsHardware
        sePropsMaterial
        sePropsDocumentNumber
        sePropsRevision
        sePropsProjectName
        sePropsTitle
        sePropsSubject
        sePropsAuthor
        sePropsKeywords
        sePropsComments
        sePropsTemplate
        sePropsLastAuthor
        sePropsCreationDate
        sePropsLastSaveDate
        sePropsApplicationName
    End Enum

    ''' <summary>
    ''' Turns a German or English display name into the property it denotes, for the two-argument
    ''' getter and for the setter by name. Equal spellings get a single entry because a collection
    ''' initializer that adds the same key twice throws, and the type could then not be initialized.
    ''' The default string comparer makes lookups case-sensitive, so "titel" is not found.
    ''' </summary>
    Private Shared PropNameDict As Dictionary(Of String, eFileProperties) = New Dictionary(Of String, eFileProperties) From {
        {SUMMARY_TITEL_D, eFileProperties.sePropsTitle},
        {SUMMARY_TITEL_E, eFileProperties.sePropsTitle},
        {SUMMARY_THEMA_D, eFileProperties.sePropsSubject},
        {SUMMARY_THEMA_E, eFileProperties.sePropsSubject},
        {SUMMARY_AUTOR_D, eFileProperties.sePropsAuthor},
        {SUMMARY_AUTOR_E, eFileProperties.sePropsAuthor},
        {SUMMARY_KEYWORDS_D, eFileProperties.sePropsKeywords},
        {SUMMARY_KEYWORDS_E, eFileProperties.sePropsKeywords},
        {SUMMARY_COMMENTS_D, eFileProperties.sePropsComments},
        {SUMMARY_COMMENTS_E, eFileProperties.sePropsComments},
        {DOC_SUMMARY_KATEGORIE_D, eFileProperties.sePropsCategory},
        {DOC_SUMMARY_KATEGORIE_E, eFileProperties.sePropsCategory},
        {DOC_SUMMARY_MANAGER_D, eFileProperties.sePropsManager},
        {DOC_SUMMARY_FIRMA_D, eFileProperties.sePropsCompany},
        {DOC_SUMMARY_FIRMA_E, eFileProperties.sePropsCompany},
        {PROJECT_DOKUMENTNUMMER_D, eFileProperties.sePropsDocumentNumber},
        {PROJECT_DOKUMENTNUMMER_E, eFileProperties.sePropsDocumentNumber},
        {PROJECT_REVISION_D, eFileProperties.sePropsRevision},
        {PROJECT_PROJECT_D, eFileProperties.sePropsProjectName},
        {PROJECT_PROJECT_E, eFileProperties.sePropsProjectName},
        {MECHANICAL_MATERIAL_D, eFileProperties.sePropsMaterial}
    }


    ''' <summary>
    ''' log4net logger named after this class; lookups that find nothing and failed reads go to
    ''' Info, while successful reads, writes and deletes go to Debug.
    ''' </summary>
    Private Shared ReadOnly logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)


    ''' <summary>
    ''' Gets property's value from part or document summary collection using property Name.
    ''' </summary>
    ''' <param name="SEDocument">Document or part</param>
    ''' <param name="PropCollection">PropertyCollection</param>
    ''' <param name="PropName">Propertyname in current language</param>
    ''' <returns>Value of the propertyname as String</returns>
    Public Shared Function GetDocPropertyByName(ByVal SEDocument As Object, ByVal PropCollection As String, ByVal PropName As String) As String
        Dim SEPropertySets As SEInterop.PropertySets = Nothing
        Dim SEPropSet As SEInterop.Properties = Nothing
        Dim SEProperty As SEInterop.Property = Nothing
        Dim lsProperty As String
        Dim sReturn As String = ""

        Try
            ' PropCollection names the set directly, such as "SummaryInformation" or "Custom"; if
            ' this Item call throws, the outer Catch leaves the initial "" as the result.
            SEPropertySets = SEDocument.Properties
            SEPropSet = SEPropertySets.Item(PropCollection)
            ' The inner Try lets a failed lookup leave SEProperty at Nothing, so the name in the
            ' other language can still be tried.
            Try
                SEProperty = SEPropSet.Item(PropName)
            Catch lex As Exception
            End Try
            ' Custom properties have no second spelling, so the retry is limited to the other
            ' sets. Example: "Autor" is not found in "SummaryInformation", GetForeinPropertyname
            ' gives "Author", and that name is looked up instead.
            If SEProperty Is Nothing And PropCollection.ToLower <> CUSTOM_COLLECTION.ToLower Then
                'search for english/german property name
                lsProperty = GetForeinPropertyname(PropName)
                If lsProperty <> "" Then
                    ' This second lookup sits outside the inner Try, so if it throws, the outer
                    ' Catch returns "" instead of Nothing.
                    SEProperty = SEPropSet.Item(lsProperty)
                End If
            End If
            ' A property missing under both names yields Nothing, which differs from the "" left
            ' when an exception reaches the outer Catch before sReturn is assigned.
            If SEProperty Is Nothing Then
                logger.Info("Property get failed: " + PropName)
                sReturn = Nothing
                ' Exit Try leaves the block without entering the Catch, so the releases below
                ' still run.
                Exit Try
            End If
            ' The property's Value is converted implicitly to String on assignment.
            sReturn = SEProperty.Value
            logger.Debug("Property get: " + PropName + "(" + sReturn.ToString + ")")
        Catch ex As Exception
        End Try
        ' Released in reverse order of acquisition; ReleaseCOM ignores Nothing, so objects that
        ' were never fetched are skipped.
        ReleaseCOM(SEProperty)
        ReleaseCOM(SEPropSet)
        ReleaseCOM(SEPropertySets)
        Return sReturn
    End Function


    ''' <summary>
    ''' Gets property's value from document summary collection using property name
    ''' </summary>
    ''' <param name="SEDocument">Document or part</param>
    ''' <param name="PropName">The name of the property </param>
    ''' <returns>Value of the propertyname as String</returns>
    Public Shared Function GetDocPropertyByName(ByVal SEDocument As Object, ByVal PropName As String) As String
        Dim lsName As String = ""
        Dim sReturn As String = ""
        Try
            ' Unknown names return "" without touching the document, and the display name handed
            ' back through lsName is discarded. Example: "Titel" maps to sePropsTitle, which
            ' GetDocPropertyByID reads as ID 2 of "SummaryInformation". Failures rethrown by
            ' GetDocPropertyByID end in the Catch here as "".
            If PropNameDict.ContainsKey(PropName) Then
                sReturn = GetDocPropertyByID(SEDocument, PropNameDict.Item(PropName), lsName)
            End If

        Catch ex As Exception
        End Try
        Return sReturn
    End Function


    ''' <summary>
    ''' Set property in current language
    ''' </summary>
    ''' <param name="SEDocument">Document or part</param>
    ''' <param name="PropName">Propertyname in current language</param>
    ''' <param name="PropValue">Value of the propertyname as String</param>
    ''' <returns> True if successfully</returns>
    Public Shared Function SetDocPropertyByName(ByVal SEDocument As Object, ByVal PropName As String, ByVal PropValue As String) As Boolean
        Dim bReturn As Boolean = False
        Try
            ' True only means the name was known and SetDocPropertyByID returned without throwing;
            ' an unknown name gives False and nothing is written.
            If PropNameDict.ContainsKey(PropName) Then
                SetDocPropertyByID(SEDocument, PropNameDict.Item(PropName), PropValue)
                bReturn = True
            End If
        Catch ex As Exception
        End Try
        Return bReturn
    End Function


    ''' <summary>
    ''' Gets Built-in property from document summary collection using PropID
    ''' </summary>
    ''' <param name="SEDocument">Document or part</param>
    ''' <param name="PropID">PropertyID</param>
    Public Shared Function GetDocPropertyByID(ByVal SEDocument As Object, ByVal PropID As eFileProperties, ByRef Propname As String) As String
        Dim SEPropertySets As SEInterop.PropertySets = Nothing
        Dim SEPropSet As SEInterop.Properties = Nothing
        Dim SEProperty As SEInterop.Property = Nothing
        Dim sPropval As String = ""
        Dim sReturn As String = ""
        Dim bMaterial As Boolean
        ' Cleared first so the caller sees "" for the name whenever no property is read.
        Propname = ""

        Try
            SEPropertySets = SEDocument.Properties
            ' Nothing here means the document has no set for this ID, which leads to the Info log
            ' and an empty result.
            SEPropSet = GetPropCollByID(SEPropertySets, PropID)
            If Not SEPropSet Is Nothing Then
                ' Each number is a property ID within the set GetPropCollByID chose, so one number
                ' reads different properties in different sets: 2 is read for Category in
                ' "DocumentSummaryInformation", for the saving application in
                ' "ExtendedSummaryInformation", for the document number in "ProjectInformation"
                ' and for the title in "SummaryInformation". Moving an enum value to another set
                ' therefore means changing its ID here too.
                Select Case PropID
                    Case eFileProperties.sePropsCategory
                        SEProperty = SEPropSet.PropertyByID(2)
                        sPropval = SEProperty.Value()
                    Case eFileProperties.sePropsManager
                        SEProperty = SEPropSet.PropertyByID(9)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsCompany
                        SEProperty = SEPropSet.PropertyByID(10)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsSavingApplication
                        SEProperty = SEPropSet.PropertyByID(2)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsStatus
                        SEProperty = SEPropSet.PropertyByID(7)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsUsername
                        SEProperty = SEPropSet.PropertyByID(8)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsCreationLocale
                        SEProperty = SEPropSet.PropertyByID(9)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsDocumentID
                        SEProperty = SEPropSet.PropertyByID(6)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsHardware
                        SEProperty = SEPropSet.PropertyByID(14)
                        ' Read as Boolean, so the text returned is "True" or "False".
                        bMaterial = SEProperty.Value()
                        sPropval = bMaterial.ToString()

                    Case eFileProperties.sePropsMaterial
                        SEProperty = SEPropSet.PropertyByID(3)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsDocumentNumber
                        SEProperty = SEPropSet.PropertyByID(2)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsRevision
                        SEProperty = SEPropSet.PropertyByID(3)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsProjectName
                        SEProperty = SEPropSet.PropertyByID(4)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsTitle
                        SEProperty = SEPropSet.PropertyByID(2)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsSubject
                        SEProperty = SEPropSet.PropertyByID(3)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsAuthor
                        SEProperty = SEPropSet.PropertyByID(4)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsKeywords
                        SEProperty = SEPropSet.PropertyByID(5)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsComments
                        SEProperty = SEPropSet.PropertyByID(6)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsTemplate
                        SEProperty = SEPropSet.PropertyByID(7)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsLastAuthor
                        SEProperty = SEPropSet.PropertyByID(8)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsCreationDate
                        SEProperty = SEPropSet.PropertyByID(12)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsLastSaveDate
                        SEProperty = SEPropSet.PropertyByID(13)
                        sPropval = SEProperty.Value()

                    Case eFileProperties.sePropsApplicationName
                        SEProperty = SEPropSet.PropertyByID(18)
                        sPropval = SEProperty.Value()

                    ' No current eFileProperties value reaches this case, because GetPropCollByID
                    ' returns Nothing for any value it does not list; it applies only if a member
                    ' is added there but not here. The exception is caught by this method's own
                    ' Catch, logged and rethrown.
                    Case Else
                        ReleaseCOM(SEPropertySets)
                        Throw New ArgumentException("Wrong ID: " + PropID.ToString)

                End Select

                sReturn = sPropval
                ' Name is the property's name as the document reports it, handed back through the
                ' ByRef parameter.
                Propname = SEProperty.Name
                logger.Debug("Property get: " + PropID.ToString + "=" + Propname + "(" + sPropval + ")")

            Else
                logger.Info("Property NOT available: " + PropID.ToString)
            End If

        Catch ex As Exception
            ' Failures are logged and then rethrown for every property except sePropsHardware,
            ' whose failure yields "" instead.
            logger.Info("Property get failed (" + PropID.ToString + "): " + ex.Message)
            If PropID <> eFileProperties.sePropsHardware Then
                Throw ex
            End If
        Finally
            ' Finally runs on success, on the missing-set path and on a rethrow alike, so the
            ' three references are always released.
            ReleaseCOM(SEProperty)
            ReleaseCOM(SEPropSet)
            ReleaseCOM(SEPropertySets)
        End Try
        Return sReturn
    End Function

    ''' <summary>
    ''' Gets document custom property value from the document.
    ''' </summary>
    ''' <param name="SEDocument">Document or part</param>
    ''' <param name="PropName">Propertyname</param>
    Public Shared Function GetDocCustomProperty(ByVal SEDocument As Object, ByVal PropName As String) As String
        Dim SEPropertySets As SEInterop.PropertySets = Nothing
        Dim SEPropSet As SEInterop.Properties = Nothing
        Dim SEProperty As SEInterop.Property = Nothing
        Dim sPropval As String = ""

        ' Blank or whitespace-only names return "" without any COM call.
        If Trim(PropName) = "" Then
            Return ""
        End If

        Try
            SEPropertySets = SEDocument.Properties
            SEPropSet = SEPropertySets.Item(CUSTOM_COLLECTION)
            ' A leading "!" is stripped before lookup, the same prefix SetDocCustomProperty treats
            ' as a delete request; "!Weight" reads "Weight".
            If PropName.StartsWith("!") Then
                SEProperty = SEPropSet.Item(PropName.Substring(1))
            Else
                SEProperty = SEPropSet.Item(PropName)
            End If
            ' There is no inner Try here, so a failing Item call goes straight to the Catch and
            ' the result stays "".
            If SEProperty Is Nothing Then
                logger.Info("Custom Property does not exist: " + PropName + " = " + sPropval)
            Else
                ' ToString turns any stored type into text, so a Boolean True comes back as
                ' "True".
                sPropval = SEProperty.Value.ToString()
                logger.Debug("Custom Property get: " + PropName + " = " + sPropval)
            End If
        Catch ex As Exception
        End Try
        ReleaseCOM(SEProperty)
        ReleaseCOM(SEPropSet)
        ReleaseCOM(SEPropertySets)
        Return sPropval
    End Function

    ''' <summary>
    ''' Returns True only when the "Custom" set yields a non-Nothing property without an exception;
    ''' the name is used as given, so a leading "!" is not stripped here.
    ''' </summary>
    Public Shared Function TestDocCustomPropertyExists(ByVal SEDocument As Object, ByVal PropName As String) As Boolean
        Dim SEPropertySets As SEInterop.PropertySets = Nothing
        Dim SEPropSet As SEInterop.Properties = Nothing
        Dim SECustomProperty As SEInterop.Property = Nothing
        Dim bReturn As Boolean = False


        ' Blank or whitespace-only names report False without touching the document.
        If Trim(PropName) = "" Then
            Return False
        End If

        Try
            SEPropertySets = SEDocument.Properties
            SEPropSet = SEPropertySets.Item(CUSTOM_COLLECTION)
            SECustomProperty = SEPropSet.Item(PropName)
            If SECustomProperty Is Nothing Then
                ' Exit Try skips the True assignment but not the releases after the block.
                Exit Try
            End If
            logger.Debug("Custom Property exists: " + PropName)
            bReturn = True
        Catch ex As Exception
        End Try
        ReleaseCOM(SECustomProperty)
        ReleaseCOM(SEPropSet)
        ReleaseCOM(SEPropertySets)
        Return bReturn
    End Function

    ''' <summary>
    ''' Deletes document custom property value from the document.
    ''' </summary>
    ''' <param name="SEDocument">Document or part</param>
    ''' <param name="PropName">Propertyname</param>
    Public Shared Sub DeleteDocCustomProperty(ByVal SEDocument As Object, ByVal PropName As String)
        Dim SEPropertySets As SEInterop.PropertySets = Nothing
        Dim SEPropSet As SEInterop.Properties = Nothing
        Dim SEProperty As SEInterop.Property = Nothing

        ' Blank or whitespace-only names leave the document untouched.
        If Trim(PropName) = "" Then
            Exit Sub
        End If

        Try
            SEPropertySets = SEDocument.Properties
            SEPropSet = SEPropertySets.Item(CUSTOM_COLLECTION)
            If PropName.StartsWith("!") Then
                SEProperty = SEPropSet.Item(PropName.Substring(1))
            Else
                SEProperty = SEPropSet.Item(PropName)
            End If
            ' A missing property makes this a no-op; Err.Clear only resets the Visual Basic Err
            ' object.
            If SEProperty Is Nothing Then
                Err.Clear()
            Else
                logger.Debug("Custom Property delete: " + PropName)
                SEProperty.Delete()
            End If
        Catch ex As Exception
        End Try
        ReleaseCOM(SEProperty)
        ReleaseCOM(SEPropSet)
        ReleaseCOM(SEPropertySets)
    End Sub


    ''' <summary>
    ''' Creates, retypes, updates or, with a leading "!", deletes a custom property, and returns
    ''' True whenever no exception occurred, even if nothing had to change.
    ''' </summary>
    Public Shared Function SetDocCustomProperty(ByVal SEDocument As Object, ByVal PropName As String, ByVal PropValue As Object) As Boolean
        Dim SEPropertySets As SEInterop.PropertySets = Nothing
        Dim SEPropSet As SEInterop.Properties = Nothing
        Dim SEProperty As SEInterop.Property = Nothing
        Dim bChanged As Boolean = False
        Dim bReturn As Boolean = False

        ' Blank or whitespace-only names return False before any COM call.
        If Trim(PropName) = "" Then
            Return False
        End If

        Try
            SEPropertySets = SEDocument.Properties
            ' Deletes the property named after the "!". A missing property is not an error, so
            ' "!Weight" on a document without "Weight" still returns True.
            If PropName.StartsWith("!") Then
                SEPropSet = SEPropertySets.Item(CUSTOM_COLLECTION)
                Try
                    SEProperty = SEPropSet.Item(PropName.Substring(1))
                Catch subEx As Exception
                End Try
                If Not SEProperty Is Nothing Then
                    logger.Debug("Property delete: " + PropName)
                    SEProperty.Delete()
                End If
            Else
                SEPropSet = SEPropertySets.Item(CUSTOM_COLLECTION)
                Try
                    SEProperty = SEPropSet.Item(PropName)
                Catch subEx As Exception
                End Try
                ' A new property is created only for a value whose text is non-empty. And
                ' evaluates PropValue.ToString even when the property exists, so a Nothing
                ' PropValue throws and the method returns False.
                If SEProperty Is Nothing And PropValue.ToString <> "" Then
                    'Property neu anlegen
                    logger.Debug("Property create: " + PropName + "(" + PropValue.ToString + ")")
                    SEProperty = SEPropSet.Add(PropName, PropValue)
                    SEPropSet.Save()
                    bChanged = True

                Else
                    'prüfen, ob Datentyp aktuell
                    Dim bTypechanged As Boolean = False
                    Dim lsType As Type = PropValue.GetType

                    ' Compares the .NET type name of the new value with the stored type code:
                    ' String, Double or Single, Int16 or Int32, DateTime and Boolean each expect
                    ' one code. Any other value type, such as Int64 or Decimal, never forces a
                    ' type change, and only the value comparison below applies.
                    If lsType.Name = TYPE_NAME_String Then
                        If SEProperty.Type <> SE_Proptype_String Then
                            bTypechanged = True
                        End If

                    ElseIf lsType.Name = TYPE_NAME_Double Or lsType.Name = TYPE_NAME_Single Then
                        If SEProperty.Type <> SE_Proptype_Double Then
                            bTypechanged = True
                        End If

                    ElseIf lsType.Name = TYPE_NAME_Short Or lsType.Name = TYPE_NAME_Integer Then
                        If SEProperty.Type <> SE_Proptype_Long Then
                            bTypechanged = True
                        End If

                    ElseIf lsType.Name = TYPE_NAME_Date Then
                        If SEProperty.Type <> SE_Proptype_Date Then
                            bTypechanged = True
                        End If
                    ElseIf lsType.Name = TYPE_NAME_Boolean Then
                        If SEProperty.Type <> SE_Proptype_Boolean Then
                            bTypechanged = True
                        End If
                    End If

                    ' On a type mismatch the property is deleted and added again from the new
                    ' value, so it takes that value's type.
                    If bTypechanged Then
                        SEProperty.Delete()
                        ' The old wrapper is released and the variable cleared before Add, so if
                        ' Add throws, the final ReleaseCOM does not receive the already released
                        ' object.
                        ReleaseCOM(SEProperty)
                        SEProperty = Nothing
                        SEProperty = SEPropSet.Add(PropName, PropValue)
                    ElseIf SEProperty.Value.ToString() <> PropValue.ToString Then
                        SEProperty.Value = PropValue
                        bChanged = True
                        SEPropSet.Save()
                        logger.Debug("Property set: " + PropName + "(" + PropValue.ToString + ")")
                    End If
                End If
            End If
            ' Reached on every path that finished without an exception, including deletes of
            ' missing properties and unchanged values.
            bReturn = True
        Catch ex As Exception
        End Try
        ReleaseCOM(SEProperty)
        SEProperty = Nothing
        ReleaseCOM(SEPropSet)
        SEPropSet = Nothing
        ReleaseCOM(SEPropertySets)
        SEPropertySets = Nothing
        Return bReturn
    End Function

    ''' <summary>
    ''' Returns the English name for a German one, else the German name for an English one, else "".
    ''' Example: "Autor" gives "Author", while "Author" matches no German case and
    ''' GetGermanPropertyname gives "Autor". For Manager, Revision and Material the result equals
    ''' the input, so the retry in GetDocPropertyByName looks up the same name again.
    ''' </summary>
    Private Shared Function GetForeinPropertyname(ByVal sPropertyName As String) As String

        Dim bReturn As String = ""

        Select Case sPropertyName
            Case SUMMARY_TITEL_D
                bReturn = SUMMARY_TITEL_E
            Case SUMMARY_THEMA_D
                bReturn = SUMMARY_THEMA_E
            Case SUMMARY_AUTOR_D
                bReturn = SUMMARY_AUTOR_E
            Case SUMMARY_KEYWORDS_D
                bReturn = SUMMARY_KEYWORDS_E
            Case SUMMARY_COMMENTS_D
                bReturn = SUMMARY_COMMENTS_E
            Case DOC_SUMMARY_KATEGORIE_D
                bReturn = DOC_SUMMARY_KATEGORIE_E
            Case DOC_SUMMARY_MANAGER_D
                bReturn = DOC_SUMMARY_MANAGER_E
            Case DOC_SUMMARY_FIRMA_D
                bReturn = DOC_SUMMARY_FIRMA_E
            Case PROJECT_DOKUMENTNUMMER_D
                bReturn = PROJECT_DOKUMENTNUMMER_E
            Case PROJECT_REVISION_D
                bReturn = PROJECT_REVISION_E
            Case PROJECT_PROJECT_D
                bReturn = PROJECT_PROJECT_E
            Case MECHANICAL_MATERIAL_D
                bReturn = MECHANICAL_MATERIAL_E
        End Select
        If bReturn = "" Then
            bReturn = GetGermanPropertyname(sPropertyName)
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Reverse of the table in GetForeinPropertyname and must stay in step with it; a name it does
    ''' not know gives "".
    ''' </summary>
    Private Shared Function GetGermanPropertyname(ByVal sPropertyName As String) As String

        Dim bReturn As String = ""

        Select Case sPropertyName
            Case SUMMARY_TITEL_E
                bReturn = SUMMARY_TITEL_D
            Case SUMMARY_THEMA_E
                bReturn = SUMMARY_THEMA_D
            Case SUMMARY_AUTOR_E
                bReturn = SUMMARY_AUTOR_D
            Case SUMMARY_KEYWORDS_E
                bReturn = SUMMARY_KEYWORDS_D
            Case SUMMARY_COMMENTS_E
                bReturn = SUMMARY_COMMENTS_D
            Case DOC_SUMMARY_KATEGORIE_E
                bReturn = DOC_SUMMARY_KATEGORIE_D
            Case DOC_SUMMARY_MANAGER_E
                bReturn = DOC_SUMMARY_MANAGER_D
            Case DOC_SUMMARY_FIRMA_E
                bReturn = DOC_SUMMARY_FIRMA_D
            Case PROJECT_DOKUMENTNUMMER_E
                bReturn = PROJECT_DOKUMENTNUMMER_D
            Case PROJECT_REVISION_E
                bReturn = PROJECT_REVISION_D
            Case PROJECT_PROJECT_E
                bReturn = PROJECT_PROJECT_D
            Case MECHANICAL_MATERIAL_E
                bReturn = MECHANICAL_MATERIAL_D
        End Select
        Return bReturn
    End Function

    ''' <summary>
    ''' Finds the set holding PropID by comparing each set's Name with the chosen collection name;
    ''' the caller owns the returned object and must pass it to ReleaseCOM.
    ''' </summary>
    Private Shared Function GetPropCollByID(ByVal SEPropSets As SEInterop.PropertySets, ByVal PropID As eFileProperties) As SEInterop.Properties
        Dim SEPropertySet As SEInterop.Properties = Nothing

        Dim sPropCollName As String

        Select Case PropID
            Case eFileProperties.sePropsCategory, eFileProperties.sePropsManager, eFileProperties.sePropsCompany
                sPropCollName = SEProperties.DOC_SUMMARY_COLLECTION
            Case eFileProperties.sePropsSavingApplication, eFileProperties.sePropsStatus, eFileProperties.sePropsUsername, _
                 eFileProperties.sePropsCreationLocale, eFileProperties.sePropsDocumentID, _
                 eFileProperties.sePropsHardware
                sPropCollName = "ExtendedSummaryInformation"
            Case eFileProperties.sePropsMaterial
                sPropCollName = SEProperties.MECHANICAL_COLLECTION
            Case eFileProperties.sePropsDocumentNumber, eFileProperties.sePropsRevision, eFileProperties.sePropsProjectName
                sPropCollName = SEProperties.PROJECT_COLLECTION
            Case eFileProperties.sePropsTitle, eFileProperties.sePropsSubject, eFileProperties.sePropsAuthor, _
                 eFileProperties.sePropsKeywords, eFileProperties.sePropsComments, eFileProperties.sePropsTemplate, _
                 eFileProperties.sePropsLastAuthor, eFileProperties.sePropsCreationDate, eFileProperties.sePropsLastSaveDate, _
                 eFileProperties.sePropsApplicationName
                sPropCollName = SUMMARY_COLLECTION
            ' Values not listed return Nothing before any COM call.
            Case Else
                Return Nothing
        End Select

        ' Sets are fetched by position from 1 through Count.
        For c As Short = 1 To SEPropSets.Count
            SEPropertySet = SEPropSets.Item(c)
            If SEPropertySet.Name = sPropCollName Then
                Return SEPropertySet
            End If
            ' Each non-matching set is released at once, so only the returned one stays
            ' referenced.
            ReleaseCOM(SEPropertySet)
            SEPropertySet = Nothing
        Next

        ' SEPropertySet is already Nothing after the loop, so this call does nothing, and a
        ' document without the set yields Nothing.
        ReleaseCOM(SEPropertySet)
        Return Nothing
    End Function

    ''' <summary>
    ''' Releases the runtime callable wrapper of a COM object; Nothing and ordinary .NET objects are
    ''' ignored, so callers may pass variables that were never assigned.
    ''' </summary>
    Private Shared Sub ReleaseCOM(ByVal this As Object)
        If Not this Is Nothing AndAlso Marshal.IsComObject(this) Then
            Marshal.ReleaseComObject(this)
        End If
    End Sub

End Class
End Namespace

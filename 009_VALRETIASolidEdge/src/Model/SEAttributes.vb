' Reads, writes and removes named attributes on a Solid Edge object, always within the one
' attribute set named by AttributeListName, which starts as "Default". Methods call
' IsAttributeSetPresent on the passed Object through late binding, walk its AttributeSets
' collection to find the set whose SetName matches, then walk that set's attributes by Name. COM
' wrappers picked up along the way are released through ReleaseCOM, inside the loops and again in
' Finally blocks. Exceptions are caught and dropped, so failures show up only as default results
' such as 0, Nothing, False or an empty string. Changing AttributeListName between calls points
' every later call at a different set.
#Region " Option Statements "

Option Explicit On
Option Infer Off

#End Region

#Region " Imports Statements "
Imports log4net
#End Region

Namespace Model
    Public Class SEAttributes

#Region " Fields "
        ' ====================================================================
        'Create a logger for use in this class
        Private Shared ReadOnly logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        '###########################################################################################
        '###########################################################################################
        'Attribute Definition
        Private _AttributeListName As String = "Default" 'Standard Attribute Liste
#End Region

#Region " Properties "
        ' ====================================================================

        Public Property AttributeListName() As String
            ' --------------------------------------------------------------------
            Get
                Return Me._AttributeListName
            End Get
            ' --------------------------------------------------------------------
            Set(ByVal value As String)
                Me._AttributeListName = value
            End Set
        End Property

        ''' <summary>
        ''' Returns how many attributes the configured set holds, for example 3 for a set with three
        ''' entries. It returns 0 when the set is absent or when any call throws.
        ''' </summary>
        Public ReadOnly Property AttributesCount(ByVal SEObjekt As Object) As Integer
            ' --------------------------------------------------------------------
            Get
                Dim myAttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets = Nothing
                Dim myAttributeSet As SolidEdgeFramework_VALRETIA.AttributeSet = Nothing
                Dim result As Integer = 0

                Try
                    ' Checking for the set first skips the walk of the collection when the set is
                    ' missing.
                    If SEObjekt.IsAttributeSetPresent(Me._AttributeListName) Then
                        myAttributeSets = SEObjekt.AttributeSets

                        For Each myAttributeSet In myAttributeSets
                            If myAttributeSet.SetName = Me._AttributeListName Then
                                result = myAttributeSet.Count
                                ' Leaving the loop early keeps the matching set unreleased here,
                                ' and the Finally block releases it. Each set that does not match
                                ' is released on the line below before the next iteration.
                                Exit For
                            End If
                            ReleaseCOM(myAttributeSet)
                        Next
                    End If

                Catch ex As Exception

                Finally
                    ReleaseCOM(myAttributeSet)
                    ReleaseCOM(myAttributeSets)
                End Try

                Return result
            End Get
        End Property

#End Region

#Region " Methods "
        ' ====================================================================

        Public Function AttributeNames(ByVal SEObjekt As Object) As ArrayList
            ' --------------------------------------------------------------------
            Dim result As ArrayList = Nothing
            ' Returns the attribute names of the configured set in the order the set enumerates
            ' them. It returns Nothing when the set is absent or a call fails before a list is
            ' created.
            Dim myAttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets = Nothing
            Dim myAttributeSet As SolidEdgeFramework_VALRETIA.AttributeSet = Nothing
            Dim sourceAttribute As SolidEdgeFramework_VALRETIA.Attribute = Nothing

            Try
                If SEObjekt.IsAttributeSetPresent(Me._AttributeListName) Then
                    myAttributeSets = SEObjekt.AttributeSets

                    For Each myAttributeSet In myAttributeSets
                        ' A fresh list is made for each set visited. Because the loop exits right
                        ' after filling the list for the matching set, the returned list holds
                        ' only that set's names.
                        result = New ArrayList
                        If myAttributeSet.SetName = Me._AttributeListName Then
                            For Each sourceAttribute In myAttributeSet
                                result.Add(sourceAttribute.Name)
                                ReleaseCOM(sourceAttribute)
                                sourceAttribute = Nothing
                            Next
                            Exit For
                        End If
                        ReleaseCOM(myAttributeSet)
                    Next
                End If

            Catch ex As Exception

            Finally
                ReleaseCOM(sourceAttribute)
                ReleaseCOM(myAttributeSet)
                ReleaseCOM(myAttributeSets)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Reports whether an attribute with this exact name exists in the configured set. On a
        ''' match, the optional ByRef AttrType receives the attribute's Type. Otherwise AttrType
        ''' keeps whatever value the caller passed in.
        ''' </summary>
        Public Function IsAttributePresent(ByVal SEObjekt As Object, ByVal AttrName As String, Optional ByRef AttrType As Integer = 0) As Boolean
            ' --------------------------------------------------------------------
            Dim result As Boolean = False
            Dim myAttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets = Nothing
            Dim myAttributeSet As SolidEdgeFramework_VALRETIA.AttributeSet = Nothing
            Dim sourceAttribute As SolidEdgeFramework_VALRETIA.Attribute = Nothing

            Try
                If SEObjekt.IsAttributeSetPresent(Me._AttributeListName) Then
                    myAttributeSets = SEObjekt.AttributeSets

                    For Each myAttributeSet In myAttributeSets
                        If myAttributeSet.SetName = Me._AttributeListName Then
                            For Each sourceAttribute In myAttributeSet
                                If sourceAttribute.Name = AttrName Then
                                    result = True
                                    AttrType = sourceAttribute.Type
                                    ReleaseCOM(sourceAttribute)
                                    sourceAttribute = Nothing
                                    Exit For
                                Else
                                    ReleaseCOM(sourceAttribute)
                                    sourceAttribute = Nothing
                                End If
                            Next
                            ' Scanning of sets stops once the named set has been searched, whether
                            ' or not the attribute was found, because only one set is relevant.
                            Exit For
                        End If
                        ReleaseCOM(myAttributeSet)
                    Next
                End If

            Catch ex As Exception

            Finally
                ReleaseCOM(sourceAttribute)
                ReleaseCOM(myAttributeSet)
                ReleaseCOM(myAttributeSets)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Returns the attribute's value as text, or an empty string when the set or attribute is
        ''' missing. Since a stored empty value gives the same result, callers that need to tell
        ''' these cases apart use IsAttributePresent.
        ''' </summary>
        Public Function GetAttributeByName(ByVal SEObjekt As Object, ByVal AttrName As String) As String
            ' --------------------------------------------------------------------
            Dim result As String = ""
            Dim myAttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets = Nothing
            Dim myAttributeSet As SolidEdgeFramework_VALRETIA.AttributeSet = Nothing
            Dim sourceAttribute As SolidEdgeFramework_VALRETIA.Attribute = Nothing

            Try


                If SEObjekt.IsAttributeSetPresent(Me._AttributeListName) Then
                    myAttributeSets = SEObjekt.AttributeSets

                    For Each myAttributeSet In myAttributeSets
                        If myAttributeSet.SetName = Me._AttributeListName Then
                            For Each sourceAttribute In myAttributeSet
                                If sourceAttribute.Name = AttrName Then
                                    ' If Value is Nothing, ToString throws, the Catch swallows the
                                    ' exception, and the method returns the empty string it
                                    ' started with.
                                    result = sourceAttribute.Value.ToString
                                    ReleaseCOM(sourceAttribute)
                                    sourceAttribute = Nothing
                                    Exit For
                                Else
                                    ReleaseCOM(sourceAttribute)
                                    sourceAttribute = Nothing
                                End If
                            Next
                            Exit For
                        End If
                        ReleaseCOM(myAttributeSet)
                    Next
                End If

            Catch ex As Exception

            Finally
                ReleaseCOM(sourceAttribute)
                ReleaseCOM(myAttributeSet)
                ReleaseCOM(myAttributeSets)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Acts as an upsert: the set is created if needed, then an existing attribute with this
        ''' name gets the new value, or a string attribute is added with that value.
        ''' </summary>
        Public Sub SetAttributeByName(ByVal SEObjekt As Object, ByVal AttrName As String, ByVal Value As String)
            ' --------------------------------------------------------------------
            Dim myAttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets = Nothing
            Dim myAttributeSet As SolidEdgeFramework_VALRETIA.AttributeSet = Nothing
            Dim sourceAttribute As SolidEdgeFramework_VALRETIA.Attribute = Nothing
            Dim found As Boolean

            Try
                ' Creating the set first ensures the loop below finds a set whose SetName matches,
                ' so the new attribute has somewhere to go.
                If Not SEObjekt.IsAttributeSetPresent(Me._AttributeListName) Then
                    Me.CreateAttrSet(SEObjekt)
                End If

                myAttributeSets = SEObjekt.AttributeSets

                found = False
                For Each myAttributeSet In myAttributeSets
                    If myAttributeSet.SetName = Me._AttributeListName Then
                        For Each sourceAttribute In myAttributeSet
                            If sourceAttribute.Name = AttrName Then
                                found = True
                                ' An existing attribute keeps whatever type it already had. Only
                                ' newly added attributes are forced to the string type below.
                                sourceAttribute.Value = Value
                                ReleaseCOM(sourceAttribute)
                                sourceAttribute = Nothing
                                Exit For
                            Else
                                ReleaseCOM(sourceAttribute)
                                sourceAttribute = Nothing
                            End If
                        Next
                        ' The inner loop ran over the whole matching set, so a False flag means
                        ' the name is absent from it and the attribute must be added.
                        If found Then
                            Exit For
                        Else
                            sourceAttribute = myAttributeSet.Add(AttrName, SolidEdgeFramework_VALRETIA.AttributeTypeConstants.igVariantStringAttribute)
                            sourceAttribute.Value = Value
                            ReleaseCOM(sourceAttribute)
                            sourceAttribute = Nothing
                            ' Leaving through Exit Sub still runs the Finally block, so the set
                            ' and collection wrappers are released on this path too.
                            Exit Sub
                        End If
                    Else
                        ReleaseCOM(myAttributeSet)
                    End If
                Next

            Catch ex As Exception

            Finally
                ReleaseCOM(sourceAttribute)
                ReleaseCOM(myAttributeSet)
                ReleaseCOM(myAttributeSets)
            End Try
        End Sub

        ''' <summary>
        ''' Adds the configured set only when it does not exist yet, so repeated calls leave a
        ''' single set with this name. SetAttributeByName relies on this before writing.
        ''' </summary>
        Public Sub CreateAttrSet(ByVal SEObjekt As Object)
            ' --------------------------------------------------------------------
            Dim myAttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets = Nothing

            Try
                If Not SEObjekt.IsAttributeSetPresent(Me._AttributeListName) Then
                    myAttributeSets = SEObjekt.AttributeSets
                    myAttributeSets.Add(Me._AttributeListName)
                End If

            Catch ex As Exception

            Finally
                ReleaseCOM(myAttributeSets)
            End Try
        End Sub

        ''' <summary>
        ''' Removes one attribute from the configured set. No presence check comes first: when the
        ''' set or the attribute is missing, the loops finish without removing anything.
        ''' </summary>
        Public Sub DeleteAttributeByName(ByVal SEObjekt As Object, ByVal AttrName As String)
            ' --------------------------------------------------------------------
            Dim myAttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets = Nothing
            Dim myAttributeSet As SolidEdgeFramework_VALRETIA.AttributeSet = Nothing
            Dim sourceAttribute As SolidEdgeFramework_VALRETIA.Attribute = Nothing

            Try

                myAttributeSets = SEObjekt.AttributeSets
                For Each myAttributeSet In myAttributeSets
                    If myAttributeSet.SetName = Me._AttributeListName Then
                        For Each sourceAttribute In myAttributeSet
                            If sourceAttribute.Name = AttrName Then
                                ReleaseCOM(sourceAttribute)
                                sourceAttribute = Nothing
                                ' The attribute is removed through the set by name after its
                                ' enumerated wrapper is released. Exiting the inner loop right
                                ' away stops enumeration of the set just changed.
                                myAttributeSet.Remove(AttrName)
                                Exit For
                            End If
                            ReleaseCOM(sourceAttribute)
                            sourceAttribute = Nothing
                        Next
                        ' Only the first set with the configured name is searched. After it, no
                        ' other set is visited.
                        Exit For
                    End If
                    ReleaseCOM(myAttributeSet)
                    myAttributeSet = Nothing
                Next

            Catch ex As Exception

            Finally
                ReleaseCOM(sourceAttribute)
                ReleaseCOM(myAttributeSet)
                ReleaseCOM(myAttributeSets)
            End Try
        End Sub

        ''' <summary>
        ''' To Entferne AttributeSet
        ''' </summary>
        Public Sub DeleteAttributeSetByName(ByVal SEObjekt As Object, ByVal AttrSetName As String)
            ' --------------------------------------------------------------------
            Dim myAttributeSets As SolidEdgeFramework_VALRETIA.AttributeSets = Nothing

            Try
                ' This method works on the set named by the caller rather than on
                ' AttributeListName, and it does nothing when that set is absent.
                If SEObjekt.IsAttributeSetPresent(AttrSetName) Then
                    myAttributeSets = SEObjekt.AttributeSets
                    myAttributeSets.Remove(AttrSetName)
                End If

            Catch ex As Exception

            Finally
                ReleaseCOM(myAttributeSets)
            End Try
        End Sub

        ''' <summary>
        ''' The Nothing check runs first because Marshal.IsComObject throws on a null argument. The
        ''' IsComObject check lets callers pass managed objects or unset variables without an error.
        ''' ReleaseComObject decrements the runtime callable wrapper's reference count.
        ''' </summary>
        Private Shared Sub ReleaseCOM(ByVal comObject As Object)
            ' --------------------------------------------------------------------
            If comObject IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(comObject) Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(comObject)
            End If
        End Sub

#End Region

    End Class

End Namespace

Namespace Model
Public NotInheritable Class SEVariables

#Region "Logging"
    Private Shared _Logging As Framework.IO.Logging
    ''' <summary>
    ''' Per-class log4net logger, named after this type through reflection; every method below logs
    ''' through it rather than through the Logging property.
    ''' </summary>
    Private Shared ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' A private constructor on a NotInheritable class means it is never instantiated, so all
    ''' members are used through the class name.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Property Logging() As Framework.IO.Logging
        Get
            Return _Logging
        End Get
        Set(ByVal value As Framework.IO.Logging)
            _Logging = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Queries the document's variable collection by name and returns True only when exactly one
    ''' entry matches. Zero or several matches, or any exception such as a document without a
    ''' Variables member, all give False.
    ''' </summary>
    Public Shared Function bTestVariableExists(ByVal SEDocument As Object, ByVal VariableName As String) As Boolean
        Dim VarList As SolidEdgeFramework_VALRETIA.VariableList = Nothing
        Dim SEVars As SolidEdgeFramework_VALRETIA.Variables = Nothing
        Dim ReturnBool As Boolean
        Try
            SEVars = SEDocument.Variables
            VarList = SEVars.Query(VariableName)
            If VarList.Count = 1 Then
                logger.Debug("Test VariableExists: " & VariableName)
                ReturnBool = True
            Else
                ReturnBool = False
            End If
        Catch ex As Exception
            ReturnBool = False
        End Try
        ' The releases sit after the Try block, so they run on every path. ReleaseCOM skips
        ' Nothing, so a failure before assignment is harmless.
        ReleaseCOM(VarList)
        ReleaseCOM(SEVars)
        Return ReturnBool
    End Function

    ''' <summary>
    ''' Classifies a name and returns its value. It gives 2 for a dimension, 1 for a global
    ''' variable, 0 when the query does not find exactly one match, and -1 on an exception or a
    ''' single match of another type. VarValue is written only for 1 or 2. For example, a dimension
    ''' "Width" holding 0.05 sets VarValue to 0.05 and returns 2.
    ''' </summary>
    Public Shared Function TestVariableTypeAndReturnValue(ByVal SEDocument As Object, ByVal VariableName As String, ByRef VarValue As Double) As Integer
        Dim VarList As SolidEdgeFramework_VALRETIA.VariableList = Nothing
        Dim SEVars As SolidEdgeFramework_VALRETIA.Variables = Nothing
        Dim ReturnValue As Integer = -1
        Try
            SEVars = SEDocument.Variables
            VarList = SEVars.Query(VariableName)
            If VarList.Count = 1 Then
                ' VariableList items are indexed from 1.
                If VarList.Item(1).Type = SolidEdgeConstants_VALRETIA.ObjectType.igDimensionVariableObject Then
                    VarValue = VarList.Item(1).value
                    logger.Debug("DIM Variable exists: " & VariableName & "=" & VarValue)
                    ReturnValue = 2
                ElseIf VarList.Item(1).Type = SolidEdgeConstants_VALRETIA.ObjectType.igGlobalVariableObject Then
                    VarValue = VarList.Item(1).value
                    logger.Debug("Variable exists: " & VariableName & "=" & VarValue)
                    ReturnValue = 1
                End If
            Else
                ReturnValue = 0
            End If
        Catch ex As Exception
            ReturnValue = -1
        End Try
        ReleaseCOM(VarList)
        ReleaseCOM(SEVars)
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Writes the value only when exactly one dimension or global variable matches; other object
    ''' types are skipped silently. Exceptions are swallowed, so the caller gets no sign that the
    ''' write failed.
    ''' </summary>
    Public Shared Sub SetVariableValue(ByVal SEDocument As Object, ByVal VariableName As String, ByVal VarValue As Double)
        Dim VarList As SolidEdgeFramework_VALRETIA.VariableList = Nothing
        Dim SEVars As SolidEdgeFramework_VALRETIA.Variables = Nothing
        Try
            SEVars = SEDocument.Variables
            VarList = SEVars.Query(VariableName)
            If VarList.Count = 1 Then
                If VarList.Item(1).Type = SolidEdgeConstants_VALRETIA.ObjectType.igDimensionVariableObject Then
                    VarList.Item(1).value = VarValue
                    logger.Debug("DIM Variable value set: " & VariableName & "=" & VarValue)
                ElseIf VarList.Item(1).Type = SolidEdgeConstants_VALRETIA.ObjectType.igGlobalVariableObject Then
                    VarList.Item(1).value = VarValue
                    logger.Debug("Variable value set: " & VariableName & "=" & VarValue)
                End If
            Else
                ' This warning also fires when several entries match, not only when none do.
                logger.Warn("Variable not found: " & VariableName)
            End If
        Catch ex As Exception
        End Try
        ReleaseCOM(VarList)
        ReleaseCOM(SEVars)
    End Sub

    ''' <summary>
    ''' Looks the name up with Translate rather than Query and deletes only global variables;
    ''' dimensions are logged and kept. Any exception, including a failed lookup or cast, is
    ''' swallowed.
    ''' </summary>
    Public Shared Sub DeleteVariable(ByVal SEDocument As Object, ByVal VariableName As String)
        Dim SEVariable As SolidEdgeFramework_VALRETIA.variable = Nothing
        Dim SEVars As SolidEdgeFramework_VALRETIA.Variables = Nothing
        Try
            SEVars = SEDocument.Variables
            SEVariable = DirectCast(SEVars.Translate(VariableName), SolidEdgeFramework_VALRETIA.variable)
            If Not SEVariable Is Nothing Then
                If SEVariable.Type = SolidEdgeConstants_VALRETIA.ObjectType.igDimensionVariableObject Then
                    logger.Info("Will not delete Dimension variable: " & VariableName)
                ElseIf SEVariable.Type = SolidEdgeConstants_VALRETIA.ObjectType.igGlobalVariableObject Then
                    logger.Debug("Variable delete: " & VariableName)
                    SEVariable.Delete()
                End If
            End If
        Catch ex As Exception
        End Try
        ReleaseCOM(SEVariable)
        ReleaseCOM(SEVars)
    End Sub


    ''' <summary>
    ''' Has two modes, chosen by a "!" prefix. With the prefix it deletes the named global variable,
    ''' keeps any dimension, and returns Nothing. Without it, it reuses an existing global variable,
    ''' or creates one when absent and DoCreate is set. It then applies the expose settings and
    ''' comment. For an existing dimension, only the expose settings are applied and Nothing is
    ''' returned. A variable is returned only for the global-variable path.
    ''' </summary>
    Public Shared Function CreateVariable(ByVal SEDocument As Object, ByVal VariableName As String, ByVal UnitType As Integer, ByVal ExposeName As String, ByVal Comment As String, ByVal DoCreate As Boolean) As SolidEdgeFramework_VALRETIA.variable
        Dim SEVars As SolidEdgeFramework_VALRETIA.Variables = Nothing
        Dim SubVariable As Object = Nothing
        Dim SEVariable As SolidEdgeFramework_VALRETIA.variable = Nothing
        Dim SEDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension = Nothing
        Dim VarList As SolidEdgeFramework_VALRETIA.VariableList = Nothing
        Dim ReturnVar As SolidEdgeFramework_VALRETIA.variable = Nothing
        Try
            SEVars = SEDocument.Variables
            If VariableName.StartsWith("!") Then
                ' "!Width" queries "Width"; unlike the other methods, any count above zero is
                ' accepted and the first match is used.
                VarList = SEVars.Query(VariableName.Substring(1))
                If VarList.Count > 0 Then
                    SubVariable = VarList.Item(1)
                    If SubVariable.Type = SolidEdgeConstants_VALRETIA.ObjectType.igDimensionVariableObject Then
                        logger.Info("Found Dimension, cannot delete: " & VariableName)
                        ReleaseCOM(SubVariable)
                    ElseIf SubVariable.Type = SolidEdgeConstants_VALRETIA.ObjectType.igGlobalVariableObject Then
                        logger.Debug("Variable delete: " & VariableName)
                        SubVariable.Delete()
                        ReleaseCOM(SubVariable)
                        SubVariable = Nothing
                    End If
                End If
                ReleaseCOM(VarList)
            Else
                VarList = SEVars.Query(VariableName)
                ' When nothing matches and DoCreate is False, SEVariable stays Nothing, none of
                ' the branches below apply, and the function returns Nothing.
                If VarList.Count = 0 Then
                    If DoCreate Then
                        logger.Debug("Variable create: " & VariableName)
                        ' The new variable starts with the formula "0" and the caller's unit type.
                        SEVariable = SEVars.Add(VariableName, "0", UnitType)
                    End If
                Else
                    SubVariable = VarList.Item(1)
                    If SubVariable.Type = SolidEdgeConstants_VALRETIA.ObjectType.igDimensionVariableObject Then
                        logger.Info("Found Dimension, no variable create: " & VariableName)
                        SEDim = DirectCast(SubVariable, SolidEdgeFrameworkSupport_VALRETIA.Dimension)
                        SEVariable = Nothing
                    ElseIf SubVariable.Type = SolidEdgeConstants_VALRETIA.ObjectType.igGlobalVariableObject Then
                        logger.Info("Variable exists: " & VariableName)
                        SEVariable = DirectCast(SubVariable, SolidEdgeFramework_VALRETIA.variable)
                    End If
                End If
                ReleaseCOM(VarList)
                VarList = Nothing
                ' SubVariable is cleared because the same object is now held as SEVariable (or
                ' SEDim below). This keeps the Catch block from treating it as a separate object
                ' to release.
                If Not SEVariable Is Nothing Then
                    SubVariable = Nothing
                    ' An empty ExposeName turns exposure off and clears the exposed name.
                    If ExposeName = "" Then
                        SEVariable.ExposeName = ""
                        SEVariable.Expose = SolidEdgeFramework_VALRETIA.Expose.igExposeNoExposed
                        logger.Info("Do not Expose Variable: " & VariableName)
                    Else
                        ' Only when moving from unexposed to exposed is a custom property of the
                        ' same name removed from the owning document (SEVars.Parent) first. A
                        ' variable already exposed under another name skips this step.
                        If SEVariable.Expose = SolidEdgeFramework_VALRETIA.Expose.igExposeNoExposed Then
                            If VALRETIA.SolidEdge.Basic.SEProperties.TestDocCustomPropertyExists(SEVars.Parent, ExposeName) Then
                                VALRETIA.SolidEdge.Basic.SEProperties.DeleteDocCustomProperty(SEVars.Parent, ExposeName)
                            End If
                        End If
                        SEVariable.ExposeName = ExposeName
                        SEVariable.Expose = SolidEdgeFramework_VALRETIA.Expose.igExposeExposed
                        logger.Debug("Expose Variable: " & VariableName & "--> " & ExposeName)
                    End If
                    ' The comment is written only when it differs from the current one.
                    If SEVariable.GetComment <> Comment Then
                        SEVariable.SetComment(Comment)
                    End If
                ElseIf Not SEDim Is Nothing Then
                    SubVariable = Nothing
                    If ExposeName = "" Then
                        SEDim.ExposeName = ""
                        SEDim.Expose = SolidEdgeFramework_VALRETIA.Expose.igExposeNoExposed
                        logger.Info("Do not Expose Variable: " & VariableName)
                    Else
                        If SEDim.Expose = SolidEdgeFramework_VALRETIA.Expose.igExposeNoExposed Then
                            If VALRETIA.SolidEdge.Basic.SEProperties.TestDocCustomPropertyExists(SEDim.Parent, ExposeName) Then
                                VALRETIA.SolidEdge.Basic.SEProperties.DeleteDocCustomProperty(SEDim.Parent, ExposeName)
                            End If
                        End If
                        SEDim.ExposeName = ExposeName
                        SEDim.Expose = SolidEdgeFramework_VALRETIA.Expose.igExposeExposed
                        logger.Debug("Expose Variable: " & VariableName & "--> " & ExposeName)
                    End If
                    ' The dimension is released here because it is never returned. SEVariable is
                    ' not released, since the caller receives it and takes over that reference.
                    ReleaseCOM(SEDim)
                Else
                    ' Reached when the first match was neither a dimension nor a global variable,
                    ' or when nothing was found or created; that object, if any, is released.
                    ReleaseCOM(SubVariable)
                End If
            End If
            If SEVariable Is Nothing Then
                ReturnVar = Nothing
            Else
                ReturnVar = SEVariable
            End If
        Catch ex As Exception
            ReleaseCOM(VarList)
            ' The guard skips SubVariable when it is the same object as SEDim or SEVariable, which
            ' are released on the next lines, so that object's reference count is not decremented
            ' twice.
            If SubVariable IsNot SEDim AndAlso SubVariable IsNot SEVariable Then ReleaseCOM(SubVariable)
            ReleaseCOM(SEDim)
            ReleaseCOM(SEVariable)
            ReturnVar = Nothing
        End Try
        ' The Variables collection is released on every path; the returned variable stays live for
        ' the caller.
        ReleaseCOM(SEVars)
        Return ReturnVar
    End Function

    ''' <summary>
    ''' Ignores Nothing and non-COM objects. For a COM object, ReleaseComObject decrements its
    ''' runtime-callable-wrapper count; once that count reaches zero, the object can no longer be
    ''' used from .NET.
    ''' </summary>
    Private Shared Sub ReleaseCOM(ByVal this As Object)
        If this IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
        End If
    End Sub
End Class
End Namespace

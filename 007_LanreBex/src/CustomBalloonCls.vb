' Wraps a Solid Edge draft sheet's layers and a dimension's tolerance info in cached objects.
' SE_Layers reads every layer of a sheet into wrappers of type T, each built by reflection from
' the layer and its 1-based position. It also records, for each language code, the first layer
' that carries it. Its other methods save and restore layer visibility, add or activate layers,
' and show one language across the sheet, its background and its drawing-view sheets. DraftLayer
' treats a two-letter name as a language layer, and MyDraftLayer also accepts two letters followed
' by an underscore.
Imports System.Runtime.InteropServices
Imports System.Windows.Threading
Imports VALRETIA
Imports System.Collections.ObjectModel
Imports VALRETIA.SolidEdge
Imports VALRETIA.SolidEdge.Basic



''' <summary>
''' The style name is read once in each constructor and kept as a string, so StyleName does not
''' follow later changes to the dimension's style.
''' </summary>
Friend Class SEDimTolInfoEx
    Inherits SEDimTolInfo

    Private _StyleName As String
    Public Sub New(ByVal SEDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, ByVal DoGetDisplayValue As Boolean)
        MyBase.New(SEDim, DoGetDisplayValue)
        _StyleName = SEDim.Style.Name
    End Sub
    Public Sub New(ByVal SEDim As SolidEdgeFrameworkSupport_VALRETIA.Dimension, ByVal DoGetDisplayValue As Boolean, ByVal ClassReadMode As SEDimTolInfo.ToleranceClassReadMode)
        MyBase.New(SEDim, DoGetDisplayValue, ClassReadMode)
        _StyleName = SEDim.Style.Name
    End Sub
    Public ReadOnly Property StyleName() As String
        Get
            Return _StyleName
        End Get
    End Property
End Class


''' <summary>
''' T needs a public constructor taking (Layer, Integer), because ReadLayers builds each wrapper
''' through Activator.CreateInstance with exactly those arguments.
''' </summary>
Friend Class SE_Layers(Of T As DraftLayer)      '{clsLayers}

    Private _DraftLayers As List(Of T)
    Private _ActiveLayerName As String
    Private _BackupLayers As List(Of T)
    Private _BackupActiveLayer As String = ""

    ' Create a collection of unique languages
    Private _UniqueLanguages As Dictionary(Of String, Integer)


    Public Sub New(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet)
        ReadLayers(DraftSheet)
    End Sub

    Friend ReadOnly Property ActiveLayer() As String
        Get
            Return _ActiveLayerName
        End Get
    End Property
    Friend ReadOnly Property DraftLayers() As List(Of T)
        Get
            Return _DraftLayers
        End Get
    End Property

    ''' <summary>
    ''' Stored indices are 1-based sheet positions, while _DraftLayers is 0-based, hence the minus
    ''' one; for layers "Default", "EN", "FR", EN is stored as 2 and maps to _DraftLayers(1).
    ''' </summary>
    Friend ReadOnly Property LanguageLayers() As List(Of T)
        Get

            Dim LangLayerCol As New List(Of T)
            For Each LanguageLayerIndx As Integer In _UniqueLanguages.Values
                LangLayerCol.Add(_DraftLayers.Item(LanguageLayerIndx - 1))
            Next


            Return LangLayerCol

        End Get
    End Property
    ''' <summary>
    ''' Gives the position in LanguageNames of the first visible language layer in sheet order, or
    ''' -1 if none is visible; for EN hidden and FR visible it returns 1. Visibility is the value
    ''' cached by ReadLayers, not the live state.
    ''' </summary>
    Friend ReadOnly Property ActiveLanguageNameIndex() As Integer
        Get

            For Each layer As DraftLayer In _DraftLayers

                If layer.IsLanguageLayer And layer.Visible Then
                    Return _UniqueLanguages.Keys.ToList.IndexOf(layer.Language)
                End If
            Next

            Return -1
        End Get
    End Property
    Friend ReadOnly Property LanguageNames() As List(Of String)
        Get

            Return _UniqueLanguages.Keys.ToList

        End Get
    End Property

    Friend ReadOnly Property LayersPushed() As Boolean
        Get
            Return Not String.IsNullOrEmpty(_BackupActiveLayer)
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds all cached state from the sheet, replacing the layer list and the language
    ''' dictionary.
    ''' </summary>
    Friend Sub ReadLayers(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet)
        Dim Layer As SolidEdgeFramework_VALRETIA.Layer
        Dim colLayers As SolidEdgeFramework_VALRETIA.Layers = DraftSheet.Layers

        _DraftLayers = New List(Of T)
        _UniqueLanguages = New Dictionary(Of String, Integer)

        _ActiveLayerName = colLayers.ActiveLayer.Name

        For i As Integer = 1 To colLayers.Count

            Layer = colLayers.Item(i)


            ' The loop counter i becomes the wrapper's Index and, for a new language, the value
            ' stored in _UniqueLanguages.
            Dim newLayer As T = Activator.CreateInstance(GetType(T), New Object() {Layer, i})
            _DraftLayers.Add(newLayer)

            'If Layer is language layer then add it to the Unique dictionary -- if not already in the dictionary.
            If newLayer.IsLanguageLayer AndAlso Not _UniqueLanguages.ContainsKey(newLayer.Language) Then
                ' Only the first layer per language is kept; with MyDraftLayer, "EN" and a later
                ' "en_Notes" both give EN, so index 2 from "EN" wins.
                _UniqueLanguages.Add(newLayer.Language, i)
            End If

        Next
    End Sub
    ''' <summary>
    ''' Copies the list but shares the wrapper objects; this holds up across a later ReadLayers
    ''' because each wrapper's Visible is fixed when it is created.
    ''' </summary>
    Friend Sub PushLayers()
        '{clsLayers.PushLayers}

        _BackupActiveLayer = _ActiveLayerName

        ' Backup layer states
        _BackupLayers = New List(Of T)
        For Each drLayer As T In _DraftLayers
            _BackupLayers.Add(drLayer)
        Next

    End Sub
    ''' <summary>
    ''' Does nothing unless PushLayers has run. It reactivates the saved active layer, then sets
    ''' each sheet layer's Show from the saved wrapper with the same name. Layers added since the
    ''' push keep their current state.
    ''' </summary>
    Public Sub PopLayers(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet)
        Dim LayerName As String = ""

        If _BackupActiveLayer = "" Then Exit Sub

        ' Restore layer states
        ActivateLayer(DraftSheet, _BackupActiveLayer)
        For i As Integer = 1 To DraftSheet.Layers.Count
            LayerName = DraftSheet.Layers.Item(i).Name

            For Each drLayer As T In _BackupLayers

                If LayerName = drLayer.Name Then
                    DraftSheet.Layers.Item(i).Show = drLayer.Visible
                    Exit For
                End If
            Next
        Next

        _BackupLayers.Clear()
        _BackupActiveLayer = ""

    End Sub

    ''' <summary>
    ''' The existence check uses the cached list with an exact name match. ActivateLayer queries the
    ''' live sheet, so it finds the new layer before ReadLayers refreshes the cache to include it.
    ''' </summary>
    Public Sub Add(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet, ByVal LayerName As String)

        If LayerNameExists(LayerName) Then Exit Sub

        DraftSheet.Layers.Add(LayerName)
        ActivateLayer(DraftSheet, LayerName)

        ReadLayers(DraftSheet)

    End Sub
    ''' <summary>
    ''' Matches names ignoring case, unlike ActivateLayer and LayerNameExists, which compare names
    ''' exactly. Returns the first match or Nothing.
    ''' </summary>
    Friend Function LookupByName(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet,
                                 ByVal LayerName As String) As SolidEdgeFramework_VALRETIA.Layer
        Dim theLayer = (From l In DraftSheet.Layers.OfType(Of SolidEdgeFramework_VALRETIA.Layer)()
                  Let lName As String = l.Name.ToLower()
                  Where lName = LayerName.ToLower()
                  Select l).FirstOrDefault()


        If theLayer IsNot Nothing Then
            Return theLayer
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True without touching the sheet when the cached active name already matches, so it
    ''' relies on _ActiveLayerName being kept current. A successful activation also makes the layer
    ''' visible.
    ''' </summary>
    Friend Function ActivateLayer(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet,
                                  ByVal LayerName As String) As Boolean
        '{clsLayers.ActivateLayer}

        If _ActiveLayerName = LayerName Then Return True

        Dim theLayer = (From l In DraftSheet.Layers.OfType(Of SolidEdgeFramework_VALRETIA.Layer)()
                  Where l.Name = LayerName
                  Select l).FirstOrDefault()

        If theLayer IsNot Nothing Then
            theLayer.Activate()
            theLayer.Show = True
            _ActiveLayerName = LayerName
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Applies the same language choice to the sheet, its background, the sheet again and each
    ''' drawing view's sheet. Any exception from the background pass is swallowed so the remaining
    ''' passes still run.
    ''' </summary>
    Friend Sub ShowLanguage(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet,
                            ByVal LayerLanguage As String)
        ' Needed to find connections
        ShowLangLayerForSheet(DraftSheet, LayerLanguage)


        Try
            ShowLangLayerForSheet(DraftSheet.Background, LayerLanguage)
        Catch ex As Exception

        End Try

        ' Needed to make concept like titleblocks and "drawing frames" coming from Solid Edge appear
        ShowLangLayerForSheet(DraftSheet, LayerLanguage)

        Dim dv As SolidEdgeDraft_VALRETIA.DrawingView
        For Each dv In DraftSheet.DrawingViews
            ShowLangLayerForSheet(dv.Sheet, LayerLanguage)
        Next

    End Sub

    ''' <summary>
    ''' For each cached language layer, finds the layer of the same name on the target sheet, shows
    ''' it in context if its language equals LayerLanguage exactly and hides it otherwise. Cached
    ''' codes are upper case, so a lower-case argument hides every language layer. Non-language
    ''' layers and names missing from the target sheet are left alone.
    ''' </summary>
    Private Sub ShowLangLayerForSheet(ByVal DraftSheet As SolidEdgeDraft_VALRETIA.Sheet,
                                      ByVal LayerLanguage As String)
        If DraftLayers Is Nothing Then Exit Sub

        Dim layers = (From l In DraftSheet.Layers.OfType(Of SolidEdgeFramework_VALRETIA.Layer)())
        For Each drLayer As T In _DraftLayers
            If drLayer.IsLanguageLayer Then
                Dim layerName = drLayer.Name
                Dim slayer = (layers.FirstOrDefault(Function(l) l.Name = layerName))
                If slayer IsNot Nothing Then
                    If drLayer.Language = LayerLanguage Then
                        slayer.ShowInContext(DraftSheet)
                    Else
                        slayer.HideInContext(DraftSheet)
                    End If
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' The comparison is case-sensitive against the cached wrappers, not the live sheet.
    ''' </summary>
    Friend Function LayerNameExists(ByVal LayerName As String) As Boolean
        Dim theLayer = (From l In _DraftLayers
                  Where l.Name = LayerName
                  Select l).FirstOrDefault()

        Return theLayer IsNot Nothing
    End Function
End Class


''' <summary>
''' A snapshot of one layer: name, language code, position and visibility are all fixed when it is
''' constructed.
''' </summary>
Friend Class DraftLayer

    Private _Visible As Boolean
    Private _Name As String
    Private _Lang As String
    Private _Index As Integer

    Private Sub New()
        'Do not let blank constructor.
    End Sub
    Public Sub New(ByVal theLayer As SolidEdgeFramework_VALRETIA.Layer, ByVal Index As Integer)
        _Name = theLayer.Name
        ' GetLanguageFromName is Overridable and is called from this constructor, so a derived
        ' class's override runs here before that class's own constructor body.
        _Lang = GetLanguageFromName(_Name)
        _Index = Index

        _Visible = theLayer.Show
    End Sub

    Public ReadOnly Property Visible() As Boolean
        Get
            Return _Visible
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    Public ReadOnly Property Language() As String
        Get
            Return _Lang
        End Get
    End Property
    Public ReadOnly Property IsLanguageLayer() As Boolean
        Get
            Return IsLanguageLayerName(_Name)
        End Get
    End Property


    ''' <summary>
    ''' "EN" gives True; "E1" and "ENG" give False. Char.IsLetter accepts any Unicode letter, not
    ''' only A to Z.
    ''' </summary>
    Public Overridable Function IsLanguageLayerName(ByVal Name As String) As Boolean
        '{clsLayers.clsLayer.IsLanguageLayerName}

        '=========================================================
        ' A layer will be considered a Language layer if both of the following are True:
        '   1. The layer name is exactly 2 characters long
        '   2. Both characters are alpha
        '=========================================================

        If (Name.Length = 2) Then
            Dim chars() As Char = Name.ToCharArray
            If Char.IsLetter(chars(0)) And Char.IsLetter(chars(1)) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' "fr" gives "FR"; any name that is not a language layer gives an empty string.
    ''' </summary>
    Public Overridable Function GetLanguageFromName(ByVal Name As String) As String
        '{clsLayers.clsLayer.GetLanguageFromName}
        If IsLanguageLayerName(Name) Then
            Return Name.ToUpper
        Else
            Return ""
        End If
    End Function

End Class

Friend Class MyDraftLayer
    Inherits DraftLayer

    Public Sub New(ByVal theLayer As SolidEdgeFramework_VALRETIA.Layer, ByVal Index As Integer)
        MyBase.New(theLayer, Index)
    End Sub
    ''' <summary>
    ''' "DE_Notes" is accepted because the third character is an underscore and "DE" passes the base
    ''' check; "DEX" is rejected; names of two characters or fewer fall back to the base rule.
    ''' </summary>
    Public Overloads Overrides Function IsLanguageLayerName(ByVal Name As String) As Boolean
        '{clsLayers.clsLayer.IsLanguageLayerName}

        If (Name.Length > 2) Then

            Return (Name.Chars(2) = "_"c) AndAlso MyBase.IsLanguageLayerName(Name.Substring(0, 2))
        Else
            Return MyBase.IsLanguageLayerName(Name)
        End If

    End Function
    ''' <summary>
    ''' "de_Title" gives "DE". For other names the base method runs, and because it calls this
    ''' class's IsLanguageLayerName it returns an empty string.
    ''' </summary>
    Public Overloads Overrides Function GetLanguageFromName(ByVal Name As String) As String

        '{clsLayers.clsLayer.GetLanguageFromName}
        If IsLanguageLayerName(Name) Then
            Return Name.Substring(0, 2).ToUpper
        Else
            Return MyBase.GetLanguageFromName(Name)
        End If
    End Function

End Class

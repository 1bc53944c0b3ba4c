' Models one surface texture symbol, filled either from a drawing symbol object by ReadValues or
' from text by GetSymbolFromString. ReadValues copies attributes, detects placeholder symbols and
' normalizes the roughness into SamplingLength. GetSymbolFromString parses a "(n)..." text with
' regex helpers. GetSymbolsForPlaceholders strips a placeholder key and runs GetSymbolFromString
' for each entry of a list. Key concatenates the fields of a valid symbol and backs ToString; only
' ReadValues marks a symbol valid, so only read symbols have a Key or compare equal.
Imports System.Text.RegularExpressions

Public Class SurfFinishSymb
    Implements IComparable
    ''' <summary>
    ''' Set True only at the end of a ReadValues call that threw no exception. It gates both Key and
    ''' the = operator.
    ''' </summary>
    Private _ValidSymbol As Boolean = False
    Private _isPlaceholder As Boolean = False
    Private _PlaceholderKey As String
    Private _SurfaceFinishSymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants = CType(1, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)


    Private _SurfaceLaySymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants = CType(1, SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants)
    Private _IsCompact As Boolean
    ''' <summary>
    ''' Placeholder detection in ReadValues and the ordering in CompareTo both run only when this is
    ''' 4.
    ''' </summary>
    Private _ISOVersion As Integer = 4

    ' Texture values
    Private _RoughnessMeasureType As String
    ''' <summary>
    ''' Numeric roughness parsed by GetRoughnessFromString, 0 when no value was recognized.
    ''' CompareTo orders symbols of the same measure type by it.
    ''' </summary>
    Private _RoughnessValue As Double
    ''' <summary>
    ''' These strings start as "" so Key and the equality checks work without Nothing tests.
    ''' ReadValues keeps the current value when the source property is Nothing.
    ''' </summary>
    Private _SamplingLength As String = ""
    Private _RoughnessWidthCutOff As String = ""
    Private _ProductionMethod As String = ""
    Private _MaximumRoughnessValue As String = ""
    Private _MinimumRoughnessValue As String = ""
    Private _MachiningAllowance As String = ""

    Public Property PlaceholderKey As String
        Get
            Return _PlaceholderKey
        End Get
        Set(value As String)
            _PlaceholderKey = value
        End Set
    End Property

    Public Property SurfaceFinishSymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants
        Get
            Return _SurfaceFinishSymbol
        End Get
        Set(value As SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)
            _SurfaceFinishSymbol = value
        End Set
    End Property

    Public Property SurfaceLaySymbol As SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants
        Get
            Return _SurfaceLaySymbol
        End Get
        Set(value As SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants)
            _SurfaceLaySymbol = value
        End Set
    End Property

    Public Property IsCompact As Boolean
        Get
            Return _IsCompact
        End Get
        Set(value As Boolean)
            _IsCompact = value
        End Set
    End Property


    Public Property ISOVersion As Integer
        Get
            Return _ISOVersion
        End Get
        Set(value As Integer)
            _ISOVersion = value
        End Set
    End Property

    Public Property RoughnessMeasureType As String
        Get
            Return _RoughnessMeasureType
        End Get
        Set(value As String)
            _RoughnessMeasureType = value
        End Set
    End Property

    Public Property RoughnessValue As Double
        Get
            Return _RoughnessValue
        End Get
        Set(value As Double)
            _RoughnessValue = value
        End Set
    End Property

    Public Property SamplingLength As String
        Get
            Return _SamplingLength
        End Get
        Set(value As String)
            _SamplingLength = value
        End Set
    End Property

    Public Property RoughnessWidthCutOff As String
        Get
            Return _RoughnessWidthCutOff
        End Get
        Set(value As String)
            _RoughnessWidthCutOff = value
        End Set
    End Property

    Public Property ProductionMethod As String
        Get
            Return _ProductionMethod
        End Get
        Set(value As String)
            _ProductionMethod = value
        End Set
    End Property

    Public Property MaximumRoughnessValue As String
        Get
            Return _MaximumRoughnessValue
        End Get
        Set(value As String)
            _MaximumRoughnessValue = value
        End Set
    End Property

    Public Property MinimumRoughnessValue As String
        Get
            Return _MinimumRoughnessValue
        End Get
        Set(value As String)
            _MinimumRoughnessValue = value
        End Set
    End Property

    Public Property MachiningAllowance As String
        Get
            Return _MachiningAllowance
        End Get
        Set(value As String)
            _MachiningAllowance = value
        End Set
    End Property

    Public ReadOnly Property Key As String
        Get
            If _ValidSymbol Then
                ' Fields are joined without separators, e.g. symbol type 3, lay type 1, empty
                ' production, limits, allowance and cut-off, and sampling "Ra 0,8" give "31Ra
                ' 0,8".
                Return CInt(SurfaceFinishSymbol).ToString + _ProductionMethod + _MaximumRoughnessValue + _MinimumRoughnessValue + _MachiningAllowance +
                    CInt(_SurfaceLaySymbol).ToString + _RoughnessWidthCutOff + _SamplingLength

            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property IsPlaceholder As Boolean
        Get
            Return _isPlaceholder
        End Get
    End Property

    Public Shared Operator =(ByVal val1 As SurfFinishSymb, ByVal Val2 As SurfFinishSymb)
        ' Compares the same fields that make up Key. Measure type, numeric value, compactness and
        ' placeholder state are ignored, and a symbol that is not valid is not even equal to
        ' itself.
        If val1._ValidSymbol And Val2._ValidSymbol Then
            If val1._SurfaceFinishSymbol = Val2._SurfaceFinishSymbol And
                val1._ProductionMethod = Val2._ProductionMethod And
                val1._SamplingLength = Val2._SamplingLength And
                val1._RoughnessWidthCutOff = Val2._RoughnessWidthCutOff And
                val1._SurfaceLaySymbol = Val2._SurfaceLaySymbol And
                val1._MachiningAllowance = Val2._MachiningAllowance And
                val1._MaximumRoughnessValue = Val2._MaximumRoughnessValue And
                val1._MinimumRoughnessValue = Val2._MinimumRoughnessValue Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Operator

    Public Shared Operator <>(ByVal val1 As SurfFinishSymb, ByVal Val2 As SurfFinishSymb)
        ' Follows from =, so any pair involving a symbol that is not valid is unequal.
        Return Not val1 = Val2
    End Operator

    Public Shared Operator >(ByVal val1 As SurfFinishSymb, ByVal Val2 As SurfFinishSymb)
        Throw New NotImplementedException
    End Operator

    Public Shared Operator <(ByVal val1 As SurfFinishSymb, ByVal Val2 As SurfFinishSymb)
        Throw New NotImplementedException
    End Operator

    Public Overrides Function ToString() As String
        Return Key
    End Function

    ''' <summary>
    ''' The whole read runs inside Try. Any exception marks the symbol invalid, while fields
    ''' assigned before the failure keep their new values.
    ''' </summary>
    Public Sub ReadValues(SESymbol As SolidEdgeFrameworkSupport_VALRETIA.SurfaceFinishSymbol)
        Dim ReqChar As String = ""

        With SESymbol
            Try
                ' Surface texture symbol type
                _SurfaceFinishSymbol = .SurfaceFinishSymbol

                ' Surface lay symbol type
                _SurfaceLaySymbol = .SurfaceLaySymbol


                If .SamplingLength IsNot Nothing Then
                    _SamplingLength = .SamplingLength
                End If
                If .RoughnessWidthCutOff IsNot Nothing Then
                    _RoughnessWidthCutOff = .RoughnessWidthCutOff
                End If
                If .ProductionMethod IsNot Nothing Then
                    _ProductionMethod = .ProductionMethod
                End If
                If .MaximumRoughnessValue IsNot Nothing Then
                    _MaximumRoughnessValue = .MaximumRoughnessValue
                End If
                If .MinimumRoughnessValue IsNot Nothing Then
                    _MinimumRoughnessValue = .MinimumRoughnessValue
                End If
                If .Requirements IsNot Nothing Then
                    ReqChar = .Requirements
                End If

                ' Placeholder state is cleared before detection, so re-reading a symbol does not
                ' keep an earlier result.
                _PlaceholderKey = ""
                _isPlaceholder = False

                If _ISOVersion = 4 Then
                    ' For symbol types 1 and 2, a symbol with every text field empty counts as a
                    ' placeholder without a key.
                    If _SurfaceFinishSymbol = CType(1, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants) _
                        Or _SurfaceFinishSymbol = CType(2, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants) Then
                        ' Check for placeholder
                        If _SamplingLength = String.Empty And _RoughnessWidthCutOff = String.Empty _
                            And _ProductionMethod = String.Empty And _MaximumRoughnessValue = String.Empty _
                            And _MinimumRoughnessValue = String.Empty Then
                            _isPlaceholder = True
                        End If
                    ElseIf _SurfaceFinishSymbol = CType(4, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants) Then
                        ' 4
                        If _ProductionMethod = String.Empty And _MaximumRoughnessValue = String.Empty _
                            And _MinimumRoughnessValue = String.Empty Then
                            ' Check for placeholder (lowercase character)
                            If ReqChar.Trim.Length = 1 Then
                                ' Only a single trimmed requirements character is considered. A
                                ' lowercase letter such as "b" becomes the key and marks a
                                ' placeholder, while "B" or "5" set the key to "?" and leave
                                ' IsPlaceholder false.
                                Dim CharKey As Char = .Requirements.Trim.Substring(0, 1)
                                If Char.IsLower(CharKey) And Char.IsLetter(CharKey) Then
                                    _PlaceholderKey = CharKey.ToString
                                    _isPlaceholder = True
                                Else
                                    _PlaceholderKey = "?"
                                End If
                            End If
                        End If

                    End If
                End If

                ' Machining allowance
                If .MachiningAllowance IsNot Nothing Then
                    _MachiningAllowance = .MachiningAllowance
                End If

                ' Symbol size compressed
                IsCompact = .CompressSymbolSize

                ' Sampling length and roughness width cut-off
                If _RoughnessWidthCutOff <> "" And _SamplingLength = "" Then
                    _SamplingLength = _RoughnessWidthCutOff
                    _RoughnessWidthCutOff = ""
                End If

                Dim ValString As String = ""
                ' Normalizes the roughness text, e.g. "Ra3,2" gives measure "Ra", value 3.2 and
                ' SamplingLength "Ra 3,2". With no match, the sampling text is unchanged,
                ' RoughnessValue becomes 0 and RoughnessMeasureType receives the whole sampling
                ' text.
                If GetRoughnessFromString(_SamplingLength, _RoughnessMeasureType, ValString, _RoughnessValue) Then _SamplingLength = _RoughnessMeasureType + " " + ValString


                _ValidSymbol = True
            Catch ex As Exception
                _ValidSymbol = False
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Resets most fields first. SamplingLength and the symbol type are set on every path below,
    ''' while IsCompact, the placeholder fields and the valid flag are left as they were.
    ''' </summary>
    Public Sub GetSymbolFromString(SymbolText As String)
        ' Parses the SE Surface Texture Symbol text and returns the values

        Dim RoughnessName As String = ""
        Dim RoughnessValueString As String = ""
        Dim RoughnessValue As Double
        Dim SymbolClassID As Integer
        Dim SymbolArray As String()

        _MaximumRoughnessValue = ""
        _MinimumRoughnessValue = ""
        _MachiningAllowance = ""
        _MachiningAllowance = ""
        _RoughnessWidthCutOff = ""
        _ProductionMethod = ""
        _SurfaceLaySymbol = CType(1, SolidEdgeConstants_VALRETIA.DimSurfTextureLaySymTypeConstants)
        _RoughnessMeasureType = ""
        _RoughnessValue = 0

        ' RoughnessValueString first receives the text after the "(n)" prefix. It is later
        ' overwritten by GetRoughnessFromString with the numeric part.
        SymbolClassID = GetSymbolIdFromString(SymbolText, RoughnessValueString)

        If SymbolClassID > 0 Then
            ' An id such as 12 or 111 also passes the id regex but matches no case here, leaving
            ' the previous symbol type.
            Select Case SymbolClassID
                Case 1
                    ' Material removal by machining
                    _SurfaceFinishSymbol = CType(3, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)
                Case 2
                    ' Material removal prohibited
                    _SurfaceFinishSymbol = CType(4, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)
                Case 3
                    ' Material removal allowed
                    _SurfaceFinishSymbol = CType(5, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)
            End Select

            ' e.g. "(2)Ra 0,8;turned/ground" yields symbol type 4, measure "Ra", value 0.8,
            ' SamplingLength "Ra  0,8" with two spaces, and production method "turned", a carriage
            ' return and "ground".
            SymbolArray = RoughnessValueString.Split(";")
            ' Split always returns at least one element, so the roughness section is always
            ' processed. A second "/" part is appended on a new line.
            If SymbolArray.Count > 0 Then
                ' Roughness section
                Dim Roughness As String() = SymbolArray(0).Split("/")
                If Roughness.Length > 0 Then
                    If GetRoughnessFromString(Roughness(0), RoughnessName, RoughnessValueString, RoughnessValue) Then
                        _RoughnessMeasureType = RoughnessName
                        _RoughnessValue = RoughnessValue
                        _SamplingLength = RoughnessName & "  " & RoughnessValueString
                    Else
                        _SamplingLength = Roughness(0)
                    End If
                End If
                If Roughness.Length > 1 Then
                    _SamplingLength &= vbCr & Roughness(1)
                End If
            End If

            If SymbolArray.Count > 1 Then
                ' Production method section
                _ProductionMethod = SymbolArray(1).Replace("/", vbCr)
            End If

        Else
            ' The whole text is compared case-insensitively, and this case clears the roughness
            ' text.
            If SymbolText.ToLower = "previous production state" Then
                _SamplingLength = ""
                _ProductionMethod = ""
                _SurfaceFinishSymbol = CType(3, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)

            Else
                _SurfaceFinishSymbol = CType(5, SolidEdgeConstants_VALRETIA.DimSurfTextureSymTypeConstants)

                ' Without a "(n)" prefix the text is split on spaces: the first token is the
                ' roughness and the second the production method, and later tokens are ignored.
                ' e.g. "Ra3,2 milled" gives "Ra  3,2" and "milled".
                SymbolArray = SymbolText.Split(" ")
                If GetRoughnessFromString(SymbolArray(0), RoughnessName, RoughnessValueString, RoughnessValue) Then
                    _RoughnessMeasureType = RoughnessName
                    _RoughnessValue = RoughnessValue
                    _SamplingLength = RoughnessName & "  " & RoughnessValueString
                Else
                    _SamplingLength = SymbolArray(0)
                End If

                If SymbolArray.Length > 1 Then
                    ' Production method section
                    _ProductionMethod = SymbolArray(1).Replace("/", vbCr)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A Nothing list returns Nothing rather than an empty list. Blank entries are skipped, and the
    ''' remaining ones keep their input order.
    ''' </summary>
    Public Shared Function GetSymbolsForPlaceholders(PlaceholderTexts As List(Of String)) As List(Of SurfFinishSymb)
        Dim RetList As New List(Of SurfFinishSymb)

        If PlaceholderTexts Is Nothing Then Return Nothing

        For Each AText As String In PlaceholderTexts
            AText = AText.Trim
            If Not String.IsNullOrEmpty(AText) Then
                Dim NewSymbol As New SurfFinishSymb
                Dim TextRest As String = ""
                ' The "(x)" prefix is removed before parsing, e.g. "(a)(1)Ra 0,8" gives key "a"
                ' and parses "(1)Ra 0,8". Only the key is set here, not IsPlaceholder or the valid
                ' flag.
                Dim NewSymKey As String = NewSymbol.GetSymbolPlaceholderFromString(AText, TextRest)
                NewSymbol.GetSymbolFromString(TextRest)
                NewSymbol.PlaceholderKey = NewSymKey

                RetList.Add(NewSymbol)
            End If
        Next

        Return RetList
    End Function

    ''' <summary>
    ''' Ra sorts before Rz, which sorts before every other measure type; within Ra or Rz the numeric
    ''' value decides. Other types, including "Rzmax", "Ramax" and "N", compare by SamplingLength
    ''' text. Both symbols need a non-Nothing RoughnessMeasureType, which both parsing methods set.
    ''' e.g. Ra 0.8 against Ra 1.6 gives -1, and Rz 4 against Ra 100 gives 1.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements System.IComparable.CompareTo
        ' For speedup comparison operator overloading should be used
        ' the implementation in CompareTo has to be the same as for < > overloads

        If TypeOf obj Is SurfFinishSymb Then
            If _ISOVersion = 4 Then
                Dim Other As SurfFinishSymb
                Other = CType(obj, SurfFinishSymb)
                ' Less has to return -1
                ' Greater has to return 1
                ' Equal has to return 0

                If Me.RoughnessMeasureType.Equals("Ra") Then
                    If Other.RoughnessMeasureType.Equals("Ra") Then
                        If Me.RoughnessValue > Other.RoughnessValue Then
                            Return 1
                        ElseIf Me.RoughnessValue < Other.RoughnessValue Then
                            Return -1
                        Else
                            Return 0
                        End If
                    Else
                        Return -1
                    End If

                ElseIf Me.RoughnessMeasureType.Equals("Rz") Then
                    If Other.RoughnessMeasureType.Equals("Ra") Then
                        Return 1
                    ElseIf Other.RoughnessMeasureType.Equals("Rz") Then
                        If Me.RoughnessValue > Other.RoughnessValue Then
                            Return 1
                        ElseIf Me.RoughnessValue < Other.RoughnessValue Then
                            Return -1
                        Else
                            Return 0
                        End If
                    Else
                        Return -1
                    End If

                Else
                    If Other.RoughnessMeasureType.Equals("Ra") Or Other.RoughnessMeasureType.Equals("Rz") Then
                        Return 1
                    Else
                        Return String.Compare(Me.SamplingLength, Other.SamplingLength)
                    End If
                End If
            End If

            ' Should not occur
            Throw New NotImplementedException

        Else
            Throw New InvalidCastException("Object has wrong type, SurfFinishSymb expected")
        End If
    End Function

    ''' <summary>Gets the symbol text part of a table placeholder</summary>
    ''' <param name="InpString">Placeholder symbol text</param>
    ''' <param name="OutRemaining">Return string with part of input string not related to the placeholder part</param>
    ''' <returns>Empty string if input string is not a placeholder symbol text. Placeholder key if placeholder symbol text found</returns>
    ''' <remarks></remarks>
    Private Function GetSymbolPlaceholderFromString(InpString As String, ByRef OutRemaining As String) As String
        ' Matches parentheses holding at most one lowercase letter or a space. "(b)..." returns
        ' "b", while "()" and "( )" return "" but still strip the prefix.
        Dim regexPattern As String = "^\(([a-z ]?)\)"
        Dim m As Match = Regex.Match(InpString, regexPattern)

        If m.Success Then
            OutRemaining = InpString.Substring(m.Groups(0).Length)
            Return m.Groups(1).Value.Trim

        Else
            OutRemaining = InpString
            Return ""
        End If
    End Function
    Private Function GetRoughnessFromString(RString As String, ByRef RName As String, ByRef RValueString As String, ByRef RValue As Double) As Boolean
        ' The optional "max" is appended to the name, e.g. "Rzmax 6,3" gives name "Rzmax", value
        ' text "6,3" and 6.3. A comma is turned into a dot and parsed with the invariant culture,
        ' so "0,8" and "0.8" both give 0.8.
        Dim regexPattern As String = "^(Ra|Rz|N)(max)?(\s*[0-9]+[,.]?[0-9]*)" ' regex pattern to get roughness and value
        Dim m As Match = Regex.Match(RString, regexPattern)

        If m.Success Then
            RName = m.Groups(1).Value + m.Groups(2).Value
            RValueString = m.Groups(3).Value.Trim

            Dim provider As System.Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Dim valstring = m.Groups(3).Value.Replace(",", ".")
            Dim RV As Double

            If Double.TryParse(valstring, Globalization.NumberStyles.Number, provider, RV) Then
                RValue = RV
                Return True
            Else
                RValue = 0
                Return False
            End If
        Else
            RValue = 0
            RValueString = ""
            ' On no match the whole input becomes the name, which ReadValues then stores as the
            ' measure type.
            RName = RString
            Return False
        End If
    End Function
    ''' <summary>
    ''' Reads a leading "(digits)" made only of 1, 2 and 3, returns it as a number and strips it
    ''' from the text. Without the prefix it returns -1 and the text unchanged.
    ''' </summary>
    Private Function GetSymbolIdFromString(InpString As String, ByRef OutRemaining As String) As Integer
        ' "(1)15 Ra 0,4/Ra 0,1; ;"
        Dim regexPattern As String = "^\(([123]+)\)"
        Dim m As Match = Regex.Match(InpString, regexPattern)

        If m.Success Then
            OutRemaining = InpString.Substring(m.Groups(0).Length)
            Return CInt(m.Groups(1).Value)
        Else
            OutRemaining = InpString
            Return -1
        End If
    End Function

End Class

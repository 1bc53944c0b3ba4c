' Backs a WPF dialog for tolerance-table settings: it keeps its own preferences object, made from
' the one passed in, and exposes each setting as a bindable ...WPF property. Nearly every setter
' writes straight into that preferences object and then raises a change notice through the
' inherited OnPropertyChanged. The constructor stores the preferences before calling Init, because
' Init reads the language flags from them. Init then fills each pick list for the combo boxes, but
' only lists that are still empty. Choosing a second language goes from SecondLanguageWPF to
' UpdateSecondLanguage, which loads that language's text resource and refills the translated
' column headers.
Imports VALRETIA
Imports VALRETIA_SolidEdge
Imports SolidEdgeFramework
Imports SolidEdgeConstants
Imports SolidEdgeFrameworkSupport

Imports VALRETIA.Framework.FileSystem
Imports VALRETIA.Framework.Math

Imports System.IO
Imports System.Linq
Imports System.Linq.Expressions
Imports System.ComponentModel

''' <summary>
''' Every public property here is marked Browsable(False), so a property grid shows none of them;
''' they are meant to be reached only through data binding by name.
''' </summary>
Friend Class TolTableProperties
        Inherits BaseModel

#Region "Private Konstanten"
        Private Const ATTR_LIST_NAME As String = "PBUSETools"
        Private Const ATTR_NAME_TOL_TAB As String = "TolTableAttr"

#End Region


#Region "Private Variables"

        ''' <summary>
        ''' The preferences object that all ...WPF properties read and write; it is set once in the
        ''' constructor and has no setter.
        ''' </summary>
        Private _TablePreferences As TolTablePreferences
        ''' <summary>
        ''' Text resource for the chosen second language, used to translate the column headers; it
        ''' is Nothing when no second language is set, when multi-language mode is on, or when
        ''' loading the file failed.
        ''' </summary>
        Private _SecondLangNls As VALRETIA.Framework.Text.NLS
#End Region


        Public ReadOnly Property TablePreferences() As TolTablePreferences
            Get
                Return _TablePreferences
            End Get
        End Property

#Region "Constructor"

        Public Sub New(ByVal TablePrefs As TolTablePreferences)

            ' Init must run after this assignment, since it reads DoMultiLanguage, PrimaryLanguage
            ' and SecondLanguageRow from TablePreferences and may reset SecondLanguageRow.
            _TablePreferences = TablePrefs.ShallowCopy()
            Init()
        End Sub
#End Region


#Region "get/set Properties"

    ''' <summary>
    ''' The image properties return WPF resource paths of the form /Assembly;Component/path, so the
    ''' bound image controls load icons built into that assembly rather than files on disk.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ImagePositionTopLeft() As String
        Get
            Return "/ClsTab_110;Component/Images/Links oben.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImagePositionTopRight() As String
        Get
            Return "/ClsTab_110;Component/Images/Rechts oben.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImagePositionBottomLeft() As String
        Get
            Return "/ClsTab_110;Component/Images/Links unten.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImagePositionBottomRight() As String
        Get
            Return "/ClsTab_110;Component/Images/Rechts unten.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImageFilterAll() As String
        Get
            Return "/ClsTab_110;Component/Images/Optionen_Alles_32.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImageFilterFit() As String
        Get
            Return "/ClsTab_110;Component/Images/Optionen_h7_32.ico"
        End Get
    End Property

    <Browsable(False)>
    Public ReadOnly Property ImageFilterTol() As String
        Get
            Return "/ClsTab_110;Component/Images/Optionen_+-_32.ico"
        End Get
    End Property


#Region "Listen get/set"

    ''' <summary>
    ''' Starts with five header texts, one per default ColumnCount; UpdateSecondLanguage clears this
    ''' list and refills it from the second-language file, or leaves it empty when no second
    ''' language applies.
    ''' </summary>
    Private _TextHeadersSecLang As List(Of String) = New List(Of String) From {"  Passmaß   ", " Abmaß ", " Höchstmaß ", " Mindestmaß ", " Grenzmaß "}
    <Browsable(False)>
    Public Property TextHeadersSecLang() As List(Of String)
        Get
            Return _TextHeadersSecLang
        End Get
        Set(ByVal value As List(Of String))
            _TextHeadersSecLang = value
        End Set
    End Property


    ''' <summary>
    ''' Filled by Init; index 0 is always a blank entry meaning no second language, and
    ''' SecondLanguageWPF and LangTipWPF read the entries from index 1 onward.
    ''' </summary>
    Private _LangList As List(Of String) = New List(Of String)
    <DisplayName("LangList")>
    <Browsable(False)>
    Public Property LangList() As List(Of String)
        Get
            Return _LangList
        End Get
        Set(ByVal value As List(Of String))
            _LangList = value
        End Set
    End Property


    ''' <summary>
    ''' Key is the number of decimal places and value is a sample number shown in the list, so key 3
    ''' shows "1.123".
    ''' </summary>
    Private _Decimals As List(Of KeyValuePair(Of Integer, String)) = New List(Of KeyValuePair(Of Integer, String))
    <Browsable(False)>
    Public Property Decimals() As List(Of KeyValuePair(Of Integer, String))
        Get
            Return _Decimals
        End Get
        Set(ByVal value As List(Of KeyValuePair(Of Integer, String)))
            _Decimals = value
        End Set
    End Property


    ''' <summary>
    ''' Display label paired with a width in metres: "0.35 mm" maps to 0.00035 because 0.35 mm /
    ''' 1000 = 0.00035 m.
    ''' </summary>
    Private _LineWidthList As List(Of KeyValuePair(Of String, Double)) = New List(Of KeyValuePair(Of String, Double))
    <Browsable(False)>
    <DisplayName("LineWidthList")>
    Public Property LineWidthList() As List(Of KeyValuePair(Of String, Double))
        Get
            Return _LineWidthList
        End Get
        Set(ByVal value As List(Of KeyValuePair(Of String, Double)))
            _LineWidthList = value
        End Set
    End Property


    Private _FontList As List(Of String) = New List(Of String)
    <DisplayName("FontList")>
    <Browsable(False)>
    Public Property FontList() As List(Of String)
        Get
            Return _FontList
        End Get
        Set(ByVal value As List(Of String))
            _FontList = value
        End Set
    End Property

    ''' <summary>
    ''' Maps each horizontal alignment value to its localized label; filled by Init only when a text
    ''' resource is available.
    ''' </summary>
    Private _AlignmentList As List(Of KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)) = New List(Of KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String))
    <Browsable(False)>
    Public Property AlignmentList() As List(Of KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String))
        Get
            Return _AlignmentList
        End Get
        Set(ByVal value As List(Of KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)))
            _AlignmentList = value
        End Set
    End Property

    ''' <summary>
    ''' Maps each table layout value to its localized label from the FormMain.ToolBarDD1 to DD5
    ''' texts.
    ''' </summary>
    Private _TableColumnsList As List(Of KeyValuePair(Of TolTablePreferences.TableForm, String)) = New List(Of KeyValuePair(Of TolTablePreferences.TableForm, String))
    <Browsable(False)>
    Public Property TableColumnsList() As List(Of KeyValuePair(Of TolTablePreferences.TableForm, String))
        Get
            Return _TableColumnsList
        End Get
        Set(ByVal value As List(Of KeyValuePair(Of TolTablePreferences.TableForm, String)))
            _TableColumnsList = value
        End Set
    End Property

    ''' <summary>
    ''' Rows of preview values shown as strings with comma decimals; Init adds seven rows of four
    ''' entries each.
    ''' </summary>
    Private _SampleDataArray As List(Of List(Of String)) = New List(Of List(Of String))
    <Browsable(False)>
    Public Property SampleDataArray() As List(Of List(Of String))
        Get
            Return _SampleDataArray
        End Get
        Set(ByVal value As List(Of List(Of String)))
            _SampleDataArray = value
        End Set
    End Property
#End Region
#End Region

    ''' <summary>
    ''' Fills the languages, then each pick list. Each list block is guarded by Count &lt;= 0, so
    ''' calling Init again leaves existing entries in place. LangList has no such guard and gets new
    ''' entries on each call.
    ''' </summary>
    Public Sub Init()
        'Sprachen einlesen
        Dim nls As VALRETIA.Framework.Text.NLS = VALRETIAToolInfo.GetNLS()
        Dim errnum As Integer

        ' Any exception from finding the language files is caught and dropped, so the pick lists
        ' below are still built when the language folder cannot be read.
        Try

            ' The blank first entry lets the user pick no second language and keeps the real
            ' languages at index 1 and up.
            LangList.Add(String.Empty)
            ' In multi-language mode, the list gets only one localized entry rather than one entry
            ' per file, and SecondLanguageWPF maps any choice to "all".
            If TablePreferences.DoMultiLanguage Then
                LangList.Add(nls.GetNLString("FormMainTab3.SecondLanguageTranslate", errnum))
            Else
                Dim languagesource = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
                Dim dirinfo As DirectoryInfo = New DirectoryInfo(languagesource)
                Dim filepattern As String = "ClsTab_lan_"
                ' Only files directly in the language folder whose names start with ClsTab_lan_
                ' and end in .txt are used.
                Dim foundfiles() As FileInfo = dirinfo.GetFiles(filepattern & "*.txt", SearchOption.TopDirectoryOnly)
                Dim lang As String
                Dim bSecondLanguageFound As Boolean = False

                For Each fi As FileInfo In foundfiles
                    ' Skips the primary language's own file. The match is a case-insensitive
                    ' substring, so with PrimaryLanguage "de" the file ClsTab_lan_de.txt is
                    ' skipped and ClsTab_lan_en.txt is kept.
                    If fi.Name.ToLower().Contains("_lan_" & TablePreferences.PrimaryLanguage.ToLower()) = False Then
                        ' The language code is the file name with the prefix and extension
                        ' removed: ClsTab_lan_en.txt gives "en".
                        lang = fi.Name.Replace(filepattern, String.Empty)
                        lang = lang.Replace(".txt", String.Empty)
                        LangList.Add(lang)
                        ' This comparison is case-sensitive, so a stored "EN" does not match a
                        ' file that gives "en".
                        If TablePreferences.SecondLanguageRow = lang Then
                            bSecondLanguageFound = True
                        End If
                    End If
                Next

                ' A saved second language with no matching file is cleared, so the dialog never
                ' shows a selection that is not in LangList.
                If bSecondLanguageFound = False Then
                    TablePreferences.SecondLanguageRow = ""
                End If
                ' Loads the headers for the saved second language right away. With a blank value
                ' this only clears the headers and returns True.
                UpdateSecondLanguage(TablePreferences.SecondLanguageRow)

            End If

        Catch ex As Exception

        End Try


        'Dezimalstellen
        If Decimals.Count <= 0 Then
            ' Keys 0 to 7 cover the rounding choices offered for the RundenMass, RundenToleranz
            ' and RundenGrenze settings.
            Decimals.Add(New KeyValuePair(Of Integer, String)(0, "1"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(1, "1.1"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(2, "1.12"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(3, "1.123"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(4, "1.1234"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(5, "1.12345"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(6, "1.123456"))
            Decimals.Add(New KeyValuePair(Of Integer, String)(7, "1.1234567"))
        End If

        'Linienbreiten
        If LineWidthList.Count <= 0 Then
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.13 mm", 0.00013))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.18 mm", 0.00018))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.25 mm", 0.00025))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.35 mm", 0.00035))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.5 mm", 0.0005))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("0.7 mm", 0.0007))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("1.0 mm", 0.001))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("1.4 mm", 0.0014))
            LineWidthList.Add(New KeyValuePair(Of String, Double)("2.0 mm", 0.002))
        End If

        'Schriftart
        If FontList.Count <= 0 Then
            ' The font list is built from the fonts installed on this machine; the Using block
            ' disposes of the collection once the names are copied.
            Dim FontFamilies As System.Drawing.FontFamily()
            Using Ifont As New System.Drawing.Text.InstalledFontCollection
                FontFamilies = Ifont.Families
                For Each ff As System.Drawing.FontFamily In FontFamilies
                    FontList.Add(ff.Name)
                Next
            End Using
        End If

        'Ausrichtung
        If AlignmentList.Count <= 0 Then
            ' If no text resource is available the alignment list stays empty, and the next Init
            ' call tries again because the Count check still passes.
            If nls IsNot Nothing Then

                Dim strtext As String = nls.GetNLString("FormMainTab3.ColAlignLeft", errnum)
                AlignmentList.Add(New KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)(TolTablePreferences.SETextHzAlignment.TextHzAlignLeft, strtext))
                strtext = nls.GetNLString("FormMainTab3.ColAlignRight", errnum)
                AlignmentList.Add(New KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)(TolTablePreferences.SETextHzAlignment.TextHzAlignRight, strtext))
                strtext = nls.GetNLString("FormMainTab3.ColAlignCenter", errnum)
                AlignmentList.Add(New KeyValuePair(Of TolTablePreferences.SETextHzAlignment, String)(TolTablePreferences.SETextHzAlignment.TextHzAlignCenter, strtext))
            End If
        End If

        ' Entries are added in TableForm order Tolerances, Limits, TolerancesLimits,
        ' ToleranceUpperLower and UpperLower, each labelled by the matching ToolBarDD text.
        If TableColumnsList.Count <= 0 AndAlso nls IsNot Nothing Then
            'Tabellen Spalten
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.Tolerances, nls.GetNLString("FormMain.ToolBarDD1", errnum)))
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.Limits, nls.GetNLString("FormMain.ToolBarDD2", errnum)))
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.TolerancesLimits, nls.GetNLString("FormMain.ToolBarDD3", errnum)))
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.ToleranceUpperLower, nls.GetNLString("FormMain.ToolBarDD4", errnum)))
            TableColumnsList.Add(New KeyValuePair(Of TolTablePreferences.TableForm, String)(TolTablePreferences.TableForm.UpperLower, nls.GetNLString("FormMain.ToolBarDD5", errnum)))
        End If

        ' Rows 5 and 6 repeat rows 3 and 4 value for value.
        If SampleDataArray.Count <= 0 Then

            'Beispieldaten anlegen
            SampleDataArray.Add(New List(Of String) From {"25k6", "28f8", "32", "34a11"})
            SampleDataArray.Add(New List(Of String) From {"-0,310", "+0,200", "-0,02", "0,015"})
            SampleDataArray.Add(New List(Of String) From {"-0,470", "0,000", "-0,053", "0,002"})
            SampleDataArray.Add(New List(Of String) From {"33,690", "32,200", "27,980", "25,015"})
            SampleDataArray.Add(New List(Of String) From {"33,530", "32,000", "27,947", "25,002"})
            SampleDataArray.Add(New List(Of String) From {"33,690", "32,200", "27,980", "25,015"})
            SampleDataArray.Add(New List(Of String) From {"33,530", "32,000", "27,947", "25,002"})
        End If
    End Sub

#Region "Setz- und Abfragemethoden"

    ''' <summary>
    ''' Gives bindings direct access to the tool's text resource, so XAML can look up localized
    ''' labels through this object.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property TextWPF() As Object
        Get
            Return VALRETIAToolInfo.GetNLS()
        End Get
    End Property


    ''' <summary>
    ''' Status text for the sheet, shown in the dialog; its setter raises a change notice so the
    ''' bound label refreshes.
    ''' </summary>
    Private sheetInfo As String
    <Browsable(False)>
    Public Property SheetInfoWPF() As String
        Get
            Return sheetInfo
        End Get
        Set(ByVal value As String)
            sheetInfo = value
            OnPropertyChanged("SheetInfoWPF")
        End Set
    End Property

    ''' <summary>
    ''' Set to True by the SelectPosWPF setter and never cleared inside this class, so it tells
    ''' later code that the user picked a position during this dialog session.
    ''' </summary>
    Private _SelectPosChanged As Boolean = False
    <Browsable(False)>
        Public Property SelectPosChanged() As Boolean
            Get
                Return _SelectPosChanged
            End Get
            Set(ByVal value As Boolean)
                _SelectPosChanged = value
            End Set
        End Property

    ''' <summary>
    ''' Setting any value, even the current one, marks SelectPosChanged.
    ''' </summary>
    <Browsable(False)>
    Public Property SelectPosWPF() As TolTablePreferences.TablePosition
            Get
                Return _TablePreferences.SelectPos
            End Get
            Set(ByVal value As TolTablePreferences.TablePosition)
                _TablePreferences.SelectPos = value
                _SelectPosChanged = True
                OnPropertyChanged("SelectPosWPF")
            End Set
        End Property

    ''' <summary>
    ''' This and the next seven properties hold one offset for each corner position, named by side
    ''' and end (BottomL, LeftB and so on). Each forwards its value unchanged to the preferences
    ''' object.
    ''' </summary>
    <Browsable(False)>
    Public Property BottomLWPF() As Double
            Get
                Return _TablePreferences.BottomL
            End Get
            Set(ByVal value As Double)

                _TablePreferences.BottomL = value
            OnPropertyChanged("BottomLWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property LeftBWPF() As Double
            Get
                Return _TablePreferences.LeftB
            End Get
            Set(ByVal value As Double)
                _TablePreferences.LeftB = value
            OnPropertyChanged("LeftBWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property LeftTWPF() As Double
            Get
                Return _TablePreferences.LeftT
            End Get
            Set(ByVal value As Double)
                _TablePreferences.LeftT = value
            OnPropertyChanged("LeftTWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property TopLWPF() As Double
            Get
                Return _TablePreferences.TopL
            End Get
            Set(ByVal value As Double)
                _TablePreferences.TopL = value
            OnPropertyChanged("TopLWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property TopRWPF() As Double
            Get
                Return _TablePreferences.TopR
            End Get
            Set(ByVal value As Double)
                _TablePreferences.TopR = value
            OnPropertyChanged("TopRWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property RightTWPF() As Double
            Get
                Return _TablePreferences.RightT
            End Get
            Set(ByVal value As Double)
                _TablePreferences.RightT = value
            OnPropertyChanged("RightTWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property RightBWPF() As Double
            Get
                Return _TablePreferences.RightB
            End Get
            Set(ByVal value As Double)
                _TablePreferences.RightB = value
            OnPropertyChanged("RightBWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property BottomRWPF() As Double
            Get
                Return _TablePreferences.BottomR
            End Get
            Set(ByVal value As Double)
                _TablePreferences.BottomR = value
            OnPropertyChanged("BottomRWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property AutoAlignWPF() As Boolean
            Get
                Return _TablePreferences.AutoAlign
            End Get
            Set(ByVal value As Boolean)
                _TablePreferences.AutoAlign = value
            OnPropertyChanged("AutoAlignWPF")
        End Set
        End Property

    ''' <summary>
    ''' The inverse of AutoAlignWPF over the same flag, so two option buttons can bind to one stored
    ''' Boolean. Setting it to True stores AutoAlign = False.
    ''' </summary>
    <Browsable(False)>
    Public Property NoAutoAlignWPF() As Boolean
            Get
                Return Not _TablePreferences.AutoAlign
            End Get
            Set(ByVal value As Boolean)
                _TablePreferences.AutoAlign = Not value
            OnPropertyChanged("NoAutoAlignWPF")
        End Set
        End Property

    ''' <summary>
    ''' Number of header columns that UpdateSecondLanguage loads; the default of 5 gives ids
    ''' Table.Header1 to Table.Header5. It is not stored in the preferences and raises no change
    ''' notice.
    ''' </summary>
    Private _ColumnCount As Integer = 5
    <Browsable(False)>
    Public Property ColumnCount As Integer
        Get
            Return _ColumnCount
        End Get
        Set(ByVal value As Integer)
            _ColumnCount = value
        End Set
    End Property

    ''' <summary>
    ''' Top and bottom are one stored flag, so each setter raises notices for both names; otherwise
    ''' the other bound option button would keep showing its old state.
    ''' </summary>
    <Browsable(False)>
    Public Property ColumnHeaderAtTopWPF() As Boolean
            Get
                Return _TablePreferences.ColumnHeaderAtTop
            End Get
            Set(ByVal value As Boolean)
                _TablePreferences.ColumnHeaderAtTop = value
                OnPropertyChanged("ColumnHeaderAtTopWPF")
                OnPropertyChanged("ColumnHeaderAtBottomWPF")
            End Set
        End Property

    <Browsable(False)>
    Public Property ColumnHeaderAtBottomWPF() As Boolean
            Get
                Return Not _TablePreferences.ColumnHeaderAtTop
            End Get
            Set(ByVal value As Boolean)
                _TablePreferences.ColumnHeaderAtTop = Not value
                OnPropertyChanged("ColumnHeaderAtTopWPF")
                OnPropertyChanged("ColumnHeaderAtBottomWPF")
            End Set
        End Property

    <Browsable(False)>
    Public Property TabellenFormWPF() As TolTablePreferences.TableForm
            Get
                Return _TablePreferences.TabellenForm
            End Get
            Set(ByVal value As TolTablePreferences.TableForm)
                _TablePreferences.TabellenForm = value
            OnPropertyChanged("TabellenFormWPF")
        End Set
        End Property

    ''' <summary>
    ''' The five Breite properties are the widths of the five table columns, in the same order as
    ''' the five default headers, passed through to the preferences unchanged.
    ''' </summary>
    <Browsable(False)>
    Public Property BreiteMassWPF() As Double
            Get
                Return _TablePreferences.BreiteMass
            End Get
            Set(ByVal value As Double)
                _TablePreferences.BreiteMass = value
                OnPropertyChanged("BreiteMassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property BreiteAbmassWPF() As Double
            Get
                Return _TablePreferences.BreiteAbmass
            End Get
            Set(ByVal value As Double)
                _TablePreferences.BreiteAbmass = value
                OnPropertyChanged("BreiteAbmassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property BreiteHoechstmassWPF() As Double
            Get
                Return _TablePreferences.BreiteHoechstmass
            End Get
            Set(ByVal value As Double)
                _TablePreferences.BreiteHoechstmass = value
                OnPropertyChanged("BreiteHoechstmassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property BreiteMindestmassWPF() As Double
            Get
                Return _TablePreferences.BreiteMindestmass
            End Get
            Set(ByVal value As Double)
                _TablePreferences.BreiteMindestmass = value
                OnPropertyChanged("BreiteMindestmassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property BreiteGrenzmassWPF() As Double
            Get
                Return _TablePreferences.BreiteGrenzmass
            End Get
            Set(ByVal value As Double)
                _TablePreferences.BreiteGrenzmass = value
                OnPropertyChanged("BreiteGrenzmassWPF")
        End Set
        End Property

    ''' <summary>
    ''' The five HAlign properties hold one alignment per column, chosen from the values listed in
    ''' AlignmentList.
    ''' </summary>
    <Browsable(False)>
    Public Property HAlignMassWPF() As TolTablePreferences.SETextHzAlignment
            Get
                Return _TablePreferences.HAlignMass
            End Get
            Set(ByVal value As TolTablePreferences.SETextHzAlignment)
                _TablePreferences.HAlignMass = value
                OnPropertyChanged("HAlignMassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property HAlignAbmassWPF() As TolTablePreferences.SETextHzAlignment
            Get
                Return _TablePreferences.HAlignAbmass
            End Get
            Set(ByVal value As TolTablePreferences.SETextHzAlignment)
                _TablePreferences.HAlignAbmass = value
                OnPropertyChanged("HAlignAbmassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property HAlignHoechstmassWPF() As TolTablePreferences.SETextHzAlignment
            Get
                Return _TablePreferences.HAlignHoechstmass
            End Get
            Set(ByVal value As TolTablePreferences.SETextHzAlignment)
                _TablePreferences.HAlignHoechstmass = value
                OnPropertyChanged("HAlignHoechstmassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property HAlignMindestmassWPF() As TolTablePreferences.SETextHzAlignment
            Get
                Return _TablePreferences.HAlignMindestmass
            End Get
            Set(ByVal value As TolTablePreferences.SETextHzAlignment)
                _TablePreferences.HAlignMindestmass = value
                OnPropertyChanged("HAlignMindestmassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property HAlignGrenzmassWPF() As TolTablePreferences.SETextHzAlignment
            Get
                Return _TablePreferences.HAlignGrenzmass
            End Get
            Set(ByVal value As TolTablePreferences.SETextHzAlignment)
                _TablePreferences.HAlignGrenzmass = value
                OnPropertyChanged("HAlignGrenzmassWPF")
        End Set
        End Property

    ''' <summary>
    ''' Holds which dimensions go into the table; the dialog's three filter icons above are the
    ''' visual choices for it.
    ''' </summary>
    <Browsable(False)>
    Public Property FilterWPF() As TolTablePreferences.DimFilterConstants
            Get
                Return _TablePreferences.Filter
            End Get
            Set(ByVal value As TolTablePreferences.DimFilterConstants)

                _TablePreferences.Filter = value
            OnPropertyChanged("FilterWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property UseSEValueDisplayWPF() As Boolean
            Get
                Return _TablePreferences.UseSEValueDisplay
            End Get
            Set(ByVal value As Boolean)
                _TablePreferences.UseSEValueDisplay = value
            OnPropertyChanged("UseSEValueDisplayWPF")
        End Set
        End Property

    ''' <summary>
    ''' The three Runden properties store a decimal-place count that matches a key in Decimals, from
    ''' 0 to 7.
    ''' </summary>
    <Browsable(False)>
    Public Property RundenMassWPF() As Integer
            Get
                Return _TablePreferences.RundenMass
            End Get
            Set(ByVal value As Integer)
                _TablePreferences.RundenMass = value
                OnPropertyChanged("RundenMassWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property RundenToleranzWPF() As Integer
            Get
                Return _TablePreferences.RundenToleranz
            End Get
            Set(ByVal value As Integer)
                _TablePreferences.RundenToleranz = value
                OnPropertyChanged("RundenToleranzWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property RundenGrenzeWPF() As Integer
            Get
                Return _TablePreferences.RundenGrenze
            End Get
            Set(ByVal value As Integer)
                _TablePreferences.RundenGrenze = value
                OnPropertyChanged("RundenGrenzeWPF")
        End Set
        End Property

    ''' <summary>
    ''' In multi-language mode the stored value is "all" or blank, so the getter maps it back to the
    ''' single LangList entry the combo box shows. Otherwise it returns the stored language code as
    ''' it is.
    ''' </summary>
    <Browsable(False)>
    Public Property SecondLanguageWPF() As String
        Get
            If TablePreferences.DoMultiLanguage Then
                If String.IsNullOrWhiteSpace(_TablePreferences.SecondLanguageRow) Then
                    Return ""
                Else
                    ' Index 1 exists only when Init reached the multi-language branch; that branch
                    ' adds exactly one entry after the blank one.
                    Return LangList(1)
                End If
            Else
                Return _TablePreferences.SecondLanguageRow
            End If
        End Get
        Set(ByVal value As String)
            _TablePreferences.SecondLanguageRow = value
            If TablePreferences.DoMultiLanguage Then
                If String.IsNullOrWhiteSpace(value) = False Then
                    ' Any non-blank choice in multi-language mode is stored as "all", and a blank
                    ' choice is stored as blank. For example, choosing the localized entry stores
                    ' "all".
                    _TablePreferences.SecondLanguageRow = "all"
                End If
            End If

            ' Runs before the change notice so the translated headers are already refreshed when
            ' bound controls read them.
            UpdateSecondLanguage(_TablePreferences.SecondLanguageRow)
            OnPropertyChanged("SecondLanguageWPF")
        End Set
    End Property

    ''' <summary>
    ''' Builds a tooltip naming the primary language and the second languages that can be chosen;
    ''' the call passes a 0 along with the two language strings used as arguments.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property LangTipWPF() As String
        Get
            Dim nls As VALRETIA.Framework.Text.NLS = VALRETIAToolInfo.GetNLS()
            If TablePreferences.DoMultiLanguage Then
                Return nls.GetNLString("FormMainTab3.SecondLanguageMultiToolTip", 0, TablePreferences.PrimaryLanguage, TablePreferences.SecondaryLanguages)
            Else
                Dim l As String = ""
                ' Skips the blank index 0 and joins the rest with commas: LangList {"", "en",
                ' "fr"} gives "en,fr", and a list holding only the blank entry gives "".
                If LangList.Count > 1 Then l = LangList(1)
                For i = 2 To LangList.Count - 1
                    l &= "," & LangList(i)
                Next

                Return nls.GetNLString("FormMainTab3.SecondLanguageToolTip", 0, TablePreferences.PrimaryLanguage, l)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Rounds to five decimals for display only; the setter stores the value it receives without
    ''' rounding.
    ''' </summary>
    <Browsable(False)>
    Public Property LineHeightWPF() As Double
            Get
                Return Math.Round(_TablePreferences.CellHeight, 5)
            End Get
            Set(ByVal value As Double)

                _TablePreferences.CellHeight = value
            OnPropertyChanged("LineHeightWPF")
        End Set
        End Property

    <Browsable(False)>
    <DisplayName("LineWidthWPF")>
    Public Property LineWidthWPF() As Double
            Get
                ' Rounded to five decimals like the cell height, which keeps metre values such as
                ' 0.00035 readable while cutting off floating-point tails.
                Return Math.Round(_TablePreferences.LineWidth, 5)
            End Get
            Set(ByVal value As Double)

                _TablePreferences.LineWidth = value
            OnPropertyChanged("LineWidthWPF")
        End Set
        End Property

    <Browsable(False)>
    <DisplayName("SortAscendingWPF")>
    Public Property SortAscendingWPF() As Boolean
            Get
                Return _TablePreferences.SortAscending
            End Get
            Set(ByVal value As Boolean)

                _TablePreferences.SortAscending = value
            OnPropertyChanged("SortAscendingWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property SchriftartWPF() As String
            Get
                Return _TablePreferences.Schriftart
            End Get
            Set(ByVal value As String)
                _TablePreferences.Schriftart = value
            OnPropertyChanged("SchriftartWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property SchriftgradWPF() As Double
            Get
                Return _TablePreferences.Schriftgrad
            End Get
            Set(ByVal value As Double)
                _TablePreferences.Schriftgrad = value
            OnPropertyChanged("SchriftgradWPF")
        End Set
        End Property

    <Browsable(False)>
    Public Property SchriftfarbeWPF() As String
            Get
                Return _TablePreferences.Schriftfarbe
            End Get
            Set(ByVal value As String)
                _TablePreferences.Schriftfarbe = value
            OnPropertyChanged("SchriftfarbeWPF")
        End Set
        End Property

    ''' <summary>
    ''' Returns True when the headers were loaded or correctly left empty, and False when the
    ''' language file reported an error; callers in this class ignore the result.
    ''' </summary>
    Public Function UpdateSecondLanguage(ByVal lang As String) As Boolean
        ' Clearing first means a failed load or an empty language leaves no stale headers from an
        ' earlier language.
        TextHeadersSecLang.Clear()
        ' A blank language or multi-language mode needs no separate file, so the resource is
        ' dropped and listeners are told the headers are now empty.
        If String.IsNullOrEmpty(lang) Or TablePreferences.DoMultiLanguage Then
            _SecondLangNls = Nothing
            OnPropertyChanged("TextHeadersSecLang")
            Return True
        End If

        Dim languagesource = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        Dim id As String
        Dim errnum As Integer

        ' Loads the language file named by lang from the language folder; lang "en" loads the
        ' English resource for the "ClsTab" tool.
        _SecondLangNls = New VALRETIA.Framework.Text.NLS("ClsTab", lang, ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath))
        ' A non-empty LastError means the file could not be used. The user sees a message box, the
        ' resource is dropped, and the header list stays empty.
        If _SecondLangNls.LastError <> "" Then
            MsgBox("Language file error: " & _SecondLangNls.LastError, MsgBoxStyle.Exclamation, "Tolerance Table")
            _SecondLangNls = Nothing

            Return False
        End If

        ' Header ids are numbered from 1, so column index i uses Table.Header(i + 1). Because the
        ' list was cleared above, each id is appended in column order.
        For i = 0 To ColumnCount - 1
            id = "Table.Header" & (i + 1).ToString
            If TextHeadersSecLang.Count > i Then
                TextHeadersSecLang(i) = _SecondLangNls.GetNLString(id, errnum)
            Else
                TextHeadersSecLang.Add(_SecondLangNls.GetNLString(id, errnum))
            End If
        Next

        ' A single notice after the loop lets bound controls refresh all headers at once.
        OnPropertyChanged("TextHeadersSecLang")
        Return True
    End Function
#End Region

#Region "Private Funktionen"


#End Region

#Region "Klassenspezifischen Typen"

    ''' <summary>
    ''' Choices for how a table's position is set: computed from the layout, taken from a table that
    ''' already exists, or restored from an earlier stored position.
    ''' </summary>
    Friend Enum TablePositionOption
        CalculatedPosition
        FindExistingTablePosition
        RestorePreviousPosition
    End Enum


#End Region

End Class

Imports System.IO
Imports System.Xml.Linq

''' <summary>
''' Teamcenter helpers on Solid Edge's SolidEdgeTCE: the Teamcenter state of the session, the item type
''' names, and the metadata Teamcenter keeps beside each file in the PDM cache.
''' </summary>
Module SE_Teamcenter

    ''' <summary>
    ''' Solid Edge major version; from 106 on the cache metadata files end in "xml", before in "ixf".
    ''' </summary>
    Public SEVersion As Integer

    ''' <summary>
    ''' Ordered: the callers compare with &lt;, &lt;= and &gt;=.
    ''' </summary>
    Public Enum TCMode
        NoTeamcenter = 0
        NoUserLoggedIn = 1
        TeamcenterComponent = 2
    End Enum

    ''' <summary>
    ''' Teamcenter mode of Solid Edge, and whether a user is logged in (only then the PDM cache is known).
    ''' </summary>
    Public Function GetTCState(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As TCMode
        Dim IsTc As Boolean = False
        Dim CachePath As String = ""

        If SEAppl Is Nothing Then Return TCMode.NoTeamcenter
        Try
            Dim oTc As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = SEAppl.SolidEdgeTCE
            oTc.GetTeamCenterMode(IsTc)
            If Not IsTc Then Return TCMode.NoTeamcenter
            oTc.GetPDMCachePath(CachePath)
        Catch ex As Exception
            Return TCMode.NoTeamcenter
        End Try
        If CachePath = "" Then Return TCMode.NoUserLoggedIn
        Return TCMode.TeamcenterComponent
    End Function

    ''' <summary>
    ''' Item type: internal name -> display name.
    ''' </summary>
    Public Function GetTCTypeDictionary(ByVal oTc As SolidEdgeFramework_VALRETIA.SolidEdgeTCE) As Dictionary(Of String, String)
        Dim TypeNames As Object = Nothing
        Dim DisplayNames As Object = Nothing
        Dim Count As Long
        Dim TypeDict As New Dictionary(Of String, String)

        oTc.GetItemTypes(TypeNames, DisplayNames, Count)
        For i As Long = 0 To Count - 1
            TypeDict(TypeNames(i).ToString) = DisplayNames(i).ToString
        Next
        Return TypeDict
    End Function

    ''' <summary>
    ''' The Teamcenter metadata of one file in the PDM cache (file name plus "." and IXFFileExt).
    ''' ReadInfo throws when the file has none.
    ''' </summary>
    Public Class IxfInfo
        Public IXFFileExt As String = "xml"
        Public ItemType As String
        Public ItemTypeDisplayName As String
        Public ItemName As String
        Public RevisionObjString As String
        Public RevisionType As String
        Public DSName As String
        Public RevisionStatus As String
        ''' <summary>
        ''' Last change in Teamcenter, seconds since 1970 (UTC).
        ''' </summary>
        Public FileTCDateSeconds As Integer

        Public Sub ReadInfo(ByVal FullFileName As String)
            Dim Info As XElement = XElement.Load(FullFileName & "." & IXFFileExt)
            ItemType = Info.@ItemType
            ItemTypeDisplayName = Info.@ItemTypeDisplayName
            ItemName = Info.@ItemName
            RevisionObjString = Info.@RevisionObjString
            RevisionType = Info.@RevisionType
            DSName = Info.@DSName
            RevisionStatus = Info.@RevisionStatus
            Dim Changed As DateTime = DateTime.Parse(Info.@LastModified, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind)
            FileTCDateSeconds = CInt((Changed.ToUniversalTime() - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
        End Sub
    End Class

End Module

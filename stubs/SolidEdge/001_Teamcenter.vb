' Stand-in: Solid Edge's Teamcenter interface (Application.SolidEdgeTCE) without a Teamcenter server.
' A folder plays the Teamcenter store, another the user's PDM cache:
'   <StorePath>\Login.txt                    the user logged in (no file, or empty: nobody)
'   <StorePath>\Types.txt                    item types, one "InternalName=DisplayName" a line
'   <StorePath>\<ItemID>\<RevID>\Revision.txt "Key=Value" lines: Type, Name, Status, RevisionType, CheckedOutBy
'   <StorePath>\<ItemID>\<RevID>\<file>      the revision's dataset files (model, drafts, pdf)
' A download copies a dataset file into <CachePath> and writes its metadata file <file>.xml beside it.
Imports System.IO
Imports System.Xml.Linq

Namespace SolidEdgeFramework_VALRETIA

    Public Enum TeamCenterFileStatusConstants
        igTeamCenterFileNotCheckedOut = 0
        igTeamCenterFileCheckedOutByMe = 1
        igTeamCenterFileCheckedOutByOther = 2
    End Enum

    Public Enum DocumentDownloadLevel
        DownLoad_Default = 0
    End Enum

    Public Class SolidEdgeTCE
        Private Const REVISION_FILE As String = "Revision.txt"
        Private Const META_EXT As String = ".xml"

        ''' <summary>Set by the host: the folder playing the Teamcenter store; empty: Solid Edge runs without Teamcenter.</summary>
        Public Property StorePath As String = ""
        ''' <summary>Set by the host: the PDM cache folder.</summary>
        Public Property CachePath As String = ""

        Private ReadOnly Property UserName As String
            Get
                Dim f As String = Path.Combine(StorePath, "Login.txt")
                If Not File.Exists(f) Then Return ""
                Return File.ReadAllText(f).Trim()
            End Get
        End Property

        Public Sub GetTeamCenterMode(ByRef bTeamCenterMode As Boolean)
            bTeamCenterMode = StorePath <> "" AndAlso Directory.Exists(StorePath)
        End Sub

        ''' <summary>The cache path is known only while a user is logged in.</summary>
        Public Sub GetPDMCachePath(ByRef bstrCachePath As String)
            bstrCachePath = If(UserName = "", "", CachePath)
        End Sub

        ''' <summary>Item id and revision of a file in the cache.</summary>
        Public Sub GetDocumentUID(ByVal bstrFileName As String, ByRef bstrItemID As String, ByRef bstrRevID As String)
            Dim meta As XElement = ReadMeta(bstrFileName)
            bstrItemID = meta.@ItemID
            bstrRevID = meta.@RevID
        End Sub

        Public Function IsTeamCenterFileCheckedOut(ByVal bstrFileName As String) As TeamCenterFileStatusConstants
            Dim meta As XElement = ReadMeta(bstrFileName)
            Dim user As String = ""
            ReadRevision(meta.@ItemID, meta.@RevID).TryGetValue("CheckedOutBy", user)
            If String.IsNullOrEmpty(user) Then Return TeamCenterFileStatusConstants.igTeamCenterFileNotCheckedOut
            If user = UserName Then Return TeamCenterFileStatusConstants.igTeamCenterFileCheckedOutByMe
            Return TeamCenterFileStatusConstants.igTeamCenterFileCheckedOutByOther
        End Function

        ''' <summary>The file names of all datasets of the item revision on the server.</summary>
        Public Sub GetListOfFilesFromTeamcenterServer(ByVal bstrItemID As String, ByVal bstrRevID As String, ByRef ListOfFiles As Object, ByRef NumberOfFiles As Long)
            Dim names As String() = (From f In Directory.GetFiles(RevisionFolder(bstrItemID, bstrRevID))
                                     Where Path.GetFileName(f) <> REVISION_FILE Select Path.GetFileName(f)).ToArray()
            ListOfFiles = names
            NumberOfFiles = names.Length
        End Sub

        Public Sub GetDatasetNameFromCookie(ByVal bstrFileName As String, ByRef bstrDatasetName As String)
            bstrDatasetName = ReadMeta(bstrFileName).@DSName
        End Sub

        ''' <summary>Downloads the named dataset file of the revision into the cache (all of them when
        ''' bSpecificFile is False), each with its metadata file.</summary>
        Public Sub CheckOutDocumentsFromTeamCenterServer(ByVal bstrItemID As String, ByVal bstrRevID As String, ByVal bSpecificFile As Boolean, ByVal bstrFileName As String, ByVal eDownloadLevel As DocumentDownloadLevel)
            If UserName = "" Then Throw New InvalidOperationException("No user logged in to Teamcenter")
            Dim folder As String = RevisionFolder(bstrItemID, bstrRevID)
            Dim rev As Dictionary(Of String, String) = ReadRevision(bstrItemID, bstrRevID)
            Dim files As IEnumerable(Of String) = If(bSpecificFile, {Path.Combine(folder, bstrFileName)},
                                                     Directory.GetFiles(folder).Where(Function(f) Path.GetFileName(f) <> REVISION_FILE))
            Directory.CreateDirectory(CachePath)
            For Each src As String In files
                Dim target As String = Path.Combine(CachePath, Path.GetFileName(src))
                File.Copy(src, target, True)
                Dim meta As New XElement("TcObject",
                    New XAttribute("ItemID", bstrItemID), New XAttribute("RevID", bstrRevID),
                    New XAttribute("ItemType", Value(rev, "Type")), New XAttribute("ItemName", Value(rev, "Name")),
                    New XAttribute("RevisionObjString", bstrItemID & "/" & bstrRevID & "-" & Value(rev, "Name")),
                    New XAttribute("RevisionType", Value(rev, "RevisionType")), New XAttribute("RevisionStatus", Value(rev, "Status")),
                    New XAttribute("DSName", Path.GetFileNameWithoutExtension(src)),
                    New XAttribute("LastModified", File.GetLastWriteTimeUtc(src).ToString("o")))
                meta.Save(target & META_EXT)
            Next
        End Sub

        ''' <summary>The item types the server knows: internal names and display names.</summary>
        Public Sub GetItemTypes(ByRef TypeNames As Object, ByRef DisplayNames As Object, ByRef NumberOfTypes As Long)
            Dim f As String = Path.Combine(StorePath, "Types.txt")
            Dim lines As String() = If(File.Exists(f), File.ReadAllLines(f).Where(Function(l) l.Contains("=")).ToArray(), New String() {})
            TypeNames = lines.Select(Function(l) l.Split("="c)(0).Trim()).ToArray()
            DisplayNames = lines.Select(Function(l) l.Substring(l.IndexOf("="c) + 1).Trim()).ToArray()
            NumberOfTypes = lines.Length
        End Sub

        Private Function RevisionFolder(ByVal ItemID As String, ByVal RevID As String) As String
            Dim folder As String = Path.Combine(StorePath, ItemID, RevID)
            If Not Directory.Exists(folder) Then Throw New ArgumentException("Item revision not found: " & ItemID & "/" & RevID)
            Return folder
        End Function

        Private Function ReadRevision(ByVal ItemID As String, ByVal RevID As String) As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            Dim f As String = Path.Combine(RevisionFolder(ItemID, RevID), REVISION_FILE)
            If File.Exists(f) Then
                For Each l As String In File.ReadAllLines(f).Where(Function(x) x.Contains("="))
                    d(l.Split("="c)(0).Trim()) = l.Substring(l.IndexOf("="c) + 1).Trim()
                Next
            End If
            Return d
        End Function

        Private Shared Function Value(ByVal d As Dictionary(Of String, String), ByVal Key As String) As String
            Dim v As String = ""
            d.TryGetValue(Key, v)
            Return If(v, "")
        End Function

        ''' <summary>The metadata of a file in the cache; a file not from Teamcenter has none.</summary>
        Private Function ReadMeta(ByVal FileName As String) As XElement
            If Not File.Exists(FileName & META_EXT) Then Throw New ArgumentException("Not a Teamcenter file: " & FileName)
            Return XElement.Load(FileName & META_EXT)
        End Function
    End Class

End Namespace

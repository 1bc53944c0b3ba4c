Imports System.IO
Imports Xunit

Public Class NLSTests
    Private Function LangFolder() As String
        ' A fresh folder with one file named prefix, "_lan_", culture. Its lines hold a ";"
        ' comment, sections in brackets, key=value entries, inserts \(n) and escapes \n, \t and
        ' \\.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "nls_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "App_lan_en-US.txt"),
            "; comment" & vbCrLf & "[Msg]" & vbCrLf & "Hello=Hello \(0), you have \(1) items\nBye" & vbCrLf &
            "Count=42" & vbCrLf & "Bad=x\()y" & vbCrLf & "Open=at \(0" & vbCrLf & "Word=abc" & vbCrLf & "[Other]" & vbCrLf & "Tab=a\tb\\c" & vbCrLf)
        Return dir
    End Function

    <Fact>
    Public Sub LoadsTheFileOfTheCultureAndResolvesEscapesAndInserts()
        Dim n As New NLS("App", "en-US", LangFolder())
        Dim rc As Integer = -1
        ' Keys are looked up as "section.key" in lower case. \(0) and \(1) take the arguments in
        ' order, \n becomes vbNewLine.
        Assert.Equal("Hello Ann, you have 3 items" & vbNewLine & "Bye", n.GetNLString("msg.hello", rc, "Ann", "3"))
        Assert.Equal(0, rc)
        Assert.Equal("a" & vbTab & "b\c", n.GetNLString("other.tab", rc))
    End Sub

    <Fact>
    Public Sub FallsBackToAFileOfTheSameLanguage()
        ' No en-GB file exists, so the file of another culture of the same language is loaded.
        Dim n As New NLS("App", "en-GB", LangFolder())
        Assert.Equal("en-US", n.Language)
    End Sub

    <Fact>
    Public Sub MissingKeyOrInsertIsReported()
        Dim n As New NLS("App", "en-US", LangFolder())
        Dim rc As Integer
        ' A missing key is returned wrapped in question marks with NLERR_NO_STRING.
        Assert.Equal("?msg.none?", n.GetNLString("msg.none", rc))
        Assert.Equal(NLS.NLERR_NO_STRING, rc)
        ' Two inserts but one argument.
        n.GetNLString("msg.hello", rc, "Ann")
        Assert.Equal(NLS.NLERR_NO_INSERT_VALUE, rc)
        ' An insert without a number becomes "(?)".
        Assert.Equal("x(?)y", n.GetNLString("msg.bad", rc))
        ' An unclosed insert reports a missing value even though an argument is given.
        n.GetNLString("msg.open", rc, "A")
        Assert.Equal(NLS.NLERR_NO_INSERT_VALUE, rc)
    End Sub

    <Fact>
    Public Sub NumberLookup()
        Dim n As New NLS("App", "en-US", LangFolder())
        Dim rc As Integer
        Assert.Equal(42, n.GetNLInt("msg.count", rc))
        Assert.Equal(0, rc)
        ' A non-numeric value gives 0 and NLERR_NO_VALID_NUMBER.
        Assert.Equal(0, n.GetNLInt("msg.word", rc))
        Assert.Equal(NLS.NLERR_NO_VALID_NUMBER, rc)
    End Sub
End Class

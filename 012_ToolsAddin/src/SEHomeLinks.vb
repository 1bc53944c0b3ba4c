' Maintains the host's startup-page link list in the current user's registry. AddVALRETIAUserLink
' gets the per-version key path from getRegistryPath and creates the StartupPage and CurrentLinks
' keys if they are missing. It then writes the add-in's home link as a named string value, unless
' a value with that name already exists. getUserLinks builds the same path and opens that key
' read-only.
Imports System.Reflection
Imports log4net

Module SEHomeLinks
    ''' <summary>
    ''' Shared by the whole module and assigned at the start of each AddVALRETIAUserLink call, so it
    ''' is Nothing until that method has run.
    ''' </summary>
    Private logger As log4net.ILog

    Private Const REG_KEY_SE_BASE As String = "Software\Unigraphics Solutions\Solid Edge"
    ''' <summary>
    ''' Filled with the version passed in, so version "110" yields the subkey "Version 110".
    ''' </summary>
    Private Const REG_KEY_VERSION As String = "Version {0}"


    ''' <summary>
    ''' Used as the registry value name; finding a value with this name is what marks the link as
    ''' already added.
    ''' </summary>
    Private Const REG_VALRETIA_HOME_NAME As String = "Sample CAD Partner"
    Private Const REG_VALRETIA_HOME_URL As String = "https://www.cad-partner.example"


    Public Sub getUserLinks(CurrentSEVersion As String)
        Dim keyPath As String = getRegistryPath(CurrentSEVersion)


        Dim regkeyStartupPageLinks As Microsoft.Win32.RegistryKey

        ' Opened read-only; when the key does not exist the method returns at once without error.
        regkeyStartupPageLinks = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath + "\StartupPage\CurrentLinks")

        If regkeyStartupPageLinks Is Nothing Then
            Exit Sub
        End If

        For Each key As String In regkeyStartupPageLinks.GetValueNames()

        Next

        regkeyStartupPageLinks.Close()

    End Sub

    Public Sub AddVALRETIAUserLink(ByVal CurrentSEVersion As String)
        logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
        Try


            Dim keyPath As String = getRegistryPath(CurrentSEVersion)

            Dim regkeyVALRETIAUserlinks As Microsoft.Win32.RegistryKey

            ' Opened writable because the home link may be written into it further down.
            regkeyVALRETIAUserlinks = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath + "\StartupPage\CurrentLinks", True)

            If regkeyVALRETIAUserlinks Is Nothing Then
                Dim regkeyVersion As Microsoft.Win32.RegistryKey
                Dim regkeyStartupPage As Microsoft.Win32.RegistryKey

                regkeyVersion = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath, True)
                ' Missing parent keys are created one level at a time; the version key itself is
                ' only opened, never created here.
                regkeyStartupPage = regkeyVersion.OpenSubKey("StartupPage", True)

                If regkeyStartupPage Is Nothing Then
                    regkeyStartupPage = regkeyVersion.CreateSubKey("StartupPage", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                End If

                regkeyVALRETIAUserlinks = regkeyStartupPage.OpenSubKey("CurrentLinks")

                If regkeyVALRETIAUserlinks Is Nothing Then
                    regkeyVALRETIAUserlinks = regkeyStartupPage.CreateSubKey("CurrentLinks")
                End If


                ' The CurrentLinks handle was opened without write access, so all three keys are
                ' closed and the key is reopened writable by its full path; the SetValue below
                ' needs that writable handle.
                regkeyVALRETIAUserlinks.Close()

                regkeyStartupPage.Close()
                regkeyVersion.Close()

                regkeyVALRETIAUserlinks = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath + "\StartupPage\CurrentLinks", True)

            End If

            Dim valretiaLinkFound As Boolean = False

            ' Value names are compared by equality, so an existing entry with the same name is
            ' left untouched, including whatever URL it holds.
            For Each key As String In regkeyVALRETIAUserlinks.GetValueNames()
                If key = REG_VALRETIA_HOME_NAME Then
                    valretiaLinkFound = True
                    Exit For
                End If
            Next

            If Not valretiaLinkFound Then
                regkeyVALRETIAUserlinks.SetValue(REG_VALRETIA_HOME_NAME, REG_VALRETIA_HOME_URL)
            End If

            regkeyVALRETIAUserlinks.Close()
        Catch ex As Exception
            ' Any registry failure, including a missing version key, is only logged; the caller
            ' carries on with its connection steps.
            logger.ErrorFormat("Error add home link: {0}", ex.ToString)
        End Try
    End Sub

    Private Function getRegistryPath(CurrentSEVersion As String)
        Dim keyRoot As String = "HKEY_CURRENT_USER"

        ' For version "110" this returns the base path followed by "\Version 110"; callers open it
        ' under HKEY_CURRENT_USER.
        Return REG_KEY_SE_BASE + "\" + String.Format(REG_KEY_VERSION, CurrentSEVersion)
    End Function


End Module

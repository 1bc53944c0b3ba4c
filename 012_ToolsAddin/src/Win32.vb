''' <summary>
''' Declares the ANSI LoadLibraryA. A zero result means the library was not loaded.
''' </summary>
Friend Module Win32
    '---------------------------------------------------------------
    ' DESCRIPTION: A module that declares Win32 functions.
    '---------------------------------------------------------------
    Public Declare Function api_LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As Int32
End Module

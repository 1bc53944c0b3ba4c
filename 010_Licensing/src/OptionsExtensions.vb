Module OptionsExtensions
    ''' <summary>
    ''' Convert given byte array to hex string, with captital hex digits.
    ''' </summary>
    ''' <param name="bytes">given byte array</param>
    ''' <returns>hex string</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Function ToHexString(bytes() As Byte) As String
        ToHexString = BitConverter.ToString(bytes)
    End Function

    ''' <summary>
    ''' convert hex string to byte array
    ''' </summary>
    ''' <param name="s">presumably a hex string, e.g. "7F-FF-01" as returned.
    ''' Tolerates lower case. Pairs must be separated by dashes.
    ''' </param>
    ''' <returns>the byte[] corresponding to the hex string</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function HexStringToByteArray(ByVal s As String) As Byte()
        'init state
        Dim bytes As Byte() = New Byte() {0}
        If (s.Length = 0) Then
            Return bytes
        End If
        If ((s.Length + 1) Mod 3 <> 0) Then
            Throw New FormatException
        End If
        bytes = New Byte((s.Length + 1) \ 3 - 1) {}
        'the eventual return value
        Dim count As Integer = 0
        'how many bytes gotten so far
        Dim m As Integer = 0
        'milestone 0 = first digit, 1 = second digit, 2 = separator
        Dim b As Integer = 0
        'first digit of the two digit number
        For Each c As Char In s
            Select Case m
                Case 0
                    'init state
                    Dim i As Integer = "0123456789ABCDEF".IndexOf(Char.ToUpperInvariant(c))
                    'assume hex digit
                    If (i = -1) Then
                        Throw New FormatException
                        'not hex digit
                    End If
                    b = i << 4
                    'convert to value 0..15, *16
                    m = 1
                    'just got first digit
                Case 1
                    Dim i As Integer = "0123456789ABCDEF".IndexOf(Char.ToUpperInvariant(c))
                    'assume hex digit
                    If (i = -1) Then
                        Throw New FormatException
                        'not hex digit
                    End If
                    bytes(count) = b + i
                    count += 1
                    'just got second digit
                    m = 2
                Case 2
                    If (c <> "-"c) Then
                        Throw New FormatException
                        'missing separator
                    End If
                    m = 0
                    'init for next pair, perhaps
            End Select
        Next
        Return bytes
    End Function
End Module

Imports System.IO

Namespace Global.MicrocodeShared
    Public Class MicrocodeStrIoClass
        ''' <summary>
        ''' Reads and writes an ini file ([section] and key=value lines, names without regard to
        ''' case) the way the Windows profile calls do, in UTF-8.
        ''' </summary>
        Public Class GetS
            Public Shared Function RIni(ByVal sFile As String, ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String) As String
                ' A missing file, section or key gives sDefault. A key with nothing after '='
                ' gives an empty string, not the default.
                If Not File.Exists(sFile) Then Return sDefault
                Dim sLines() As String = File.ReadAllLines(sFile, System.Text.Encoding.UTF8)
                Dim nKey As Integer = FindKey(sLines, FindSection(sLines, sSection), sKey)
                If nKey < 0 Then Return sDefault
                Return sLines(nKey).Substring(sLines(nKey).IndexOf("="c) + 1).Trim()
            End Function

            ''' <summary>
            ''' An existing key line is rewritten as sKey=sValue in the caller's casing, dropping
            ''' its old spacing. A missing key is inserted at the end of its section. A missing
            ''' section is appended at the end of the file together with the key.
            ''' </summary>
            Public Shared Sub WIni(ByVal sFile As String, ByVal sSection As String, ByVal sKey As String, ByVal sValue As String)
                Try
                    Dim lLines As New List(Of String)
                    If File.Exists(sFile) Then lLines.AddRange(File.ReadAllLines(sFile, System.Text.Encoding.UTF8))
                    Dim nSection As Integer = FindSection(lLines.ToArray(), sSection)
                    Dim nKey As Integer = FindKey(lLines.ToArray(), nSection, sKey)
                    If nKey >= 0 Then
                        lLines(nKey) = sKey & "=" & sValue
                    ElseIf nSection >= 0 Then
                        ' nEnd stops at the next line starting with '[' or at the end of the file,
                        ' so the new key goes after any blank lines that trail the section.
                        Dim nEnd As Integer = nSection + 1
                        Do While nEnd < lLines.Count AndAlso Not lLines(nEnd).Trim().StartsWith("[")
                            nEnd += 1
                        Loop
                        lLines.Insert(nEnd, sKey & "=" & sValue)
                    Else
                        lLines.Add("[" & sSection & "]")
                        lLines.Add(sKey & "=" & sValue)
                    End If
                    ' UTF8Encoding(False) writes no byte order mark. Any exception, such as a
                    ' missing folder, is caught and dropped, leaving the file as it was.
                    File.WriteAllLines(sFile, lLines, New System.Text.UTF8Encoding(False))
                Catch ex As Exception
                End Try
            End Sub

            ''' <summary>
            ''' Only the first matching header is returned, so a second section with the same name
            ''' is never read or written.
            ''' </summary>
            Private Shared Function FindSection(ByVal sLines() As String, ByVal sSection As String) As Integer
                For i As Integer = 0 To sLines.Length - 1
                    If String.Equals(sLines(i).Trim(), "[" & sSection & "]", StringComparison.OrdinalIgnoreCase) Then Return i
                Next
                Return -1
            End Function

            Private Shared Function FindKey(ByVal sLines() As String, ByVal nSection As Integer, ByVal sKey As String) As Integer
                If nSection < 0 Then Return -1
                For i As Integer = nSection + 1 To sLines.Length - 1
                    Dim sLine As String = sLines(i).Trim()
                    If sLine.StartsWith("[") Then Exit For
                    Dim nEq As Integer = sLine.IndexOf("="c)
                    ' nEq > 0 skips lines that have no '=' or that start with '='. The part before
                    ' '=' is compared trimmed and without regard to case.
                    If nEq > 0 AndAlso String.Equals(sLine.Substring(0, nEq).Trim(), sKey, StringComparison.OrdinalIgnoreCase) Then Return i
                Next
                Return -1
            End Function
        End Class

        Public Class En
            ''' <summary>
            ''' Turns an address stored by a resolver back into the address. The stored form is
            ''' assumed to be the plainest keyed one: Base64 of the address's UTF-8 bytes, each
            ''' XORed with the key's bytes in turn.
            ''' </summary>
            Public Shared Function ReCdkeyV2(ByVal sText As String, ByVal sKey As String) As String
                ' Invalid Base64 throws FormatException.
                Dim bText() As Byte = Convert.FromBase64String(sText)
                Dim bKey() As Byte = System.Text.Encoding.UTF8.GetBytes(sKey)
                For i As Integer = 0 To bText.Length - 1
                    ' Key bytes repeat: with a 2-byte key, text byte 2 is XORed with key byte 0
                    ' again.
                    bText(i) = bText(i) Xor bKey(i Mod bKey.Length)
                Next
                Return System.Text.Encoding.UTF8.GetString(bText)
            End Function
        End Class
    End Class
End Namespace

Module Tool
    ''' <summary>
    ''' Whether the one character matches the pattern.
    ''' </summary>
    Public Function IsMatchRegexPattern(ByVal c As Char, ByVal pattern As String) As Boolean
        Return System.Text.RegularExpressions.Regex.IsMatch(c.ToString, pattern)
    End Function

    ''' <summary>
    ''' The pieces of the text that match the pattern, joined in their order.
    ''' "-1,234.5円" with "-|\.|[0-9]" gives "-1234.5".
    ''' </summary>
    Public Function GetMatchRegexString(ByVal str As String, ByVal pattern As String) As String
        Dim result As New System.Text.StringBuilder
        For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(str, pattern)
            result.Append(m.Value)
        Next
        Return result.ToString
    End Function

    ''' <summary>
    ''' Whether the text's Shift_JIS byte count is within the limit.
    ''' </summary>
    Public Function IsBelowMaxByteLength(ByVal str As String, ByVal maxByteLength As Integer) As Boolean
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(str) <= maxByteLength
    End Function

    ''' <summary>
    ''' The longest head of the text whose Shift_JIS byte count fits the limit. A two-byte
    ''' character that does not fit whole is left out.
    ''' </summary>
    Public Function GetMaxByteString(ByVal str As String, ByVal maxByteLength As Integer) As String
        Dim sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
        Dim byteCount As Integer = 0
        For i As Integer = 0 To str.Length - 1
            byteCount += sjis.GetByteCount(str.Substring(i, 1))
            If byteCount > maxByteLength Then
                Return str.Substring(0, i)
            End If
        Next
        Return str
    End Function
End Module

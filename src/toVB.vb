Partial Module toVB
    Dim numBrackets As Integer
    ''' <summary>
    ''' (0) is a format string that ConvertFormatting saw assigned to a name, and (1) is that name.
    ''' </summary>
    Dim storedFormat(1) As String
    Dim isRawString As Boolean

    ''' <summary>
    ''' Converts Python source line by line (CRLF or LF line ends), one output line per input line,
    ''' joined with vbCrLf. Each line runs through Convert34, ConvertNewLine, ConvertFormatting,
    ''' ConvertFormatting2, ConvertFormatting3 and Remark; a step that returns "-999" has failed and
    ''' the line goes on as it was before that step.
    ''' </summary>
    Public Function ConvertCode(s1 As String) As String
        Dim sa() As String = Split(Replace(s1, vbCrLf, vbLf), vbLf)
        Dim st1 As String
        Dim s3 As String
        numBrackets = 0
        ReDim storedFormat(1)
        For k1 As Integer = 0 To UBound(sa)
            st1 = sa(k1)
            ' A format string stored by ConvertFormatting takes the place of its name wherever % is
            ' applied to that name (not to a longer name, nor to the s of a %s).
            If storedFormat(1) <> "" Then
                st1 = Regex.Replace(st1, "(?<![\w%])" & Regex.Escape(storedFormat(1)) & "(?=\s*%)", Function(m) storedFormat(0))
            End If
            ' An r or R directly before a quote, not ending a longer name, opens a raw string.
            isRawString = Regex.IsMatch(st1, "(?<!\w)[rR][""']")
            For Each fn As Func(Of String, String) In New Func(Of String, String)() {AddressOf Convert34, AddressOf ConvertNewLine, AddressOf ConvertFormatting, AddressOf ConvertFormatting2, AddressOf ConvertFormatting3, AddressOf Remark}
                s3 = fn(st1)
                If s3 <> "-999" Then st1 = s3
            Next
            ' Takes off each Chr(251) & name & Chr(251) marker that ConvertFormatting appends.
            st1 = Regex.Replace(st1, Chr(251) & "[^" & Chr(251) & "]*" & Chr(251), "")
            ' Brackets opened and not closed on this line count for the lines after it.
            For k2 As Integer = 1 To Len(sa(k1))
                If InStr("([{", Mid(sa(k1), k2, 1)) > 0 Then numBrackets = numBrackets + 1
                If InStr(")]}", Mid(sa(k1), k2, 1)) > 0 And numBrackets > 0 Then numBrackets = numBrackets - 1
            Next
            sa(k1) = st1
        Next
        Return Join(sa, vbCrLf)
    End Function

End Module

Partial Module toVB
    Dim numBrackets As Integer
    Dim isBracket As Integer
    ''' <summary>
    ''' Upper bound 1 gives two elements, indices 0 and 1.
    ''' </summary>
    Dim isFormat(1) As String
    Dim isRawString As Boolean

End Module

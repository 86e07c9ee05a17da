' These functions rewrite single lines of Python source text into VB syntax. They cover newline
' escapes, single-quoted strings, % formatting, str.format calls and # comments. Each one works by
' position: it searches with InStr on a lowercased copy, splices with Left/Mid/Right, and after
' each rewrite searches again, usually from the start. The functions read the module-level flags
' isRawString and numBrackets, and ConvertFormatting also writes storedFormat. ConvertFormatting
' and ConvertFormatting3 return the text "-999" when they cannot parse a line. ConvertFormatting
' counts quote parity before each %s, so it accepts lines that ConvertNewLine has already split
' around a %s.
Partial Module toVB

    ''' <summary>
    ''' Replaces each \n escape with a concatenated vbNewLine, closing and reopening the literal
    ''' around it. It then splits any %s that sits inside a literal into its own " + %s + " piece.
    ''' Every rewrite removes the \n it found, so restarting the search at position 1 still ends the
    ''' loop.
    ''' </summary>
    Private Function ConvertNewLine(s1 As String) As String
        Dim k1 As Integer
        Dim st1 As String
        st1 = s1
        Do
            k1 = InStr(1, LCase(st1), "\n")
            ' Raw strings and lines with string.translate are left as they are, because k1 = 0
            ' goes straight to Exit Do.
            If isRawString Then k1 = 0
            If InStr(1, LCase(st1), "string.translate") > 0 Then k1 = 0
            If k1 > 0 Then
                ' Example: "a\nb" has k3 = 3, so the result is "a" + vbNewLine + "b". A bare "\n"
                ' becomes "" + vbNewLine + "".
                Dim s3 As String = st1
                Dim k3 As Integer = k1
                ' Or and OrElse have equal precedence here, so this reads (k3 < 3 OrElse not after
                ' %s) Or next char is a quote. The literal is left unclosed only when \n directly
                ' follows %s and is not the last thing before the closing quote. The k3 < 3 guard
                ' keeps Mid from starting below 1.
                If k3 < 3 OrElse Mid(LCase(s3), k3 - 2, 2) <> "%s" Or Mid(LCase(s3), k3 + 2, 1) = """" Then
                    st1 = Left(s3, k3 - 1) & """ + vbNewLine + "
                Else
                    st1 = Left(s3, k3 - 1) & " + vbNewLine + "
                End If
                ' The literal is reopened unless %s directly follows. In that case
                ' ConvertFormatting later sees even quote parity and inserts the item bare.
                If Mid(LCase(s3), k3 + 2, 2) <> "%s" Then
                    st1 = st1 & """" & Right(s3, Len(s3) - k3 - 1)
                Else
                    st1 = st1 & Right(s3, Len(s3) - k3 - 1)
                End If
            Else
                Exit Do
            End If
        Loop
        ' k0 moves forward past each %s it checks, instead of restarting at 1, so a split %s is
        ' not split again.
        Dim k0 As Integer = 1
        Do
            k1 = InStr(k0, LCase(st1), "%s")
            If InStr(1, LCase(st1), "strftime(") > 0 Then k1 = 0
            If k1 > 0 Then
                Dim s3 As String = st1
                Dim k4 As Integer = 0
                For ii As Integer = k1 To 1 Step -1
                    If Mid(st1, ii, 1) = """" Then k4 = k4 + 1
                Next
                ' The quotes counted are those before the %. An odd count means the %s is inside a
                ' literal. After the split, the same %s is found again four characters on, now
                ' with an even count, and is left alone.
                If Int(k4 / 2) <> k4 / 2 Then   ' look for odd quote marks
                    st1 = (Mid(st1, 1, k1 - 1)) & """ + %s + """ & (Mid(st1, k1 + 2, Len(st1) - (k1 + 1)))
                End If
                k0 = k1 + 1
            Else
                Exit Do
            End If
        Loop

        Return st1
    End Function

    ''' <summary>
    ''' Turns single-quoted strings into double-quoted ones. Each quote character is swapped in
    ''' place, so lengths and positions stay valid as the scan moves forward.
    ''' </summary>
    Private Function Convert34(s1 As String) As String
        Dim ss As String
        Dim k1 As Integer
        Dim n1 As Integer
        Dim k3 As Integer
        Dim k4 As Integer
        ' VB's LTrim removes only spaces. st3 keeps the trimmed length so the same number of
        ' spaces can be put back at the end.
        ss = LTrim(s1)
        Dim st3 As String
        st3 = ss

        k1 = 1
        Do
            k1 = InStr(k1, LCase(ss), "'")
            If k1 > 0 Then
                k4 = 0
                ' An odd number of double quotes from the apostrophe to the end puts it inside a
                ' double-quoted string. k1 = 0 then ends the loop, so later apostrophes on the
                ' line are not converted either.
                For k3 = k1 To Len(ss)
                    If Mid(ss, k3, 1) = """" Then
                        k4 = k4 + 1
                    End If
                Next
                If Int(k4 / 2) <> k4 / 2 Then   ' look for odd quote marks
                    k1 = 0  ' no quoted string, so assume single quote is a mark part of a name
                End If
            End If

            ' n1 becomes 1 only when a non-space character comes before the apostrophe on the same
            ' physical line. The backward scan stops at a line feed.
            n1 = 0
            For k3 = k1 - 1 To 1 Step -1
                If Mid(ss, k3, 1) = vbLf Then
                    Exit For
                ElseIf Mid(ss, k3, 1) <> " " Then
                    n1 = 1
                    Exit For
                End If
            Next

            ' Outside brackets, an apostrophe at position 1 or preceded only by spaces ends the
            ' conversion. Inside brackets, any apostrophe found is converted.
            If numBrackets = 0 Then
                If k1 > 1 And n1 = 1 Then
                    Mid(ss, k1, 1) = """"
                Else
                    Exit Do
                End If
            Else
                If k1 > 0 Then
                    Mid(ss, k1, 1) = """"
                Else
                    Exit Do
                End If
            End If
            k1 = k1 + 1
        Loop

        ' Example: s1 = "   x = 'a'" loses three spaces to LTrim, and they are restored here in
        ' front of x = "a".
        ss = Space(Len(s1) - Len(st3)) & ss

        Return ss
    End Function

    ''' <summary>
    ''' Rewrites Python % formatting into concatenated .toString pieces. Failure is returned as
    ''' "-999".
    ''' </summary>
    Private Function ConvertFormatting(s1 As String) As String
        Dim k0 As Integer
        Dim k1 As Integer
        Dim k2 As Integer
        Dim ss As String
        Dim s2 As String
        Dim s3 As String
        Dim k3 As Integer
        Dim k4 As Integer
        Dim k5 As Integer
        Dim m1 As Integer
        Dim m2 As Integer
        ' n1 is the last used index of sa, so the first item lands at index 0, matching the
        ' counter k3 used in the substitution loops.
        Dim n1 As Integer = -1
        Dim sa() As String
        s3 = s1
        ss = ""

        ' Lines with strftime( and lines that look like a for ... in loop are returned untouched.
        If InStr(1, LCase(s3), "strftime(") > 0 Then
            Return s3
        End If

        If InStr(1, LCase(s3), "for ") > 0 And InStr(1, LCase(s3), "in ") > 0 Then
            Return s3
        End If

        ' Every %i and every %x becomes %s. The % sign is kept and only the letter is replaced.
        k1 = InStr(1, LCase(s3), "%i")
        Do While k1 > 0
            s3 = Mid(s3, 1, k1) & "s" & (Mid(s3, k1 + 2, Len(s3) - (k1 + 1)))
            k1 = InStr(1, LCase(s3), "%i")
        Loop

        ' Same in-place letter swap as the %i loop, applied to %x.
        Do
            k1 = InStr(1, LCase(s3), "%x")
            If k1 > 0 Then
                s3 = Mid(s3, 1, k1) & "s" & (Mid(s3, k1 + 2, Len(s3) - (k1 + 1)))
            Else
                Exit Do
            End If
        Loop

        k1 = InStr(1, LCase(s3), "%s")
        If k1 > 0 Then
            ' A "% (" means the operand is a tuple. ss takes the text from the second ")" of the
            ' first "))" onward, which is the close of an enclosing call. It is appended once
            ' substitutions are done.
            k3 = InStr(1, LCase(s3), "% (")
            If k3 > 0 Then
                k4 = InStr(k3, s3, "))")
                If k4 > 0 And k4 < Len(s3) + 1 Then
                    ss = (Mid(s3, k4 + 1, Len(s3) - k4 + 2))
                End If
                k3 = k3 + 2
                Do
                    k1 = InStr(k3 + 1, s3, ",")
                    ' A comma right after "))" belongs to the enclosing call, so the tuple's last
                    ' item is taken up to the next ")" instead.
                    If k1 > 2 Then
                        If Mid(s3, k1 - 2, 2) = "))" Then
                            k1 = 0
                        End If
                    End If
                    If k1 > 0 Then
                        n1 = n1 + 1
                        ReDim Preserve sa(0 To n1)
                        ' Items are split at every comma and each is wrapped as (item).toString. A
                        ' missing closing ")" gives "-999".
                        sa(n1) = "(" & Trim(Mid(s3, k3 + 1, k1 - (k3 + 1))) & ").toString"
                        k3 = k1
                    Else
                        k1 = InStr(k3 + 1, s3, ")")
                        n1 = n1 + 1
                        ReDim Preserve sa(0 To n1)
                        If k1 = 0 Then
                            Return "-999"
                        End If
                        sa(n1) = "(" & Trim(Mid(s3, k3 + 1, k1 - (k3 + 1))) & ").toString"
                        Exit Do
                    End If
                Loop
                k3 = InStr(1, LCase(s3), "% (")
                ' Example: s = "%s %s" % (a, b) leaves sa = {(a).toString, (b).toString} and s3 =
                ' s = "%s %s".
                s3 = RTrim(Left(s3, k3 - 1))
            Else
                k3 = InStr(1, LCase(s3), "% ")  ' as in % Userid
                ' With no "% ", the scan skips each %s and stops at the first % followed by
                ' anything else. k3 ends one before that %, or -1 when there is none.
                If k3 = 0 Then
                    m2 = 1
                    Do
                        k3 = InStr(m2, s3, "%")
                        If k3 = 0 Or Mid(LCase(s3), k3 + 1, 1) <> "s" Then
                            k3 = k3 - 1
                            Exit Do
                        Else
                            m2 = k3 + 1
                        End If
                    Loop
                End If
                ' if there is more than one format operator (%s) on the line
                ' choose the first one before the items to be formatted
                ' for example:  s = "%s %s %s" % (dFileDate,lFileSize,sFileName)
                ' assume that formatting variables appear after a space
                k3 = k3 + 1
                ' The single operand runs from after the operator up to the first ")" or to the
                ' line end. The ")" and anything after it go into ss.
                k2 = Len(s3) + 1
                If k3 > 0 Then
                    k4 = InStr(k3, s3, ")")
                    If k4 > 0 And k4 < k2 Then
                        k2 = k4
                        ss = (Mid(s3, k4, Len(s3) - k4 + 1))
                    End If
                End If
                n1 = n1 + 1
                ReDim Preserve sa(0 To n1)
                ' Example: print("Hi %s" % name) gives sa(0) = (name).toString and ss = ")". It
                ' later becomes print("Hi " + (name).toString + "").
                sa(n1) = "(" & Trim(Mid(s3, k3 + 1, k2 - (k3 + 1))) & ").toString"
                ' instead of:
                ' s = "%s %s %s" % ((dFileDate.toString),(lfileSize.toString),(sFileName.toString))
                ' change to:
                ' s = dFileDate.toString + " " + lfileSize.toString + " " + sFFileName.toString
                k3 = InStr(1, LCase(s3), "% ")  ' as in % Userid
                If k3 = 0 Then
                    m1 = 1
                    m2 = 0
                    Do ' move back to start of format specifier
                        k4 = InStr(m1, LCase(s3), "%")
                        If k4 = 0 Then
                            Exit Do
                        Else
                            If Mid(LCase(s3), k4 + 1, 1) <> "s" Then
                                m2 = k4
                                Exit Do
                            Else
                                m1 = k4 + 1
                            End If
                        End If
                    Loop
                End If
                If k3 > 0 Then
                    s3 = RTrim(Left(s3, k3 - 1))
                ElseIf m2 > 0 Then
                    ' k4 still holds the position of the first % not followed by s, found by the
                    ' loop above.
                    s3 = RTrim(Left(s3, k4 - 1))
                Else
                    ' check for text followed by an equals
                    ' example:  lFileCount = "%s" % (dFileDate)
                    k2 = InStr(1, LCase(s3), "=")
                    ' With no "%" operator to cut at, the right side of "=" goes to storedFormat(0)
                    ' and the assigned name to storedFormat(1), and an empty line is returned.
                    storedFormat(0) = Trim(Mid(s3, k2 + 1, Len(s3) - k2))
                    ' The backward walk starts at k2 - 2 to skip one space before "=". It stops
                    ' after the previous space or CrLf. For lFileCount = "%s" no space is found,
                    ' so k1 stays 1 and storedFormat(1) becomes lFileCount.
                    k1 = 1
                    For k5 = k2 - 2 To 1 Step -1
                        If Mid(s3, k5, 1) = " " Then
                            k1 = k5 + 1
                            Exit For
                        ElseIf Mid(s3, k5, 2) = vbCrLf Then
                            k1 = k5 + 2
                            Exit For
                        End If
                    Next
                    ' storedFormat(0) has already been assigned at this point. When there is no
                    ' "=", it holds the whole trimmed line.
                    If k2 = 0 Then
                        Return "-999"
                    Else
                        storedFormat(1) = Mid(s3, k1, k2 - 1 - k1)
                        s3 = ""
                    End If
                    Return s3
                End If
            End If
        End If

        k3 = 0
        Do
            s2 = s3
            k1 = InStr(1, LCase(s3), "%s")
            If k1 > 0 Then
                ' k5 is 1 when an odd number of double quotes before the %s puts it inside a literal.
                k5 = (Len(Left(s2, k1)) - Len(Replace(Left(s2, k1), """", ""))) Mod 2
                ' More %s markers than collected items gives "-999".
                If k3 > sa.Length - 1 Then
                    Return "-999"
                End If
                If k5 = 1 Then
                    s3 = Left(s2, k1 - 1) & """ + " & sa(k3) & " + """
                Else
                    ' A %s that ConvertNewLine split out of its literal is replaced bare.
                    s3 = Left(s2, k1 - 1) & sa(k3)
                End If
                ' Two characters are dropped, removing the %s itself.
                s3 = s3 & Right(s2, Len(s2) - k1 - 1)
                k3 = k3 + 1
            Else
                ' The tail in ss is appended only if at least one %s was replaced.
                If k3 > 0 Then
                    s3 = s3 & ss
                End If
                Exit Do
            End If
        Loop

        k1 = InStr(1, LCase(s3), "%.")
        k5 = InStr(1, LCase(s3), "'")
        If k5 > 0 And k5 < k1 Then
            k1 = 0  ' then % is part a filename
        End If
        ' Only a four-character specifier with a single digit, like %.2f, is handled. Any other
        ' character in the fourth position turns this pass off.
        If Mid(LCase(s3), k1 + 3, 1) <> "f" Then
            k1 = 0
        End If
        ' This pass needs a tuple operand. On a line with no %s, n1 is still -1, so these items
        ' start at index 0, matching k3 below.
        If k1 > 0 Then
            k3 = InStr(1, LCase(s3), "% (")
            If k3 = 0 Then
                Return "-999"
            End If
            k4 = InStr(k3, s3, "))")
            If k4 > 0 And k4 < Len(s3) + 1 Then
                ss = (Mid(s3, k4 + 1, Len(s3) - k4 + 2))
            End If

            If k3 > 0 Then
                k3 = k3 + 2
                Do
                    k1 = InStr(k3 + 1, s3, ",")
                    If k1 > 2 Then
                        If Mid(s3, k1 - 2, 2) = "))" Then
                            k1 = 0
                        End If
                    End If
                    If k1 > 0 Then
                        n1 = n1 + 1
                        ReDim Preserve sa(0 To n1)
                        sa(n1) = "(" & Trim(Mid(s3, k3 + 1, k1 - (k3 + 1))) & ").toString"
                        k3 = k1
                    Else
                        k1 = InStr(k3 + 1, s3, ")")
                        n1 = n1 + 1
                        ReDim Preserve sa(0 To n1)
                        sa(n1) = "(" & Trim(Mid(s3, k3 + 1, k1 - (k3 + 1))) & ").toString"
                        Exit Do
                    End If
                Loop
                k3 = InStr(1, LCase(s3), "% (")
                s3 = RTrim(Left(s3, k3 - 1))
            Else
                k3 = InStr(1, LCase(s3), "% ")  ' as in % Userid
                k3 = k3 + 1
                k2 = Len(s3) + 1
                n1 = n1 + 1
                ReDim Preserve sa(0 To n1)
                sa(n1) = "(" & Trim(Mid(s3, k3 + 1, k2 - (k3 + 1))) & ").toString"
                k3 = InStr(1, LCase(s3), "% ")  ' as in % Userid
                s3 = RTrim(Left(s3, k3 - 1))
            End If
        End If

        k3 = 0
        Do
            s2 = s3
            k1 = InStr(1, LCase(s3), "%.")
            k5 = InStr(1, LCase(s3), "'")
            If k5 > 0 And k5 < k1 Then
                k1 = 0
            End If
            If Mid(LCase(s3), k1 + 3, 1) <> "f" Then
                k1 = 0
            End If
            If k1 > 0 Then
                ' k2 and k0 are the outermost brackets of the (item).toString wrapper, so ss4 is
                ' the bare item expression.
                k2 = InStr(1, sa(k3), "(")
                Dim ss4 As String
                For k4 = Len(sa(k3)) To 1 Step -1
                    If Mid(sa(k3), k4, 1) = ")" Then
                        k0 = k4
                        Exit For
                    End If
                Next
                ss4 = Mid(sa(k3), k2 + 1, k0 - k2 - 1)
                ' Example: item (x).toString with %.2f becomes (x.ToString("F2",
                ' CultureInfo.InvariantCulture)).
                sa(k3) = Mid(sa(k3), 1, k2) & ss4 & ".ToString(""F" & Mid(LCase(s3), k1 + 2, 1) & """, CultureInfo.InvariantCulture))"
                ' The literal is left closed when the specifier directly follows "vbNewLine + ".
                ' Otherwise it is quoted around the item like an in-literal %s.
                If k1 < 13 OrElse Mid(LCase(s2), k1 - 12, 12) <> "vbnewline + " Then
                    s3 = Left(s2, k1 - 1) & """ + " & sa(k3) & " + """
                Else
                    s3 = Left(s2, k1 - 1) & sa(k3)
                End If
                ' Four characters are dropped, removing the specifier, for example %.2f.
                s3 = s3 & Right(s2, Len(s2) - k1 - 3)
                ' Each converted expression is also appended after the text, enclosed between two
                ' Chr(251) characters.
                s3 = s3 & Chr(251) & ss4 & Chr(251)
                k3 = k3 + 1
            Else
                If k3 > 0 Then
                    s3 = s3 & ss
                End If
                Exit Do
            End If
        Loop

        Return s3
    End Function

    ''' <summary>
    ''' Handles %(key)s placeholders with a single mapping operand after "% ". Each placeholder
    ''' becomes " + operand("key") + ". All three markers %(, )s and "% " must be present, or the
    ''' line comes back unchanged.
    ''' </summary>
    Private Function ConvertFormatting2(s1 As String) As String
        Dim k1 As Integer
        Dim k2 As Integer
        Dim ss As String
        Dim s3 As String
        Dim s4 As String = ""
        Dim i1 As Integer
        Dim i2 As Integer
        s3 = s1
        k1 = InStr(1, LCase(s3), "%(")
        k2 = InStr(1, LCase(s3), ")s")
        i1 = InStr(1, LCase(s3), "% ")
        If k1 > 0 And k2 > 0 And i1 > 0 Then

            ss = Trim(Mid(s3, i1 + 1, Len(s3) - i1))
            ' The operand ends at a "," or ")" outside its own brackets, such as the end of an
            ' enclosing call. s4 keeps that rest of the line and it is added back at the end.
            k2 = 0
            ' k2 tracks bracket depth. A ")" that drops below zero, or a comma at depth zero, ends
            ' the operand.
            For k1 = 1 To Len(ss)
                If Mid(ss, k1, 1) = "(" Then k2 = k2 + 1
                If Mid(ss, k1, 1) = ")" Then k2 = k2 - 1
                If k2 < 0 Or (k2 = 0 And Mid(ss, k1, 1) = ",") Then
                    s4 = Mid(ss, k1)
                    ss = RTrim(Left(ss, k1 - 1))
                    Exit For
                End If
            Next
            i2 = 1
            Do
                k1 = InStr(i2, LCase(s3), "%(")
                k2 = InStr(i2, LCase(s3), ")s")
                If k1 > 0 And k2 > 0 Then
                    ' Example: "Hi %(name)s" % d becomes "Hi " + d("name") + "" % d. The cut below
                    ' then removes the % d.
                    s3 = Mid(s3, 1, k1 - 1) & Chr(34) & " + " & ss & "(" & Chr(34) & Mid(s3, k1 + 2, k2 - k1 - 2) & Chr(34) & ")" & " + " & Chr(34) & Mid(s3, k2 + 2, Len(s3) - (k2 + 1))
                Else
                    ' When no placeholders are left, everything from "% " on is replaced by the
                    ' saved rest of the line in s4.
                    i1 = InStr(1, LCase(s3), "% ")
                    s3 = Mid(s3, 1, i1 - 1) & s4
                    Exit Do
                End If
            Loop
        End If
        Return s3
    End Function

    ''' <summary>
    ''' Rewrites "...{n}...".format(args) into concatenation. The arguments are collected as
    ''' (arg).toString items in order, and each {n} is replaced by item n. Lines without .format
    ''' come back unchanged, and a .format line with no "{" gives "-999".
    ''' </summary>
    Private Function ConvertFormatting3(s1 As String) As String
        Dim k1 As Integer
        Dim s2 As String
        Dim s3 As String
        Dim ss As String
        Dim i1 As Integer
        Dim i2 As Integer
        Dim k3 As Integer
        Dim i3 As Integer
        Dim k5 As Integer
        Dim n1 As Integer = -1
        Dim sa() As String
        s3 = s1
        ss = ""
        i1 = InStr(1, LCase(s3), ".format")
        If i1 > 0 Then
            i2 = InStr(1, LCase(s3), "{")
            If i2 = 0 Then
                Return "-999"
            End If
            ' ".format" is seven characters, so i3 is the position of the "(" that opens the
            ' argument list.
            i3 = i1 + 7

            If i3 > 0 Then

                i2 = i3
                ' As in ConvertFormatting, the text from the second ")" of "))" onward is kept in
                ' ss and appended after substitution.
                k5 = (InStr(i2, s3, "))"))
                If k5 > 0 And k5 < Len(s3) + 1 Then
                    ss = (Mid(s3, k5 + 1, Len(s3) - k5 + 2))
                End If
                Do
                    k1 = InStr(i3 + 1, s3, ",")
                    If k1 > 2 Then
                        If Mid(s3, k1 - 2, 2) = "))" Then
                            k1 = 0
                        End If
                    End If
                    If k1 > 0 Then
                        n1 = n1 + 1
                        ReDim Preserve sa(0 To n1)
                        sa(n1) = "(" & Trim(Mid(s3, i3 + 1, k1 - (i3 + 1))) & ").toString"
                        i3 = k1
                    Else
                        k1 = InStr(i3 + 1, s3, ")")
                        n1 = n1 + 1
                        ReDim Preserve sa(0 To n1)
                        If k1 = 0 Then
                            Return "-999"
                        End If
                        sa(n1) = "(" & Trim(Mid(s3, i3 + 1, k1 - (i3 + 1))) & ").toString"
                        Exit Do
                    End If
                Loop
                ' The text is cut just before .format, leaving only the string being formatted.
                i2 = InStr(1, LCase(s3), ".format")
                s3 = RTrim(Left(s3, i2 - 1))
            End If
        Else
            Return s3
        End If

        i2 = 0
        Do
            s2 = s3
            k1 = InStr(1, LCase(s3), "{")
            If k1 > 0 Then
                k3 = InStr(k1, LCase(s3), "}")
                If k3 = 0 Then
                    Return "-999"
                End If
                ' Val reads the digits between the braces. Text that is not a number reads as 0.
                i3 = Val(Mid(s3, k1 + 1, k3 - 1 - k1))
                ' s1 = "abc {0}, {1} and {0} more text".FormatString( "This is some ", "text")
                ' change to: s3 = "abc" + "This is some" + ", " + "text" + " and " + "This is some" + " more text"
                s3 = Left(s2, k1 - 1) & """ + " & sa(i3) & " + """
                ' Exactly three characters are dropped, so only single-digit placeholders like {0}
                ' are removed cleanly. Example: "a {0} b".format(x) becomes "a " + (x).toString +
                ' " b".
                s3 = s3 & Right(s2, Len(s2) - k1 - 2)
                i2 = i2 + 1
            Else
                If i2 > 0 Then
                    s3 = s3 & ss
                End If
                Exit Do
            End If
        Loop
        Return s3
    End Function

    ''' <summary>
    ''' Turns the first # on the line into a VB ' comment marker, wherever it appears. Any later #
    ''' characters are kept as they are.
    ''' </summary>
    Private Function Remark(st As String) As String
        Dim s2 As String
        Dim k1 As Integer
        s2 = st
        k1 = InStr(1, s2, "#")
        If k1 > 0 Then
            Return Mid(s2, 1, k1 - 1) & "'" & (Mid(s2, k1 + 1, Len(s2) - (k1 - 1)))
        Else
            Return s2
        End If
    End Function

End Module

''' <summary>
''' Each test calls ConvertCode as the window's Convert button does. They share one class because
''' the module's state is shared, so they must not run in parallel.
''' </summary>
Public Class ConvertCodeTests

    <Fact>
    Public Sub CommentsBecomeRemarksLineByLine()
        ' The input ends lines with vbLf, but the expected output joins them with vbCrLf, and the
        ' trailing vbLf leaves an empty last line. Remark turns only the first "#" on each line
        ' into "'".
        Assert.Equal("' a comment" & vbCrLf & "x = 1  ' note" & vbCrLf & "", ConvertCode("# a comment" & vbCrLf & "x = 1  # note" & vbLf))
        Assert.Equal("", ConvertCode(""))
    End Sub

    <Fact>
    Public Sub SingleQuotesBecomeDoubleQuotesAlsoOnContinuationLines()
        Assert.Equal("x = ""a""  ' note", ConvertCode("x = 'a'  # note"))
        ' The apostrophe before b starts its line, yet it is expected to be converted; Convert34
        ' does that only while numBrackets is not 0.
        Assert.Equal("foo(a," & vbCrLf & "    ""b"")", ConvertCode("foo(a," & vbLf & "    'b')"))
        ' Outside brackets an apostrophe that starts its line is left alone.
        Assert.Equal("    'b')", ConvertCode("    'b')"))
    End Sub

    <Fact>
    Public Sub NewLineEscapesBreakTheLiteralButNotInRawStrings()
        ' The \n becomes a closing quote, " + vbNewLine + " and a reopening quote, because no %s
        ' sits next to it in ConvertNewLine.
        Assert.Equal("print(""Hello"" + vbNewLine + ""World"")", ConvertCode("print('Hello\nWorld')"))
        ' The \n is expected to stay, matching ConvertNewLine's immediate exit when isRawString is
        ' set.
        Assert.Equal("p = r""\d+\n""", ConvertCode("p = r""\d+\n"""))
    End Sub

    <Fact>
    Public Sub PercentFormattingWithTupleAndSingleOperand()
        ' Each %s lies after an odd number of double quotes, so it is replaced as " + (a).toString
        ' + ". That leaves empty "" literals at both ends.
        Assert.Equal("print("""" + (a).toString + "" is "" + (b).toString + """")", ConvertCode("print(""%s is %s"" % (a, b))"))
        ' With no ")" after the operand, the single operand runs to the end of the line.
        Assert.Equal("s = ""Hi "" + (name).toString + ""!""", ConvertCode("s = ""Hi %s!"" % name"))
    End Sub

    <Fact>
    Public Sub PercentIAndPercentXComeOutOfTheLiteral()
        Assert.Equal("print("""" + (a).toString + "" of "" + (b).toString + """")", ConvertCode("print(""%i of %i"" % (a, b))"))
        Assert.Equal("print("""" + (n).toString + """")", ConvertCode("print(""%x"" % n)"))
    End Sub

    <Fact>
    Public Sub PercentFixedPointTakesOnlyItsOwnBracket()
        ' The digit after "%." picks the format, so %.2f gives "F2".
        Assert.Equal("print("""" + (total.ToString(""F2"", CultureInfo.InvariantCulture)) + """")", ConvertCode("print(""%.2f"" % (total))"))
        Assert.Equal("print("""" + (a.ToString(""F2"", CultureInfo.InvariantCulture)) + "" and "" + (b.ToString(""F1"", CultureInfo.InvariantCulture)) + """")", ConvertCode("print(""%.2f and %.1f"" % (a, b))"))
        Assert.Equal("f.write("""" + (x.ToString(""F2"", CultureInfo.InvariantCulture)) + """" + vbNewLine + """")", ConvertCode("f.write(""%.2f\n"" % (x))"))
    End Sub

    <Fact>
    Public Sub StoredFormatStringIsUsedWhereItsNameIsFormatted()
        ' The "fmt =" line is expected to come out empty while its string is reused for fmt. The
        ' name myfmt does not match, so that line stays as it is.
        Assert.Equal("" & vbCrLf & "print("""" + (n).toString + "" items"")" & vbCrLf & "print(myfmt % n)",
                     ConvertCode("fmt = ""%s items""" & vbLf & "print(fmt % n)" & vbLf & "print(myfmt % n)"))
        ' The stored string is forgotten at the next call.
        Assert.Equal("print(fmt % n)", ConvertCode("print(fmt % n)"))
    End Sub

    <Fact>
    Public Sub FormatStringNamedSWithNoOperatorEnds()
        ' The call runs on a task with a 10-second wait, so a call that never returns fails the
        ' test instead of blocking the run.
        Dim t = Task.Run(Function() ConvertCode("s = ""%s items""" & vbLf & "print(s % n)"))
        Assert.True(t.Wait(10000), "ConvertCode did not return")
        Assert.Equal("" & vbCrLf & "print("""" + (n).toString + "" items"")", t.Result)
    End Sub

    <Fact>
    Public Sub NamedPlaceholdersIndexTheOperand()
        ' ConvertFormatting2 keeps everything before "% ", including the space before it, so
        ' TrimEnd drops that trailing space.
        Assert.Equal("msg = ""Hi "" + info(""user"") + ""!""", ConvertCode("msg = ""Hi %(user)s!"" % info").TrimEnd())
        ' Inside a call the operand ends at the call's ")", which stays after the concatenation.
        Assert.Equal("foo(""Hi "" + info(""user"") + ""!"" )", ConvertCode("foo(""Hi %(user)s!"" % info)"))
    End Sub

    <Fact>
    Public Sub FormatCallBecomesConcatenation()
        ' Val reads each index, so both {0} take a.
        Assert.Equal("t = """" + (a).toString + "", "" + (b).toString + "" and "" + (a).toString + """"", ConvertCode("t = ""{0}, {1} and {0}"".format(a, b)"))
    End Sub

    <Fact>
    Public Sub FailingStepKeepsItsLine()
        ' Without "{", ConvertFormatting3 returns "-999", yet the line is expected unchanged.
        Assert.Equal("q = fmt.format(a)", ConvertCode("q = fmt.format(a)"))
        ' Without "% (", the %.Nf branch of ConvertFormatting returns "-999".
        Assert.Equal("print(""%.2f"" % total)", ConvertCode("print(""%.2f"" % total)"))
    End Sub

End Class

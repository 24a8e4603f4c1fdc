''' <summary>
''' Translates a Python source file into Visual Basic text, one input line at a time, and returns
''' the whole translation as a single string that Main prints. For each line, PythonRead first
''' closes every open block whose opening line was indented at least as far as this line, emitting
''' the matching End lines. It then scans the line character by character, rewriting keywords,
''' print, input, range, randint, comparisons and assignments into strVB. The module-level fields
''' are shared scratch state between PythonRead and RandInt, so RandInt only works while str1 holds
''' the current line and strVB its partial translation. Open blocks live in a stack formed by the
''' parallel arrays Blocks and BlocksNumIndent, indexed by NumIndent. Variable declarations are
''' gathered in ClassMembers and placed ahead of the translated body, and top-level statements are
''' wrapped in a Start, ProgramEnd or Main sub.
''' </summary>
Module Module1

    ''' <summary>
    ''' Scratch character positions shared by several steps of PythonRead and by RandInt. RandInt
    ''' overwrites pos1 and pos2, so a caller cannot keep a value in them across a RandInt call.
    ''' </summary>
    Dim pos1, pos2, pos3, pos4 As Integer
    ''' <summary>
    ''' str1 holds the current input line and str3 the token read since the last flush into strVB.
    ''' The str2 fields are short-lived temporaries that are reused by different rewrites.
    ''' </summary>
    Dim str1, str2a, str2b, str2c, str2d, str2e, str3 As String
    ''' <summary>
    ''' numParenthesis is the parenthesis depth during the nested scans. RandInt saves and restores
    ''' it, so an enclosing print scan keeps its own depth.
    ''' </summary>
    Dim numParenthesis, numBrackets, numQuotes As Integer
    ''' <summary>
    ''' The Visual Basic text being built for the current line. It is cleared at the start of every
    ''' line.
    ''' </summary>
    Dim strVB As String
    ''' <summary>
    ''' End lines for blocks closed by the current line. They are placed in front of that line's
    ''' translation.
    ''' </summary>
    Dim EndOfLine As String

    ''' <summary>
    ''' Arguments split out by the range( and randint( scans. numParams is the index of the last
    ''' filled slot, and -1 means none.
    ''' </summary>
    Dim params(10) As String
    Dim numParams As Integer = -1

    ''' <summary>
    ''' Writes the translation of the Python file named by the first argument to standard output.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        ' Without a file argument the usage text is printed and the exit code is 1. A successful
        ' run returns 0.
        If args.Length = 0 Then
            Console.WriteLine("Usage: PY2VB file.py")
            Return 1
        End If
        ' The complete translation, declarations and wrappers included, is written with a single
        ' WriteLine.
        Console.WriteLine(PythonRead(args(0)))
        Return 0
    End Function

    ''' <summary>
    ''' Reads the file line by line and appends one entry to Lines for each input line, blank ones
    ''' included. After the loop it adds the ProgramEnd header, turns a def that holds a return into
    ''' a Function, joins the lines, closes the blocks still open, and wraps the result with
    ''' ClassMembers and a Main sub when no def or class was seen.
    ''' </summary>
    Public Function PythonRead(ByVal InputFile As String) As String

        Dim CurChar As String
        Dim SubChar As String
        Dim TmpStr As String

        ' One translated entry per input line, which may be prefixed by End lines or a Start
        ' header. NumLines is the index of the last entry, or -1 before the first line.
        Dim Lines() As String = {}
        Dim NumLines As Integer = -1

        ' Holds "Private name As Type" declarations, one per line. It is also searched for " name
        ' " to avoid declaring a name twice: "Private x As Integer" contains " x ".
        Dim ClassMembers As String = Nothing

        Dim AddVBVar As Boolean = False
        Dim VarType As String = Nothing

        ' These per-line flags are reset at the top of each loop pass. CanAssign is cleared on
        ' control lines so that an "=" inside a condition is not treated as an assignment.
        Dim CanAssign As Boolean = True
        Dim AddElse2 As Boolean = True
        Dim AddThen As Boolean = True

        ' Position in str1 of the space that follows "if", "elif" or "while", as used by the " in
        ' " rewrite.
        Dim ifpos As Integer = 0
        Dim ForLoop As Boolean = True

        Dim PrintStr As Boolean = True

        ' Set by "return "; when the enclosing def closes, it makes that def close as End Function
        ' and is then cleared.
        Dim AddedSub As Boolean = False

        ' NumIndent is the depth of the open-block stack. PrevNumIndent is the output indent
        ' level, in steps of four spaces, for the current line.
        Dim NumIndent As Integer = 0

        Dim PrevNumIndent As Integer = 0

        ' Blocks holds the kind of each open block ("if", "while", "for", "class", "sub" or
        ' "try"). BlocksNumIndent holds the Python indentation width of the line that opened it.
        Dim Blocks() As String = Nothing
        Dim BlocksNumIndent() As Integer = Nothing
        Dim LineIndent As Integer
        Dim ForVar As String

        ' Positions in strVB where the arguments of a % format are spliced in, in order.
        ' ReplaceCharPos is the last used index.
        Dim ReplaceCharLine() As String = Nothing
        Dim ReplaceCharPos As Integer = -1
        ' AddSub is set by the first def or class and is never cleared again. StartOpen means a
        ' "Public Sub Start()" header has been emitted and still needs its End Sub.
        Dim AddSub As Boolean = False
        Dim StartOpen As Boolean = False

        Dim FileReader As System.IO.StreamReader
        ' The reader is closed after the loop, once every line has been read.
        FileReader = FileIO.FileSystem.OpenTextFileReader(InputFile)

        ' DefLine is the index in Lines that the most recent def line will occupy. It is used
        ' later to rename that line's Sub to Function.
        Dim DefLine As Integer
        ' SubNum is reused for three jobs: as a close-blocks switch, as a found flag in the
        ' list-append rewrite, and at the end as a "ProgramEnd inserted" flag.
        Dim SubNum As Integer = 0

        Dim QuotesBefore As Integer = 0

        Dim AddTry As Boolean = False
        ' InTripleQuotes carries over from line to line. MultilineComment captures its value at
        ' the start of each line.
        Dim InTripleQuotes As Boolean = False
        Dim MultilineComment As Boolean = False
        ' The line ending that print should emit. The text "vbNewLine" marks the default case,
        ' which becomes WriteLine; end= replaces it with its literal text.
        Dim EchoStr As String = ""

        ' Index 0 serves as the empty-stack base, with BlocksNumIndent(0) equal to 0. This makes
        ' Blocks(NumIndent) readable before any block is opened.
        ReDim Blocks(0)
        ReDim BlocksNumIndent(0)

        AddedSub = False
        While FileReader.EndOfStream = False

            ' RTrim removes trailing whitespace, so the end checks below, such as the trailing
            ' colon, see the last real character.
            str1 = RTrim(FileReader.ReadLine)


            PrevNumIndent = NumIndent
            strVB = ""
            str3 = ""
            AddVBVar = False
            VarType = ""
            CanAssign = True
            AddThen = False
            AddElse2 = False
            ForLoop = False
            PrintStr = False
            ReplaceCharPos = -1
            AddTry = False
            numQuotes = 0
            ifpos = 0
            ' This is the number of spaces Trim removes. Trailing spaces were removed on reading,
            ' so it is the indentation width.
            LineIndent = str1.Length - Trim(str1).Length
            EndOfLine = ""
            numParams = -1
            ForVar = ""
            EchoStr = "vbNewLine"

            ' Blank lines never close blocks: a blank line keeps the current nesting.
            If Trim(str1) <> "" Then
                ' SubNum = 1 lets the closing loop run. An except at or beyond the open block's
                ' width turns it off.
                SubNum = 1
                If LCase(Mid(Trim(str1), 1, 4)) = "else" Or LCase(Mid(Trim(str1), 1, 4)) = "elif" Then
                    ' An else or elif closes only the blocks opened deeper than itself, each with its
                    ' own End line, and leaves its own If open.
                    LineIndent = LineIndent + 1
                End If

                ' Take a try opened at width 0 with an if at width 4 inside it. An except at width
                ' 0 is not ≥ 4, so AddTry is set, the if is closed, and the loop stops at the try
                ' without End Try. An except that directly follows a plain statement meets the try
                ' itself (0 ≥ 0) and closes nothing.
                If LCase(Mid(Trim(str1), 1, 6)) = "except" Then
                    If LineIndent >= BlocksNumIndent(NumIndent) Then
                        SubNum = 0
                    Else
                        AddTry = True
                    End If
                End If

                ' Pops blocks from the top while the line is indented no deeper than a block's
                ' opener. With a while at width 0 and an if at width 4, a line at width 0 collects
                ' "    End If" and then "End While" in EndOfLine.
                If SubNum = 1 Then
                    Do
                        If LineIndent <= BlocksNumIndent(NumIndent) And NumIndent > 0 Then
                            ' Each End line is indented 4 × (NumIndent − 1), which is the level of
                            ' the line that opened the block.
                            If Blocks(NumIndent) = "if" Then EndOfLine = EndOfLine + Space(4 * (NumIndent - 1)) + "End If" + vbNewLine
                            If Blocks(NumIndent) = "while" Then EndOfLine = EndOfLine + Space(4 * (NumIndent - 1)) + "End While" + vbNewLine
                            If Blocks(NumIndent) = "for" Then EndOfLine = EndOfLine + Space(4 * (NumIndent - 1)) + "Next" + vbNewLine
                            If Blocks(NumIndent) = "class" Then EndOfLine = EndOfLine + Space(4 * (NumIndent - 1)) + "End Class" + vbNewLine
                            If Blocks(NumIndent) = "sub" Then
                                ' Without a return seen since the def, the block closes as a Sub.
                                ' AddedSub is cleared in the other branch, so the next def starts
                                ' as a Sub again.
                                If AddedSub = False Then
                                    EndOfLine = EndOfLine + Space(4 * (NumIndent - 1)) + "End Sub" + vbNewLine
                                Else
                                    EndOfLine = EndOfLine + Space(4 * (NumIndent - 1)) + "End Function" + vbNewLine
                                    AddedSub = False

                                    'CHANGE SUB TO FUNCTION
                                    pos1 = InStr(1, Lines(DefLine), " Sub ")
                                    ' A "return" inside the block turns the sub into a function.
                                    ' The stored def line at DefLine has its " Sub " (5
                                    ' characters) replaced by " Function ".
                                    If pos1 > 0 Then
                                        Lines(DefLine) = Mid(Lines(DefLine), 1, pos1 - 1) + " Function " + Mid(Lines(DefLine), pos1 + 5, Lines(DefLine).Length - (pos1 + 4))
                                    End If

                                End If

                            End If
                            ' When AddTry is set, the loop exits before the pop, so the try stays
                            ' on the stack for its Catch.
                            If Blocks(NumIndent) = "try" Then
                                If AddTry = False Then
                                    EndOfLine = EndOfLine + Space(4 * (NumIndent - 1)) + "End Try" + vbNewLine
                                Else
                                    Exit Do
                                End If
                            End If

                            ' PrevNumIndent follows the pop, so the current line is indented at
                            ' the new, shallower depth.
                            NumIndent = NumIndent - 1
                            PrevNumIndent = NumIndent
                        Else
                            Exit Do
                        End If
                    Loop
                End If
            End If

            MultilineComment = InTripleQuotes

            ' The rewrites below may advance count past the characters they consume. An Exit For
            ' ends the line's scan.
            For count = 1 To str1.Length
                CurChar = Mid(str1, count, 1)

                Dim MultipleAssignment As Integer = 0

                If count = 1 Then

                    ' A line whose first non-blank character is [ or ] is copied whole as a
                    ' comment, with its indentation kept.
                    TmpStr = Mid(Trim(str1), count, 1)
                    If TmpStr = "[" Or TmpStr = "]" Then
                        strVB = strVB + "'"
                        strVB = strVB + Right(str1, str1.Length - (count - 1))
                        Exit For
                    End If
                End If

                ' From the first # onward the rest of the line is copied after a VB comment mark.
                If CurChar = "#" Then
                    strVB = strVB + "'"
                    strVB = strVB + Right(str1, str1.Length - (count - 1))
                    Exit For
                End If

                ' Every check below compares either the whole token or its tail. A flush into
                ' strVB starts the token again from empty.
                str3 = str3 + CurChar

                If str3 = """""""" Then

                    strVB = strVB + "'"
                    strVB = strVB + Right(str1, str1.Length - (count - 1))
                    str3 = ""
                    ' A line that also holds the closing three quotes leaves the block closed.
                    If InStr(count + 1, str1, """""""") = 0 Then InTripleQuotes = Not InTripleQuotes
                    Exit For

                End If


                ' print( replaces everything translated so far on this line with "Console.Write(".
                ' The nested loop then consumes the rest of the call up to its matching
                ' parenthesis.
                If LCase(str3) = "print(" Then
                    strVB = "Console.Write("
                    str3 = ""
                    ' numParenthesis starts at 1 for print's own parenthesis. pos1 counts single
                    ' quotes, and an even count means the scan is outside a literal.
                    numParenthesis = 1
                    pos1 = 0

                    For count2 = (count + 1) To str1.Length

                        str2a = Mid(str1, count2, 1)

                        If str2a = "'" Then
                            str3 = str3 + """"
                            pos1 = pos1 + 1
                        Else
                            str3 = str3 + str2a

                            ' The recorded position is the 1-based index just past the kept text.
                            ' For strVB "Console.Write(" (14 characters) and str3 "a %s" opened by
                            ' a quote (5 characters), it is 18, and strVB becomes 17 characters
                            ' long, so the argument is appended at the end.
                            If Right(str3, 2) = "%s" Then
                                ReplaceCharPos = ReplaceCharPos + 1

                                ReDim Preserve ReplaceCharLine(ReplaceCharPos)
                                ReplaceCharLine(ReplaceCharPos) = strVB.Length + str3.Length - 1

                                strVB = strVB + Mid(str3, 1, str3.Length - 2)
                                str3 = ""
                            End If

                            ' A leading f followed by a quote becomes VB's $ interpolated-string
                            ' prefix.
                            If Left(str3, 2) = "f""" Then
                                ReplaceCharPos = ReplaceCharPos + 1

                                ReDim Preserve ReplaceCharLine(ReplaceCharPos)
                                ReplaceCharLine(ReplaceCharPos) = strVB.Length + str3.Length - 1

                                strVB = strVB + "$" + Mid(str3, 2, 2)
                                str3 = ""
                            End If

                            ' Python's len(, str( and int( become Len(, Str( and Int( by
                            ' upper-casing the first letter.
                            If LCase(str3) = "len(" Then
                                Mid(str3, 1, 1) = "L"
                                strVB = strVB + str3
                                str3 = ""
                            End If

                            If LCase(str3) = "str(" Then
                                Mid(str3, 1, 1) = "S"
                                strVB = strVB + str3
                                str3 = ""
                            End If

                            ' Catches str( at the end of a longer token, such as "+str(", and
                            ' capitalizes only its own s.
                            If Right(str3, 4) = "str(" Then
                                Mid(str3, str3.Length - 3, 1) = "S"
                                strVB = strVB + str3
                                str3 = ""
                            End If

                            If LCase(str3) = "int(" Then
                                Mid(str3, 1, 1) = "I"
                                strVB = strVB + str3
                                str3 = ""
                            End If

                            ' end= is honored only outside a literal. The text between the next
                            ' two single quotes becomes EchoStr, and count2 jumps to the second
                            ' quote: end='' gives an empty EchoStr.
                            If LCase(str3) = "end=" And pos1 / 2 = Int(pos1 / 2) Then
                                EchoStr = ""
                                pos3 = 0
                                For count3 = (count2 + 1) To str1.Length

                                    str2b = (Mid(str1, count3, 1))
                                    If str2b = "'" Then
                                        pos3 = pos3 + 1
                                        If pos3 = 2 Then
                                            count2 = count3
                                            Exit For
                                        End If
                                    Else
                                        EchoStr = EchoStr + str2b
                                    End If
                                Next
                                str3 = ""
                            End If

                            ' RandInt appends the rewritten call to strVB and moves count2 to its
                            ' closing parenthesis.
                            If Right(str3, 8) = "randint(" Then
                                RandInt(count2)
                            End If

                            ' After a % outside a literal, this "(" opens the argument tuple. Its
                            ' own "(" is counted only later, at the str2a = "(" test, so depth 1
                            ' inside this scan stands for the tuple's top level, and after the
                            ' scan the depth is back at print's 1.
                            If str3 = "(" And PrintStr Then
                                str3 = ""
                                pos3 = -1
                                For count3 = (count2 + 1) To str1.Length

                                    str2b = (Mid(str1, count3, 1))

                                    str3 = str3 + str2b

                                    ' Parentheses nested in an argument keep it whole.
                                    If str2b = "(" Then numParenthesis = numParenthesis + 1

                                    ' A comma at the tuple's top level ends one argument, which
                                    ' goes into the next recorded %s position.
                                    If str2b = "," And numParenthesis = 1 Then
                                        str3 = Trim(Mid(str3, 1, str3.Length - 1))
                                        pos3 = pos3 + 1
                                        ' Each argument is inserted at its recorded position as
                                        ' " + arg.ToString + ", closing the literal before it and
                                        ' opening one after it, so the text grows by the argument
                                        ' length plus 17. Later positions shift by that amount in
                                        ' the loop below.
                                        strVB = Mid(strVB, 1, ReplaceCharLine(pos3) - 1) + """ + " + str3 + ".ToString + """ + Mid(strVB, ReplaceCharLine(pos3), strVB.Length - ReplaceCharLine(pos3) + 1)
                                        For count4 = pos3 + 1 To ReplaceCharLine.Length - 1
                                            ReplaceCharLine(count4) = ReplaceCharLine(count4) + str3.Length + 17
                                        Next
                                        str3 = ""
                                    End If

                                    ' The tuple's closing parenthesis ends its last argument.
                                    If str2b = ")" Then
                                        numParenthesis = numParenthesis - 1

                                        If numParenthesis = 0 Then
                                            str3 = Trim(Mid(str3, 1, str3.Length - 1))
                                            pos3 = pos3 + 1
                                            ' RTrim removes spaces that were left after the
                                            ' closing literal.
                                            strVB = Mid(strVB, 1, ReplaceCharLine(pos3) - 1) + """ + " + str3 + ".ToString + """ + RTrim(Mid(strVB, ReplaceCharLine(pos3), strVB.Length - ReplaceCharLine(pos3) + 1))
                                            str3 = ""
                                            PrintStr = False
                                            ' The scan goes on after the % arguments, where end= and
                                            ' print's own closing parenthesis follow.
                                            count2 = count3
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If

                            ' A % outside a literal switches on PrintStr, so the next "(" is read
                            ' as the argument tuple.
                            If str3 = "%" And pos1 / 2 = Int(pos1 / 2) Then
                                PrintStr = True
                                str3 = ""
                            End If

                            If Right(str3, 4) = "int(" Then
                                Mid(str3, str3.Length - 3, 1) = "I"
                                strVB = strVB + str3
                                str3 = ""
                            End If

                            ' Only parentheses outside the consumed sub-scans change the depth.
                            ' Reaching 0 means print's own closing parenthesis has been read.
                            If str2a = "(" Then
                                numParenthesis = numParenthesis + 1
                            ElseIf str2a = ")" Then
                                numParenthesis = numParenthesis - 1
                                If numParenthesis = 0 Then


                                    ' With end= given, the last two characters of strVB are
                                    ' dropped and any EchoStr is appended as a literal inside the
                                    ' call. Otherwise the first 13 characters, "Console.Write",
                                    ' are replaced by "Console.WriteLine".
                                    If EchoStr <> "vbNewLine" Then
                                        strVB = Mid(strVB, 1, strVB.Length - 2)
                                        If EchoStr <> "" Then
                                            str3 = Mid(str3, 1, str3.Length - 1) + " + """ + EchoStr + """)"
                                        Else
                                            str3 = Mid(str3, 1, str3.Length - 1) + ")"
                                        End If
                                    Else
                                        strVB = "Console.WriteLine" + Mid(strVB, 14, strVB.Length - 13)

                                    End If

                                End If
                            End If

                            ' The whole print call has been consumed, so the outer scan resumes
                            ' after it.
                            If numParenthesis = 0 Then
                                count = count2
                                Exit For
                            End If

                            ' A space outside a literal flushes the token, so the name checks
                            ' above start on a fresh token.
                            If str2a = " " And pos1 / 2 = Int(pos1 / 2) Then
                                strVB = strVB + str3
                                str3 = ""
                            End If
                        End If
                    Next

                    ' Continue For skips every remaining check for the character that completed
                    ' "print(".
                    strVB = strVB + str3
                    str3 = ""
                    Continue For
                End If

                ' The prompt is copied, with single quotes turned into double quotes, up to the
                ' matching parenthesis. VarType String makes an assignment target be declared As
                ' String.
                If LCase(str3) = "input(" Then
                    VarType = "String"
                    strVB = strVB + "Console.ReadLine("
                    str3 = ""
                    numParenthesis = 1
                    For count2 = (count + 1) To str1.Length
                        str2a = Mid(str1, count2, 1)
                        ' Quote characters are not checked for parentheses, so only the other
                        ' characters change the depth.
                        If str2a = "'" Then
                            str3 = str3 + """"
                        Else
                            str3 = str3 + str2a
                            If str2a = "(" Then
                                numParenthesis = numParenthesis + 1
                            ElseIf str2a = ")" Then
                                numParenthesis = numParenthesis - 1
                            End If

                            If numParenthesis = 0 Then
                                count = count2
                                Exit For
                            End If
                        End If
                    Next
                    strVB = strVB + str3
                    str3 = ""
                    Continue For
                End If

                If LCase(str3) = "in range(" Then
                    If ForLoop Then
                        str3 = ""

                        numParenthesis = 1
                        For count2 = (count + 1) To str1.Length
                            str2a = Mid(str1, count2, 1)

                            str3 = str3 + str2a

                            ' A comma ends one range argument and stores it in params.
                            If str2a = "," And numParenthesis <> Int(numParenthesis / 2) Then
                                numParams = numParams + 1
                                params(numParams) = Mid(str3, 1, str3.Length - 1)
                                str3 = ""
                            End If

                            If str2a = "(" Then
                                numParenthesis = numParenthesis + 1
                            ElseIf str2a = ")" Then
                                numParenthesis = numParenthesis - 1
                            End If
                            ' The closing parenthesis ends the last argument, and count jumps past
                            ' the call.
                            If numParenthesis = 0 Then
                                count = count2
                                numParams = numParams + 1
                                params(numParams) = Mid(str3, 1, str3.Length - 1)
                                str3 = ""
                                Exit For
                            End If
                        Next
                        strVB = strVB + str3
                        str3 = ""
                        strVB = strVB + "= "
                        ' A numeric end bound is folded, and any other is written less one.
                        params(numParams) = IIf(IsNumeric(params(numParams)), (Val(params(numParams)) - 1).ToString, Trim(params(numParams)) + " - 1")
                        If numParams = 0 Then
                            ' range(5) gives "= 0 To 4", range(2, 10) gives "= 2 To 9" and range(n)
                            ' gives "= 0 To n - 1". Only the one- and two-argument forms produce
                            ' bounds.
                            strVB = strVB + "0 To " + params(numParams)
                        ElseIf numParams = 1 Then
                            strVB = strVB + params(0) + " To " + params(numParams)
                        End If
                    End If
                    Continue For
                ElseIf Right(str3, 8) = "randint(" Then
                    RandInt(count)
                    VarType = "Integer"
                    Continue For
                ElseIf LCase(str3) = "zerodivisionerror" Then
                    strVB = strVB + "Exception as System.Exception"
                    str3 = ""
                    Exit For
                End If

                ' count = 7 means the token began at the first column, so only an unindented
                ' import is turned into a comment. The rest of the line is copied after it.
                If LCase(str3) = "import " And count = 7 Then
                    strVB = strVB + " '" + str3
                    str3 = ""
                    strVB = strVB + Right(str1, str1.Length - (count - 1))
                    Exit For
                End If

                ' The same rule applies to an unindented from line, whose five-character token
                ' ends at column 5.
                If LCase(str3) = "from " And count = 5 Then
                    strVB = strVB + " '" + str3
                    str3 = ""
                    strVB = strVB + Right(str1, str1.Length - (count - 1))
                    Exit For
                End If

                ' A global line is turned into a comment wherever it is indented.
                If LCase(str3) = "global " Then
                    strVB = strVB + " '" + str3
                    str3 = ""
                    strVB = strVB + Right(str1, str1.Length - (count - 1))
                    Exit For
                End If


                ' Opens an "if" block and records its opener's indentation width for the closing
                ' test. AddThen makes the trailing colon become " Then".
                If LCase(str3) = "if " And Not InTripleQuotes Then 'If
                    Mid(str3, 1, 1) = "I"
                    strVB = strVB + str3
                    str3 = ""
                    CanAssign = False
                    AddThen = True
                    NumIndent = NumIndent + 1

                    ReDim Preserve Blocks(NumIndent)
                    ReDim Preserve BlocksNumIndent(NumIndent)

                    Blocks(NumIndent) = "if"
                    BlocksNumIndent(NumIndent) = str1.Length - Trim(str1).Length


                    ifpos = count

                ElseIf LCase(str3) = "in " And Not InTripleQuotes And Not ForLoop Then

                    ' For example, "if x in y:" becomes "if y.Contains(x) Then". ifpos is the
                    ' position of the space after "if", "elif" or "while", and exactly one space is
                    ' assumed before "in". Only if and elif lines get " Then".
                    str2a = Mid(str1, ifpos + 1, count - 1 - (ifpos + 3))

                    str2b = Mid(str1, count + 1, str1.Length - count)
                    If Mid(str2b, str2b.Length, 1) = ":" Then
                        str2b = Mid(str2b, 1, str2b.Length - 1)
                    End If

                    ' The whole line is rebuilt from its own prefix up to ifpos, and count jumps
                    ' to the end to finish the scan.
                    strVB = Replace(Mid(str1, 1, ifpos), "elif", "ElseIf") + str2b + ".Contains(" + str2a + ")" + IIf(AddThen, " Then", "")
                    str3 = ""
                    count = str1.Length

                ElseIf LCase(str3) = "system(""cls"")" Then
                    str3 = "Console.Clear"

                ElseIf LCase(str3) = "system(""clear"")" Then
                    str3 = "Console.Clear"

                ElseIf LCase(str3) = "for " And Not InTripleQuotes Then 'For
                    Mid(str3, 1, 1) = "F"
                    strVB = strVB + str3
                    str3 = ""
                    ForLoop = True
                    NumIndent = NumIndent + 1

                    ReDim Preserve Blocks(NumIndent)
                    ReDim Preserve BlocksNumIndent(NumIndent)

                    Blocks(NumIndent) = "for"

                    BlocksNumIndent(NumIndent) = str1.Length - Trim(str1).Length

                    ' A loop over a collection becomes For Each: "for c in s:" gives "For Each c
                    ' in s". The held-back "in " and the rest stay in str3 until the end of the
                    ' line.
                    If InStr(count, str1, " in ") > 0 And InStr(count, str1, " in range(") = 0 Then
                        strVB = strVB + "Each "
                    End If

                ElseIf LCase(str3) = "else" Then 'Else
                    Mid(str3, 1, 1) = "E"
                    strVB = strVB + str3
                    str3 = ""
                    AddElse2 = True
                    PrevNumIndent = PrevNumIndent - 1
                    CanAssign = False

                ElseIf LCase(str3) = "elif" Then 'Else
                    ' ifpos points at the space after "elif" for the " in " rewrite, and AddThen
                    ' adds " Then".
                    str3 = "ElseIf"
                    strVB = strVB + str3
                    str3 = ""
                    ifpos = count + 1
                    AddElse2 = True
                    PrevNumIndent = PrevNumIndent - 1
                    AddThen = True
                    CanAssign = False

                ElseIf LCase(str3) = "while " And Not InTripleQuotes Then 'While
                    ' Opens a "while" block. AddThen stays False, so the trailing colon is simply
                    ' dropped.
                    Mid(str3, 1, 1) = "W"
                    strVB = strVB + str3
                    str3 = ""
                    ifpos = count
                    CanAssign = False
                    NumIndent = NumIndent + 1

                    ReDim Preserve Blocks(NumIndent)
                    ReDim Preserve BlocksNumIndent(NumIndent)

                    Blocks(NumIndent) = "while"

                    BlocksNumIndent(NumIndent) = str1.Length - Trim(str1).Length

                ElseIf LCase(str3) = "try" And numQuotes / 2 = Int(numQuotes / 3) And Not InTripleQuotes Then 'Try
                    Mid(str3, 1, 1) = "T"
                    strVB = strVB + str3
                    str3 = ""
                    CanAssign = False
                    NumIndent = NumIndent + 1

                    ReDim Preserve Blocks(NumIndent)
                    ReDim Preserve BlocksNumIndent(NumIndent)

                    Blocks(NumIndent) = "try"

                    BlocksNumIndent(NumIndent) = str1.Length - Trim(str1).Length

                ElseIf LCase(str3) = "except" Then 'Except
                    ' Like else, Catch is outdented one level for this line only. The try block
                    ' stays open.
                    str3 = "Catch"
                    strVB = strVB + str3
                    str3 = ""
                    AddElse2 = True

                    PrevNumIndent = PrevNumIndent - 1
                    CanAssign = False
                ElseIf LCase(str3) = "not" Then 'Not
                    ' Rewrites the token as soon as it reads "not", whatever characters follow it.
                    Mid(str3, 1, 1) = "N"
                    strVB = strVB + str3
                    str3 = ""

                ElseIf LCase(str3) = "int(" Then 'Int
                    Mid(str3, 1, 1) = "I"
                    strVB = strVB + str3
                    str3 = ""
                ElseIf LCase(str3) = "exit(" Then 'Exit
                    ' exit( becomes End, and the rest of the line is dropped.
                    str3 = "End"
                    strVB = strVB + str3
                    str3 = ""
                    Exit For

                ElseIf LCase(str3) = ".upper()" Then 'upper
                    ' .upper() is moved inside the last closing parenthesis of strVB as .ToUpper,
                    ' and only when strVB ends in ")".
                    If Mid(strVB, strVB.Length, 1) = ")" Then
                        strVB = Mid(strVB, 1, strVB.Length - 1) + ".ToUpper)"
                    End If
                    str3 = ""

                ElseIf str3 = "break" Then
                    ' Walks the stack from the innermost block and uses the nearest while or for.
                    ' With neither open, the token stays "break".
                    For count2 = NumIndent To 1 Step -1
                        If Blocks(count2) = "while" Then
                            str3 = "Exit While"
                            Exit For
                        ElseIf Blocks(count2) = "for" Then
                            str3 = "Exit For"
                            Exit For
                        End If
                    Next
                    strVB = strVB + str3
                    str3 = ""

                ElseIf str3 = "continue" Then

                    ' Uses the same innermost-loop search as break.
                    For count2 = NumIndent To 1 Step -1
                        If Blocks(count2) = "while" Then
                            str3 = "Continue While"
                            Exit For
                        ElseIf Blocks(count2) = "for" Then
                            str3 = "Continue For"
                            Exit For
                        End If
                    Next
                    strVB = strVB + str3
                    str3 = ""

                ElseIf InStr(1, str3, "platform.system()") > 0 Then
                    ' The platform query is replaced by the literal "Windows".
                    str3 = """Windows"""

                ElseIf Right(str3, 7) = "lower()" Then
                    ' lower() becomes ToLower, and the dot before it is kept.
                    Mid(str3, str3.Length - 6, 7) = "ToLower"

                ElseIf InStr(1, str3, "sys.exit(") > 0 Then
                    str3 = ""
                    numParenthesis = 1

                    ' Collects the argument up to the matching parenthesis, and count jumps past
                    ' it.
                    For count2 = (count + 1) To str1.Length
                        str2a = Mid(str1, count2, 1)

                        str3 = str3 + str2a

                        If str2a = "(" Then
                            numParenthesis = numParenthesis + 1
                        ElseIf str2a = ")" Then
                            numParenthesis = numParenthesis - 1
                        End If
                        If numParenthesis = 0 Then
                            count = count2
                            Exit For
                        End If
                    Next
                    str3 = Mid(str3, 1, str3.Length - 1)
                    ' The argument is printed inside a string literal, and the process always
                    ' exits with code 0.
                    strVB = strVB + "Console.WriteLine(""" + str3 + """)" + vbNewLine
                    strVB = strVB + "Environment.Exit(0)"
                    str3 = ""

                ElseIf InStr(1, str3, "time.sleep(") > 0 Then
                    str3 = ""
                    numParenthesis = 1
                    For count2 = (count + 1) To str1.Length

                        str2a = Mid(str1, count2, 1)

                        str3 = str3 + str2a

                        If str2a = "(" Then
                            numParenthesis = numParenthesis + 1
                        ElseIf str2a = ")" Then
                            numParenthesis = numParenthesis - 1
                        End If
                        If numParenthesis = 0 Then
                            count = count2
                            Exit For
                        End If
                    Next
                    str3 = Mid(str3, 1, str3.Length - 1)
                    ' Seconds become milliseconds through Val: time.sleep(0.5) gives
                    ' Threading.Thread.Sleep(500).
                    strVB = strVB + "Threading.Thread.Sleep(" + (Val(str3) * 1000).ToString + ")"
                    str3 = ""

                ElseIf str3 = "return " Then
                    strVB = strVB + str3
                    str3 = ""
                    ' Marks the enclosing def to close as End Function and to have its Sub line
                    ' renamed.
                    AddedSub = True

                ElseIf str3 = "def " And Not InTripleQuotes Then
                    str3 = ""
                    ' An open Start sub is closed before the first def, so the new Sub is not
                    ' nested inside it.
                    If StartOpen Then
                        strVB = "End Sub" + vbNewLine + strVB
                        StartOpen = False
                    End If

                    strVB = strVB + "Private Sub "
                    NumIndent = NumIndent + 1

                    ReDim Preserve Blocks(NumIndent)
                    ReDim Preserve BlocksNumIndent(NumIndent)

                    Blocks(NumIndent) = "sub"

                    BlocksNumIndent(NumIndent) = str1.Length - Trim(str1).Length
                    AddSub = True
                    DefLine = NumLines + 1
                ElseIf str3 = "class " And Not InTripleQuotes Then
                    str3 = ""
                    ' Like def, a class first closes any open Start sub. It also sets AddSub, so
                    ' no later line opens another Start.
                    If StartOpen Then
                        strVB = "End Sub" + vbNewLine + strVB
                        StartOpen = False
                    End If

                    strVB = strVB + "Class "
                    NumIndent = NumIndent + 1

                    ReDim Preserve Blocks(NumIndent)
                    ReDim Preserve BlocksNumIndent(NumIndent)

                    Blocks(NumIndent) = "class"
                    BlocksNumIndent(NumIndent) = str1.Length - Trim(str1).Length

                    AddSub = True

                ElseIf Right(str3, 2) = "==" Then
                    ' "==" becomes "=" by dropping the last character.
                    str3 = Mid(str3, 1, str3.Length - 1)

                ElseIf Right(str3, 2) = "!=" Then
                    ' The token is replaced by "<>" outright.
                    str3 = "<>"

                ElseIf Right(str3, 2) = "([" Then
                    Mid(str3, str3.Length, 1) = "("

                ElseIf Right(str3, 2) = "])" Then
                    Mid(str3, str3.Length - 1, 1) = ")"

                ElseIf Right(str3, 2) = "[]" Then
                    ' An empty Python list becomes a new VB List(Of Object).
                    str3 = "New List(Of Object)"

                ElseIf str3 = "[" Then
                    ' Turns "x = x + [5]" into "x.Add(5)". Searching back from "+ [" finds "=",
                    ' both sides trim to "x", and the text up to "]" trims to "5". Any # in the
                    ' rest becomes a VB comment mark, and strVB is cleared because str3 now holds
                    ' the whole line.
                    If Mid(str1, count - 2, 3) = "+ [" Then
                        SubNum = 0
                        For count2 = count - 3 To 1 Step -1
                            If Mid(str1, count2, 1) = "=" Then
                                str2a = Trim(Mid(str1, count2 + 1, (count - 3) - (count2 + 1)))
                                str2b = Trim(Mid(str1, 1, count2 - 1))
                                If str2a = str2b Then
                                    For count3 = (count + 1) To str1.Length
                                        If Mid(str1, count3, 1) = "]" Then

                                            str2c = Trim(Mid(str1, count + 1, (count3 - 1) - count))

                                            str3 = str2a + ".Add(" + str2c + ")" + Mid(str1, count3 + 1, str1.Length - count3)
                                            pos1 = InStr(1, str3, "#")
                                            If pos1 > 0 Then
                                                Mid(str3, pos1, 1) = "'"
                                            End If
                                            SubNum = 1
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            If SubNum = 1 Then
                                count = str1.Length
                                strVB = ""
                                Exit For
                            End If
                        Next
                    End If
                End If

                'VARIABLES 
                If CurChar = " " Then
                    ' The first token on a for line after "For " is the loop variable. A trailing
                    ' comma is stripped, and the variable is declared As Integer unless it is
                    ' already in ClassMembers.
                    If ForLoop And Trim(str3) <> "" And ForVar = "" Then
                        ForVar = Trim(str3)
                        If Mid(ForVar, ForVar.Length, 1) = "," Then
                            ForVar = Mid(ForVar, 1, ForVar.Length - 1)
                        End If

                        If InStr(1, ClassMembers, " " + ForVar + " ") = 0 Then
                            AddVBVar = True
                            ClassMembers = ClassMembers + "Private " + ForVar + " As Integer"
                        End If
                    End If
                    ' On a for line, "in " is held in str3 so the range( or For Each handling can
                    ' see it.
                    If LCase(str3) <> "in " Or Not ForLoop Then
                        strVB = strVB + str3
                        str3 = ""
                    End If

                ElseIf CurChar = "=" And CanAssign And Not InTripleQuotes Then

                    ' str2d is the left side of the first "=" and str2e the right side. Each
                    ' comma-separated name is paired with the next top-level value.
                    str2d = Trim(Mid(str1, 1, count - 1))

                    str2e = Trim(Mid(str1, count + 1, str1.Length - count))
                    str2a = ""

                    SubNum = 0
                    MultipleAssignment = 0
                    For count2 = 1 To str2d.Length
                        SubChar = Mid(str2d, count2, 1)
                        str2a = str2a + SubChar

                        ' A name ends at a comma or at the end of the left side.
                        If SubChar = "," Or count2 = str2d.Length Then
                            If SubChar = "," Then
                                str2a = Mid(str2a, 1, str2a.Length - 1)
                            End If

                            SubNum = SubNum + 1

                            pos4 = 1

                            Do
                                pos1 = InStr(pos4, str2e, ",")
                                If pos1 > 0 Then

                                    QuotesBefore = 0
                                    numParenthesis = 0
                                    numBrackets = 0

                                    For count3 = pos1 To 1 Step -1
                                        If Mid(str2e, count3, 1) = "[" Then numBrackets = numBrackets + 1
                                        If Mid(str2e, count3, 1) = "]" Then numBrackets = numBrackets - 1

                                        If Mid(str2e, count3, 1) = "(" Then numParenthesis = numParenthesis + 1
                                        If Mid(str2e, count3, 1) = ")" Then numParenthesis = numParenthesis - 1
                                        If Mid(str2e, count3, 1) = "'" Or Mid(str2e, count3, 1) = """" Then QuotesBefore = QuotesBefore + 1
                                    Next

                                    ' A comma splits the right-hand side only when every ( and [
                                    ' before it is closed and it is outside a quoted string. In
                                    ' "f(a, b), 3" the first comma (net 1) is skipped and the second
                                    ' (net 0) splits.
                                    If numBrackets = 0 And numParenthesis = 0 And QuotesBefore / 2 = Int(QuotesBefore / 2) Then

                                        ' MultipleAssignment becomes 1 only when a comma splits the
                                        ' right-hand side. A plain "x = 5" keeps it 0 and is
                                        ' copied token by token.
                                        If MultipleAssignment = 0 Then
                                            strVB = ""
                                        End If
                                        MultipleAssignment = 1

                                        str2b = Mid(str2e, 1, pos1 - 1)
                                        str2e = Trim(Mid(str2e, pos1 + 1, str2e.Length - pos1))
                                        Exit Do
                                    End If
                                    ' This comma sits inside brackets, parentheses or a string, so
                                    ' the search continues after it.
                                    pos4 = pos1 + 1
                                Else
                                    ' No comma is left, so the rest of the right side is the
                                    ' value.
                                    str2b = str2e
                                    Exit Do
                                End If
                            Loop
                            numParenthesis = 0
                            TmpStr = ""
                            ' The name may hold calls or subscripts, so only commas at parenthesis
                            ' depth 0 end it.
                            For count4 = 1 To str2a.Length
                                SubChar = Mid(str2a, count4, 1)
                                TmpStr = TmpStr + SubChar
                                If SubChar = "(" Then
                                    numParenthesis = numParenthesis + 1
                                ElseIf SubChar = ")" Then
                                    numParenthesis = numParenthesis - 1
                                End If

                                If (SubChar = "," Or count4 = str2a.Length) And numParenthesis = 0 Then
                                    If count4 < str2a.Length Then
                                        TmpStr = Mid(TmpStr, 1, TmpStr.Length - 1)

                                    End If
                                    TmpStr = Trim(TmpStr)

                                    pos1 = InStr(1, TmpStr, "[")

                                    str2c = TmpStr


                                    ' For a subscripted target such as a[0], the name before "["
                                    ' is what gets declared. When strVB already ends with the
                                    ' subscript text, its brackets become parentheses.
                                    If pos1 > 0 Then

                                        str2c = Mid(TmpStr, 1, pos1 - 1)
                                        If Right(Trim(strVB), (TmpStr.Length - pos1) + 1) = Mid(TmpStr, pos1, TmpStr.Length - pos1 + 1) Then


                                            pos2 = InStr(1, strVB, "[")
                                            If pos2 > 0 Then
                                                Mid(strVB, pos2, 1) = "("
                                            End If

                                            pos2 = InStr(1, strVB, "][")
                                            If pos2 > 0 Then
                                                Mid(strVB, pos2, 2) = ")("
                                            End If

                                            pos2 = InStr(1, strVB, "]")
                                            If pos2 > 0 Then
                                                Mid(strVB, pos2, 1) = ")"
                                            End If

                                        End If

                                        TmpStr = str2c

                                    End If

                                    If InStr(1, ClassMembers, " " + str2c + " ") = 0 Then
                                        AddVBVar = True
                                        ClassMembers = ClassMembers + "Private " + TmpStr + " As "
                                    End If

                                    ' The type comes from the value's first character: a digit or
                                    ' sign gives Integer, [] or [ gives a List, and anything else
                                    ' gives Object. A later single quote on the line overrides it
                                    ' with String, so "x = 'hi'" is declared As String.
                                    If IsNumeric(Mid(str2b, 1, 1)) Or Mid(str2b, 1, 1) = "-" Or Mid(str2b, 1, 1) = "+" Then
                                        VarType = "Integer"
                                    ElseIf str2b = "[]" Or str2b = "[" Then
                                        VarType = "List (Of Object)"
                                        ' A lone "[" begins a list written over several lines. The
                                        ' declaration gets " New List(Of Object)" and the scan
                                        ' ends.
                                        If str2b = "[" Then
                                            str3 = str3 + " New List(Of Object)"
                                            count = str1.Length
                                        End If

                                    Else
                                        VarType = "Object"
                                    End If

                                    ' A multiple assignment completes each name's declaration here.
                                    If AddVBVar And MultipleAssignment = 1 Then
                                        ClassMembers = ClassMembers + VarType + vbNewLine
                                        AddVBVar = False
                                    End If


                                    ' "a, b = 1, 2" clears strVB on the first split and then emits
                                    ' one assignment line per name, a = 1 and b = 2, each declared
                                    ' As Integer.
                                    If MultipleAssignment = 1 Then
                                        strVB = strVB + str2a + " = " + str2b + vbNewLine
                                    End If

                                    TmpStr = ""
                                    str2a = ""


                                End If
                            Next
                        End If
                    Next

                ElseIf CurChar = "'" Then
                    ' A single quote becomes a double quote and marks the value as a String. numQuotes
                    ' counts the quotes seen on the line.
                    Mid(str3, str3.Length, 1) = """"
                    VarType = "String"
                    numQuotes = numQuotes + 1
                End If

                ' A multiple assignment has already written the whole line, so the scan ends here.
                If MultipleAssignment = 1 Then
                    count = str1.Length
                    str3 = ""
                End If

            Next


            ' A line that begins and ends inside triple quotes is commented out. Closing quotes
            ' left at the end of the token flip the state for the next line.
            If InTripleQuotes And MultilineComment Then
                strVB = "'" + strVB
                If Right(str3, 3) = """""""" Then InTripleQuotes = Not InTripleQuotes

            End If

            ' The leftover token is flushed. A trailing colon is removed, and " Then" is added
            ' only on if and elif lines.
            If str3 <> "" Then
                strVB = strVB + str3

                If Mid(strVB, strVB.Length, 1) = ":" Then
                    strVB = Mid(strVB, 1, strVB.Length - 1)
                    If AddThen Then strVB = strVB + " Then"
                End If
            End If

            ' Every remaining [ and ] becomes ( and ) for VB indexing: a[i] becomes a(i).
            Do
                pos2 = InStr(1, strVB, "[")
                If pos2 > 0 Then
                    Mid(strVB, pos2, 1) = "("
                Else
                    Exit Do
                End If
            Loop

            Do
                pos2 = InStr(1, strVB, "]")
                If pos2 > 0 Then
                    Mid(strVB, pos2, 1) = ")"
                Else
                    Exit Do
                End If
            Loop

            ' The End lines come first. With End lines present the indentation is added here, and
            ' otherwise it is added when the line is stored.
            If EndOfLine = "" Then
                strVB = EndOfLine + strVB
            Else
                strVB = EndOfLine + Space(4 * PrevNumIndent) + strVB
            End If

            ' Finishes this line's declaration with the type inferred for it.
            If AddVBVar Then ClassMembers = ClassMembers + VarType + vbNewLine

            NumLines = NumLines + 1
            ReDim Preserve Lines(NumLines)

            If StartOpen = False And AddSub = False And strVB <> "" And Mid(Trim(strVB), 1, 1) <> "'" And Mid(Trim(strVB), 1, 1) <> """" And Mid(Trim(strVB), 1, 1) <> "#" Then
                StartOpen = True
                strVB = "Public Sub Start()" + vbNewLine + strVB
            End If

            If EndOfLine = "" Then
                Lines(NumLines) = Space(4 * PrevNumIndent) + Trim(strVB)
            Else
                Lines(NumLines) = strVB
            End If


            ' Restores the level that else, elif or except lowered for their own line.
            If AddElse2 Then PrevNumIndent = PrevNumIndent + 1

        End While
        FileReader.Close()

        ' From here on, SubNum records whether a ProgramEnd header was inserted and so needs its
        ' End Sub.
        SubNum = 0
        ' When the file does not end inside a def or class, the top-level statements after the
        ' last sub or function go into "Private Sub ProgramEnd". That sub is closed at the end of
        ' the function.
        If NumIndent = 0 OrElse (Blocks(1) <> "sub" And Blocks(1) <> "class") Then
            ' Searches backward for the last stored line that closes a sub or function.
            For count = (Lines.Length - 1) To 0 Step -1
                If InStr(1, LCase(Lines(count)), "end sub") > 0 Or InStr(1, LCase(Lines(count)), "end function") > 0 Then
                    SubNum = 1
                    ' Prefixing vbNewLine lets an End at the very start of the entry match.
                    ' Because the prefix is two characters long, the match position equals the
                    ' position of that End in Lines(count). Math.Max keeps the next search valid
                    ' when there is no match.
                    pos1 = InStrRev(vbNewLine + Lines(count), vbNewLine + "End ")
                    pos1 = InStr(Math.Max(pos1, 1), Lines(count), vbNewLine)
                    If pos1 > 0 Then
                        ' The header is inserted after the last End line at column 0, the one that
                        ' closed the outermost block, just before the statement.
                        Lines(count) = Mid(Lines(count), 1, pos1 + 1) + "Private Sub ProgramEnd" + vbNewLine + Mid(Lines(count), pos1 + 2, Lines(count).Length - pos1)
                    Else
                        ' With no line break after the End, the header goes on a new line after
                        ' the entry.
                        Lines(count) = Lines(count) + vbNewLine + "Private Sub ProgramEnd"
                    End If
                    Exit For
                End If

            Next
        End If

        ' A def still open at the end of the file that holds a return becomes a Function too.
        If AddedSub Then Lines(DefLine) = Replace(Lines(DefLine), " Sub ", " Function ", 1, 1)

        str1 = ""
        ' The stored lines are joined with one vbNewLine after each.
        For count = 0 To (Lines.Length - 1)
            str1 = str1 + Lines(count) + vbNewLine
        Next


        ' Closes the blocks still open at end of file, innermost first, each indented by its depth
        ' after the pop.
        For count = NumIndent To 1 Step -1

            If Blocks(count) = "if" Then
                NumIndent = NumIndent - 1
                str1 = str1 + Space(4 * NumIndent) + "End If" + vbNewLine
            End If
            If Blocks(count) = "while" Then
                NumIndent = NumIndent - 1
                str1 = str1 + Space(4 * NumIndent) + "End While" + vbNewLine
            End If
            If Blocks(count) = "for" Then
                NumIndent = NumIndent - 1
                str1 = str1 + Space(4 * NumIndent) + "Next" + vbNewLine
            End If
            If Blocks(count) = "class" Then
                NumIndent = NumIndent - 1
                str1 = str1 + Space(4 * NumIndent) + "End Class" + vbNewLine
            End If
            If Blocks(count) = "sub" Then
                NumIndent = NumIndent - 1
                If AddedSub = False Then
                    str1 = str1 + Space(4 * NumIndent) + "End Sub" + vbNewLine
                Else
                    str1 = str1 + Space(4 * NumIndent) + "End Function" + vbNewLine
                    AddedSub = False
                End If
            End If

            If Blocks(count) = "try" Then
                NumIndent = NumIndent - 1
                str1 = str1 + Space(4 * NumIndent) + "End Try" + vbNewLine
            End If

        Next

        ' Closes the ProgramEnd sub that was inserted above.
        If SubNum = 1 Then
            str1 = str1 + vbNewLine + "End Sub"
        End If

        ' A script with no def or class runs in the Main wrapper below, so its Start is dropped.
        If AddSub = False Then str1 = Replace(str1, "Public Sub Start()" + vbNewLine, "", 1, 1)

        ' Declarations come first. A script with no def or class is wrapped in "Public Sub Main";
        ' otherwise the body already holds its own subs and classes.
        If ClassMembers <> "" Then
            If AddSub = False Then
                PythonRead = ClassMembers + vbNewLine + "Public Sub Main" + vbNewLine + str1 + "End Sub"
            Else
                PythonRead = ClassMembers + vbNewLine + str1
            End If
        Else
            If AddSub = False Then
                PythonRead = "Public Sub Main" + vbNewLine + str1 + "End Sub"
            Else
                PythonRead = str1
            End If

        End If
    End Function

    ''' <summary>
    ''' Emits randint(a, b) as "Int(Rnd() * (b - a + 1)) + a", with the span computed at translation
    ''' time. For example, randint(1, 6) gives "Int(Rnd() * 6) + 1". Both arguments must be integer
    ''' literals for CInt. ParenPos is moved to the closing parenthesis.
    ''' </summary>
    Private Sub RandInt(ByRef ParenPos As Integer)
        str3 = ""
        ' The caller's depth is kept because this scan counts from 1 for randint's own
        ' parenthesis.
        Dim OuterParenthesis As Integer = numParenthesis
        numParenthesis = 1
        numParams = -1
        ' Splits the arguments at commas until the matching parenthesis. The last argument is
        ' trimmed.
        For count2 = (ParenPos + 1) To str1.Length
            str2a = Mid(str1, count2, 1)
            str3 = str3 + str2a

            If str2a = "," And numParenthesis <> Int(numParenthesis / 2) Then
                numParams = numParams + 1
                params(numParams) = Mid(str3, 1, str3.Length - 1)
                str3 = ""
            End If

            If str2a = "(" Then
                numParenthesis = numParenthesis + 1
            ElseIf str2a = ")" Then
                numParenthesis = numParenthesis - 1
            End If
            ' The closing parenthesis ends the last argument, and ParenPos reports its position
            ' back to the caller.
            If numParenthesis = 0 Then
                ParenPos = count2
                numParams = numParams + 1
                params(numParams) = Trim(Mid(str3, 1, str3.Length - 1))
                str3 = ""
                Exit For
            End If

        Next
        strVB = strVB + str3
        str3 = ""
        strVB = strVB + "Int(Rnd() * "
        str2a = ""
        If numParams = 1 Then
            ' Both bounds go into the shared pos1 and pos2 fields.
            pos1 = CInt(params(0))
            pos2 = CInt(params(1))

            strVB = strVB + (pos2 - pos1 + 1).ToString + ") + " + pos1.ToString
        End If
        ' The caller's count, such as print's open parenthesis, is kept.
        numParenthesis = OuterParenthesis
    End Sub

End Module

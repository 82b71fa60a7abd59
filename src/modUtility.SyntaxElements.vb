' Checks how far one syntax element of a BASIC line, held as a string, extends from a zero-based
' position: a numeric literal, a variable name, a string constant or string expression, or a
' numeric expression, with scCheckPart choosing the checker from a pattern descriptor or token
' code. Each buffer checker returns the position just after the element or a negated position
' marking where it failed, so callers test the sign and pass one result as the next start. The
' checkers call one another: scGetNumeric falls back to string comparisons through scCheckPart,
' which in turn calls scGetNumeric, scGetString and scGetVar. Function characters are looked up in
' aToken, possibly after a prefix code that GetSwitch reports, and their argument patterns are
' handed to scCheckSyntax. scCheckPart records each descriptor that did not fail in scLastCheck
' and can raise lAssignOnly, both module-level state, while scSkipOpt walks the syntax pattern
' itself rather than the buffer.
Option Strict Off
Option Explicit On

Partial Module modUtility
    '-------------------------------------------------------------------------------
    ' scGetNum
    '-------------------------------------------------------------------------------
    ' Scan for number until it finds any other char in the Buffer. If the skipped
    ' elements aren't number characters, no match is done and the check stops;
    ' a negated position means error at that point.
    '
    ' If it finds ANY other character a match is done, not restricted to reserved
    ' (legal) items. E.g.: in a string "123ABC...", a match on 123 element is done.
    '
    ' Return values:
    '   > 0  = ok, points to first char after the number
    '   <= 0 = not found. Also means wrong syntax if we were expecting a number
    '
    Private Function scGetNum(ByVal Buffer As String, ByVal p As Integer) As Integer

        Dim sChar As String
        Dim lGoOn As Boolean          ' False ends the check
        Dim lDotFound As Boolean      ' a dot has been found
        Dim lExpFound As Boolean      ' an exponential elem. has been found
        Dim lStartFound As Boolean    ' at least a number char has been found

        ' The four flags fix the literal's shape: at most one dot, at most one E, and E only after
        ' at least one digit or dot has been taken.
        lGoOn = True
        lDotFound = False
        lExpFound = False
        lStartFound = False

        ' Try to get as many chars as possible
        Do While lGoOn
            ' Reaching the end of the buffer simply ends the literal; it is not an error here.
            If p < Buffer.Length Then
                ' Valid number expected
                sChar = Buffer.Substring(p, 1)
                ' A digit is always accepted, "." only while no dot has been seen, and "E" only
                ' once and only after a start, so a leading "E" ends the scan at once with p
                ' unchanged.
                If ((sChar >= "0" And sChar <= "9") Or _
                    (sChar = "." And Not lDotFound) Or _
                    (sChar = "E" And Not lExpFound And lStartFound)) Then
                    ' Valid token
                    p = p + 1
                    ' Set flags
                    If sChar = "." Then
                        lDotFound = True
                    End If
                    ' After E the exponent must begin at once, optionally after one of the two
                    ' sign codes; E followed by nothing or by a non-digit is an error at the
                    ' position just after E. Example: "1EX" from 0 moves p to 2 at the E, X is not
                    ' a digit, and the result is -2.
                    If sChar = "E" Then
                        lExpFound = True
                        If p < Buffer.Length Then
                            sChar = Buffer.Substring(p, 1)
                            ' Only one sign code is allowed; the digit that must follow is then
                            ' checked by the plain digit test below.
                            If sChar = Chr(170) Or sChar = Chr(171) Then
                                ' Sign after E: skip this char
                                p = p + 1
                                If p >= Buffer.Length Then
                                    ' Exit & Error
                                    lGoOn = False
                                    ' p has already been moved past the sign, so -p + 1 is minus
                                    ' the sign's own position: for "1E" followed by Chr(170),
                                    ' length 3, p is 3 here and the result is -2.
                                    p = -p + 1
                                End If
                            End If
                            If lGoOn Then
                                sChar = Buffer.Substring(p, 1)
                                ' Only the first exponent digit is checked; p is not advanced, so
                                ' the next loop pass reads that digit again and takes it and any
                                ' further digits the normal way.
                                If (sChar < "0" Or sChar > "9") Then
                                    ' Exit & Error
                                    p = -p
                                    lGoOn = False
                                End If
                            End If
                        Else
                            ' Exit & Error
                            p = -p
                            lGoOn = False
                        End If
                    Else
                        ' Every accepted character other than E, a lone dot included, counts as a
                        ' start, so ".E5" is read as one literal.
                        lStartFound = True
                    End If
                Else
                    ' Exit
                    lGoOn = False
                End If
            Else
                ' Exit
                lGoOn = False
            End If
        Loop

        ' Worked example: "1.5E3+" from 0 takes 1, the dot, 5, E and 3, then stops at "+" and
        ' returns 5. If the first character cannot start a literal, the input p comes back
        ' unchanged; scGetNumeric only calls this on a digit or a dot, so there at least one
        ' character is taken.
        scGetNum = p

    End Function


    '-------------------------------------------------------------------------------
    ' scGetVar
    '-------------------------------------------------------------------------------
    '
    ' Return values:
    '   > 0  = ok, points to first char after the variable
    '   <= 0 = syntax error
    '
    Private Function scGetVar(ByVal Buffer As String, ByVal p As Integer, _
                              ByVal sType As String, ByVal lCheckDimensions As Boolean) As Integer

        ' Reads a variable name (a letter from "A" to "Z", then letters or digits) and checks its
        ' type suffix against sType: "$" demands a "$" suffix, "%" demands "%", "num" accepts "%"
        ' or no suffix, "" accepts only no suffix, and "any" takes either suffix or none. With
        ' lCheckDimensions set, a bracketed list of subscripts may follow the name.
        Dim sChar As String
        Dim c As Integer
        Dim lStop As Boolean          ' end of check indicator
        Dim lStartFound As Boolean    ' at least a var. name char has been found
        Dim lDimensions As Boolean    ' another dimension follows

        Dim sName As String           ' var. name

        sName = ""

        ' Skip any spaces
        p = scSkipSpaces(Buffer, p)

        ' Check can go further
        lStop = (p < Buffer.Length)

        lDimensions = False
        If lStop Then

            ' Try to get as many chars as possible
            lStartFound = False
            Do While lStop
                sChar = Buffer.Substring(p, 1)

                ' Spaces inside a name are skipped, so "A B1" is read as the name "AB1"; if the
                ' buffer ends during the skip, the loop ends.
                If sChar = " " Then
                    p = scSkipSpaces(Buffer, p)
                    lStop = (p < Buffer.Length)
                    If lStop Then
                        sChar = Buffer.Substring(p, 1)
                    End If
                End If

                If lStop Then

                    ' The first character must be a letter; anything else, a digit included, is an
                    ' error at its own position, and at position 0 this gives 0, which the return
                    ' convention also counts as failure.
                    If Not lStartFound Then
                        If sChar >= "A" And sChar <= "Z" Then
                            sName = sChar
                            lStartFound = True
                        Else
                            ' Exit & Error
                            lStop = False
                            p = -p
                        End If

                    Else
                        ' After the first letter, letters and digits extend the name; the first
                        ' other character decides the suffix check.
                        If sChar >= "A" And sChar <= "Z" Or _
                           sChar >= "0" And sChar <= "9" Then
                            ' Subsequent chars can be also numbers
                            sName = sName & sChar
                        Else
                            ' Check for "counterpart" for type descriptor
                            If sType <> "any" Then
                                ' A "$" passes only for sType "$", a "%" only for "%" or "num",
                                ' and a missing suffix only for "" or "num". A passing suffix is
                                ' consumed, and if it was the last character lStop turns False,
                                ' which skips the subscript check below.
                                Select Case sChar
                                    Case "$"
                                        If sType <> "$" Then
                                            ' Exit & Error
                                            lStop = False
                                            p = -p
                                        Else
                                            p = p + 1
                                            lStop = (p < Buffer.Length)
                                        End If

                                    Case "%"
                                        If sType = "%" Or sType = "num" Then
                                            p = p + 1
                                            lStop = (p < Buffer.Length)
                                        Else
                                            ' Exit & Error
                                            lStop = False
                                            p = -p
                                        End If

                                    Case Else
                                        ' No type: error if we need it
                                        If sType <> "" And sType <> "num" Then
                                            ' Exit & Error
                                            lStop = False
                                            p = -p
                                        End If
                                End Select
                            Else
                                ' The "any" descriptor accepts both any char
                                If sChar = "$" Or sChar = "%" Then
                                    ' With "any" a suffix is consumed when present, and lStop
                                    ' stays True so subscripts may still be checked after it.
                                    p = p + 1
                                End If
                            End If

                            ' Only a name that ended without error gets the subscript check;
                            ' otherwise the loop ends with p on the character after the name or
                            ' suffix, or already negated.
                            If lStop And lCheckDimensions Then
                                ' Check for dimension values
                                c = scGetChar(Buffer, p, "(")
                                ' As used here, a positive scGetChar result is the position just
                                ' past the bracket; a non-positive one means no subscripts, and p
                                ' stays after the name.
                                If c > 0 Then
                                    ' A dimension seems to be found:
                                    ' check for every dimension
                                    lDimensions = False
                                    Do
                                        ' Each subscript is a full numeric expression, since
                                        ' lConstOnly is passed as 0 (False); p tracks the end of
                                        ' the last good subscript so the ")" is looked for from
                                        ' there.
                                        c = scGetNumeric(Buffer, c, 0)
                                        If c > 0 Then
                                            p = c
                                            ' Check for a comma for following dimension
                                            c = scGetChar(Buffer, c, ",")
                                            ' Example "A(1,2)": after the 1 a comma is found, so
                                            ' the loop reads the 2; after the 2 no comma follows,
                                            ' so c becomes the result of looking for ")" from the
                                            ' end of the 2.
                                            If c < 0 Then
                                                ' No comma: dimensions end
                                                lDimensions = False
                                                ' ... but need closing bracket ")"
                                                c = scGetChar(Buffer, p, ")")
                                            Else
                                                ' Comma: another dimension
                                                lDimensions = True
                                            End If
                                        Else
                                            ' Error
                                            lStop = False
                                        End If
                                    Loop While lDimensions And lStop

                                    ' Error?
                                    p = c
                                    ' Whether the subscripts passed or failed, the name is
                                    ' finished: p takes the last scGetChar or scGetNumeric result,
                                    ' so a bad subscript or a missing ")" comes back as a
                                    ' non-positive position.
                                    lStop = False

                                Else
                                    ' Exit
                                    lStop = False
                                End If
                            Else
                                ' Exit
                                lStop = False
                            End If
                        End If
                    End If
                End If

                ' p moves on only while name characters are still being collected; every exit
                ' above has already placed p where the caller should resume, or negated it.
                If lStop Then
                    p = p + 1
                    lStop = (p < Buffer.Length)
                End If
            Loop
        End If

        ' Worked example: "AB1$" from 0 with sType "$" collects A, B and 1, accepts the "$" and
        ' returns 4; the same text with sType "%" fails at the "$" and returns -3.
        scGetVar = p

    End Function


    '-------------------------------------------------------------------------------
    ' scGetString
    '-------------------------------------------------------------------------------
    '
    ' Return values:
    '   > 0  = ok, points to first char after the string
    '   <= 0 = syntax error
    '
    Private Function scGetString(ByVal Buffer As String, ByVal p As Integer, _
                                 ByVal lConstOnly As Boolean) As Integer

        ' Reads a string operand or string expression: quoted constants, names ending in "$" with
        ' optional subscripts, characters whose aToken syntax starts with "f$", bracketed groups,
        ' and parts separated by Chr(170). With lConstOnly set, only quoted text is accepted, and
        ' the scan stops at the first character outside quotes.
        Dim sChar As String
        Dim c As Integer
        Dim pStart As Integer         ' starting position
        Dim lStop As Boolean          ' end of check indicator
        Dim lQuotesFound As Boolean   ' the two quotes start/end have been found
        Dim lStringFound As Boolean  ' a var. name has been found
        Dim lBracketFound As Boolean  ' position already past arguments or dimensions
        Dim lDimensions As Boolean    ' another dimension follows
        Dim lExpect As Boolean        ' an operand is expected
        Dim lConstFound As Boolean    ' a constant has been found
        Dim lBrackets As Integer      ' # of unclosed brackets
        ' lOther is True right after a complete operand (a quote, a finished "$" name, a function
        ' call or a ")"), so a letter that follows ends the string instead of starting a new name.
        Dim lOther As Boolean         ' a different element is expected

        Dim sName As String           ' var. name
        Dim [cType] As Integer

        sName = ""

        ' Skip any spaces
        p = scSkipSpaces(Buffer, p)

        ' Check can go further
        pStart = p
        ' pStart keeps the first non-space position, so a scan that takes no characters at all can
        ' be told apart from one that stops after some text.
        lStop = (p < Buffer.Length)
        If lStop Then
            lQuotesFound = False
            lStringFound = False
            lExpect = True
            lBrackets = 0
            lConstFound = False
            lOther = False

            ' Try to get as many chars as possible
            Do While lStop
                sChar = Buffer.Substring(p, 1)

                If sChar = " " Then
                    p = scSkipSpaces(Buffer, p)
                    lStop = (p < Buffer.Length)
                    If lStop Then
                        sChar = Buffer.Substring(p, 1)
                    End If
                End If

                If lStop Then
                    ' Quotes toggle lQuotesFound; every character between a pair, ":" and brackets
                    ' included, is passed over by the common advance at the end of the loop.
                    If sChar = Chr(34) Then
                        ' Quotes found: either the start or the end of the string
                        lQuotesFound = Not lQuotesFound
                        ' An expression/variable is not expected
                        lExpect = False
                        ' Yes, we have found the string
                        lConstFound = True
                        lOther = True
                    Else
                        If Not lQuotesFound Then
                            ' No quotes found yet: we are seeking for a string

                            ' Are we receiving a "switched" char?
                            [cType] = GetSwitch(Asc(sChar), False)
                            ' A non-zero GetSwitch code marks a prefix character: it is consumed,
                            ' and the following character is looked up in aToken with that code as
                            ' the second index.
                            If [cType] <> 0 Then
                                p = p + 1
                                sChar = Buffer.Substring(p, 1)
                            End If

                            ' In constant mode any character outside quotes ends the scan; a
                            ' buffer holding only "AB" with its two quotes returns 4, the buffer
                            ' length.
                            If lConstOnly Then
                                ' A constant expression is expected
                                lStop = False

                            Else
                                ' A generic expression is requested
                                If Not lStringFound Then
                                    ' No string var. name found:
                                    '  expecting a variable name
                                    ' or "(" for another string component
                                    ' or a string argument, e.g. CHR$(...)
                                    If sChar >= "A" And sChar <= "Z" Then
                                        ' A(-Z)
                                        If lOther Then
                                            ' Wrong syntax
                                            lStop = False
                                            ' A letter straight after a finished operand stops the
                                            ' scan without negating p, so the string ends just
                                            ' before that letter.
                                            sName = ""
                                        Else
                                            ' Variable name
                                            sName = sChar
                                            ' Name collection continues in the lStringFound branch
                                            ' until a "$" closes it or another character fails it.
                                            lStringFound = True
                                        End If
                                        lExpect = False
                                    Else
                                        ' Check for function arguments
                                        lBracketFound = False
                                        ' A character whose aToken syntax begins "f$" is a string
                                        ' function: the pattern after those two characters goes to
                                        ' scCheckSyntax, starting just past the function
                                        ' character, and lBracketFound keeps the loop from
                                        ' advancing p again.
                                        If aToken(Asc(sChar), [cType]).Syntax.Length >= 2 Then
                                            If aToken(Asc(sChar), [cType]).Syntax.Substring(0, 2) = "f$" Then
                                                p = scCheckSyntax(Buffer, p + 1, aToken(Asc(sChar), [cType]).Syntax.Substring(2))
                                                lExpect = False
                                                lBracketFound = True
                                                If p < 0 Then
                                                    ' Wrong arg. syntax found
                                                    lStop = False
                                                Else
                                                    lOther = True
                                                End If
                                            End If
                                        End If
                                        If Not lBracketFound Then
                                            ' No "string function f$(...)" here
                                            Select Case sChar
                                                ' Chr(170) sets lExpect again and clears lOther, so
                                                ' another operand may follow; if the text ends here,
                                                ' the lExpect test at the end turns the result into
                                                ' an error.
                                                Case Chr(170)
                                                    lExpect = True
                                                    lOther = False
                                                Case ":"
                                                    ' End of instruction: exit
                                                    lStop = False
                                                ' Brackets are counted so that each ")" must match
                                                ' an earlier "(" of this same string; any still open
                                                ' at the end make the result an error.
                                                Case "("
                                                    ' An opening bracket: the string
                                                    ' will go on after a matching ")"
                                                    lBrackets = lBrackets + 1
                                                    lOther = False
                                                Case ")"
                                                    ' A closing bracket (to be valid).
                                                    If Not lExpect Then
                                                        If lBrackets > 0 Then
                                                            lBrackets = lBrackets - 1
                                                        Else
                                                            ' Exit: not a valid token
                                                            lStop = False
                                                        End If
                                                    Else
                                                        ' Wrong syntax
                                                        lStop = False
                                                        p = -p
                                                    End If
                                                    ' But anything can follow
                                                    lOther = True
                                                ' Any other character ends the string; if nothing at
                                                ' all was taken since pStart, the result is an error
                                                ' at the start position.
                                                Case Else
                                                    ' Exit: sub-string is empty
                                                    '  or wrong syntax
                                                    If p <= pStart Then
                                                        ' Wrong syntax found
                                                        p = -p
                                                    End If
                                                    lExpect = False
                                                    lStop = False
                                            End Select
                                        End If
                                    End If
                                Else
                                    ' A variable name has been given:
                                    '  any var. name char is accepted
                                    If sChar >= "A" And sChar <= "Z" Or _
                                       sChar >= "0" And sChar <= "9" Then
                                        ' A valid char for string names
                                        sName = sName & sChar
                                    ElseIf sChar = "$" Then
                                        ' Any var. ends with $
                                        lStringFound = False
                                        ' A "$" completes the name; subscripts, if present, are
                                        ' checked from the next character the same way scGetVar
                                        ' does, and the loop then resumes after the ")".
                                        sName = sName & sChar
                                        ' Check for dimension values
                                        c = scGetChar(Buffer, p + 1, "(")
                                        If c > 0 Then
                                            Do
                                                lDimensions = False
                                                c = scGetNumeric(Buffer, c, 0)
                                                If c > 0 Then
                                                    p = c
                                                    ' Check for a comma for following dimension
                                                    c = scGetChar(Buffer, c, ",")
                                                    If c < 0 Then
                                                        ' No comma: dimensions end
                                                        lDimensions = False
                                                        ' ... but need closing bracket ")"
                                                        c = scGetChar(Buffer, p, ")")
                                                    Else
                                                        ' Comma: another dimension
                                                        lDimensions = True
                                                    End If
                                                Else
                                                    ' Error
                                                    lStop = False
                                                End If
                                            Loop While lDimensions And lStop

                                            ' p now holds the position after the ")" or the
                                            ' negative error point from the subscript check.
                                            p = c
                                            If p < 0 Then
                                                ' Error
                                                lStop = False
                                            End If
                                            ' Position is already after the
                                            '  dimensions
                                            lBracketFound = True
                                        End If
                                        ' Clearing sName marks the name as properly ended, which
                                        ' the sName test after the loop depends on.
                                        sName = ""
                                        lOther = True
                                    Else
                                        ' Exit & Error
                                        lStop = False
                                        ' Any other character inside a name, such as the ":" in
                                        ' "A:", means the name lacks its "$"; the result is minus
                                        ' that character's position.
                                        p = -p
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Each handled character advances p by one here, except a function call or a
                    ' subscript list, which have already set p past their own text.
                    If lStop Then
                        If Not lBracketFound Then
                            p = p + 1
                        End If
                        lStop = (p < Buffer.Length)
                        lBracketFound = False
                    End If
                End If
            Loop
        Else
            ' Oops, p >= Len(Buffer)
            p = -p
        End If

        ' If a var. name is not ended with "$", the var. name is wrong,
        ' so we set an error value
        If sName <> "" And p > 0 Then
            ' A name still being collected when the loop ended never reached its "$": "AB" running
            ' to the end of the buffer gives -2.
            p = -p
        End If

        If lConstOnly Then
            ' Constant mode needs at least one quote seen and the quotes closed again.
            If ((Not lConstFound) Or lQuotesFound) And p > 0 Then
                p = -p
            End If
        End If

        ' Text that ends where an operand is still expected, such as right after Chr(170) or with
        ' nothing usable at the start, fails.
        If lExpect And p > 0 Then
            p = -p
        End If

        If lBrackets > 0 And p > 0 Then
            p = -p
        End If

        ' Worked example, generic mode, when GetSwitch gives 0 for these characters: "A$" from 0
        ' starts the name at A, closes it at "$", finds no "(" after it and returns 2.
        scGetString = p

    End Function


    '-------------------------------------------------------------------------------
    ' scGetNumeric
    '-------------------------------------------------------------------------------
    '
    ' Return values:
    '   > 0  = ok, points to first char after the numeric expr.
    '   <= 0 = syntax error
    '
    Private Function scGetNumeric(ByVal Buffer As String, ByVal p As Integer, _
                                  ByVal lConstOnly As Boolean) As Integer

        ' Reads a numeric expression built from literals (via scGetNum), numeric variables (via
        ' scGetVar), string comparisons (via scCheckPart), functions whose aToken syntax starts
        ' "f(", "f<" or "f$(", the operator and separator codes in the Select below, and brackets.
        ' With lConstOnly set, only a single literal is accepted.
        Dim sChar As String
        Dim c As Integer
        Dim lStop As Boolean          ' end of check indicator
        Dim lFuncFound As Boolean     ' a function with arguments has been found
        ' lExpr stays True while the expression is incomplete: at the start, after an operator or
        ' separator and after "("; an operand clears it, and if it is still True when the scan
        ' ends, the result is negated.
        Dim lExpr As Boolean          ' a general expression is being checked
        ' lExpect blocks the operator codes Chr(172) to Chr(179) wherever an operand should come,
        ' for example at the very start.
        Dim lExpect As Boolean        ' an operand is expected
        Dim lVariable As Boolean      ' a variable has been found
        ' lVariable and lConstFound stop a second operand from following directly after a first;
        ' any operator, separator or bracket clears them.
        Dim lConstFound As Boolean    ' a constant has been found
        Dim lBrackets As Integer      ' # of unclosed brackets
        Dim lStartFound As Boolean    ' an operand has been found
        Dim lOther As Boolean         ' a different element is expected

        Dim r As Integer

        lFuncFound = False
        lConstFound = False
        lVariable = False

        ' First checking cycle: the attempt is to get the main element that
        ' begins the expression. After this, if the main elem. is a variable
        ' or an expression, additional elements can follow.
        lExpect = True

        ' Skip any spaces
        p = scSkipSpaces(Buffer, p)

        ' Check can go further
        If p < Buffer.Length And p >= 0 Then
            ' lOther starts True so a "(" may open the expression; each operand clears it, so a
            ' "(" straight after an operand is an error.
            lStop = True
            lExpr = True
            lBrackets = 0
            lOther = True
            lStartFound = False

            ' Try to get as many chars as possible
            Do While lStop
                sChar = Buffer.Substring(p, 1)

                ' A digit or dot starts a literal only when no operand was just read; in constant
                ' mode the scan then stops after this single literal.
                If (sChar >= "0" And sChar <= "9" Or sChar = ".") And _
                   Not lConstFound And Not lVariable Then

                    p = scGetNum(Buffer, p)
                    lConstFound = True
                    lOther = False
                    lStartFound = True
                    lExpr = False
                    If lConstOnly Then
                        lStop = False
                    End If
                    lExpect = False

                ElseIf sChar >= "A" And sChar <= "Z" And _
                        Not lVariable And Not lConstFound Then
                    ' Constant mode rejects names: the result is minus the letter's position.
                    If lConstOnly Then
                        p = -p
                        lStop = False
                    Else
                        ' A name is first tried as a numeric variable with subscripts; if that
                        ' fails, as a string comparison through "<numlog>"; and if that also
                        ' fails, as a string operand followed by the ")"s of brackets opened
                        ' earlier, and then a comparison with a second string.
                        c = scGetVar(Buffer, p, "num", True)
                        If c < 0 Then
                            c = scCheckPart(Buffer, p, "<numlog>")
                            If c < 0 Then
                                p = scCheckPart(Buffer, p, "<str>")
                                If p >= 0 Then
                                    lExpect = False
                                    ' Brackets opened before this operand are closed greedily
                                    ' here, one ")" for each open bracket, before the comparison
                                    ' is looked for.
                                    If lBrackets > 0 Then
                                        ' Remove the matching ")", if any
                                        Do
                                            c = scGetChar(Buffer, p, ")")
                                            If c > 0 Then
                                                p = c
                                                lBrackets = lBrackets - 1
                                            End If
                                        Loop While c >= 0 And lBrackets > 0
                                    End If
                                    ' x$(...) = x$(...)
                                    p = scGetComp(Buffer, p)
                                    ' If no comparison follows, the negative scGetComp result
                                    ' stays in p and the scan stops as an error below; otherwise
                                    ' the right-hand string must also be valid.
                                    If p >= 0 Then
                                        p = scCheckPart(Buffer, p, "<str>")
                                        If p > 0 Then
                                            lStartFound = True
                                        Else
                                            lStop = False
                                        End If
                                    End If
                                End If
                            Else
                                p = c
                            End If
                        Else
                            p = c
                        End If
                        ' Whatever form the name took, it counts as one complete operand, so lExpr
                        ' is cleared and a second name or literal cannot follow directly.
                        lExpr = False

                        If p < 0 Then
                            lStop = False
                        End If
                        lVariable = True
                        lOther = False
                        lStartFound = True
                    End If
                    lExpect = False

                Else
                    ' In constant mode anything that cannot start a literal is an error at this
                    ' position.
                    If lConstOnly Then
                        p = -p
                        lStop = False
                    Else
                        ' Chr(165) is passed over without changing any flag.
                        If sChar = Chr(165) Then
                            p = p + 1

                        Else

                            ' Is "sChar" a "switched" char?
                            r = GetSwitch(Asc(sChar), False)
                            ' As in scGetString, a non-zero GetSwitch code means a prefix: it is
                            ' consumed, and the following character is looked up in aToken with
                            ' that code.
                            If r <> 0 Then
                                p = p + 1
                                sChar = Buffer.Substring(p, 1)
                            End If

                            ' Check for syntax beginning with numeric functions
                            '  e.g. "f(", "f<", "f$("
                            lFuncFound = False
                            ' The start of the token's syntax pattern chooses the branch; in each
                            ' branch the rest of the pattern goes to scCheckSyntax, starting just
                            ' after the function character.
                            If aToken(Asc(sChar), r).Syntax.Length >= 2 Then
                                If aToken(Asc(sChar), r).Syntax.Substring(0, 2) = "f(" Then
                                    ' Obliged presence of arguments for the function
                                    p = scCheckSyntax(Buffer, p + 1, _
                                          aToken(Asc(sChar), r).Syntax.Substring(1))
                                    lExpr = False
                                    lFuncFound = True
                                    If p < 0 Then
                                        ' Error in arguments syntax
                                        lStop = False
                                    Else
                                        lExpect = False
                                        ' Brackets opened before the call may close right after
                                        ' it; each ")" found there reduces lBrackets by one until
                                        ' none are open or no ")" follows.
                                        If lBrackets > 0 Then
                                            ' Remove the matching ")", if any
                                            Do
                                                c = scGetChar(Buffer, p, ")")
                                                If c > 0 Then
                                                    p = c
                                                    lBrackets = lBrackets - 1
                                                End If
                                            Loop While c >= 0 And lBrackets > 0
                                        End If
                                    End If
                                    lExpect = False

                                ElseIf aToken(Asc(sChar), r).Syntax.Substring(0, 2) = "f<" Then
                                    ' Possible, but not compulsory, args for function
                                    p = scCheckSyntax(Buffer, p + 1, _
                                          aToken(Asc(sChar), r).Syntax.Substring(1))
                                    lExpr = False
                                    lFuncFound = True
                                    If p < 0 Then
                                        ' Error in arguments syntax
                                        lStop = False
                                    ElseIf lBrackets > 0 Then
                                        ' Brackets opened before the call are closed here, as
                                        ' after "f(".
                                        Do
                                            c = scGetChar(Buffer, p, ")")
                                            If c > 0 Then p = c : lBrackets = lBrackets - 1
                                        Loop While c >= 0 And lBrackets > 0
                                    End If
                                    lExpect = False

                                ElseIf aToken(Asc(sChar), r).Syntax.Substring(0, 3) = "f$(" Then
                                    ' Assign relative part of "string" syntax
                                    p = scCheckSyntax(Buffer, p + 1, _
                                          aToken(Asc(sChar), r).Syntax.Substring(2))
                                    lExpr = False
                                    lFuncFound = True
                                    If p < 0 Then
                                        ' Error in arguments syntax
                                        lStop = False
                                    Else
                                        lExpect = False
                                        If lBrackets > 0 Then
                                            ' Remove the matching ")", if any
                                            Do
                                                c = scGetChar(Buffer, p, ")")
                                                If c > 0 Then
                                                    p = c
                                                    lBrackets = lBrackets - 1
                                                End If
                                            Loop While c >= 0 And lBrackets > 0
                                        End If
                                        ' Here a comparison is a chance
                                        c = scGetComp(Buffer, p)
                                        ' After a string function a comparison may follow: when
                                        ' scGetComp finds none, p stays after the call; when it
                                        ' finds one, the right-hand string must be valid or the
                                        ' scan stops. lStartFound is set only in the comparison
                                        ' case.
                                        If c >= 0 Then
                                            c = scCheckPart(Buffer, c, "<str>")
                                            If c > 0 Then
                                                p = c
                                                lStartFound = True
                                            Else
                                                ' Error
                                                lStop = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            ' Characters that are not function characters are handled one by one;
                            ' any character not listed ends the expression at its own position,
                            ' and this is an error only if the expression is incomplete.
                            If Not lFuncFound Then

                                ' Check for other single chars (a function)
                                '  all other chars cause exit from the cycle
                                Select Case sChar

                                    ' Parameter separator
                                    Case Chr(168)
                                        ' The separator resets the state as an operator does, but
                                        ' it neither checks nor changes lExpect.
                                        lExpr = True
                                        lOther = True
                                        lStartFound = False
                                        lConstFound = False
                                        lVariable = False
                                        p = p + 1

                                        ' Binary operators
                                    Case Chr(170)
                                        ' Chr(170) and Chr(171), the two codes scGetNum accepts as
                                        ' a sign after E, pass even where an operand is expected;
                                        ' they do not set lExpect, so two of them in a row are
                                        ' accepted.
                                        lExpr = True
                                        lOther = True
                                        lStartFound = False
                                        lConstFound = False
                                        lVariable = False
                                        p = p + 1
                                    Case Chr(171)
                                        lExpr = True
                                        lOther = True
                                        lStartFound = False
                                        lConstFound = False
                                        lVariable = False
                                        p = p + 1
                                    ' Chr(172) to Chr(176) each need a completed operand before
                                    ' them: one met while lExpect is True is an error at its own
                                    ' position, and after one an operand is expected again.
                                    Case Chr(172)
                                        If lExpect Then
                                            p = -p
                                            lStop = False
                                        Else
                                            lExpr = True
                                            lOther = True
                                            lStartFound = False
                                            lConstFound = False
                                            lVariable = False
                                            p = p + 1
                                            lExpect = True
                                        End If
                                    Case Chr(173)
                                        If lExpect Then
                                            p = -p
                                            lStop = False
                                        Else
                                            lExpr = True
                                            lOther = True
                                            lStartFound = False
                                            lConstFound = False
                                            lVariable = False
                                            p = p + 1
                                            lExpect = True
                                        End If
                                    Case Chr(174)
                                        If lExpect Then
                                            p = -p
                                            lStop = False
                                        Else
                                            lExpr = True
                                            lOther = True
                                            lStartFound = False
                                            lConstFound = False
                                            lVariable = False
                                            p = p + 1
                                            lExpect = True
                                        End If
                                    Case Chr(175)
                                        If lExpect Then
                                            p = -p
                                            lStop = False
                                        Else
                                            lExpr = True
                                            lOther = True
                                            lStartFound = False
                                            lConstFound = False
                                            lVariable = False
                                            p = p + 1
                                            lExpect = True
                                        End If
                                    Case Chr(176)
                                        If lExpect Then
                                            p = -p
                                            lStop = False
                                        Else
                                            lExpr = True
                                            lOther = True
                                            lStartFound = False
                                            lConstFound = False
                                            lVariable = False
                                            p = p + 1
                                            lExpect = True
                                        End If
                                    ' Chr(177) to Chr(179) follow the same rule, but scGetComp,
                                    ' not a one-character step, decides where p goes next.
                                    Case Chr(177)
                                        If lExpect Then
                                            p = -p
                                            lStop = False
                                        Else
                                            lExpr = True
                                            lOther = True
                                            lStartFound = False
                                            lConstFound = False
                                            lVariable = False
                                            p = scGetComp(Buffer, p)
                                            lExpect = True
                                        End If
                                    Case Chr(178)
                                        If lExpect Then
                                            p = -p
                                            lStop = False
                                        Else
                                            lExpr = True
                                            lOther = True
                                            lStartFound = False
                                            lConstFound = False
                                            lVariable = False
                                            p = scGetComp(Buffer, p)
                                            lExpect = True
                                        End If
                                    Case Chr(179)
                                        If lExpect Then
                                            p = -p
                                            lStop = False
                                        Else
                                            lExpr = True
                                            lOther = True
                                            lStartFound = False
                                            lConstFound = False
                                            lVariable = False
                                            p = scGetComp(Buffer, p)
                                            lExpect = True
                                        End If
                                    ' Chr(255) counts as a complete operand and moves p on by two
                                    ' characters in total.
                                    Case Chr(255)
                                        p = p + 1
                                        lExpr = False
                                        lOther = False
                                        lStartFound = True
                                        lConstFound = False
                                        lVariable = False
                                        p = p + 1

                                        ' Brackets: a "(" is counted, a ")" closes
                                        '  one of them after an operand
                                    Case "("
                                        ' A "(" is accepted only where an operand may start; after
                                        ' an operand (lOther False) it is an error at its own
                                        ' position.
                                        If lOther Then
                                            lExpr = True
                                            lBrackets = lBrackets + 1
                                            lStartFound = False
                                            p = p + 1
                                            lExpect = True
                                        Else
                                            ' This bracket prevents the expr. to go
                                            '  any further
                                            p = -p
                                            lStop = False
                                        End If
                                        lConstFound = False
                                        lVariable = False
                                    Case ")"
                                        ' A ")" closes one of this expression's own brackets only
                                        ' after an operand inside it. Otherwise it belongs to an
                                        ' enclosing construct such as an argument list: the
                                        ' expression ends before it, as an error only if still
                                        ' incomplete, so "()" fails at the ")".
                                        If lBrackets > 0 And lStartFound Then
                                            ' Subtract a matching bracket
                                            lBrackets = lBrackets - 1
                                            p = p + 1
                                            lExpect = False
                                        Else
                                            ' Exit: not a valid token
                                            If lExpr Then
                                                ' Wrong syntax
                                                p = -p
                                            End If
                                            lStop = False
                                        End If
                                        lConstFound = False
                                        lVariable = False
                                    Case Else
                                        ' Exit
                                        lStop = False
                                        lConstFound = False
                                        lVariable = False
                                End Select
                            End If
                        End If
                    End If
                End If

                ' Check for exit
                If lStop Then
                    ' The loop also ends at the end of the buffer, where p equals Buffer.Length.
                    lStop = p < Buffer.Length
                End If
            Loop
        End If

        ' If expr. is wrong or a bracket is left open, negative value (error point) is got
        If (lExpr Or lBrackets > 0) And p > 0 Then
            ' Worked example, with "(" and ")" plain characters for GetSwitch and aToken: "(1)"
            ' from 0 counts the bracket, reads 1 through scGetNum, closes the bracket and returns
            ' 3 with lExpr False and nothing open; "(1" ends with a bracket still open and returns
            ' -2.
            p = -p
        End If

        scGetNumeric = p

    End Function


    '-------------------------------------------------------------------------------
    ' scCheckPart
    '-------------------------------------------------------------------------------
    '
    Private Function scCheckPart(ByVal Buffer As String, _
                                 ByVal p As Integer, _
                                 ByVal NextPart As String) As Integer

        ' Checks one element of a syntax pattern at p and returns the position after it or a
        ' negated error point. NextPart is either "t" followed by a token value that must match
        ' the next one or two characters, or a descriptor in angle brackets that selects a
        ' checker.
        Dim c As Integer
        Dim sChar As String
        Dim lDouble As Integer
        Dim lStop As Boolean
        Dim lQuotes As Boolean
        Dim lLoop As Boolean
        Dim lPrint As Boolean

        If NextPart.Substring(0, 1) = "t" Then
            ' Specific token value
            lDouble = BasVal(NextPart.Substring(1))
            ' Token values above 255 take two characters, read as the first code times 256 plus
            ' the second code: "t300", as BasVal reads it, needs the codes 1 and 44, since
            ' 1*256+44 = 300.
            lStop = (lDouble > 255)

            ' Skip any spaces
            p = scSkipSpaces(Buffer, p)

            ' Check can go further
            If p < Buffer.Length Then
                sChar = Buffer.Substring(p, 1)
                p = p + 1
                c = Asc(sChar)

                If lStop Then
                    c = c * 256

                    ' A two-character token cut off by the end of the buffer is an error at the
                    ' end position.
                    If p < Buffer.Length Then
                        sChar = Buffer.Substring(p, 1)
                        c = c + Asc(sChar)
                        p = p + 1
                    Else
                        ' Oops, p >= Len(Buffer)
                        p = -p
                    End If
                End If

                If p > 0 Then
                    ' A mismatch reports minus the position after the characters read, not the
                    ' token's start.
                    If c <> lDouble Then
                        ' Oops, wrong syntax
                        p = -p
                    End If
                End If
            Else
                ' Oops, p >= Len(Buffer)
                p = -p
            End If

        Else
            ' Descriptor
            Select Case NextPart
                ' A numeric expression is tried first; if it fails, a string must follow, and a
                ' comparison with a second string is optional, so a bare string also passes as
                ' "<log>".
                Case "<log>"
                    c = scGetNumeric(Buffer, p, 0)
                    If c < 0 Then
                        p = scGetString(Buffer, p, 0)
                        If p > 0 Then
                            ' String comparison
                            c = scGetComp(Buffer, p)
                            If c > 0 Then
                                p = c
                                p = scGetString(Buffer, p, 0)
                            End If
                        End If
                    Else
                        ' Numeric comparison
                        p = c
                    End If

                ' Only a string comparison passes: a string, a comparison and a second string,
                ' each step failing with a negative position.
                Case "<numlog>"
                    p = scGetString(Buffer, p, 0)
                    If p > 0 Then
                        ' String comparison
                        p = scGetComp(Buffer, p)
                        If p > 0 Then
                            p = scGetString(Buffer, p, 0)
                        End If
                    End If

                ' Unlike "<log>", a string here must be followed by a comparison and a second
                ' string; a numeric expression alone is enough.
                Case "<num>"
                    ' assign for all but strings
                    c = scGetNumeric(Buffer, p, 0)
                    If c < 0 Then
                        p = scGetString(Buffer, p, 0)
                        If p > 0 Then
                            p = scGetComp(Buffer, p)
                            If p > 0 Then
                                p = scGetString(Buffer, p, 0)
                            End If
                        End If
                    Else
                        p = c
                    End If

                ' The integers -1 and 0 go into the Boolean lConstOnly; with Option Strict Off, -1
                ' converts to True and 0 to False.
                Case "<num_lit>"
                    p = scGetNumeric(Buffer, p, -1)

                Case "<str>"
                    ' same as above...
                    p = scGetString(Buffer, p, 0)

                Case "<str_lit>"
                    p = scGetString(Buffer, p, -1)

                ' p is left unchanged, so the only effect is that scLastCheck records the
                ' descriptor.
                Case "<cmd>"
                    ' Dummy element. Only to say that a valid BASIC
                    ' command is being checked

                Case "<print>"
                    ' Print commands: needs special check flow
                    ' Begin with single prints or a file number
                    lQuotes = False
                    sChar = ""
                    lLoop = True
                    lPrint = True
                    lStop = True
                    ' Each round skips spaces, takes an optional "," and then an optional ";",
                    ' then one numeric expression or, if that fails, one string expression. The
                    ' loop runs while a round matches anything and ends at the first round that
                    ' takes nothing, leaving p there with no error.
                    Do While p < Buffer.Length And lStop
                        lStop = False
                        p = scSkipSpaces(Buffer, p)
                        ' A comma "," pass-ahead?
                        c = scGetChar(Buffer, p, ",")
                        If c > 0 Then
                            p = c
                            lPrint = True
                            lLoop = True
                            lStop = True
                        End If
                        c = scGetChar(Buffer, p, ";")
                        If c > 0 Then
                            p = c
                            lPrint = True
                            lLoop = True
                            lStop = True
                        End If
                        ' Numeric is tried before string, so any text scGetNumeric accepts, string
                        ' comparisons included, is taken as numeric.
                        c = scGetNumeric(Buffer, p, 0)
                        If c > 0 Then
                            p = c
                            lPrint = False
                            lLoop = False
                            lStop = True
                        Else
                            c = scGetString(Buffer, p, 0)
                            If c > 0 Then
                                p = c
                                lPrint = True
                                lLoop = True
                                lStop = True
                            End If
                        End If
                    Loop

                Case "<skip>"
                    ' Skip to next instruction (":")
                    sChar = ""
                    lQuotes = False
                    ' The scan stops on the first ":" outside quotes and leaves p on it, not past
                    ' it; with no such colon, p ends at Buffer.Length.
                    Do While p < Buffer.Length And sChar <> ":"
                        sChar = Buffer.Substring(p, 1)
                        If sChar = Chr(34) Then
                            lQuotes = Not lQuotes
                        End If
                        If Not lQuotes Then
                            ' Keep to skip quoted strings
                            If (sChar <> ":") Then
                                p = p + 1
                            End If
                        Else
                            ' Clearing sChar inside quotes keeps a quoted ":" from meeting the
                            ' loop's exit test. Example: the text quote, A, colon, B, quote,
                            ' colon, C from 0 returns 5, the second colon.
                            sChar = ""
                            p = p + 1
                        End If
                    Loop

                Case "<var>"
                    ' The "<var...>" descriptors differ only in the type rule given to scGetVar
                    ' and in whether subscripts are checked (1) or not (0).
                    p = scGetVar(Buffer, p, "", 1)

                Case "<var$>"
                    p = scGetVar(Buffer, p, "$", 1)

                Case "<var%>"
                    p = scGetVar(Buffer, p, "%", 1)

                Case "<var_num>"
                    p = scGetVar(Buffer, p, "num", 1)

                Case "<var_any>"
                    p = scGetVar(Buffer, p, "any", 1)

                Case "<var_any_simple>"
                    p = scGetVar(Buffer, p, "any", 0)

                Case "<var_simple>"
                    p = scGetVar(Buffer, p, "", 0)

                ' Only the module-level lAssignOnly flag is set; p is left unchanged.
                Case "<assign>"
                    ' Allow only assign-able elements
                    lAssignOnly = True

                ' An unknown descriptor shows a message box and fails at p.
                Case Else
                    MsgBox("Unknown syntax descriptor: " & NextPart)
                    ' Wrong syntax
                    p = -p
            End Select
        End If

        ' Set last check information
        If p >= 0 Then
            ' The descriptor is recorded whenever p is not negative, including 0.
            scLastCheck = NextPart
        End If

        scCheckPart = p

    End Function


    '-------------------------------------------------------------------------------
    ' scSkipOpt
    '-------------------------------------------------------------------------------
    '
    Private Function scSkipOpt(ByVal Syntax As String, _
                               ByVal s As Integer, _
                               ByVal SkipToOr As Boolean) As Integer

        ' Moves through a syntax pattern from s to the "}" that closes the current braced group
        ' or, with SkipToOr set, to an earlier "|" at the same level; nested groups are passed
        ' over by depth counting. It returns the index of that "}" or "|" itself, or Syntax.Length
        ' when none is found, and never reports an error.
        Dim sChar As String
        Dim lStop As Boolean
        Dim lLevel As Integer

        lStop = False
        lLevel = 0

        Do While s < Syntax.Length And Not lStop
            sChar = Syntax.Substring(s, 1)
            Select Case sChar
                Case "{"
                    lLevel = lLevel + 1
                Case "}"
                    ' A "}" at depth 0 closes the group that s started inside, so it ends the
                    ' skip.
                    If lLevel > 0 Then
                        lLevel = lLevel - 1
                    Else
                        lStop = True
                    End If
                Case "|"
                    ' A "|" inside a nested group is ignored; only one at the starting level
                    ' counts.
                    If lLevel = 0 And SkipToOr Then
                        lStop = True
                    End If
                Case Else
            End Select

            If Not lStop Then
                s = s + 1
            End If
        Loop

        ' Worked example: for "A{B}C|D}E" from 0, SkipToOr True stops at the "|" and returns 5,
        ' while SkipToOr False passes it and returns 7, the outer "}".
        scSkipOpt = s

    End Function
End Module

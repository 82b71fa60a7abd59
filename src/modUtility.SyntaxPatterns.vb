' Checks text against a compact syntax-pattern language and checks that jump targets in the edited
' lines name existing line numbers. scCheckSyntax walks a pattern one element at a time. It sends
' named parts and token codes to scCheckPart and literal punctuation to scGetChar, passing one
' buffer position through both, where a negative position means failure. scLineNoExists and
' scCheckJumps scan the shared EditLines array from 0 through MaxEditLine and read line numbers
' with GetLineNr. scCheckJumps also clears the shared KeywordLastLineType and KeywordLastkeyword
' before each line and reads KeywordLastkeyword while scanning; on a bad target it moves the
' EditInfo cursor there.
Partial Module modUtility

    ''' <summary>
    ''' Returns the buffer position just past the text that Syntax matches from p, or a negative
    ''' value when a required element fails. &lt;name&gt; parts and t-codes go to scCheckPart; ( ) ,
    ''' ; # are literals found with scGetChar; [ ] mark an optional run; { } with | mark
    ''' alternatives; ... repeats the last &lt;name&gt;. Example: "&lt;num&gt;[,&lt;num&gt;]..." on
    ''' "1,2,3" matches 1, then the optional comma and 2; the ... loop then takes ",3" and stops
    ''' when no comma follows, returning the position after 3.
    ''' </summary>
    Private Function scCheckSyntax(ByVal Buffer As String, ByVal p As Integer, ByVal Syntax As String) As Integer

        ' p1 counts the ( literals consumed so far, which decides how a missing ) is treated.
        Dim p1 As Integer
        Dim t As String
        Dim t1 As String
        Dim LastPart As String
        Dim i As Integer
        ' bOption is True inside [ ] until a part there matches; bNoCheck marks that the option
        ' already failed, so its remaining elements are skipped.
        Dim bOption As Boolean
        ' Found gates optional <name> parts: it starts False by default, [ sets it True, and each
        ' checked , ; or # sets it to whether that literal was found.
        Dim Found As Boolean
        Dim SearchedChars As String
        ' bRepeat is True inside { }; bNoncheckable marks that an alternative already matched, so
        ' the rest of the group is not checked.
        Dim bRepeat As Boolean
        Dim Increment As Integer
        ' bNextPar drives the repeat loop after ...; bComma, set when a comma is checked inside an
        ' option, makes each repetition consume a comma first.
        Dim bNextPar As Boolean
        Dim bComma As Boolean
        Dim bNoCheck As Boolean
        Dim bNoncheckable As Boolean
        Dim Level As Integer

        ' Lowercasing lets the hex digit set below, which holds only a to f, accept t$ codes
        ' written in upper case.
        Syntax = Syntax.ToLower

        i = 0
        bOption = False
        p1 = 0
        LastPart = ""
        bComma = False
        t = ""
        bRepeat = False
        bNoCheck = False
        bNextPar = False
        t1 = ""
        Level = 0
        bNoncheckable = False

        Do While i < Syntax.Length
            ' Each round optionally takes a comma and then re-checks LastPart. A missing comma
            ' ends the loop normally. A failed part restores p to where that part began (after any
            ' comma just taken) and ends the whole scan, with p still valid.
            Do While bNextPar
                If bComma Then
                    Increment = scGetChar(Buffer, p, ",")
                    If Increment < 0 Then
                        bNextPar = False
                    Else
                        p = Increment
                    End If
                End If
                If bNextPar Then
                    Increment = p
                    p = scCheckPart(Buffer, p, LastPart)
                    If p < 0 Then
                        p = Increment
                        i = Syntax.Length
                        bNextPar = False
                    End If
                End If
            Loop
            If i < Syntax.Length Then
                t1 = ""
                t = Syntax.Substring(i, 1)
                Select Case t
                    Case "<"
                        ' Collects the whole <...> name into t1, dropping spaces inside it via
                        ' scSkipSpaces, and leaves i just past the >.
                        Do
                            t = Syntax.Substring(i, 1)
                            If t = " " Then
                                i = scSkipSpaces(Syntax, i)
                                If i < Syntax.Length Then
                                    t = Syntax.Substring(i, 1)
                                End If
                            End If
                            t1 = t1 & t
                            i = i + 1
                        Loop Until t = ">" Or i >= Syntax.Length
                        ' This three-way test recurs for every element: check when outside options
                        ' and groups, inside an option that has not failed, or inside a group
                        ' where no alternative has matched yet.
                        If (bOption = False And bRepeat = False) Or (bOption = True And bNoCheck = False) Or (bRepeat = True And bNoncheckable = False) Then
                            Increment = p
                            LastPart = t1
                            ' Inside an option, a part is checked only when the last optional
                            ' literal was found, or when none has been checked since [.
                            If (bOption = True And Found = True) Or bOption = False Then
                                p = scCheckPart(Buffer, p, t1)
                                ' On failure p is restored: inside an option the rest of the
                                ' option is then skipped, and inside a group scSkipOpt repositions
                                ' i. Outside both, p stays negative and ends the scan below.
                                If p < 0 Then
                                    If bOption Then
                                        p = Increment
                                        bNoCheck = True
                                    End If
                                    If bRepeat Then
                                        p = Increment
                                        i = scSkipOpt(Syntax, i, True)
                                    End If
                                Else
                                    ' A matched part clears bOption, so later elements up to ] are
                                    ' treated as required. In a group, a following | means this
                                    ' alternative won: the remaining alternatives are skipped and
                                    ' the group stops checking.
                                    bOption = False
                                    If bRepeat Then
                                        If Syntax.Substring(i, 1) = "|" Then
                                            i = scSkipOpt(Syntax, i, False)
                                            bNoncheckable = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    ' Token code: "t12" takes decimal digits, while "t$1f" takes hex digits. The
                    ' assembled text, such as "t$1f", is what scCheckPart receives.
                    Case "t"
                        t1 = t
                        i = i + 1
                        t = Syntax.Substring(i, 1)
                        If t = "$" Then
                            SearchedChars = "01234567890abcdef"
                            i = i + 1
                            t = Syntax.Substring(i, 1)
                            t1 = t1 & "$"
                        Else
                            SearchedChars = "01234567890"
                        End If
                        Do While i < Syntax.Length And SearchedChars.IndexOf(t) >= 0
                            t1 = t1 & t
                            i = i + 1
                            If i < Syntax.Length Then t = Syntax.Substring(i, 1)
                        Loop
                        If (bOption = False And bRepeat = False) Or (bOption = True And bNoCheck = False) Or (bRepeat = True And bNoncheckable = False) Then
                            Increment = p
                            p = scCheckPart(Buffer, p, t1)
                            If p < 0 Then
                                If bOption Then
                                    p = Increment
                                    bNoCheck = True
                                End If
                                If bRepeat Then
                                    i = scSkipOpt(Syntax, i, True)
                                    p = Increment
                                End If
                            Else
                                bOption = False
                                If bRepeat Then
                                    If Syntax.Substring(i, 1) = "|" Then
                                        i = scSkipOpt(Syntax, i, False)
                                        bNoncheckable = True
                                    End If
                                End If
                            End If
                        End If
                    ' Level tracks nested braces. Only the outermost } ends repeat mode; an inner
                    ' } after a matched alternative skips a | branch that follows it.
                    Case "{"
                        Level = Level + 1
                        bRepeat = True
                        bNoncheckable = False
                        i = i + 1
                    Case "}"
                        Level = Level - 1
                        i = i + 1
                        If Level = 0 Then
                            bRepeat = False
                        Else
                            If bNoncheckable Then
                                If Syntax.Substring(i, 1) = "|" Then
                                    i = scSkipOpt(Syntax, i, False)
                                End If
                            End If
                        End If
                    Case "|"
                        i = i + 1
                    ' A full ... turns on the repeat loop at the top of the outer loop, which
                    ' re-applies LastPart.
                    Case "."
                        If i <= Syntax.Length - 3 Then
                            If Syntax.Substring(i, 3) = "..." Then
                                i = i + 3
                                bNextPar = True
                            End If
                        End If
                    ' [ sets Found to True so the first optional part is tried even though no
                    ' optional literal has been checked yet.
                    Case "["
                        bOption = True
                        Found = True
                        i = i + 1
                        bNoCheck = False
                    Case "]"
                        i = i + 1
                        bOption = False
                        bNoCheck = False
                    ' $ consumes three pattern characters without looking at the buffer.
                    Case "$"
                        t1 = Syntax.Substring(i, 3)
                        i = i + 3
                    ' A missing ( inside an option ends the scan with p unchanged, so the match so
                    ' far stands; outside an option p becomes negative.
                    Case "("
                        i = i + 1
                        If (bOption = False And bRepeat = False) Or (bOption = True And bNoCheck = False) Or (bRepeat = True And bNoncheckable = False) Then
                            Increment = scGetChar(Buffer, p, "(")
                            If Increment < 0 Then
                                If bOption Then
                                    i = Syntax.Length
                                Else
                                    p = Increment
                                    p1 = p1 + 1
                                End If
                            Else
                                p = Increment
                                p1 = p1 + 1
                            End If
                        End If
                    ' A missing ) is tolerated only when no ( was consumed, and the scan then ends
                    ' with p unchanged; otherwise p becomes negative.
                    Case ")"
                        i = i + 1
                        If (bOption = False And bRepeat = False) Or (bOption = True And bNoCheck = False) Or (bRepeat = True And bNoncheckable = False) Then
                            Increment = scGetChar(Buffer, p, ")")
                            If Increment < 0 Then
                                If p1 = 0 Then
                                    i = Syntax.Length
                                Else
                                    p = Increment
                                End If
                            Else
                                p = Increment
                            End If
                        End If
                    ' A missing comma fails the match outside an option but only disables the rest
                    ' of the option inside one; bComma then makes a later ... expect commas
                    ' between repetitions.
                    Case ","
                        i = i + 1
                        If (bOption = False And bRepeat = False) Or (bOption = True And bNoCheck = False) Or (bRepeat = True And bNoncheckable = False) Then
                            Found = False
                            Increment = scGetChar(Buffer, p, ",")
                            If Increment < 0 Then
                                If Not bOption Then
                                    p = Increment
                                Else
                                    bNoCheck = True
                                End If
                            Else
                                p = Increment
                                Found = True
                            End If
                            If bOption Then bComma = True
                        End If
                    ' ; and # follow the same rules as the comma but never set bComma.
                    Case ";"
                        i = i + 1
                        If (bOption = False And bRepeat = False) Or (bOption = True And bNoCheck = False) Or (bRepeat = True And bNoncheckable = False) Then
                            Found = False
                            Increment = scGetChar(Buffer, p, ";")
                            If Increment < 0 Then
                                If Not bOption Then
                                    p = Increment
                                Else
                                    bNoCheck = True
                                End If
                            Else
                                p = Increment
                                Found = True
                            End If
                        End If

                    Case "#"
                        i = i + 1
                        If (bOption = False And bRepeat = False) Or (bOption = True And bNoCheck = False) Or (bRepeat = True And bNoncheckable = False) Then
                            Found = False
                            Increment = scGetChar(Buffer, p, "#")
                            If Increment < 0 Then
                                If Not bOption Then
                                    p = Increment
                                Else
                                    bNoCheck = True
                                End If
                            Else
                                p = Increment
                                Found = True
                            End If
                        End If

                End Select
                ' Any negative p stops the walk, so the failure is returned as it is.
                If p < 0 Then
                    i = Syntax.Length
                End If
            End If
        Loop
        scCheckSyntax = p

    End Function

    ''' <summary>
    ''' True when any edited line from 0 through MaxEditLine carries line number Nr as read by
    ''' GetLineNr with False; the scan stops at the first match.
    ''' </summary>
    Private Function scLineNoExists(ByVal Nr As Integer) As Boolean

        Dim Found As Boolean = False
        Dim i As Integer

        For i = 0 To MaxEditLine
            If (GetLineNr(EditLines(i).Line, False)) = Nr Then
                Found = True
                Exit For
            End If
        Next

        scLineNoExists = Found

    End Function

    ''' <summary>
    ''' Returns False and moves the edit cursor to the first jump whose target is not the number of
    ''' any non-blank line; returns True when every target exists. The first pass gathers line
    ''' numbers, and the second walks each line's jumps with GetNextJump.
    ''' </summary>
    Private Function scCheckJumps() As Boolean
        Dim i As Integer
        Dim p As Integer
        Dim Nr As Integer
        ' Numbers are stored as "|10|20|30|" so that looking up "|" & Nr & "|" matches whole
        ' numbers only; for example, 20 does not match inside 120.
        Dim Jumps As String = "|"
        Dim sLine As String
        Dim tError As Boolean = False
        Dim CheckForErrors As Boolean = False
        Dim r As Boolean

        For i = 0 To MaxEditLine

            sLine = EditLines(i).Line.Trim

            If Not sLine.Length = 0 Then

                ' Blank lines are skipped; every other line adds its number, including 0 when
                ' GetLineNr returns it.
                Nr = GetLineNr(sLine, True)
                If Nr = 0 Then tError = True
                Jumps = Jumps & Nr.ToString & "|"

            End If

        Next

        tError = False

        r = True

        For i = 0 To MaxEditLine

            sLine = EditLines(i).Line.Trim

            If Not sLine.Length = 0 Then

                p = 0

                ' Clearing the shared keyword trackers per line keeps a keyword from an earlier
                ' line out of this line's run check.
                KeywordLastLineType = 0
                KeywordLastkeyword = ""

                Do While p > -1 And r

                    p = GetNextJump(sLine, p)

                    If p > -1 And p < sLine.Length Then

                        ' Val reads the number starting at p, so "250:" gives 250; it gives 0 when
                        ' no digit starts there, and such a jump is not reported.
                        Nr = CInt(Val(sLine.Substring(p)))

                        If (Not Nr = 0 Or (tError And sLine.Substring(p, 1) = "0")) AndAlso Not Jumps.IndexOf("|" & Nr.ToString & "|") >= 0 Then

                            ' After run, an unknown number is reported when it matches <num_lit>,
                            ' or when it matches neither <num_lit> nor <num>; it passes only as a
                            ' <num> that is not a <num_lit>.
                            If KeywordLastkeyword = "run" Then
                                If scCheckPart(sLine, p, "<num_lit>") < 0 Then
                                    If scCheckPart(sLine, p, "<num>") < 0 Then
                                        CheckForErrors = True
                                    End If
                                Else
                                    CheckForErrors = True
                                End If
                            Else
                                CheckForErrors = True
                            End If

                            If CheckForErrors = True Then
                                r = False

                                ' The cursor goes to the offending column, with Y made relative to
                                ' the scroll offset OffY, before EditNormalize is called.
                                EditInfo.X = p
                                EditInfo.OffX = 0
                                EditInfo.Y = i - EditInfo.OffY
                                EditNormalize()
                            End If
                        End If
                    End If

                Loop

                ' Only the first bad target is reported; the outer scan stops here.
                If Not r Then

                    Exit For

                End If

            End If

        Next

        scCheckJumps = r

    End Function

End Module

' Builds cross-reference listings for the program held in EditLines and checks its syntax line by
' line. DoXRef makes two passes that both collect through AddRef into the shared Refs table. The
' first pass records each numeric jump destination with the lines that use it. The second
' tokenizes every line, stores the result in EditLines(...).Code and records every variable and
' array name; each table is sorted and shown in frmXRef and in the sClip text. EditSyntaxCheck
' runs scSingleLine over each tokenized line and, when the user stops at an error, maps the error
' position back to a source column through scExpandLine. The smaller sc helpers scan a tokenized
' line from a position and report failure by returning that position negated.
Partial Module modUtility

    ''' <summary>
    ''' With GenerateOnly set, only the second pass runs: Code is rebuilt for every line and
    ''' variable references are collected and sorted, but no form, tree view or sClip text is
    ''' touched. Otherwise both passes run and frmXRef is shown at the end.
    ''' </summary>
    Public Sub DoXRef(Optional ByVal GenerateOnly As Boolean = False)

        Dim sToken, sLine, sContent As String
        Dim oRef As RefType
        Dim iLine As Integer
        Dim lNew, lFirst, lInString, lIsVar As Boolean
        Dim iStart As Integer
        Dim sVar(6) As String
        Dim sVarName As String
        Dim iLnNr As Integer
        Dim iFrom As Integer
        Dim iNr As Integer

        If Not GenerateOnly Then
            InitRefs()
            For iLine = 0 To MaxEditLine
                ' KeywordLastLineType and KeywordLastkeyword are module state, cleared before each
                ' line so the scan of every line by GetNextJump starts from the same state.
                KeywordLastLineType = 0
                KeywordLastkeyword = ""
                ' Lines are trimmed and uppercased, so the scans in this method only have to
                ' handle capital letters.
                sLine = EditLines(iLine).Line.Trim.ToUpper

                If sLine.Length > 0 Then
                    ' iStart is the line's own number; a negative result means the line is not
                    ' scanned for jumps.
                    iStart = GetLineNr(sLine, True)
                    If iStart >= 0 Then
                        ' Scanning for jump operands starts after the digits of the line number,
                        ' and a negative result from GetNextJump ends the loop.
                        iFrom = iStart.ToString.Length
                        iFrom = GetNextJump(sLine, iFrom)
                        Do While iFrom >= 0
                            ' Only operands starting with a digit are taken as numeric
                            ' destinations.
                            If InStr("0123456789", sLine.Substring(iFrom, 1)) > 0 Then
                                ' Val reads only the leading digits, so the operand text "120:X"
                                ' gives 120, and AddRef records line iStart as a reference to
                                ' destination "120".
                                iLnNr = CInt(Val(sLine.Substring(iFrom)))
                                AddRef(CStr(iLnNr), iStart, False)
                                ' The local copy gets LBL in front of the number, which lengthens
                                ' the line by three characters. KeywordNextColon, a position in
                                ' the line, is therefore moved by three when it is not -1.
                                sLine = sLine.Substring(0, iFrom) & "LBL" & iLnNr.ToString & sLine.Substring(iFrom + iLnNr.ToString.Length)
                                If KeywordNextColon <> -1 Then KeywordNextColon += 3
                                iFrom += iLnNr.ToString.Length
                            End If

                            iFrom = GetNextJump(sLine, iFrom)
                        Loop
                    End If
                End If
            Next iLine
            'order---
            For iNr = 1 To MaxRef - 1
                ' Exchange sort over Refs(1..MaxRef) that compares destinations as integers, so
                ' "20" comes before "100"; a string comparison would reverse them.
                For iLine = iNr + 1 To MaxRef
                    If CInt(Refs(iNr).Ref) > CInt(Refs(iLine).Ref) Then
                        oRef = Refs(iNr)
                        Refs(iNr) = Refs(iLine)
                        Refs(iLine) = oRef
                    End If
                Next
            Next iNr
            'end order----------------------------------

            sClip = "Jumps" & vbNewLine & "Destination" & vbTab & "Reference" & vbNewLine
            ' Nodes are added in Refs order, so the node for Refs(iNr) sits at index iNr - 1 of
            ' the zero-based Nodes collection.
            frmXRef.tvJumps.Nodes.Clear()
            For iNr = 1 To MaxRef

                ' From holds the referencing line numbers separated by commas, with one wrapper
                ' character at each end; Substring(1, Length - 2) strips those two before the list
                ' is copied and split.
                sContent = Refs(iNr).From
                frmXRef.tvJumps.Nodes.Add(Refs(iNr).Ref)
                sClip &= Refs(iNr).Ref & vbTab & sContent.Substring(1, sContent.Length - 2) & vbNewLine
                If sContent.Length > 0 Then
                    sContent = sContent.Substring(1, sContent.Length - 2)
                    ' Splits the list on commas and adds one child node per referencing line; the
                    ' last entry has no comma after it, and emptying sContent ends the loop.
                    Do While sContent.Length > 0
                        iFrom = sContent.IndexOf(",")
                        If iFrom = -1 Then
                            frmXRef.tvJumps.Nodes(iNr - 1).Nodes.Add(sContent)
                            sContent = ""
                        Else
                            frmXRef.tvJumps.Nodes(iNr - 1).Nodes.Add(sContent.Substring(0, iFrom))
                            sContent = sContent.Substring(iFrom + 1)
                        End If
                    Loop
                End If
            Next
        End If

        'vars----------------------------------------------------------------------------

        InitRefs()
        ' Refs was emptied by InitRefs just above, so from here on it collects variable names
        ' rather than jump destinations.
        iNr = 0
        For iLine = 0 To MaxEditLine

            sLine = EditLines(iLine).Line.Trim.ToUpper

            If sLine.Length > 0 Then

                iStart = GetLineNr(sLine, True)
                ' iFrom points past the digits of the line number, both for the stored Code and
                ' for the name scan below.
                iFrom = iStart.ToString.Length

                sLine = TokenizeLine(sLine, False, iNr)
                EditLines(iLine).Code = Chr(iStart Mod &H100) & Chr(iStart >> 8) & sLine.Substring(iFrom).Trim

                ' Per-line scan state: sVarName collects the current name and lInString is set
                ' between quotes. lIsVar is set while a name is being read, and lNew after the
                ' token that turns the rest of the statement, up to a colon, into keyword text.
                ' lFirst marks that the next name would stand first in its statement; it is the
                ' flag handed to AddRef.
                sVarName = ""
                lInString = False
                lIsVar = False
                lFirst = True
                lNew = False
                Do While iFrom < sLine.Length
                    sToken = sLine.Substring(iFrom, 1)
                    ' Spaces are skipped before any test, so they neither end a name nor become
                    ' part of it: "AB C" is read as ABC.
                    If sToken <> " " Then
                        If Not lInString Then
                            If lNew Then
                                ' This is part of a keyword
                                If sToken = ":" Then
                                    lNew = False
                                End If
                            ElseIf lIsVar Then
                                ' A name goes on over letters and digits. A $ or % is added to the
                                ' name and ends it; any other character ends it without being
                                ' added.
                                If sToken >= "0" And sToken <= "9" _
                                    Or sToken >= "A" And sToken <= "Z" _
                                    Or sToken = "$" Or sToken = "%" Then
                                    ' ... and normal chars ...
                                    sVarName &= sToken
                                    If sToken = "$" Or sToken = "%" Then
                                        lIsVar = False
                                    End If
                                Else
                                    lIsVar = False
                                End If
                                If Not lIsVar Then
                                    ' ... the full variable name was found:
                                    ' Search over spaces for opening bracket, from the
                                    ' character that ended the name, or after a "$" or "%".
                                    iNr = iFrom
                                    If sToken = "$" Or sToken = "%" Then iNr += 1
                                    Do While iNr < sLine.Length
                                        If sLine.Substring(iNr, 1) = " " Then
                                            iNr += 1
                                        ElseIf sLine.Substring(iNr, 1) = "(" Then
                                            sVarName &= "()"
                                            iNr = sLine.Length
                                        Else
                                            iNr = sLine.Length
                                        End If
                                    Loop
                                    ' The name goes to AddRef with the current lFirst. The flag is
                                    ' then cleared until a colon or one of the tokens handled
                                    ' below sets it again.
                                    AddRef(sVarName, iStart, lFirst)
                                    sVarName = ""
                                    lFirst = False
                                End If
                            ElseIf sToken >= "A" And sToken <= "Z" Then
                                ' A letter seen outside a name starts a new name.
                                lIsVar = True
                                sVarName = sToken
                            ElseIf sToken = Chr(&H8F) Or sToken = "'" Then
                                ' End of line.
                                iFrom = sLine.Length

                            ElseIf sToken = Chr(&HA7) Then
                                ' After this token, the next name again counts as first in its
                                ' statement.
                                lFirst = True

                            ElseIf sToken = Chr(&HD5) Or sToken = Chr(&HEF) _
                                Or sToken = Chr(&HFA) Then
                                ' All three tokens are looked up in aToken; only the one whose
                                ' TokenName is "else" lets the following name count as first.
                                If aToken(Asc(sToken), 0).TokenName = "else" Then
                                    lFirst = True
                                Else
                                    lFirst = False
                                End If

                            ElseIf sToken = Chr(&H83) Then
                                ' Sets lNew, so everything up to the next colon is passed over
                                ' instead of being read as names.
                                lNew = True
                                lFirst = False
                            Else
                                lFirst = False
                            End If
                        End If
                        ' The quote toggle and the colon test sit outside the branches above, so
                        ' they apply whatever state the scan is in.
                        If sToken = """" Then lInString = Not lInString
                        ' : means an other command started
                        If sToken = ":" Then lFirst = True
                    End If
                    iFrom += 1
                Loop
                ' A name that runs to the line's end has no character after it to end it.
                If lIsVar Then AddRef(sVarName, iStart, lFirst)
            End If

        Next iLine

        'sort vars----------------------------------
        For iNr = 1 To MaxRef - 1
            For iLine = iNr + 1 To MaxRef
                ' Names are sorted by string comparison here, unlike the numeric sort of
                ' destinations.
                If Refs(iNr).Ref > Refs(iLine).Ref Then
                    oRef = Refs(iNr)
                    Refs(iNr) = Refs(iLine)
                    Refs(iLine) = oRef
                End If
            Next
        Next iNr

        If Not GenerateOnly Then
            frmXRef.tvVars.Nodes.Clear()
            frmXRef.tvVars1.Nodes.Clear()
            frmXRef.tvVars2.Nodes.Clear()
            frmXRef.tvVars3.Nodes.Clear()
            frmXRef.tvVars4.Nodes.Clear()
            frmXRef.tvVars5.Nodes.Clear()
            frmXRef.tvVars6.Nodes.Clear()
            ' sVar(1) to sVar(6) gather the per-type sections of sClip; index 0 is not used.
            sClip &= vbNewLine & vbNewLine & "All variables and arrays" & vbNewLine & "Variable" & vbTab & "Reference" & vbNewLine
            sVar(1) = "Real variable" & vbTab & "Reference" & vbNewLine
            sVar(2) = "Integer variable" & vbTab & "Reference" & vbNewLine
            sVar(3) = "String variable" & vbTab & "Reference" & vbNewLine
            sVar(4) = "Real array" & vbTab & "Reference" & vbNewLine
            sVar(5) = "Integer array" & vbTab & "Reference" & vbNewLine
            sVar(6) = "String array" & vbTab & "Reference" & vbNewLine
            For iNr = 1 To MaxRef

                sContent = Refs(iNr).From
                lNew = True
                ' References whose From list is empty are left out of sClip and of every tree
                ' view.
                If sContent.Length > 0 Then
                    sClip &= Refs(iNr).Ref & vbTab & sContent.Substring(1, sContent.Length - 2) & vbNewLine

                    ' The type is read from the name itself: "()" marks an array, then $ means
                    ' string, % means integer, and anything else real. A$() goes to sVar(6), N% to
                    ' sVar(2) and X to sVar(1).
                    If Refs(iNr).Ref.IndexOf("()") >= 0 Then
                        If Refs(iNr).Ref.IndexOf("$") >= 0 Then
                            sVar(6) &= Refs(iNr).Ref & vbTab & sContent.Substring(1, sContent.Length - 2) & vbNewLine
                        ElseIf Refs(iNr).Ref.IndexOf("%") >= 0 Then
                            sVar(5) &= Refs(iNr).Ref & vbTab & sContent.Substring(1, sContent.Length - 2) & vbNewLine
                        Else
                            sVar(4) &= Refs(iNr).Ref & vbTab & sContent.Substring(1, sContent.Length - 2) & vbNewLine
                        End If
                    Else
                        If Refs(iNr).Ref.IndexOf("$") >= 0 Then
                            sVar(3) &= Refs(iNr).Ref & vbTab & sContent.Substring(1, sContent.Length - 2) & vbNewLine
                        ElseIf Refs(iNr).Ref.IndexOf("%") >= 0 Then
                            sVar(2) &= Refs(iNr).Ref & vbTab & sContent.Substring(1, sContent.Length - 2) & vbNewLine
                        Else
                            sVar(1) &= Refs(iNr).Ref & vbTab & sContent.Substring(1, sContent.Length - 2) & vbNewLine
                        End If
                    End If

                    sContent = sContent.Substring(1, sContent.Length - 2)
                    Do While sContent.Length > 0
                        iFrom = sContent.IndexOf(",")
                        If iFrom = -1 Then
                            sVarName = sContent
                            sContent = ""
                        Else
                            sVarName = sContent.Substring(0, iFrom)
                            sContent = sContent.Substring(iFrom + 1)
                        End If

                        ' lNew is true only for the first entry of each From list, so the parent
                        ' node is added once. Every referencing line then becomes a child of that
                        ' node, found as the last one in the collection.
                        If lNew Then frmXRef.tvVars.Nodes.Add(Refs(iNr).Ref)
                        frmXRef.tvVars.Nodes(frmXRef.tvVars.Nodes.Count - 1).Nodes.Add(sVarName)

                        ' The same type choice that picked the sVar section picks which of tvVars1
                        ' to tvVars6 also gets the node, with matching numbers.
                        If Refs(iNr).Ref.IndexOf("()") >= 0 Then
                            If Refs(iNr).Ref.IndexOf("$") >= 0 Then
                                If lNew Then frmXRef.tvVars6.Nodes.Add(Refs(iNr).Ref)
                                frmXRef.tvVars6.Nodes(frmXRef.tvVars6.Nodes.Count - 1).Nodes.Add(sVarName)
                            ElseIf Refs(iNr).Ref.IndexOf("%") >= 0 Then
                                If lNew Then frmXRef.tvVars5.Nodes.Add(Refs(iNr).Ref)
                                frmXRef.tvVars5.Nodes(frmXRef.tvVars5.Nodes.Count - 1).Nodes.Add(sVarName)
                            Else
                                If lNew Then frmXRef.tvVars4.Nodes.Add(Refs(iNr).Ref)
                                frmXRef.tvVars4.Nodes(frmXRef.tvVars4.Nodes.Count - 1).Nodes.Add(sVarName)
                            End If
                        Else
                            If Refs(iNr).Ref.IndexOf("$") >= 0 Then
                                If lNew Then frmXRef.tvVars3.Nodes.Add(Refs(iNr).Ref)
                                frmXRef.tvVars3.Nodes(frmXRef.tvVars3.Nodes.Count - 1).Nodes.Add(sVarName)
                            ElseIf Refs(iNr).Ref.IndexOf("%") >= 0 Then
                                If lNew Then frmXRef.tvVars2.Nodes.Add(Refs(iNr).Ref)
                                frmXRef.tvVars2.Nodes(frmXRef.tvVars2.Nodes.Count - 1).Nodes.Add(sVarName)
                            Else
                                If lNew Then frmXRef.tvVars1.Nodes.Add(Refs(iNr).Ref)
                                frmXRef.tvVars1.Nodes(frmXRef.tvVars1.Nodes.Count - 1).Nodes.Add(sVarName)
                            End If
                        End If

                        lNew = False
                    Loop
                End If
            Next
            For iNr = 1 To 6
                ' The six type sections are appended after the full list, each followed by a blank
                ' line.
                sClip &= vbNewLine & sVar(iNr) & vbNewLine
            Next
            frmXRef.Show()
        End If

    End Sub

    ''' <summary>
    ''' Tokenizes the program, then checks each line's Code with scSingleLine. On an error the user
    ''' is asked whether to go on; answering No stops the check and puts the cursor on the faulty
    ''' source line. The jump destinations are checked with scCheckJumps only when no such stop
    ''' happened.
    ''' </summary>
    Public Sub EditSyntaxCheck()

        Dim sChar, sLine, sTemp As String
        Dim p, i As Integer
        Dim lCheck As Boolean = False

        If TokenizeProg() Then
            Dim iLine As Integer
            For iLine = 0 To MaxEditLine
                sLine = EditLines(iLine).Code
                sLine = DeSpace(sLine, True)
                If sLine.Length > 0 Then
                    ' scSingleLine leaves the error position, counted in the tokenized text, in
                    ' EditInfo.X; the steps below turn it into a column of the source line.
                    lCheck = Not scSingleLine(sLine)
                    If lCheck Then
                        If MsgBox("Syntax error in line" & vbNewLine & EditLines(iLine).Line & vbNewLine & "Continue with next line?", vbYesNo Or vbQuestion) = vbYes Then
                            lCheck = False
                        Else
                            lCheck = True
                            ' EditInfo.Y is relative to the scrolled view, hence the subtraction
                            ' of OffY.
                            EditInfo.Y = iLine - EditInfo.OffY
                            ' scExpandLine rebuilds the text from the tokens and widens EditInfo.X
                            ' by how much longer the token names are than their encodings.
                            sLine = scExpandLine(sLine)
                            ' p is placed at the first non-space character after the source line's
                            ' number.
                            p = GetLineNr(EditLines(iLine).Line, False)
                            p = p.ToString.Length
                            Do While EditLines(iLine).Line.Substring(p, 1) = " "
                                p += 1
                            Loop
                            ' Each expanded character up to the cursor is matched against the
                            ' source line. p moves over any source characters the expanded text
                            ' lacks, such as extra spaces, so it ends on the matching source
                            ' column.
                            For i = 0 To EditInfo.X
                                If i < sLine.Length Then
                                    sTemp = sLine.Substring(i, 1)
                                    sChar = EditLines(iLine).Line.Substring(p, 1)
                                    Do While sTemp <> sChar
                                        p += 1
                                        sChar = EditLines(iLine).Line.Substring(p, 1)
                                    Loop
                                End If
                            Next
                            EditInfo.X = p
                            EditNormalize()
                            Exit For
                        End If
                    End If
                End If
            Next
            ' lCheck is false here when every line passed or the user chose to go on past each
            ' error.
            If Not lCheck Then
                lCheck = Not scCheckJumps()
                If lCheck Then
                    ' The line shown is the one at the cursor row, EditInfo.Y + EditInfo.OffY.
                    MsgBox("Jump to unknown destination in line" & vbNewLine & EditLines(EditInfo.Y + EditInfo.OffY).Line, vbInformation)
                Else
                    MsgBox("Syntax check ok!", vbInformation)
                End If
            End If
        Else
            MsgBox("Syntax error while tokenizing!", vbCritical)
        End If
        ' Set on every path, including a tokenizing failure.
        EditInfo.ShowAll = True

    End Sub

    ''' <summary>
    ''' Turns a tokenized line back into text by replacing each token with its name and copying
    ''' characters between quotes unchanged. At the same time EditInfo.X, a position in the
    ''' tokenized line, is moved to the matching position in the expanded text.
    ''' </summary>
    Private Function scExpandLine(ByVal Zeile As String) As String

        Dim iToken, sRet As String
        Dim j, i, iSwitch, iAdd As Integer
        Dim lText As Boolean
        Dim iRetX As Integer

        iRetX = EditInfo.X
        sRet = ""
        lText = False
        For j = 0 To Zeile.Length - 1
            i = Asc(Zeile.Substring(j, 1))
            iAdd = 1
            If Not lText Then
                ' A nonzero switch means this byte only selects a second token table; the next
                ' byte is the token in that table, and both bytes count as one step.
                iSwitch = GetSwitch(i, False)
                If iSwitch <> 0 Then
                    j += 1
                    i = Asc(Zeile.Substring(j, 1))
                    iAdd += 1
                End If
                iToken = GetTokenName(i, iSwitch)
                ' Extra bytes stored after a token are skipped and counted into iAdd, the number
                ' of tokenized characters consumed by this step.
                j += aToken(i, iSwitch).Additional
                iAdd += aToken(i, iSwitch).Additional
            Else
                iToken = Chr(i)
                iAdd = 1
            End If
            If iToken = """" Then lText = Not lText
            sRet &= iToken
            ' Only tokens ending before the original cursor position shift it. A token stored in 2
            ' bytes that expands to a 5-character name adds 3 to EditInfo.X.
            If j < iRetX Then
                EditInfo.X += iToken.Length - iAdd
            End If
        Next j
        Return sRet
    End Function

    ''' <summary>
    ''' Checks one tokenized, despaced line and returns True when it is valid. p walks the line
    ''' while the function switches between three expectations. It may expect a statement separator
    ''' (lNew), or a variable name for an assignment (lFirst, with the name collected in sRet and
    ''' sVarType). Otherwise it expects a token whose Syntax string decides how its arguments are
    ''' checked. A negative p marks an error at position -p, and on error EditInfo.X is moved there.
    ''' </summary>
    Private Function scSingleLine(ByVal Zeile As String) As Boolean

        Dim sToken, sRet, sVarType As String
        Dim p, nr, iSwitch As Integer
        Dim lError, lFirst, lNew, lInStr, lCmd As Boolean
        Dim lRC As Boolean

        p = 0
        sRet = ""
        sVarType = ""
        lFirst = True
        lError = False
        ' lAssignOnly is not local; it is cleared here and read again after each scCheckSyntax
        ' call.
        lAssignOnly = False
        lNew = False
        lInStr = False
        lCmd = False
        Do While (p < Zeile.Length) And Not lError
            sToken = Zeile.Substring(p, 1)
            If sToken = " " Then p = scSkipSpaces(Zeile, p)
            If p < Zeile.Length Then
                sToken = Zeile.Substring(p, 1)
                ' A switch byte selects the second token table, and p moves onto the token byte
                ' itself.
                iSwitch = GetSwitch(Asc(sToken), False)
                If iSwitch <> 0 Then
                    p += 1
                    sToken = Zeile.Substring(p, 1)
                End If
                ' After a complete statement only a colon may follow; anything else is an error at
                ' this position, stored as -p.
                If lNew Then
                    If sToken = ":" Then
                        p += 1
                        lFirst = True
                    Else
                        p = -p
                        lError = True
                    End If
                    lNew = False
                Else
                    If sToken = Chr(&H8F) Or sToken = "'" Then
                        ' End of line.
                        scSingleLine = True
                        ' An end-of-line token ends the check as valid at once, jumping past the
                        ' result and cursor handling below.
                        GoTo eol
                    End If

                    ' Look for token.
                    If aToken(Asc(sToken), iSwitch).TokenName <> "" Then
                        ' While lAssignOnly or lCmd is set, the assignment token is the only token
                        ' accepted.
                        If (lAssignOnly Or lCmd) And sToken <> Chr(&HB2) Then
                            ' A variable assignment follows, but we dont have one? Error!
                            lError = True
                        Else
                            ' Depending on token type ...
                            If aToken(Asc(sToken), iSwitch).Syntax.Length = 1 Then
                                ' A one-character Syntax means the token takes no arguments, so a
                                ' separator must come next.
                                p += 1
                                lNew = True
                            ElseIf aToken(Asc(sToken), iSwitch).Syntax.Length > 2 Then
                                ' The first character of Syntax is dropped and the rest passed to
                                ' scCheckSyntax as the argument template; it returns the position
                                ' after the arguments, or a negative one. When scLastCheck is
                                ' "<cmd>", a name may follow at once without a colon. Otherwise
                                ' lNew requires a colon, unless an assignment is still expected.
                                p = scCheckSyntax(Zeile, p + 1, aToken(Asc(sToken), iSwitch).Syntax.Substring(1))
                                lFirst = lAssignOnly
                                sRet = ""
                                If p < 0 Then lError = True
                                If scLastCheck = "<cmd>" Then
                                    lNew = False
                                    lFirst = True
                                Else
                                    If Not lAssignOnly Then lNew = True
                                End If
                            ElseIf sRet <> "" Then

                                ' Check for assignment symbol
                                If sToken = Chr(&HB2) Then
                                    If sRet <> "" Then
                                        ' Look for proper expression.
                                        If sVarType = "$" Then
                                            p = scCheckSyntax(Zeile, p + 1, "<str>")
                                        Else
                                            p = scCheckSyntax(Zeile, p + 1, "<num>")
                                        End If
                                        lError = (p < 0)
                                        sRet = ""
                                        sVarType = ""
                                        lInStr = False
                                        lFirst = False
                                        lAssignOnly = False
                                        lNew = True
                                    Else
                                        lError = True
                                    End If
                                Else
                                    lError = True
                                End If
                            Else
                                lError = True
                            End If
                            If Not lError Then
                                ' Extra bytes stored after the token are skipped.
                                p += aToken(Asc(sToken), iSwitch).Additional
                            End If
                        End If
                    ElseIf lFirst Then
                        ' A variable name is expected right now.
                        If lInStr Then
                            ' We already found 1 character ...
                            If (sToken >= "A" And sToken <= "Z") _
            Or (sToken >= "0" And sToken <= "9") _
            Or (sToken = "$" Or sToken = "%") Then
                                ' add the additional characters.
                                sRet &= sToken
                                If sToken = "$" Or sToken = "%" Then sVarType = sToken
                                p += 1
                            Else
                                If p < Zeile.Length Then
                                    ' Perhaps the DIM array?
                                    nr = scGetChar(Zeile, p, "(")
                                    If nr > 0 Then
                                        lRC = False
                                        Do
                                            ' test for multiple [numeric]
                                            nr = scGetNumeric(Zeile, nr, False)
                                            If nr > 0 Then
                                                p = nr
                                                nr = scGetChar(Zeile, nr, ",")
                                                If nr < 0 Then
                                                    lRC = False
                                                    nr = scGetChar(Zeile, p, ")")
                                                Else
                                                    lRC = True
                                                End If
                                            Else
                                                lError = True
                                            End If
                                        Loop Until Not lRC Or lError

                                        p = nr
                                        If p < 0 Then lError = True
                                    ElseIf sToken <> Chr(&HB2) Then
                                        lError = True
                                    End If
                                End If
                            End If
                        Else
                            ' Look for first letter.
                            If sToken >= "A" And sToken <= "Z" Then
                                ' The first letter starts the name and resets its type suffix.
                                lInStr = True
                                sRet &= sToken
                                sVarType = ""
                                p += 1
                            ElseIf sToken = ":" Then
                                ' A colon before any name starts another statement.
                                p += 1
                            Else
                                lError = True
                            End If
                        End If
                    ElseIf sToken = ":" And Not lInStr Then
                        ' A colon outside a name also starts a new statement, after which a name
                        ' is expected again.
                        p += 1
                        lFirst = True
                    Else
                        ' Everything else is an error ...
                        lError = True
                    End If
                End If
            End If
        Loop
        ' A name left over without an assignment, such as a line holding only A, is an error.
        If sRet <> "" And Not lError Then lError = True
        If lError Then
            scSingleLine = False
        Else
            ' Without an error, the line is valid only if the scan reached its end.
            scSingleLine = (p >= Zeile.Length)
        End If

        If lError Or p < 0 Then

            ' There was an error, set cursor to the right
            ' place ...
            If p < 0 Then p = -p
            ' The cursor goes to the error column of the tokenized line, with horizontal scrolling
            ' reset.
            EditInfo.X = p
            EditInfo.OffX = 0
            EditNormalize()
        End If
eol:
    End Function

    ''' <summary>
    ''' Returns the index of the first non-space character at or after p, or Buffer.Length when only
    ''' spaces remain; a p at or past the end is returned unchanged.
    ''' </summary>
    Private Function scSkipSpaces(ByVal Buffer As String, ByVal p As Integer) As Integer

        Dim l As Boolean

        l = p < Buffer.Length
        Do While l
            If Buffer.Substring(p, 1) = " " Then
                p += 1
                l = p < Buffer.Length
            Else
                l = False
            End If
        Loop
        Return p
    End Function

    ''' <summary>
    ''' Expects the single character cNr after any spaces. Returns the index just after it, or the
    ''' negated index where it was missing: with cNr ")" and p 0, "  )" gives 3 and "  x" gives -2.
    ''' </summary>
    Private Function scGetChar(ByVal Buffer As String, ByVal p As Integer, ByVal cNr As String) As Integer
        p = scSkipSpaces(Buffer, p)
        If p < Buffer.Length Then
            If Buffer.Substring(p, 1) = cNr Then
                p += 1
            Else
                p = -p
            End If
        Else
            p = -p
        End If
        Return p
    End Function

    ''' <summary>
    ''' Reads a run of the three comparison tokens after any spaces, each allowed once, and returns
    ''' the index after the run and the spaces that follow. A repeated token returns its own negated
    ''' index: two Chr(&amp;HB2) at 4 and 5 give -5. With no such token, the index after the leading
    ''' spaces is returned.
    ''' </summary>
    Private Function scGetComp(ByVal Buffer As String, ByVal p As Integer) As Integer

        Dim lOk, bGt, bLt, bEq As Boolean

        bGt = False
        bEq = False
        bLt = False
        p = scSkipSpaces(Buffer, p)
        lOk = True
        Do While p < Buffer.Length And lOk
            Select Case Buffer.Substring(p, 1)
                Case Chr(&HB1)
                    If bGt Then
                        lOk = False
                        p = -p
                    Else
                        bGt = True
                    End If
                Case Chr(&HB2)
                    If bEq Then
                        lOk = False
                        p = -p
                    Else
                        bEq = True
                    End If
                Case Chr(&HB3)
                    If bLt Then
                        lOk = False
                        p = -p
                    Else
                        bLt = True
                    End If
                Case Else
                    lOk = False
            End Select
            If lOk And p >= 0 Then
                p += 1
                ' The scan stops at the end of the buffer without reading past it.
                If p >= Buffer.Length Then lOk = False
            End If
        Loop
        ' Trailing spaces are skipped only for a positive result; a negative error position is
        ' returned as it is.
        If p > 0 Then p = scSkipSpaces(Buffer, p)
        Return p
    End Function

End Module

' Rewrites the editor's lines in place into line-numbered BASIC V2 text. GenerateBasicSource works
' in stages, in order: turning structured blocks (IF/ELSE/ENDIF, WHILE/WEND, REPEAT/UNTIL,
' DO/LOOP, EXIT, CONTINUE) into GOTOs and symbolic labels, optionally crunching statements
' together, two numbering passes that turn labels into line numbers, and optional variable-name
' shortening. Refs and MaxRef form a 1-based name table that InitRefs resets, AddRef grows, GetRef
' searches and XVar uses to find unused short names. EditBackupSource and EditRestoreSource save
' and roll back the whole text through BackupSource; the block rewrite uses the rollback when a
' block keyword has no opener.
Option Strict Off
Option Explicit On

Partial Module modUtility

    ''' <summary>
    ''' Returns True unless a closing or jump keyword has no matching open block. In that case the
    ''' text is rolled back with EditRestoreSource before returning False.
    ''' </summary>
    Public Function GenerateBasicSource(ByVal Crunch As Boolean) As Boolean
        Dim RealLabel As Integer
        Dim IfsWithElse As New Collection
        Dim OpenIfs As New Collection
        Dim OpenRepeats As New Collection
        Dim OpenDos As New Collection
        Dim OpenWhiles As New Collection

        Dim OpenLoops As New Collection

        Dim ZNr As Integer

        Dim CrunchLine As String
        Dim BasSource As String
        Dim NextLine As String

        Dim RName As String
        Dim Typ As String
        Dim RRef As String

        Dim RPos As Integer
        Dim I As Integer

        ' Only the block-error paths set the result to False, so every other way out reports
        ' success.
        GenerateBasicSource = True

        ' The end of this function clears IsLabel, so a second call returns True without touching
        ' the text until IsLabel is set again.
        If Not EditInfo.IsLabel Then
            Exit Function
        End If

        ' Structured keywords are rewritten only for BASIC V2 in a named project with UseExtended
        ' on. Otherwise the text goes straight to crunching and numbering.
        If BasTokenName.Trim.ToUpper = "BASIC V2" And (Project.ProjectName <> "") And Project.UseExtended Then

            Dim ActLine As String
            Dim If_Nr As Integer
            Dim While_Nr As Integer
            Dim Repeat_Nr As Integer
            Dim LineIndex As Integer
            Dim Do_Nr As Integer

            If_Nr = 0
            While_Nr = 0
            Repeat_Nr = 0
            LineIndex = 0
            Do_Nr = 0

            ' The bound is read on every pass, so lines inserted below the current one are scanned
            ' as well. ActLine is reassigned by each rewrite, so later checks in the same pass see
            ' the new text; a DO line, for example, is already "LBL_DO_n:" when the LOOP test
            ' runs.
            Do While LineIndex <= MaxEditLine
                ActLine = DelSpaces(EditLines(LineIndex).Line.Trim, True)

                'IF ... THEN ... ELSE ... ENDIF

                If ActLine.Length >= 2 AndAlso _
                   ActLine.Substring(0, 2) = "IF" AndAlso _
                   ActLine.EndsWith("THEN") Then
                    ' For IF number 1, "IF A=1 THEN" becomes "...THEN LBL_IF1", then "GOTO
                    ' LBL_IF2_1", then "LBL_IF1:". A true condition jumps over the GOTO into the
                    ' THEN part, and a false one takes the GOTO to the ELSE part or the ENDIF.
                    If_Nr = If_Nr + 1
                    ' Collections are 1-based, so item Count is always the innermost open IF. Its
                    ' number is also its key.
                    OpenIfs.Add(If_Nr, If_Nr.ToString)
                    ActLine = ActLine & " LBL_IF" & If_Nr.ToString
                    EditLines(LineIndex).Line = ActLine
                    ActLine = "GOTO LBL_IF2_" & If_Nr.ToString
                    EditInsertLine(ActLine, LineIndex + 1)
                    EditInsertLine("LBL_IF" & If_Nr.ToString & ":", LineIndex + 2)
                End If

                ' For IF 1, ELSE becomes "GOTO LBL_IFENDE1" to end the THEN part, followed by
                ' "LBL_IF2_1:", where a false condition lands.
                If ActLine.Length = 4 AndAlso ActLine = "ELSE" Then
                    If OpenIfs.Count > 0 Then
                        EditLines(LineIndex).Line = "GOTO LBL_IFENDE" & OpenIfs(OpenIfs.Count).ToString
                        ActLine = "LBL_IF2_" & OpenIfs(OpenIfs.Count).ToString & ":"
                        EditInsertLine(ActLine, LineIndex + 1)
                        ' IfsWithElse records that this IF has an ELSE. ENDIF compares it with the
                        ' innermost open IF to choose which label to emit.
                        IfsWithElse.Add(OpenIfs(OpenIfs.Count), OpenIfs(OpenIfs.Count).ToString)
                    Else
                        MsgBox("ELSE without IF in or before line " & LineIndex.ToString, MsgBoxStyle.Information)
                        EditRestoreSource()
                        GenerateBasicSource = False
                        Exit Function
                    End If
                End If

                If ActLine.Length = 5 AndAlso ActLine = "ENDIF" Then
                    If OpenIfs.Count > 0 Then
                        If IfsWithElse.Count > 0 Then
                            ' If the innermost open IF had an ELSE, its false jump already landed
                            ' at that ELSE, so ENDIF becomes the LBL_IFENDE target. Otherwise
                            ' ENDIF itself becomes LBL_IF2_n.
                            If CInt(IfsWithElse.Item(IfsWithElse.Count)) = CInt(OpenIfs.Item(OpenIfs.Count)) Then
                                EditLines(LineIndex).Line = "LBL_IFENDE" & OpenIfs.Item(OpenIfs.Count).ToString & ":"
                                IfsWithElse.Remove(IfsWithElse.Count)
                            Else
                                EditLines(LineIndex).Line = "LBL_IF2_" & OpenIfs.Item(OpenIfs.Count).ToString & ":"
                            End If
                        Else
                            EditLines(LineIndex).Line = "LBL_IF2_" & OpenIfs.Item(OpenIfs.Count).ToString & ":"
                        End If
                        OpenIfs.Remove(OpenIfs.Count)
                    Else
                        MsgBox("ENDIF without IF in or before line " & LineIndex.ToString, MsgBoxStyle.Information)
                        EditRestoreSource()
                        GenerateBasicSource = False
                        Exit Function
                    End If
                End If

                'WHILE ... WEND

                If ActLine.Length >= 5 AndAlso ActLine.Substring(0, 5) = "WHILE" Then
                    While_Nr = While_Nr + 1
                    ' OpenLoops is a stack of open loop kinds, with keys like "WHILE3", so EXIT and
                    ' CONTINUE act on the innermost WHILE, REPEAT or DO. Each kind also keeps its
                    ' own number stack.
                    OpenLoops.Add("WHILE", "WHILE" & While_Nr.ToString)
                    OpenWhiles.Add(While_Nr, While_Nr.ToString)
                    ' The entry label goes before the WHILE line, and LineIndex is advanced so it still
                    ' points at the rewritten test. Example: loop 1 with condition X<5 becomes
                    ' "LBL_WHILE_1:" followed by "IF NOT(X<5) THEN LBL_WHILE_END_1".
                    EditInsertLine("LBL_WHILE_" & While_Nr.ToString & ":", LineIndex)
                    LineIndex = LineIndex + 1
                    ActLine = "IF NOT(" & ActLine.Substring(5) & ") THEN LBL_WHILE_END_" & While_Nr.ToString
                    EditLines(LineIndex).Line = ActLine
                End If

                ' WEND becomes a jump back to the loop's entry label, where the test runs again.
                ' The end label inserted after it is where the failed test and EXIT land.
                If ActLine.Length = 4 AndAlso ActLine = "WEND" Then
                    If OpenWhiles.Count > 0 Then
                        EditLines(LineIndex).Line = "GOTO LBL_WHILE_" & OpenWhiles.Item(OpenWhiles.Count).ToString
                        EditInsertLine("LBL_WHILE_END_" & OpenWhiles.Item(OpenWhiles.Count).ToString & ":", LineIndex + 1)
                        OpenWhiles.Remove(OpenWhiles.Count)
                        If OpenLoops.Count > 0 Then OpenLoops.Remove(OpenLoops.Count)
                    Else
                        MsgBox("WEND without WHILE in or before line " & LineIndex.ToString, MsgBoxStyle.Information)
                        EditRestoreSource()
                        GenerateBasicSource = False
                        Exit Function
                    End If
                End If

                'REPEAT ... UNTIL

                If ActLine.Length = 6 AndAlso ActLine = "REPEAT" Then
                    ' The REPEAT line itself is replaced by the loop-top label. No test is emitted
                    ' here, so the body always runs at least once.
                    Repeat_Nr = Repeat_Nr + 1
                    OpenLoops.Add("REPEAT", "REPEAT" & Repeat_Nr.ToString)
                    OpenRepeats.Add(Repeat_Nr, Repeat_Nr.ToString)
                    ActLine = "LBL_REPEAT_" & Repeat_Nr.ToString & ":"
                    EditLines(LineIndex).Line = ActLine
                End If

                ' In REPEAT 1, "UNTIL" followed by X=3 becomes "IF NOT (X=3) THEN LBL_REPEAT_1",
                ' which jumps back while the condition is false. The LBL_REPEAT_END_1 label after
                ' it is the EXIT target.
                If ActLine.Length >= 5 AndAlso ActLine.Substring(0, 5) = "UNTIL" Then
                    If OpenRepeats.Count > 0 Then
                        ActLine = "IF NOT (" & ActLine.Substring(5) & ") THEN LBL_REPEAT_" & OpenRepeats.Item(OpenRepeats.Count).ToString
                        EditLines(LineIndex).Line = ActLine
                        EditInsertLine("LBL_REPEAT_END_" & OpenRepeats.Item(OpenRepeats.Count).ToString & ":", LineIndex + 1)
                        OpenRepeats.Remove(OpenRepeats.Count)
                        If OpenLoops.Count > 0 Then OpenLoops.Remove(OpenLoops.Count)
                    Else
                        MsgBox("UNTIL without REPEAT in or before line " & LineIndex.ToString, MsgBoxStyle.Information)
                        EditRestoreSource()
                        GenerateBasicSource = False
                        Exit Function
                    End If
                End If

                'DO ... LOOP

                If ActLine.Length = 2 AndAlso ActLine = "DO" Then
                    Do_Nr = Do_Nr + 1
                    OpenLoops.Add("DO", "DO" & Do_Nr.ToString)
                    OpenDos.Add(Do_Nr, Do_Nr.ToString)
                    ActLine = "LBL_DO_" & Do_Nr.ToString & ":"
                    EditLines(LineIndex).Line = ActLine
                End If
                ' Any line that starts with LOOP matches. Whatever follows LOOP is dropped and
                ' replaced by an unconditional jump to the DO label, so leaving the loop needs
                ' EXIT.
                If ActLine.Length >= 4 AndAlso ActLine.Substring(0, 4) = "LOOP" Then
                    If OpenDos.Count > 0 Then
                        ActLine = "GOTO LBL_DO_" & OpenDos.Item(OpenDos.Count).ToString
                        EditLines(LineIndex).Line = ActLine
                        ActLine = "LBL_DO_END_" & OpenDos.Item(OpenDos.Count).ToString & ":"
                        EditInsertLine(ActLine, LineIndex + 1)
                        OpenDos.Remove(OpenDos.Count)
                        If OpenLoops.Count > 0 Then OpenLoops.Remove(OpenLoops.Count)
                    Else
                        MsgBox("LOOP without DO in or before line " & LineIndex.ToString, MsgBoxStyle.Information)
                        EditRestoreSource()
                        GenerateBasicSource = False
                        Exit Function
                    End If
                End If

                'EXIT
                If ActLine.Length >= 4 AndAlso ActLine.Substring(ActLine.Length - 4, 4) = "EXIT" Then
                    If OpenLoops.Count > 0 Then
                        Dim id = CStr(OpenLoops(OpenLoops.Count))
                        If id = "DO" Then
                            ActLine = ActLine.Substring(0, ActLine.Length - 4) & " GOTO LBL_DO_END_" & OpenDos(OpenDos.Count).ToString
                        ElseIf id = "WHILE" Then
                            ActLine = ActLine.Substring(0, ActLine.Length - 4) & " GOTO LBL_WHILE_END_" & OpenWhiles(OpenWhiles.Count).ToString
                        ElseIf id = "REPEAT" Then
                            ActLine = ActLine.Substring(0, ActLine.Length - 4) & " GOTO LBL_REPEAT_END_" & OpenRepeats(OpenRepeats.Count).ToString
                        End If
                        EditLines(LineIndex).Line = ActLine
                    Else
                        MsgBox("EXIT without WHILE/REPEAT/DO in or before line " & LineIndex.ToString, MsgBoxStyle.Information)
                        EditRestoreSource()
                        GenerateBasicSource = False
                        Exit Function
                    End If
                End If

                'CONTINUE
                If ActLine.Length >= 8 AndAlso ActLine.Substring(ActLine.Length - 8, 8) = "CONTINUE" Then
                    If OpenLoops.Count > 0 Then
                        Dim id = CStr(OpenLoops(OpenLoops.Count))
                        If id = "DO" Then
                            ActLine = ActLine.Substring(0, ActLine.Length - 8) & " GOTO LBL_DO_" & OpenDos(OpenDos.Count).ToString
                        ElseIf id = "WHILE" Then
                            ActLine = ActLine.Substring(0, ActLine.Length - 8) & " GOTO LBL_WHILE_" & OpenWhiles(OpenWhiles.Count).ToString
                        ElseIf id = "REPEAT" Then
                            ActLine = ActLine.Substring(0, ActLine.Length - 8) & " GOTO LBL_REPEAT_" & OpenRepeats(OpenRepeats.Count).ToString
                        End If
                        EditLines(LineIndex).Line = ActLine
                    Else
                        MsgBox("CONTINUE without WHILE/REPEAT/DO in or before line " & LineIndex.ToString, MsgBoxStyle.Information)
                        EditRestoreSource()
                        GenerateBasicSource = False
                        Exit Function
                    End If
                End If

                ' Inserted lines that follow are reached by this same increment. They hold only
                ' labels and GOTOs, so none of the keyword tests match them.
                LineIndex = LineIndex + 1
            Loop
        End If

        ' Crunching builds BasSource as CRLF-separated text. CrunchLine collects statements joined
        ' with ":" until a label, a kept comment, the length limit or an IF/REM forces it out.
        If Crunch Then
            BasSource = ""
            CrunchLine = ""
            For I = 0 To MaxEditLine
                NextLine = EditLines(I).Line.Trim
                If NextLine <> "" Then
                    ' A label must stay on its own line so that numbering can give it the number
                    ' of the next code line. Any pending joined statements are flushed first, so
                    ' the order is kept.
                    If NextLine.Substring(NextLine.Length - 1, 1) = ":" Then
                        If CrunchLine <> "" Then
                            BasSource = BasSource & CrunchLine & vbCrLf
                            CrunchLine = ""
                        End If
                        BasSource = BasSource & NextLine & vbCrLf
                    Else
                        ' Comments are kept whole on their own line when HasSimpleRem is set.
                        ' Otherwise only "'#" numbering directives survive and every other comment
                        ' is dropped.
                        If NextLine.Substring(0, 1) = "'" Then
                            If HasSimpleRem Then
                                If CrunchLine <> "" Then
                                    BasSource = BasSource & CrunchLine & vbCrLf
                                    CrunchLine = ""
                                End If
                                BasSource = BasSource & NextLine & vbCrLf
                            Else
                                If NextLine.Substring(1).Trim.StartsWith("#", StringComparison.Ordinal) Then
                                    If CrunchLine <> "" Then
                                        BasSource = BasSource & CrunchLine & vbCrLf
                                        CrunchLine = ""
                                    End If
                                    BasSource = BasSource & NextLine & vbCrLf
                                Else
                                    NextLine = ""
                                End If
                            End If
                        Else
                            If Not HasSimpleRem Then
                                NextLine = DelSpaces(NextLine, True)
                            End If
                            ' The +1 covers the ":" separator. With MaxLength 80, a pending line
                            ' of 70 characters and a next statement of 10 characters give 81, so
                            ' the pending line is written out and the statement starts a new one.
                            If (CrunchLine.Length + NextLine.Length + 1) < myConfig.MaxLength Then
                                If CrunchLine <> "" Then
                                    CrunchLine = CrunchLine & ":"
                                End If
                                CrunchLine = CrunchLine & NextLine
                            Else
                                BasSource = BasSource & CrunchLine & vbCrLf
                                CrunchLine = NextLine
                            End If
                        End If
                    End If
                End If
                ' In BASIC V2 everything after IF on a line is conditional and everything after
                ' REM is ignored. Flushing a line that contains either keeps later statements from
                ' being appended to it. Because this is a plain substring test, names containing
                ' these letters also force a flush.
                If (CrunchLine.IndexOf("REM") >= 0) Or (CrunchLine.IndexOf("IF") >= 0) Then
                    BasSource = BasSource & CrunchLine & vbCrLf
                    CrunchLine = ""
                End If
            Next I
            If CrunchLine <> "" Then
                BasSource = BasSource & CrunchLine & vbCrLf
            End If
            ' ClearSource empties the editor, and each line is inserted again with position -1.
            ' Crunching therefore changes the real source before numbering.
            If BasSource <> "" Then
                Call ClearSource(False)
                While BasSource.Length > 0
                    I = BasSource.IndexOf(vbCrLf)
                    If I >= 0 Then
                        NextLine = BasSource.Substring(0, I)
                        BasSource = BasSource.Substring(I + 2)
                    Else
                        NextLine = BasSource
                        BasSource = ""
                    End If
                    Call EditInsertLine(NextLine, -1)
                End While
            End If
        End If
        ' Numbering starts at 10 with a step of 10. A "'#" directive can reset the start and also
        ' the step.
        RealLabel = 10
        ZNr = 10
        Call InitLabels()
        BasSource = ""

        ' The first pass only builds the label table and numbers nothing. It must advance
        ' RealLabel exactly as the second pass does, or labels would point at the wrong lines.
        For I = 0 To MaxEditLine
            'collect labels
            NextLine = EditLines(I).Line.Trim
            If NextLine <> "" Then
                If NextLine.Substring(0, 1) = "'" Then
                    If NextLine.Substring(1).Trim.StartsWith("#", StringComparison.Ordinal) Then
                        ' This strips the quote and the hash. "'# 1000,5" sets the next line to
                        ' 1000 and the step to 5, because Val stops at the comma. "'# 500" changes
                        ' only the start.
                        NextLine = NextLine.Substring(1).Trim.Substring(1).Trim
                        RPos = NextLine.IndexOf(",")
                        If RPos >= 0 Then
                            RealLabel = CInt(Val(NextLine))
                            NextLine = NextLine.Substring(RPos + 1).Trim
                            ZNr = CInt(Val(NextLine))
                        Else
                            RealLabel = CInt(Val(NextLine))
                        End If
                        NextLine = ""
                    End If
                End If
                If NextLine <> "" Then
                    If NextLine.Substring(NextLine.Length - 1, 1) = ":" Then
                        ' A label takes the current RealLabel, which is the number of the next
                        ' code line. In "X=1", "L1:", "Y=2", X=1 gets 10, and both L1 and Y=2 get
                        ' 20.
                        Call AddLabel(NextLine.Substring(0, NextLine.Length - 1), RealLabel)
                    Else
                        RealLabel = RealLabel + ZNr
                    End If
                End If
            End If

        Next I

        ' The same defaults are reset so the second pass repeats the first pass's numbering.
        RealLabel = 10
        ZNr = 10
        BasSource = ""

        For I = 0 To MaxEditLine
            'update lines
            NextLine = EditLines(I).Line.Trim
            If NextLine <> "" Then
                If NextLine.Substring(0, 1) = "'" Then
                    If NextLine.Substring(1).Trim.StartsWith("#", StringComparison.Ordinal) Then
                        NextLine = NextLine.Substring(1).Trim.Substring(1).Trim
                        RPos = NextLine.IndexOf(",")
                        If RPos >= 0 Then
                            RealLabel = CInt(Val(NextLine))
                            NextLine = NextLine.Substring(RPos + 1).Trim
                            ZNr = CInt(Val(NextLine))
                        Else
                            RealLabel = CInt(Val(NextLine))
                        End If
                        NextLine = ""
                    End If
                End If
                If NextLine <> "" Then
                    If NextLine.Substring(NextLine.Length - 1, 1) <> ":" Then
                        ' Each code line gets its number, and its label references are turned into
                        ' numbers by ReplaceLabels. Directive lines and label lines are not
                        ' written out.
                        NextLine = RealLabel.ToString & " " & DeSpace(ReplaceLabels(NextLine), False)
                        RealLabel = RealLabel + ZNr
                        BasSource = BasSource & NextLine & vbCrLf
                    Else
                        ' A label on the very last line would point past the program, so it
                        ' becomes a numbered REM line that gives the label a real target.
                        If I = MaxEditLine Then
                            NextLine = RealLabel.ToString & " REM"
                            BasSource = BasSource & NextLine & vbCrLf
                        End If
                    End If
                End If
            End If

        Next I

        ' The numbered program replaces the editor contents in the same way as after crunching.
        If BasSource <> "" Then
            Call ClearSource(False)
            While BasSource.Length > 0
                I = BasSource.IndexOf(vbCrLf)
                If I >= 0 Then
                    NextLine = BasSource.Substring(0, I)
                    BasSource = BasSource.Substring(I + 2)
                Else
                    NextLine = BasSource
                    BasSource = ""
                End If
                Call EditInsertLine(NextLine, -1)
            End While
        End If

        ' DoXRef(True) fills Refs with the names used in the program. Each name longer than two
        ' characters then gets a short replacement through GenerateReplace, and GenerateParse runs
        ' afterwards.
        If (Project.ProjectName <> "") And Project.DoShorten Then
            DoXRef(True)
            ' The For bound is fixed when the loop starts, so short names appended by AddRef
            ' during the loop are not processed themselves.
            For I = MaxRef To 1 Step -1
                RRef = Refs(I).Ref
                ' The longer suffixes are tried first, so "COUNTER%()" splits into "COUNTER" and
                ' "%()" rather than matching "()" or "%" alone.
                RPos = RRef.IndexOf("$()")
                If RPos < 0 Then
                    RPos = RRef.IndexOf("%()")
                    If RPos < 0 Then
                        RPos = RRef.IndexOf("()")
                        If RPos < 0 Then
                            RPos = RRef.IndexOf("$")
                            If RPos < 0 Then
                                RPos = RRef.IndexOf("%")
                            End If
                        End If
                    End If
                End If
                If RPos >= 0 Then
                    Typ = RRef.Substring(RPos)
                    RRef = RRef.Substring(0, RPos)
                Else
                    Typ = ""
                End If
                If RRef.Length > 2 Then
                    RName = XVar(RRef, Typ)
                    If RName <> "" Then
                        ' Registering the new name with its suffix means later XVar calls treat it
                        ' as taken and never hand it out twice.
                        Call AddRef(RName & Typ, 0, False)
                        If Typ <> "" Then
                            ' An array suffix loses its ")", so both patterns end in "(".
                            ' "COUNTER%()" shortened to "CO" gives the replacement of "COUNTER%("
                            ' with "CO%(".
                            If Typ.Substring(Typ.Length - 1, 1) = ")" Then
                                RName = RName & Typ.Substring(0, Typ.Length - 1)
                                RRef = RRef & Typ.Substring(0, Typ.Length - 1)
                            Else
                                RName = RName & Typ
                                RRef = RRef & Typ
                            End If
                        End If
                        Call GenerateReplace(RRef, RName)
                    Else
                        ' The name is left as it is and the loop goes on with the next reference.
                        MsgBox("Out of variable names!", MsgBoxStyle.Information)
                    End If
                End If
            Next I

            Call GenerateParse()

        End If

        EditInfo.IsLabel = False
        EditInfo.ShowAll = True
    End Function

    ''' <summary>
    ''' Builds a free short name for OrgVar that keeps its first letter when possible. A name counts
    ''' as taken if GetRef finds it together with the same type suffix, so "CO" and "CO$" are
    ''' distinct. Returns an empty string when every candidate is used.
    ''' </summary>
    Private Function XVar(ByVal OrgVar As String, _
                           ByVal OrgType As String) As String
        Dim I As Integer
        Dim J As Integer
        Dim NewName As String, FoundFree As Boolean
        Dim Ref As Integer

        FoundFree = False

        NewName = OrgVar.Substring(0, 1)

        I = 1
        ' This tries the first letter paired with each later letter in turn. For "COUNTER" with
        ' "%", "CO%" is tried first, then "CU%", and so on.
        Do While Not FoundFree And I < OrgVar.Length
            Ref = GetRef(NewName & OrgVar.Substring(I, 1) & OrgType)
            If Ref = -1 Then
                FoundFree = True
                NewName = NewName & OrgVar.Substring(I, 1)
            Else
                I = I + 1
            End If
        Loop

        ' Next, the first letter is paired with each digit from 0 to 9.
        If Not FoundFree Then
            For I = 0 To 9
                Ref = GetRef(NewName & I & OrgType)
                If Ref = -1 Then
                    FoundFree = True
                    NewName = NewName & I
                    Exit For
                End If
            Next I
        End If

        ' As a last resort every pair from AA to ZZ is tried, each first letter also trying the
        ' digits 0 to 9 before moving on. The first letter of OrgVar is no longer kept here.
        If Not FoundFree Then
            For I = Asc("A") To Asc("Z")
                For J = Asc("A") To Asc("Z")
                    NewName = Chr(I) & Chr(J)
                    Ref = GetRef(NewName & OrgType)
                    If Ref = -1 Then
                        FoundFree = True
                        Exit For
                    End If
                Next J
                If Not FoundFree Then
                    For J = Asc("0") To Asc("9")
                        NewName = Chr(I) & Chr(J)
                        Ref = GetRef(NewName & OrgType)
                        If Ref = -1 Then
                            FoundFree = True
                            Exit For
                        End If
                    Next J
                End If
                If FoundFree Then Exit For
            Next I
        End If

        ' When even the two-character names run out, the result is empty. The caller treats that
        ' as having no more names to give.
        If Not FoundFree Then
            NewName = ""
        End If

        XVar = NewName
    End Function

    ''' <summary>
    ''' Rebuilds the editor from BackupSource, one inserted line per CRLF-separated piece. The
    ''' backup is used up while splitting, so a second restore does nothing until EditBackupSource
    ''' runs again.
    ''' </summary>
    Public Sub EditRestoreSource()
        Dim I As Integer
        Dim NextLine As String
        Dim lLabel As Boolean

        ' IsLabel is saved and put back, so the rebuild does not change it.
        lLabel = EditInfo.IsLabel

        If BackupSource <> "" Then
            Call ClearSource(False)
            While BackupSource.Length > 0
                I = BackupSource.IndexOf(vbCrLf)
                If I >= 0 Then
                    NextLine = BackupSource.Substring(0, I)
                    BackupSource = BackupSource.Substring(I + 2)
                Else
                    NextLine = BackupSource
                    BackupSource = ""
                End If
                Call EditInsertLine(NextLine, -1)
            End While
        End If

        EditInfo.IsLabel = lLabel

    End Sub

    ''' <summary>
    ''' Saves every editor line joined by CRLF with no trailing separator, which is the format
    ''' EditRestoreSource splits.
    ''' </summary>
    Public Sub EditBackupSource()
        Dim I As Integer

        BackupSource = ""
        For I = 0 To MaxEditLine
            If I > 0 Then
                BackupSource = BackupSource & vbCrLf
            End If
            BackupSource = BackupSource & EditLines(I).Line
        Next I

    End Sub

    ''' <summary>
    ''' Empties the reference table. Slot 0 is never used, since entries run from 1 to MaxRef, and
    ''' the initial capacity is MaxIncEdit.
    ''' </summary>
    Public Sub InitRefs()
        MaxRef = 0
        MaxDefRef = MaxIncEdit
        ReDim Refs(MaxIncEdit)
    End Sub

    ''' <summary>
    ''' Searches Refs[1..MaxRef] in order with an exact, case-sensitive match and returns the first
    ''' index found, or -1 when the name is absent.
    ''' </summary>
    Public Function GetRef(ByVal Name As String) As Integer
        Dim I As Integer
        Dim FoundRef As Boolean
        Dim ReturnValue As Integer

        FoundRef = False
        ReturnValue = -1
        For I = 1 To MaxRef
            If Refs(I).Ref = Name Then
                FoundRef = True
                ReturnValue = I
                Exit For
            End If
        Next I

        GetRef = ReturnValue
    End Function

    ''' <summary>
    ''' Adds a name or records one more line for an existing name. Here ZNr is the line number where
    ''' the name appears, and lAssign marks that line as an assignment. Capacity grows by MaxIncEdit
    ''' whenever MaxRef passes it.
    ''' </summary>
    Public Sub AddRef(ByVal Ref As String, _
                       ByVal ZNr As Integer, _
           Optional ByVal lAssign As Boolean = False)
        Dim Pos As Integer

        Pos = GetRef(Ref)
        If Pos = -1 Then
            MaxRef = MaxRef + 1
            If MaxRef > MaxDefRef Then
                MaxDefRef = MaxDefRef + MaxIncEdit
                ReDim Preserve Refs(MaxDefRef)
            End If
            Refs(MaxRef).Ref = Ref
            ' From holds comma-wrapped line numbers, with "=" marking assignments. AddRef("A",10)
            ' gives ",10,"; a later AddRef("A",20,True) gives ",10,20=,".
            Refs(MaxRef).From = "," & ZNr.ToString & CStr(IIf(lAssign, "=", "")) & ","
        Else
            If lAssign Then
                ' The search includes the surrounding commas, so 20 does not match 120. A plain
                ' use and an assignment on the same line are recorded as separate entries.
                If Refs(Pos).From.IndexOf("," & ZNr.ToString & "=,") < 0 Then
                    Refs(Pos).From = Refs(Pos).From & ZNr.ToString & "=,"
                End If
            Else
                If Refs(Pos).From.IndexOf("," & ZNr.ToString & ",") < 0 Then
                    Refs(Pos).From = Refs(Pos).From & ZNr.ToString & ","
                End If
            End If
        End If

    End Sub

End Module

Partial Module modUtility

#Region " Replace-Functions "
    '================================================================================================== 
    ' Name: GetNextJump
    '
    ' Sucht nach Keywords, hinter denen Labels oder Zahlenwerte auftauchen,
    ' Rückgabewert ist die Position des letzten Jump-Keywords oder -1
    '================================================================================================== 
    Private Function GetNextJump(ByVal Zeile As String, ByVal Start As Integer) As Integer
        Dim Ergebnis As Integer
        Dim KeywordLastToken As String = ""
        Dim KeywordLineType As Integer = 0
        Dim KeywordColon As Integer
        Dim KeywordPos As Integer
        Dim Pos As Integer
        '
        ' If no keyword has been found in the previous run
        ' check for end of line ...
        '
        If Start >= Zeile.Length Then ' End of processing => return -1 immediately
            Return -1
        End If
        '
        ' In case LastLineType = 2:
        '   The first thing we need to do is to look for a comma
        '   after the current position.
        '   The position of the colon is saved in the variable KeywordNextColon.
        '   If there is no colon in the rest of the line KeywordNextColon=-1
        '   This procedure is only necessary in case of GOTO and GOSUB ...
        '   There is a comma behind the label in case the next "label" is
        '   something like "ON A+1 GOTO abc,def,ghi".
        '
        If KeywordLastLineType = 2 Then
            KeywordColon = Zeile.IndexOf(",", Start)
            ' A comma past the next colon belongs to a later statement, so the colon closes the
            ' target list and the line type drops back to 0.
            If (KeywordColon > KeywordNextColon) And (KeywordNextColon <> -1) Then
                KeywordColon = KeywordNextColon
                KeywordLastLineType = 0
            ElseIf KeywordColon = -1 Then
                If KeywordNextColon >= 0 Then
                    ' With no comma left, the colon itself is returned. Callers find no number
                    ' there and skip it, and the next call searches for keywords again because the
                    ' line type is reset.
                    KeywordColon = KeywordNextColon - 1
                    KeywordLastLineType = 0
                Else
                    ' 32767 stands for "nothing found" in the comparisons below.
                    KeywordColon = 32767
                End If
            End If
        Else
            KeywordColon = 32767
        End If
        KeywordPos = 32767
        '
        ' We need to look for words which preceed things like
        ' labels or numbers.
        '
        For Pos = 0 To JumpToken.GetUpperBound(0) - 1
            ' The line is lowered before the search, so only lower-case TokenName entries can
            ' match. Of all keywords, the earliest one after Start wins.
            Ergebnis = Zeile.ToLower.IndexOf(JumpToken(Pos).TokenName, Start)
            If (Ergebnis >= 0) AndAlso (Ergebnis < KeywordPos) Then
                KeywordPos = Ergebnis
                KeywordLastToken = JumpToken(Pos).TokenName
                KeywordLastkeyword = KeywordLastToken
                KeywordLineType = JumpToken(Pos).LineType
            End If
        Next
        '
        ' If the keyword is after the colon or comma, don't touch it!
        '
        If KeywordColon < KeywordPos Then
            ' Points just past the comma, at the next entry of a list such as ON A+1 GOTO
            ' abc,def,ghi.
            KeywordPos = KeywordColon + 1
        ElseIf KeywordPos >= 0 And KeywordPos < 32767 Then
            '
            ' If there is a keyword set KeywordPos to the position behind the keyword
            ' and look for the next colon.
            '
            KeywordPos = KeywordPos + Len(KeywordLastToken)
            KeywordLastLineType = KeywordLineType
            ' KeywordNextColon is an absolute index into Zeile. A caller that changes the line's
            ' length before the next call must shift it by the same amount, or the end of a target
            ' list is misjudged.
            KeywordNextColon = Zeile.IndexOf(":", KeywordPos)
        Else
            KeywordPos = -1
        End If
        '
        ' Suche als nächstes nach dem ersten Zeichen in der Zeile
        ' das wirklich ein Character ist, also kein leeres Zeichen ...
        '
        If KeywordPos > -1 Then
            For Pos = KeywordPos To Zeile.Length - 1
                If Zeile.Substring(Pos, 1) <> " " Then
                    KeywordPos = Pos
                    Exit For
                End If
            Next
        End If
        '
        ' Return the keywordposition in the given line ... (=Ergebnis)
        '
        GetNextJump = KeywordPos
    End Function
#End Region

#Region " Renumber "
    '=== Renumber ======================================================================= 
    ' =========================================================================== 
    Public Sub Renumber(ByVal lnFrom As Integer, ByVal lnTo As Integer, _
                       ByVal lnStart As Integer, ByVal lnStep As Integer, ByVal lSort As Boolean)

        '-----------------------------------
        ' Renumbering works as follows ...
        '   1. Take all existing line numbers (all -1 line numbers get discarded)
        '      Numbers if the form xxx.5 (=> (integer)+0.5) are always kept as they are
        '   2. Sort this collection of lines downward
        '      Due to the ".5" addon this doesn't work easy at all
        '   3. Generate new line numbers for the new collection
        '      The first line in the range multiplied by 10 ( " = "": = ":  = 0.5)
        '       This is a ":" or an ' or the start of the first line of the module (0.5)
        '      The first line number gets incremented by the increment value
        '       Lines which were kept as they are (". 5") keep their values as well
        '       Lines keep their value if they are outside the range
        '   4. Now we go through every line of sourcecode and replace
        '      the old line numbers with their new values
        '       If we have to replace a number with itselfe we can always reset it
        'Keep in Mind:
        '      Numbers like 12345.5 are reserved for lines which are part of the origin source
        '      Numbers like 12345 are reserved for insertions
        '-----------------------------------
        Dim cList As New Collection
        Dim nStart As Integer
        Dim found_lnr0 As Boolean
        Dim ZNr As Integer
        Dim Count As Integer
        Dim Duplicate As Boolean
        Dim act_nr As Integer
        Dim Zeile As String
        Dim JumpPos As Integer
        Dim JumpNr As Integer
        Dim Pos As Integer
        Dim Pos1 As Integer
        Dim Pos2 As Integer

        cList.Clear()

        '--- Prepare renumber ...
        nStart = lnStart
        found_lnr0 = False

        '--- Step 1 and 2 (old-lnr, counter) ...
        For Count = 0 To MaxEditLine
            Zeile = EditLines(Count).Line.Trim

            If Zeile.Length > 0 Then
                ZNr = GetLineNr(Zeile, True)
                ' Leaving here, before anything is written, keeps the source unchanged when a line
                ' has no readable number.
                If ZNr = -1 Then Exit Sub  ' Syntax error!

                If ZNr = 0 Then found_lnr0 = True

                If (ZNr >= lnFrom) And (ZNr <= lnTo) Then
                    ' New numbers follow the order of lines in EditLines, not their old numeric
                    ' order. Example: lnFrom 100, lnTo 200, lnStart 1000 and lnStep 10 map 100,
                    ' 150 and 200 to 1000, 1010 and 1020. Lines outside the range map to
                    ' themselves.
                    cList.Add(nStart, ZNr.ToString)
                    nStart = nStart + lnStep
                Else
                    ' The key is the old number as text. Collection.Add rejects a repeated key, so
                    ' old numbers must be unique.
                    cList.Add(ZNr, ZNr.ToString)
                End If

            End If
        Next


        '=== Check if renumbering generates duplicate line numbers ...
        Duplicate = False
        ' Collection indices start at 1. This compares every pair of new numbers, so a clash, such
        ' as a range number landing on an untouched line, aborts before any line is changed.
        For Count = 1 To cList.Count - 1
            ZNr = CInt(cList.Item(Count))
            For act_nr = Count + 1 To cList.Count

                If CInt(cList.Item(act_nr)) = ZNr Then Duplicate = True

            Next
        Next

        If Duplicate = True Then  ' throw an error message and exit the sub!
            MsgBox("Problem!" & vbCrLf & "Renumber generates duplicate line numbers!", MsgBoxStyle.Critical)
            Exit Sub
        End If

        '
        ' Now step 3 and 4 ...
        '
        ' There are 4 jump targets. Each of them is regonized by different words. The previous
        ' word defines the meaning of the number. Up unntil now we just searched for numbers and
        ' checked the previous word. Now we're using modConnect again to scan the whole line and
        ' process the labels implicit ...
        ' That can be done, because the labels all will get resolved. As a additional bonus we will
        ' be left with sources which don't use any numbers as label ....
        '
        For Count = 0 To MaxEditLine ' read in all lines
            Zeile = EditLines(Count).Line.Trim

            ' GetNextJump keeps its state in module fields, so that state must be reset for each
            ' line.
            KeywordLastLineType = 0
            KeywordLastkeyword = ""


            If Zeile.Length > 0 Then
                '-------------------------------
                ' Replace the linenr itselfe ...
                '-------------------------------

                JumpNr = GetLineNr(Zeile, True)
                ' Every non-empty line got a key in step 1, so this lookup finds it.
                JumpPos = CInt(cList.Item(JumpNr.ToString))
                If JumpNr <> JumpPos Then
                    Zeile = JumpPos.ToString & Zeile.Substring(JumpNr.ToString.Length)
                End If


                '-------------------------------
                ' Replace all other occurancies
                '-------------------------------
                JumpPos = 0
                Do While JumpPos > -1
                    JumpPos = GetNextJump(Zeile, JumpPos)
                    If JumpPos > -1 Then ' Label oder Zahl!
                        ZNr = CInt(Val(Zeile.Substring(JumpPos)))
                        If ((ZNr <> 0) Or (found_lnr0 And (Zeile.Substring(JumpPos, 1) = "0"))) _
                           AndAlso cList.Contains(ZNr.ToString) Then
                            '--- If there is a number we should renumber ...
                            If CInt(cList.Item(ZNr.ToString)) <> ZNr Then
                                ' The replaced span is ZNr.ToString.Length long, so a target must
                                ' be written without leading zeros or a sign.
                                Zeile = Zeile.Substring(0, JumpPos) & cList.Item(ZNr.ToString).ToString & _
                                        Zeile.Substring(JumpPos + ZNr.ToString.Length)
                            End If
                            If KeywordNextColon > -1 Then
                                Pos = cList.Item(ZNr.ToString).ToString.Length - ZNr.ToString.Length
                                ' Keeps the stored colon index on the colon after the line grew or
                                ' shrank. For example, 100 becoming 1000 moves it one to the
                                ' right.
                                KeywordNextColon = KeywordNextColon + Pos
                            End If
                            ' Skip past the new number so it is not read again as a target.
                            JumpPos = JumpPos + cList.Item(ZNr.ToString).ToString.Length
                        End If
                    End If
                Loop
                EditLines(Count).Line = Zeile
            End If
        Next

        '-----------------------------------
        'Step 5 - sort the new lines (downward)
        '-----------------------------------
        If lSort Then
            For Pos1 = 0 To MaxEditLine - 1
                ZNr = GetLineNr(EditLines(Pos1).Line, False)
                ' Lines without a number sort as 65536, after every numbered line.
                If ZNr < 0 Then ZNr = 65536
                For Pos2 = Pos1 + 1 To MaxEditLine
                    JumpPos = GetLineNr(EditLines(Pos2).Line, False)
                    If JumpPos < 0 Then JumpPos = 65536
                    If ZNr > JumpPos Then
                        ' Only the Line text moves. Other members of each clsLine stay at their
                        ' index.
                        Zeile = EditLines(Pos1).Line
                        EditLines(Pos1).Line = EditLines(Pos2).Line
                        EditLines(Pos2).Line = Zeile
                        ' Keeps ZNr as the smallest number seen so far for slot Pos1.
                        ZNr = JumpPos
                    End If
                Next
            Next
            EditInfo.ShowAll = True
            EditInfo.Changed = True
        End If
    End Sub

    '=== EditSort ==========================================================================
    Public Sub EditSort()
        Dim Pos1, Pos2 As Integer
        Dim WorkStr As String
        Dim Lnr1, Lnr2 As Integer

        ' --- Code-Zeilen sortieren
        For Pos1 = 0 To MaxEditLine - 1
            Lnr1 = GetLineNr(EditLines(Pos1).Line, False)
            ' Unnumbered lines never move. They are skipped as a slot and never swapped in, so
            ' numbered lines are sorted among the remaining slots.
            If (Lnr1 > -1) Then
                For Pos2 = Pos1 + 1 To MaxEditLine
                    Lnr2 = GetLineNr(EditLines(Pos2).Line, False)
                    If (Lnr1 > Lnr2) And (Lnr2 > -1) Then
                        WorkStr = EditLines(Pos1).Line
                        EditLines(Pos1).Line = EditLines(Pos2).Line
                        EditLines(Pos2).Line = WorkStr
                        Lnr1 = Lnr2
                    End If
                Next
            End If
        Next
        EditInfo.ShowAll = True
        EditInfo.Changed = True
    End Sub
#End Region

#Region " GenerateLabels "
    '=== InitLabels ====================================================================== 
    Public Sub InitLabels()
        '----- Labels initialisieren 
        MaxLabel = 0
        MaxDefLabel = MaxIncEdit
        ' Labels is 1-based. Index 0 stays unused, and MaxLabel 0 means empty.
        ReDim Labels(MaxIncEdit)
    End Sub

    '=== GetLabel ========================================================================
    '    Abfragefunktionen zu den Labels! 
    Public Function GetLabel(ByVal Name As String) As Integer
        Dim label_found As Boolean = False
        Dim Pos As Integer
        Dim result As Integer = -1

        ' Returns an index of 1 or more, or -1 when the name is unknown.
        For Pos = 1 To MaxLabel
            If Labels(Pos).Name = Name Then
                label_found = True
                result = Pos
                Exit For
            End If
        Next
        GetLabel = result
    End Function

    Public Function GetLabelByNumber(ByVal Nr As Integer) As Integer
        Dim label_found As Boolean = False
        Dim Pos As Integer
        Dim result As Integer = -1

        For Pos = 1 To MaxLabel
            If Labels(Pos).ZNr = Nr Then
                label_found = True
                result = Pos
                Exit For
            End If
        Next
        GetLabelByNumber = result
    End Function

    '=== AddLabel ======================================================================== 
    '    Fügt zu den Labels hinzu... 
    Public Sub AddLabel(ByVal Name As String, ByVal ZNr As Integer)
        ' A name already present is ignored and keeps its first line number.
        If GetLabel(Name) = -1 Then
            ' The array grows in steps of MaxIncEdit, so the 101st label enlarges it to index 200.
            MaxLabel = MaxLabel + 1 : If MaxLabel > MaxDefLabel Then MaxDefLabel = MaxDefLabel + MaxIncEdit : ReDim Preserve Labels(MaxDefLabel)
            Labels(MaxLabel).Name = Name : Labels(MaxLabel).ZNr = ZNr
        End If
    End Sub

    '=== GenerateLabels ================================================================== 
    '    Erzeugt Labels "LBLnn" (nn=Zeilennummer) ..
    Public Sub GenerateLabels()
        Dim Count As Integer
        Dim Pos As Integer
        Dim IntCode As String
        Dim IntIndent As Integer
        Dim Zeile As String
        Dim ZNr As Integer


        ' First add labels = line numbers to those lines which require them!
        If EditInfo.IsLabel = True Then Exit Sub
        InitLabels()
        For Count = 0 To MaxEditLine
            KeywordLastLineType = 0 ' Initialize!
            KeywordLastkeyword = ""
            Zeile = EditLines(Count).Line.Trim.ToUpper ' Nur eine Kopie der Zeile ...
            If Zeile.Length > 0 Then
                ZNr = GetLineNr(Zeile, True) ' Label abtrennen!
                If ZNr >= 0 Then
                    Pos = ZNr.ToString.Length
                    Pos = GetNextJump(Zeile, Pos)
                    Do While Pos >= 0
                        ' Only numeric targets are converted. A name already standing at the
                        ' target is skipped.
                        If InStr("0123456789", Zeile.Substring(Pos, 1)) > 0 Then
                            ZNr = CInt(Val(Zeile.Substring(Pos)))
                            ' Name generieren
                            AddLabel("LBL" & ZNr, ZNr)
                            ' Zeile reorganisieren
                            Zeile = Zeile.Substring(0, Pos) & "LBL" & ZNr.ToString & Zeile.Substring(Pos + ZNr.ToString.Length)
                            ' "LBL" makes the line three characters longer, so the stored colon
                            ' index moves with it.
                            If KeywordNextColon <> -1 Then KeywordNextColon = KeywordNextColon + 3
                            Pos = Pos + ZNr.ToString.Length
                        End If
                        Pos = GetNextJump(Zeile, Pos)
                    Loop
                    ' This stores the upper-cased copy, strings and comments included.
                    EditLines(Count).Line = Zeile
                End If
            End If
        Next

        ' Umwandeln der Labels ...
        ' - Naheliegend ist das Einfügen der Variablen "LBL<Label-Nr>" an allen
        '   Stellen, an denen in Zukunft auf diese Stelle "gejumpt" werden soll.
        '   Da keine Labels doppelt auftauchen, muß nichts weiter beachtet werden.
        ' - Das Einfügen des Labels ist etwas schwieriger. Wenn ein Label nicht gesetzt ist,
        '   wird vor die folgende Zeile ein LBL einfach eingetragen. Handelt es sich um modm.
        '   definierte Labels (Bsp: 11000 REM Hier) wird die Zeile so generiert:
        '       LBL11000 REM Hier
        '   Zeilen, die keine Codezeilen sind, werden unverändert übernommen ....

        ' Ändern der Sprungadressen! 
        IntCode = ""
        IntIndent = myConfig.Indent
        For Count = 0 To MaxEditLine
            Zeile = EditLines(Count).Line.Trim.ToUpper
            If Zeile.Length > 0 Then

                '=== Extract linenumber
                ZNr = GetLineNr(Zeile, True)
                ' Only lines with a line number reach IntCode.
                If ZNr >= 0 Then
                    Zeile = Zeile.Substring(ZNr.ToString.Length).Trim

                    Pos = GetLabelByNumber(ZNr)
                    If Pos > -1 Then
                        '=== Line is a label
                        IntCode = IntCode & vbCrLf & "LBL" & ZNr.ToString & ": " & vbCrLf
                    End If
                    IntCode = IntCode & TokenizeLine(Zeile, True, IntIndent) & vbCrLf

                End If
            End If
        Next

        ' Austauschen der Zeilen!
        If IntCode <> "" Then
            ' The source is replaced only when there is text to put back. IsLabel is set in either
            ' case.
            ClearSource(False)

            Do While IntCode.Length > 0
                ' Extract next line
                Pos = IntCode.IndexOf(vbCrLf)
                If Pos >= 0 Then
                    Zeile = IntCode.Substring(0, Pos)
                    ' Skip both characters of vbCrLf.
                    IntCode = IntCode.Substring(Pos + 2)
                Else
                    Zeile = IntCode
                    IntCode = ""
                End If
                EditInsertLine(Zeile, -1)

            Loop
        End If
        EditInfo.IsLabel = True
        EditInfo.ShowAll = True
    End Sub

    '=== ReplaceLabels ===
    Private Function ReplaceLabels(ByVal Zeile As String) As String
        Dim Pos As Integer
        Dim Pos1 As Integer
        Dim aCode As String
        Dim Rest As String
        Dim found As Boolean
        Dim aTok As LabelType
        Dim act_nr As Integer

        KeywordLastkeyword = ""
        KeywordLastLineType = 0
        Pos = 0
        Pos = GetNextJump(Zeile, Pos)
        Do While Pos >= 0
            Rest = ""

            ' Take the token (if there is one, except the label is a mistake!)
            Pos1 = Pos
            aCode = Zeile.Substring(Pos1, 1)
            ' Only upper-case letters, digits and "_" form a name, so a label is found only when
            ' written in upper case.
            found = ((aCode >= "A") And (aCode <= "Z")) _
             Or ((aCode >= "0") And (aCode <= "9")) Or (aCode = "_")
            Do While found
                Rest = Rest + aCode
                Pos1 = Pos1 + 1
                If Pos1 < Zeile.Length Then
                    aCode = Zeile.Substring(Pos1, 1)
                    found = ((aCode >= "A") And (aCode <= "Z")) _
                      Or ((aCode >= "0") And (aCode <= "9")) Or (aCode = "_")
                Else
                    found = False
                End If
            Loop

            If Rest <> "" Then
                ' Check if token is a label
                act_nr = GetLabel(Rest)
                ' GetLabel never returns 0, so this tests for a known label.
                If act_nr >= 0 Then

                    ' Bestimmen, ob Sprung möglich, wenn nicht: Leerstring
                    aTok = Labels(GetLabel(Rest))

                    Zeile = Zeile.Substring(0, Pos) & aTok.ZNr.ToString & Zeile.Substring(Pos + Rest.Length)
                    ' Example: LBL100 replaced by 100 is three characters shorter, so the colon
                    ' index moves three to the left.
                    If KeywordNextColon <> -1 Then KeywordNextColon = KeywordNextColon - Rest.Length + aTok.ZNr.ToString.Length
                End If
            End If

            Pos = GetNextJump(Zeile, Pos)
        Loop
        ReplaceLabels = Zeile
    End Function
#End Region

#Region " Show Source "
    ' Leerzeichen an Stellen entfernen, an denen sie keine syntaktische Bedeutung haben ...
    Private Function DeSpace(ByVal Zeile As String, Optional ByVal HasTokens As Boolean = False) As String
        Dim Pos As Integer = 0
        Dim lString As Boolean = False
        Dim lRem As Boolean = False
        Do While Pos < Zeile.Length
            If (Not lString) And (Not lRem) Then
                ' Nur wenn kein String und kein Kommentar weiter ...
                If Zeile.Substring(Pos, 1) = " " Then
                    Zeile = Zeile.Substring(0, Pos) + Zeile.Substring(Pos + 1)
                    ' Step back so the character that moved into Pos is examined too.
                    Pos = Pos - 1
                ElseIf Zeile.Substring(Pos, 1) = """" Then
                    lString = Not lString
                ElseIf Zeile.Substring(Pos, 1) = "'" Then
                    lRem = True
                ElseIf HasTokens Then
                    ' In tokenized text, byte 143 ends space removal just like an apostrophe.
                    If Zeile.Substring(Pos, 1) = Chr(143) Then lRem = True
                Else
                    ' Code scanning without tokens.
                    '   Checking for REM, inserting a colon in front of ELSE
                    If (Pos > 1) AndAlso (Zeile.Substring(Pos - 2, 3) = "REM") Then lRem = True
                    ' Since spaces are already gone, A=1 ELSE arrives here as A=1ELSE. After the
                    ' colon is inserted, the next step sees ELSE again with the colon in front, so
                    ' no second colon is added.
                    If (Pos > 4) AndAlso (Zeile.Substring(Pos - 3, 4) = "ELSE") AndAlso _
                       (Zeile.Substring(Pos - 4, 1) <> ":") Then ':ELSE with colon in front remains unchanged...
                        '=== A=1ELSE becomes A=1:ELSE
                        Zeile = Zeile.Substring(0, Pos - 3) & ":" & Zeile.Substring(Pos - 3)
                    End If
                End If
            Else
                ' Inside a string only a quote matters. Once a comment starts, lRem stays set to
                ' the end of the line.
                If Zeile.Substring(Pos, 1) = """" Then
                    lString = Not lString
                End If
            End If
            Pos = Pos + 1
        Loop
        DeSpace = Zeile
    End Function

    '=== GenerateParse =============================================================== 
    Public Function GenerateParse() As Boolean
        'parse reads out all tokens (codes between 128 and 255 and replaces them with their 
        'corresponding textual content. This is done to generate the sourcelines shown in the 
        'Edit-Box ...
        Dim Count As Integer
        Dim IntCode As String
        Dim Pos As Integer
        Dim lString As Boolean
        Dim TokenNr As Integer
        Dim aByte As Integer
        Dim aText As String
        Dim aCode As String
        Dim ZNr As Integer
        Dim bresult As Boolean = True

        Try
            For Count = 0 To MaxEditLine
                aCode = EditLines(Count).Code
                ' Nummer überlesen!
                ZNr = Asc(aCode.Substring(0, 1)) + 256 * Asc(aCode.Substring(1, 1))
                IntCode = ZNr.ToString & " "
                Pos = 2
                lString = False
                Do While Pos < aCode.Length
                    aByte = Asc(aCode.Substring(Pos, 1))
                    If aByte = 34 Then lString = Not lString
                    If Not lString Then
                        ' A non-zero table number means the next byte is the token within that
                        ' table. It is followed by Additional bytes, which are skipped.
                        TokenNr = GetSwitch(aByte, False)
                        If TokenNr <> 0 Then
                            Pos = Pos + 1
                            aByte = Asc(aCode.Substring(Pos, 1))
                            Pos = Pos + aToken(aByte, TokenNr).Additional
                        End If
                        aText = GetTokenName(aByte, TokenNr)
                    Else
                        aText = Chr(aByte)
                    End If
                    IntCode = IntCode & aText
                    Pos = Pos + 1
                Loop
                EditLines(Count).Line = IntCode
            Next

        Catch ex As Exception
            ' Any failure, such as a code string shorter than two bytes or ending right after a
            ' prefix byte, returns False. Lines converted before the failure keep their new text.
            bresult = False
        End Try

        Return bresult
    End Function

    '=== GenerateReplace ===========================================================
    Public Function GenerateReplace(ByVal sOrg As String, ByVal sNew As String) As Boolean
        ' Replaces the name sOrg by sNew in the tokenized code of all lines,
        ' outside of strings ...
        Dim Count As Integer
        Dim lString As Boolean
        Dim TokenNr As Integer
        Dim aByte As Integer
        Dim aCode As String
        Dim found As Boolean
        Dim sChars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ1234567890%$("
        Dim sSuffix As String = sOrg.Substring(sOrg.Length - 1, 1)
        Dim sTest As String
        Dim bDelta As Integer
        Dim nOrgLen As Integer
        Dim bresult As Boolean = True
        Dim act_Pos As Integer
        Dim found2 As Boolean

        ' Decides which following character rejects a match. A name ending in "(" needs no check.
        ' For A$ or A%, a following "(" rejects it, so the array A$( is not renamed with A$. Any
        ' other name is rejected before a letter, digit, "%", "$" or "(", so A does not match AB,
        ' A$ or A(.
        If sSuffix = "(" Then
            sSuffix = ""
        ElseIf sSuffix = "$" Then
            sSuffix = "("
        ElseIf sSuffix = "%" Then
            sSuffix = "("
        Else
            sSuffix = sChars
        End If

        found = True
        nOrgLen = sOrg.Length
        bDelta = nOrgLen - sNew.Length

        Try
            For Count = 0 To MaxEditLine
                aCode = EditLines(Count).Code
                found2 = False
                act_Pos = 0
                sTest = ""
                lString = False
                Do While act_Pos < aCode.Length
                    ' A "(" only ends a run: a name right after it starts a new one.
                    If sTest.EndsWith("(") Then sTest = ""
                    If sChars.IndexOf(aCode.Substring(act_Pos, 1)) < 0 Then
                        ' sTest holds the run of name characters since the last other character,
                        ' so XAB never equals AB.
                        sTest = ""
                    Else
                        sTest = sTest & aCode.Substring(act_Pos, 1)
                    End If
                    aByte = Asc(aCode.Substring(act_Pos, 1))
                    If aByte = 34 Then lString = Not lString
                    If Not lString Then
                        TokenNr = GetSwitch(aByte, False)
                        If TokenNr <> 0 Then
                            act_Pos = act_Pos + 1
                            aByte = Asc(aCode.Substring(act_Pos, 1))
                            act_Pos = act_Pos + aToken(aByte, TokenNr).Additional
                        End If
                        If sTest = sOrg Then
                            ' At the last character of the line nothing follows, so the match is
                            ' accepted.
                            If (sSuffix <> "" And act_Pos < aCode.Length - 1) Then
                                If sSuffix.IndexOf(aCode.Substring(act_Pos + 1, 1)) >= 0 _
                                Then found = False Else found = True
                            Else
                                found = True
                            End If
                            If found Then
                                aCode = aCode.Substring(0, act_Pos - nOrgLen + 1) + sNew + _
                                        aCode.Substring(act_Pos + 1)
                                ' Puts act_Pos on the last character of sNew. Example: AB to ABC
                                ' gives bDelta -1 and moves it one to the right.
                                act_Pos = act_Pos - bDelta
                                sTest = ""
                                found2 = True
                            End If
                        End If
                    End If
                    act_Pos = act_Pos + 1
                Loop
                ' Code is written back only for lines where a rename happened.
                If found2 Then EditLines(Count).Code = aCode
            Next
        Catch ex As Exception
            bresult = False
        End Try

        Return bresult
    End Function
#End Region

End Module

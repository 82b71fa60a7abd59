' Builds the keyword tables for a BASIC dialect and uses them to turn program text into tokens.
' LoadToken fills aToken, a 256-by-10 grid. Slot 0 holds single-byte tokens, and each further slot
' holds the tokens behind a prefix byte recorded in aTokenSwitch. SortTokens copies the full names
' into the sorted list shToken. TokenizeLine scans one line, matches keywords with CheckToken,
' CheckTokenPartial and that list, and emits token bytes or indented text. TokenizeProg checks
' line numbers in EditLines, tokenizes each line, chains link addresses and fills FileInfo.OrgFile
' from PrepareBinary. ClearTokens, LoadToken and SortTokens run in that order before tokenizing.
Imports System.IO

Partial Module modUtility

    ''' <summary>
    ''' Returns the longest entry of shToken that begins sBuff, compared in lower case, or "" when
    ''' none does. It relies on shToken being sorted ascending by SortTokens.
    ''' </summary>
    Public Function GetToken(ByVal sBuff As String) As String
        'Testet ob ein Token am Anfang des Strings steht
        Dim t As String = "", l As Integer, i As Integer

        sBuff = sBuff.ToLower
        For i = 0 To shToken.GetUpperBound(0)
            l = shToken(i).Length
            If sBuff.Length >= l Then
                ' A later match replaces an earlier one. Every prefix of a string sorts before the
                ' longer prefixes, so the match kept last is the longest, e.g. "pr" and then
                ' "print" for "printx".
                If sBuff.Substring(0, l) = shToken(i) Then t = shToken(i)
            End If
            ' Once an entry sorts above sBuff, no later entry can be a prefix of it, because a
            ' prefix never sorts above the string it starts.
            If sBuff < shToken(i) Then Exit For
        Next i
        GetToken = t
    End Function

    ''' <summary>
    ''' Finds which of the ten table slots belongs to prefix byte Switch and returns its index. With
    ''' Append set, an unknown prefix is written into the slot after the highest one in use. Slot 0
    ''' keeps the value 0, and LoadToken only asks for prefixes from 1 up, so a return of 0 without
    ''' Append means the prefix is not registered.
    ''' </summary>
    Private Function GetSwitch(ByVal Switch As Integer, ByVal Append As Boolean) As Integer
        ' Callers update the module field MaxSwitch themselves.
        Dim LastUsed As Integer = 0, i As Integer, Slot As Integer

        Slot = 0
        For i = 0 To 9
            If aTokenSwitch(i) = Switch Then
                Slot = i : Exit For
            End If
            ' LastUsed ends as the highest nonzero slot seen before a match or before the end of
            ' the scan.
            If aTokenSwitch(i) Then LastUsed = i
        Next i
        ' Example: with slots 1 and 2 holding prefixes, a new prefix is stored in slot 3 and 3 is
        ' returned.
        If Slot = 0 And Append Then
            Slot = LastUsed + 1 : aTokenSwitch(Slot) = Switch
        End If
        Return Slot
    End Function

    ''' <summary>
    ''' Returns the upper-case full name of the entry at byte Token in table slot Switch. When that
    ''' entry has no name, it returns the character whose code is Token.
    ''' </summary>
    Private Function GetTokenName(ByVal Token As Integer, ByVal Switch As Integer) As String
        Dim t As String = aToken(Token, Switch).TokenName.ToUpper
        If t = "" Then t = Chr(Token)
        Return t
    End Function

    ''' <summary>
    ''' Token is a number as CheckToken gives it: table slot * 256 + byte.
    ''' </summary>
    Public Function GetLineType(ByVal Token As Integer) As Integer
        ' The low byte picks the entry and the high part picks the slot, e.g. 2 * 256 + 16 = 528
        ' reads aToken(16, 2).
        Return aToken(Token Mod 256, Token >> 8).LineType
    End Function

    ''' <summary>
    ''' Returns the token number (slot * 256 + byte) whose full name equals the whole of sBuff in
    ''' lower case, or failing that, whose abbreviation does. A result of 0 means nothing matched.
    ''' Unlike GetToken, this needs an exact match, not a prefix.
    ''' </summary>
    Public Function CheckToken(ByVal sBuff As String) As Integer
        'Testet ob ein Token am Anfang des Strings steht
        Dim i As Integer, n As Integer, l As Integer, MaxTokenLen As Integer, TokenNr As Integer, TokenAbbNr As Integer

        sBuff = sBuff.ToLower
        MaxTokenLen = 0 : TokenNr = 0
        For n = 0 To MaxSwitch
            i = 0
            ' The TokenNr = 0 test stops the scan at the first full-name match and leaves the
            ' remaining slots unscanned.
            Do While i < 256 And TokenNr = 0
                l = aToken(i, n).TokenName.Length
                ' MaxTokenLen starts at 0, so an empty name never matches and an empty sBuff gives
                ' 0.
                If l > MaxTokenLen AndAlso sBuff = aToken(i, n).TokenName Then
                    TokenNr = i + (n * 256)
                    MaxTokenLen = l
                End If
                i += 1
            Loop
        Next n

        sBuff = sBuff.ToLower
        MaxTokenLen = 0 : TokenAbbNr = 0
        For n = 0 To MaxSwitch
            i = 0
            ' This pass keeps the TokenNr = 0 test, so abbreviations are searched only when no
            ' full name matched. A full name therefore wins over an equal abbreviation.
            Do While i < 256 And TokenNr = 0
                l = aToken(i, n).TokenAbbName.Length
                ' All abbreviations that equal sBuff have the same length, so l > MaxTokenLen
                ' keeps the first one found in slot-then-byte order.
                If l > MaxTokenLen AndAlso sBuff = aToken(i, n).TokenAbbName Then
                    TokenAbbNr = i + (n * 256)
                    MaxTokenLen = l
                End If
                i += 1
            Loop
        Next n
        If TokenAbbNr Then
            Return TokenAbbNr
        Else
            Return TokenNr
        End If
    End Function

    ''' <summary>
    ''' Reports whether sBuff, in lower case, is the start of any non-empty full name or
    ''' abbreviation in the loaded slots. TokenizeLine uses it to keep collecting letters while they
    ''' could still grow into a keyword.
    ''' </summary>
    Public Function CheckTokenPartial(ByVal sBuff As String) As Boolean
        'Testet ob ein Token am Anfang des Strings steht
        Dim lTokenFound As Boolean = False, lTokenAbbFound As Boolean = False
        Dim i As Integer, n As Integer, l As Integer

        sBuff = sBuff.ToLower
        For n = 0 To MaxSwitch
            i = 0
            Do While i < 256 And Not lTokenFound
                l = aToken(i, n).TokenName.Length
                If l > 0 Then
                    ' IndexOf returning 0 means sBuff sits at the start of the name. For an empty
                    ' sBuff this already holds at the first non-empty name.
                    If aToken(i, n).TokenName.IndexOf(sBuff) = 0 Then
                        lTokenFound = True
                    End If
                End If
                i += 1
            Loop
            ' Each pass stops at its first hit. The two passes are independent, and a prefix found
            ' by either one makes the result True.
            If lTokenFound Then Exit For
        Next n

        sBuff = sBuff.ToLower
        For n = 0 To MaxSwitch
            i = 0
            Do While i < 256 And Not lTokenAbbFound
                l = aToken(i, n).TokenAbbName.Length
                If l > 0 Then
                    If aToken(i, n).TokenAbbName.IndexOf(sBuff) = 0 Then
                        lTokenAbbFound = True
                    End If
                End If
                i += 1
            Loop
            If lTokenAbbFound Then Exit For
        Next n

        Return lTokenFound Or lTokenAbbFound
    End Function

    'Zeilennummer ermitteln
    Public Function GetLineNr(ByVal Zeile As String, Optional ByVal lShow As Boolean = True) As Integer
        ' Reads the run of decimal digits at the start of Zeile and returns it as an integer, e.g.
        ' "120PRINT" gives 120. An empty line, a line not starting with a digit, or a number too
        ' large for Integer raises an exception. That yields -1 and, when lShow is set, a message
        ' box.
        Dim i As Integer, lIsDigit As Boolean

        Try
            i = 0
            ' Substring(0, 1) throws on an empty string, which is how an empty Zeile reaches the
            ' Catch.
            lIsDigit = InStr("0123456789", Zeile.Substring(i, 1)) > 0
            Do While i < Zeile.Length And lIsDigit
                i += 1
                If i < Zeile.Length Then
                    lIsDigit = InStr("0123456789", Zeile.Substring(i, 1)) > 0
                Else
                    lIsDigit = False
                End If
            Loop
            ' With no leading digit, i stays 0 and CInt of the empty substring throws, giving -1.
            Return CInt(Zeile.Substring(0, i))
        Catch ex As Exception
            GetLineNr = -1
            If lShow Then
                MsgBox("Error extracting line number on line " & Zeile & vbCrLf & ex.Message, vbCritical)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the index of sToken, in lower case, within shToken, or -1 when it is absent.
    ''' </summary>
    Private Function GetshTokenNr(ByVal sToken As String) As Integer
        Dim n As Integer = 0

        sToken = sToken.ToLower
        Try
            ' Running past the last entry throws an index exception, which the Catch turns into
            ' -1.
            Do Until shToken(n) = sToken
                n += 1
            Loop
        Catch ex As Exception
            n = -1
        End Try
        Return n
    End Function

    'Tokenisiert die Restzeile
    Public Function TokenizeLine(ByVal sLine As String, ByVal DoPretty As Boolean, ByRef Indent As Integer) As String
        'Rückgabe = "" d.h. in Zeile steht ein Fehler

        Dim i As Integer, sChar As String, lastTokenName As String
        ' Turns one line, without its line number, into output. With DoPretty False, the output is
        ' token bytes with plain text between them. With DoPretty True, it is upper-case text with
        ' spacing and indentation, and Indent carries the current indent in columns on to the next
        ' line. Letters are gathered in sBuff until they form a keyword. Text in quotes, and text
        ' after the states lInREM or RemChar are set, is copied unchanged.
        Dim lastIndent As Integer, lInREM As Boolean, lInQuote As Boolean, lInToken As Boolean
        Dim RemChar As Boolean, lIfTrue As Boolean
        Dim TokenNr As Integer, sBuff As String = "", sResult As String, sTok As String
        Dim tokenIndent As Integer, Ofs As Integer, j As Integer, k As Integer, TokenFound As Boolean, k1 As String, RestLen As Integer

        Try
            If DoPretty Then
                ' Pretty output starts with the indentation carried in from the previous line.
                sResult = Space(Indent)
            Else
                sResult = ""
            End If
            sBuff = "" : lastTokenName = ""
            Ofs = 0 : lastIndent = 0
            lInQuote = False : lInREM = False : RemChar = False 'Marker
            lInToken = False : lIfTrue = False

            For i = 0 To sLine.Length - 1
                sChar = sLine.Substring(i, 1)
                ' Outside quotes and the copied tail, characters are upper-cased. A space is
                ' dropped (Trim turns it into "") unless KeepSpaces is set and DoPretty is off.
                If Not lInQuote And Not lInREM And Not RemChar Then
                    sChar = UCase(sChar)
                    If Not myConfig.KeepSpaces Or DoPretty Then sChar = Trim(sChar)
                End If
                If sChar <> "" Then
                    ' With HasSimpleRem, an apostrophe outside quotes switches on RemChar, and
                    ' nothing in this method switches it off. The apostrophe and the rest of the
                    ' line are therefore copied as they are.
                    If sChar = "'" And Not lInQuote And HasSimpleRem Then RemChar = True
                    If RemChar Then
                        sResult &= sChar
                    Else
                        ' Only letters and "?" may begin a keyword, but letters, "$", "(", "#" and
                        ' "@" may continue one already begun.
                        If lInToken And (InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ$(#@", sChar) <> 0) Then
                            sBuff &= sChar
                        Else
                            sResult &= sBuff
                            lInToken = False : sBuff = ""
                            ' Any other character first flushes the buffer as plain text. A letter
                            ' or "?" outside quotes starts a new keyword, with "?" replaced by
                            ' PRINT, and anything else becomes a one-character buffer.
                            If (InStr("ABCDEFGHIJKLMNOPQRSTUVWXYZ?", sChar) <> 0) And Not lInQuote Then
                                lInToken = True
                                If sChar = "?" Then sChar = "PRINT"
                                sBuff = sChar
                            Else
                                sBuff = sChar
                            End If
                            ' A colon outside quotes ends the lInREM state, so only the rest of
                            ' that statement is copied unchanged.
                            If Not lInQuote And sChar = ":" And lInREM Then lInREM = False
                            If sChar = """" Then lInQuote = Not lInQuote
                        End If
                        If sBuff <> "" Then
                            If Not lInQuote And Not lInREM And Not RemChar Then
                                TokenNr = CheckToken(sBuff)
                                ' The buffer is neither a complete name or abbreviation nor the
                                ' start of one, so its first character cannot begin a keyword.
                                If TokenNr = 0 AndAlso Not CheckTokenPartial(sBuff) Then
                                    If DoPretty Then
                                        ' In pretty output, a colon outside an IF line becomes a
                                        ' line break plus the current indentation, and the colon
                                        ' itself is not written.
                                        If sBuff.Substring(0, 1) = ":" And Not lIfTrue Then
                                            ' Ofs marks where the new statement's indentation
                                            ' starts, one character earlier (on the line feed)
                                            ' when Indent is 0. The NEXT-comma step below removes
                                            ' spaces there. Before any colon, Ofs is 0, the start
                                            ' of sResult.
                                            sResult &= vbCrLf : Ofs = sResult.Length - CInt(IIf(Indent = 0, 1, 0))
                                            sResult &= Space(Indent) : If sBuff.Length > 1 Then sBuff = sBuff.Substring(1) Else sBuff = ""
                                        Else
                                            ' A comma straight after NEXT, while Indent exceeds
                                            ' one indent step, applies NEXT's indent step once
                                            ' more. It also takes up to myConfig.Indent spaces out
                                            ' of the current statement's indentation at Ofs.
                                            If lastTokenName = "NEXT" AndAlso sBuff.Substring(0, 1) = "," AndAlso Indent > myConfig.Indent Then
                                                'Indent zurückstellen
                                                Indent += lastIndent * myConfig.Indent
                                                If Ofs >= 0 Then
                                                    For j = 1 To myConfig.Indent
                                                        If sResult.Substring(Ofs, 1) = " " Then
                                                            If Ofs > 0 Then
                                                                sResult = sResult.Substring(0, Ofs) & sResult.Substring(Ofs + 1)
                                                            Else
                                                                sResult = sResult.Substring(Ofs + 1)
                                                            End If
                                                        End If
                                                    Next j
                                                End If
                                            End If
                                            ' The first character is written as plain text and i
                                            ' is stepped back by the length of the rest, so the
                                            ' scan restarts on the character after it. Example:
                                            ' the buffer is "AB" at the index of "B" and no name
                                            ' starts with "ab". "A" is written, i moves back to
                                            ' "A", and the loop's Next resumes at "B".
                                            sResult &= sBuff.Substring(0, 1) : sBuff = sBuff.Substring(1)
                                            i = i - sBuff.Length
                                            TokenNr = 0 : sBuff = ""
                                        End If
                                    Else
                                        ' Same write-first-character-and-rewind step as the pretty
                                        ' path, without the layout handling.
                                        sResult &= sBuff.Substring(0, 1) : sBuff = sBuff.Substring(1)
                                        i = i - sBuff.Length
                                        TokenNr = 0 : sBuff = ""
                                    End If
                                End If

                                ' These two token numbers switch on the literal-copy states: 131
                                ' until the next colon outside quotes, 143 for the rest of the
                                ' line.
                                If TokenNr = 131 Then lInREM = True 'Marker
                                If TokenNr = 143 Then RemChar = True
                            Else
                                ' Inside quotes or a copied tail nothing is looked up, and the
                                ' buffer is flushed later as text.
                                TokenNr = 0
                            End If
                            If TokenNr Then
                                'Kurz kann immer auch lang enthalten
                                j = GetshTokenNr(aToken(TokenNr Mod 256, TokenNr >> 8).TokenName)
                                ' A match is withdrawn when a longer name that starts with it
                                ' follows in the source. Because shToken is sorted, the longer
                                ' names starting with shToken(j) form the block right after it,
                                ' and the loop walks that block. Example: "print" matched,
                                ' "print#" is in the list and "#" comes next in the source. Then
                                ' k1 is "#", it equals the next source character, TokenNr becomes
                                ' 0 and the buffer keeps growing.
                                k = j + 1 : TokenFound = k <= shToken.GetUpperBound(0)
                                Do While TokenFound
                                    If shToken(k).Length > shToken(j).Length AndAlso
                                       shToken(k).Substring(0, shToken(j).Length) = shToken(j) Then
                                        k1 = shToken(k).Substring(shToken(j).Length) : RestLen = k1.Length
                                        ' The bound check keeps Substring(i + 1, RestLen) inside
                                        ' sLine. When too few characters remain, the next longer
                                        ' name is tried.
                                        If i < sLine.Length - RestLen Then
                                            If sLine.Substring(i + 1, RestLen).ToLower = k1 Then
                                                TokenNr = 0 : TokenFound = False
                                            Else
                                                k = k + 1 : TokenFound = k <= shToken.GetUpperBound(0)
                                            End If
                                        Else
                                            k = k + 1 : TokenFound = k <= shToken.GetUpperBound(0)
                                        End If
                                    Else
                                        TokenFound = False
                                    End If
                                Loop
                            End If
                            If TokenNr Then
                                If DoPretty Then
                                    ' A NEXT directly after RESUME or DISPOSE changes no indent
                                    ' and is not remembered as the last token, so it does not
                                    ' trigger the NEXT-comma handling.
                                    tokenIndent = aToken(TokenNr Mod 256, TokenNr >> 8).Indent
                                    If (lastTokenName = "RESUME" Or lastTokenName = "DISPOSE") And sBuff = "NEXT" Then
                                        tokenIndent = 0
                                    Else
                                        lastTokenName = sBuff : lastIndent = tokenIndent
                                    End If
                                    ' A keyword with a negative indent lowers Indent only while
                                    ' Indent exceeds one indent step.
                                    If tokenIndent < 0 AndAlso Indent > myConfig.Indent Then
                                        Indent += (tokenIndent * myConfig.Indent)
                                        ' When the character before the last is a space, the last
                                        ' two characters of sResult are cut. This moves the
                                        ' closing keyword two columns left on its line.
                                        If sResult.Substring(sResult.Length - 2, 1) = " " Then
                                            sResult = sResult.Substring(0, sResult.Length - 2)
                                        End If
                                    End If
                                    sTok = "" : k1 = ""
                                    If Len(sBuff) > 1 Then
                                        ' Multi-character keywords get a trailing space unless
                                        ' they end in "(", end the line, or are followed in the
                                        ' source by "(". IF, AND and OR get one even before "(",
                                        ' and REM never does.
                                        If sBuff.Substring(sBuff.Length - 1, 1) <> "(" AndAlso i < sLine.Length - 1 Then
                                            If sLine.Substring(i + 1, 1) <> "(" Or sBuff = "IF" Or sBuff = "AND" Or sBuff = "OR" Then k1 = " " 'Leerzeichen hinzufügen
                                        End If
                                        If sBuff = "REM" Then k1 = ""
                                        If sBuff = "TO" Or sBuff = "THEN" Or sBuff = "ELSE" Or sBuff = "AND" Or sBuff = "OR" Or sBuff = "STEP" Then sTok = " " 'Leerzeichen vorher hinzufügen
                                        ' GOTO, GOSUB and RESTORE get a leading space only when
                                        ' the output is not empty and does not already end in a
                                        ' space or colon.
                                        If (sBuff = "GOTO" Or sBuff = "GOSUB" Or sBuff = "RESTORE") And sResult <> "" AndAlso
                                            Not (sResult.Substring(sResult.Length - 1, 1) = " ") AndAlso Not (sResult.Substring(sResult.Length - 1, 1) = ":") Then
                                            sTok = " " 'Leerzeichen vorher hinzufügen
                                        End If
                                    End If
                                    ' After IF, colons stay on the same line (see the colon branch
                                    ' above).
                                    If sBuff = "IF" Then lIfTrue = True
                                    sResult &= sTok & sBuff & k1
                                    ' A keyword with a positive indent raises Indent after it is
                                    ' written, so only what follows is indented further.
                                    If tokenIndent > 0 Then Indent += tokenIndent * myConfig.Indent
                                Else
                                    ' A number above 255 is written as the slot's prefix byte
                                    ' followed by the low byte, e.g. 2 * 256 + 16 gives
                                    ' Chr(aTokenSwitch(2)) & Chr(16). Smaller numbers are written
                                    ' as one character.
                                    If TokenNr > 255 Then
                                        sResult &= Chr(aTokenSwitch(TokenNr >> 8)) & Chr(TokenNr Mod 256)
                                    Else
                                        sResult &= Chr(TokenNr)
                                    End If
                                    ' The entry's Additional field gives how many Chr(255)
                                    ' characters follow the token.
                                    For j = 1 To aToken(TokenNr Mod 256, TokenNr >> 8).Additional
                                        sResult &= Chr(255)
                                    Next j
                                End If
                                ' lInToken stays set, so letters straight after a keyword begin a
                                ' new buffer through the extend branch.
                                sBuff = ""
                            End If
                        End If
                    End If 'RemChar
                End If
            Next i

            ' Letters still being collected at the end of the line are written as plain text.
            sResult &= sBuff
            Return sResult

        Catch ex As Exception
            ' The result is "" on any exception. In byte mode an empty sLine also yields "", so
            ' the two cases look alike.
            TokenizeLine = ""
            MsgBox("Error while tokenizing line " & sLine & vbCrLf & _
                   ex.Message, vbCritical)
        End Try

    End Function

    ''' <summary>
    ''' Runs two passes over EditLines. The first checks line numbers and stops at the first error.
    ''' The second runs only when all checks passed: it stores each line's number and tokenized
    ''' code, then sets link addresses. The result is the checks' outcome, or False on any
    ''' exception.
    ''' </summary>
    Public Function TokenizeProg() As Boolean
        'Tokenisieren der Programmzeilen

        Dim Ok As Boolean = True, Indent As Integer, n As Integer, LastLine As Integer = -1, i As Integer
        Dim ProgFile As String, Zeile As String, sNummer As String
        Dim j As Integer

        j = 0
        ' An unset start address falls back to myConfig.StartAdr, and the link chain below counts
        ' from it.
        If FileInfo.StartPos = 0 Then FileInfo.StartPos = myConfig.StartAdr

        Try
            'Auf korrekte Zeilennummern prüfen
            i = 0
            Do While i <= MaxEditLine And Ok
                Zeile = EditLines(i).Line : Zeile = Trim(Zeile)
                ' Blank lines and lines starting with an apostrophe are skipped in both passes. In
                ' the second pass they get ZeilenNr -1.
                If Left(Zeile, 1) = "'" Then
                    Zeile = ""
                End If
                If Len(Zeile) > 0 Then
                    n = GetLineNr(Zeile, True) 'Zeilennummer ermitteln
                    ' n < 0 also covers the -1 from GetLineNr, whose own message has already been
                    ' shown. Numbers must lie in 0..63999 and rise strictly. LastLine starts at
                    ' -1, so a first line numbered 0 is accepted.
                    If n < 0 Or n > 63999 Then
                        MsgBox("Error in line" & vbCrLf & Zeile & vbCrLf & "Invalid line number!", vbCritical)
                        Ok = False
                    Else
                        If n <= LastLine Then
                            MsgBox("Error in line " & vbCrLf & Zeile & vbCrLf & "Line number <= last line number!", vbCritical)
                            Ok = False
                        End If
                    End If
                    'Letzte Zeilennummer sichern
                    LastLine = n : j += 1
                End If
                i += 1
            Loop

            ' j counts the numbered lines, and a program with none fails.
            If j = 0 Then
                MsgBox("No valid ProgLines found!", vbCritical) : Ok = False
            End If

            'Programm als Kette in Zeilenarray übertragen
            If Ok Then
                j = 0
                For i = 0 To MaxEditLine
                    Zeile = EditLines(i).Line : Zeile = Trim(Zeile)
                    If Left(Zeile, 1) = "'" Then
                        Zeile = ""
                    End If
                    If Len(Zeile) > 0 Then
                        n = GetLineNr(Zeile, True)    'Zeilennummer ermitteln
                        sNummer = Trim(Str(n)) 'String der Zeilennummer
                        ' The number is cut off by the length of its decimal text. Example: "10
                        ' PRINT X" gives n = 10 and sNummer "10", and Mid$ from position 3 plus
                        ' Trim leaves "PRINT X".
                        Zeile = Trim(Mid$(Zeile, Len(sNummer) + 1))
                        EditLines(i).ZeilenNr = n
                        ' DoPretty is False here, so Indent is passed but not changed.
                        EditLines(i).Code = TokenizeLine(Zeile, False, Indent)
                        EditLines(i).Link = 0 : EditLines(i).ZeilenEnde = 0
                    Else : EditLines(i).ZeilenNr = -1 : EditLines(i).Code = ""
                        EditLines(i).Link = 0 : EditLines(i).ZeilenEnde = 0
                    End If
                Next i
                'Kettung neu berechnen
                j = FileInfo.StartPos
                ' Each numbered line adds 5 plus its code length to a running address that starts
                ' at FileInfo.StartPos, and its Link is the address after it. Example: StartPos
                ' 1000 and codes of length 7 and 3 give links 1012 and 1020. Skipped lines keep
                ' Link 0.
                For i = 0 To MaxEditLine
                    If EditLines(i).ZeilenNr > -1 Then
                        j += (5 + EditLines(i).Code.Length)
                        EditLines(i).Link = j
                    End If
                Next i
            End If

            ' PrepareBinary is called after the passes whatever Ok is, and its string is turned
            ' into one value per character.
            ProgFile = PrepareBinary()
            ' ReDim with the length as upper bound leaves one element past the last character.
            ReDim FileInfo.OrgFile(ProgFile.Length)
            For i = 0 To ProgFile.Length - 1
                ' Asc reads only the first character of the substring, so this stores the code of
                ' the character at i.
                FileInfo.OrgFile(i) = Asc(ProgFile.Substring(i))
            Next i

            Return Ok

        Catch ex As Exception
            MsgBox("Unexpected error: " & ex.Message, vbCritical)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Clears all 10 tables of 256 entries, so aToken must already be sized (255, 9). BasTokenName
    ''' is cleared so the next description line sets it again. The prefix slots and HasSimpleRem
    ''' are cleared here too, not in LoadToken, so that an #include keeps those of its includer.
    ''' </summary>
    Public Sub ClearTokens()
        Dim i As Integer, j As Integer

        HasSimpleRem = False
        For i = 0 To 9
            aTokenSwitch(i) = 0
        Next i
        MaxSwitch = 0
        For j = 0 To 9
            For i = 0 To 255
                aToken(i, j) = New TokenType
                ' Names are set to "" explicitly so that Length and the comparisons in CheckToken,
                ' CheckTokenPartial and SortTokens work on unused entries.
                aToken(i, j).TokenName = "" : aToken(i, j).TokenAbbName = ""
                aToken(i, j).Token = 0 : aToken(i, j).Indent = 0
                aToken(i, j).LineType = 0 : aToken(i, j).Additional = 0
                aToken(i, j).Syntax = ""
            Next i
        Next j
        BasTokenName = ""

    End Sub

    ''' <summary>
    ''' Reads a token description file into aToken and the prefix slots, following #include lines
    ''' recursively. A missing file is skipped without a message. Entries are only written here,
    ''' never cleared; ClearTokens does that.
    ''' </summary>
    Public Sub LoadToken(ByVal TokenFile As String)
        Dim tdStream As StreamReader, Zeile As String, T1 As String = "", Pos As Integer, Value As String

        Dim lToken As Integer, TokenAdditional As Integer, Slot As Integer, TokenIndent As Integer, TokenLineType As Integer
        Dim M1 As String, sTok As String, AbbToken As String, Syntax As String

        If File.Exists(TokenFile) Then
            tdStream = New StreamReader(TokenFile)
            Do While Not tdStream.EndOfStream
                T1 = tdStream.ReadLine
                M1 = T1.Trim
                ' Zeile is the lower-cased line used for keywords and values. M1 keeps the
                ' original case for the description text.
                Zeile = T1.Trim.ToLower 'Test auf alles klein !!!
                If Zeile.Length > 0 Then
                    ' Lines starting with ";" are comments.
                    If Zeile.Substring(0, 1) <> ";" Then
                        If Zeile.StartsWith("#include", StringComparison.Ordinal) Then
                            ' The included name comes from the lower-cased line and is resolved in
                            ' the directory of the current file. Prefix slots, MaxSwitch and
                            ' HasSimpleRem carry over between the files.
                            Value = Zeile.Substring(8).Trim
                            LoadToken(Path.GetDirectoryName(TokenFile) & PathSeparator & _
                                      Value)
                        ElseIf Zeile.StartsWith("description", StringComparison.Ordinal) Then
                            ' Only the first description line across all included files is kept.
                            ' The text after an optional "=" is used as given.
                            If BasTokenName = "" Then
                                Value = M1.Substring(11).Trim
                                Pos = Value.IndexOf("=")
                                If Pos >= 0 Then
                                    Value = Value.Substring(Pos + 1).Trim
                                End If
                                BasTokenName = Value
                            End If
                        ElseIf Zeile.StartsWith("hassimplerem", StringComparison.Ordinal) Then
                            ' The text after an optional "=" is read with Val, and any nonzero
                            ' value switches on HasSimpleRem.
                            Value = M1.Substring(12).Trim
                            Pos = Value.IndexOf("=")
                            If Pos >= 0 Then
                                Value = Value.Substring(Pos + 1).Trim
                            End If
                            HasSimpleRem = Val(Value) <> 0
                        Else
                            ' A token line has the form name, optional abbreviation, number, then
                            ' key=value attributes separated by commas. Example: "name, ab, 12,
                            ' indent=1" gives T1 "name", AbbToken "ab", Value "12" and the
                            ' attribute text "indent=1".
                            TokenAdditional = 0 : TokenIndent = 0 : TokenLineType = 0 : Syntax = "" : T1 = "" : AbbToken = ""
                            Pos = Zeile.IndexOf(",")   'Token
                            ' A line with no comma sets nothing, since T1 and AbbToken stay empty.
                            If Pos >= 0 Then
                                T1 = Zeile.Substring(0, Pos).Trim
                                Zeile = Zeile.Substring(Pos + 1).Trim
                                ' When the second field is a number, Pos still points at the comma
                                ' after it, so that same comma ends Value below.
                                Pos = Zeile.IndexOf(",")   'AbbToken
                                If Pos >= 0 Then
                                    AbbToken = Zeile.Substring(0, Pos).Trim
                                    ' The second field counts as the number when it starts with
                                    ' "$" or a digit. Anything else is the abbreviation.
                                    If AbbToken(0) Like "$" Or AbbToken(0) Like "[0-9]" Then
                                        AbbToken = ""
                                    Else
                                        Zeile = Zeile.Substring(Pos + 1).Trim
                                        Pos = Zeile.IndexOf(",")
                                    End If
                                End If
                                ' Without another comma, the rest of the line is the number and
                                ' there are no attributes.
                                If Pos >= 0 Then
                                    Value = Zeile.Substring(0, Pos).Trim 'Tokennumber (Hex oder Dez)
                                    Zeile = Zeile.Substring(Pos + 1).Trim
                                Else
                                    Value = Zeile : Zeile = ""
                                End If
                                ' A value BasVal cannot read shows a message, closes the file and
                                ' abandons it. An including file then continues with its next
                                ' line.
                                Try
                                    lToken = BasVal(Value)
                                Catch ex As Exception
                                    lToken = -1
                                    MsgBox("Error while reading TokenFile " & TokenFile & "!" & vbCrLf & _
                                            Value & " is no valid number!", vbCritical)
                                    tdStream.Close()
                                    Return
                                End Try
                                '<Attributes>
                                Do While Zeile.Length > 0
                                    ' Each pass takes one key=value pair off Zeile. Keys are
                                    ' matched in upper case, and unknown keys are ignored.
                                    sTok = "" : M1 = ""
                                    Pos = Zeile.IndexOf("=")
                                    If Pos >= 0 Then
                                        ' The key is not trimmed, so a space before "=" leaves it
                                        ' unmatched.
                                        M1 = Zeile.Substring(0, Pos).ToUpper
                                        Zeile = Zeile.Substring(Pos + 1).Trim
                                        If M1 = "SYNTAX" Then
                                            ' A SYNTAX value must be quoted and may contain
                                            ' commas. The search looks for the closing quote from
                                            ' index 2, then for the comma after it. An unquoted
                                            ' value takes the rest of the line.
                                            If Zeile.Substring(0, 1) = """" Then
                                                Pos = Zeile.IndexOf(""""c, 2) 'Nur bis naechstem " suchen!
                                                If Pos > 0 Then
                                                    Pos = Zeile.IndexOf(",", Pos)
                                                End If
                                            Else
                                                Pos = -1
                                            End If
                                        Else
                                            Pos = Zeile.IndexOf(",")
                                        End If
                                        If Pos >= 0 Then
                                            sTok = Zeile.Substring(0, Pos).Trim
                                            Zeile = Zeile.Substring(Pos + 1).Trim
                                        Else
                                            sTok = Zeile.Trim
                                            'Ab naechstem "
                                            If M1 = "SYNTAX" Then
                                                Pos = sTok.IndexOf(""""c, 2)
                                            Else
                                                Pos = 0
                                            End If
                                            ' A ";" in the last attribute starts a comment, which is
                                            ' cut.
                                            Pos = sTok.IndexOf(";", Pos)
                                            ' Pos > 0 leaves a ";" at the very start of the value
                                            ' in place.
                                            If Pos > 0 Then
                                                sTok = sTok.Substring(0, Pos).Trim
                                            End If
                                        End If
                                    Else
                                        ' Text without "=" ends the attribute list.
                                        Zeile = ""
                                    End If
                                    If sTok <> "" Then

                                        Select Case M1
                                            Case "INDENT" : TokenIndent = BasVal(sTok)
                                            Case "LINETYPE" : TokenLineType = BasVal(sTok) 'check type of line
                                            Case "ADDITIONAL" : TokenAdditional = BasVal(sTok)
                                            ' The surrounding quotes are dropped. The text is
                                            ' lower case because it comes from Zeile.
                                            Case "SYNTAX" : Syntax = sTok.Substring(1, sTok.Length - 2)
                                        End Select
                                    End If
                                Loop
                            End If
                            '</Attributes>
                            Slot = 0
                            ' An entry is stored only with a name, a readable non-negative number
                            ' and a non-negative Additional.
                            If T1.Length > 0 And lToken >= 0 And TokenAdditional >= 0 Then
                                ' Numbers above 255 are split into a prefix byte, which chooses a
                                ' slot through GetSwitch, and the byte within that slot, e.g. 300
                                ' gives prefix 1 and byte 44.
                                If lToken > 255 Then
                                    Slot = GetSwitch(lToken >> 8, True)
                                    If Slot > MaxSwitch Then MaxSwitch = Slot
                                    lToken = lToken Mod 256
                                End If
                                ' The name "pi" is stored as Chr(255) instead of its text, so name
                                ' lookups see that character.
                                If T1 = "pi" Then
                                    aToken(lToken, Slot).TokenName = Chr(255)
                                Else
                                    aToken(lToken, Slot).TokenName = T1
                                End If
                                aToken(lToken, Slot).Additional = TokenAdditional : aToken(lToken, Slot).LineType = TokenLineType
                                aToken(lToken, Slot).Indent = TokenIndent : aToken(lToken, Slot).Syntax = Syntax
                            End If
                            ' The abbreviation goes into the same entry and writes the attribute
                            ' values again.
                            If AbbToken.Length > 0 And lToken >= 0 And TokenAdditional >= 0 Then
                                ' lToken was already reduced above when a name was given, so Slot is
                                ' reused from that step.
                                If lToken > 255 Then
                                    Slot = GetSwitch(lToken >> 8, True)
                                    If Slot > MaxSwitch Then MaxSwitch = Slot
                                    lToken = lToken Mod 256
                                End If
                                If T1 = "pi" Then 'Fix Unicode PI
                                    aToken(lToken, Slot).TokenAbbName = Chr(255)
                                Else
                                    aToken(lToken, Slot).TokenAbbName = AbbToken
                                End If
                                aToken(lToken, Slot).Additional = TokenAdditional : aToken(lToken, Slot).LineType = TokenLineType
                                aToken(lToken, Slot).Indent = TokenIndent : aToken(lToken, Slot).Syntax = Syntax
                            End If
                        End If
                    End If
                End If
            Loop
            tdStream.Close()
        End If

    End Sub

    ''' <summary>
    ''' Builds shToken, the ascending list of all full names without abbreviations, which GetToken's
    ''' early exit and TokenizeLine's longer-name check rely on. It also builds JumpToken from the
    ''' entries whose LineType is nonzero.
    ''' </summary>
    Public Sub SortTokens()
        'Sorts tokens for faster search

        Dim i As Integer, j As Integer, MaxToken As Integer, MaxJump As Integer, n As Integer, T1 As String

        ' The first pass only counts, so that both arrays can be sized. With no names, shToken
        ' becomes an empty array.
        MaxToken = 0 : MaxJump = 0
        For j = 0 To 9
            For i = 0 To 255
                If aToken(i, j).TokenName <> "" Then
                    MaxToken += 1
                    If aToken(i, j).LineType Then MaxJump += 1
                End If
            Next i
        Next j

        ReDim shToken(MaxToken - 1)
        ' JumpToken gets one element more than the number of entries copied into it.
        ReDim JumpToken(MaxJump)
        n = 0 : MaxJump = 0
        For j = 0 To 9
            For i = 0 To 255
                If aToken(i, j).TokenName <> "" Then
                    shToken(n) = aToken(i, j).TokenName : n += 1
                    If aToken(i, j).LineType Then
                        JumpToken(MaxJump) = aToken(i, j) : MaxJump += 1
                    End If
                End If
            Next i
        Next j

        ' Exchange sort: each position i receives the smallest remaining name, compared with the
        ' string operators as set by Option Compare. With n names this takes about n²/2
        ' comparisons.
        For i = 0 To MaxToken - 2
            For n = i + 1 To MaxToken - 1
                If shToken(i) > shToken(n) Then
                    T1 = shToken(i) : shToken(i) = shToken(n) : shToken(n) = T1
                End If
            Next n
        Next i

    End Sub

End Module

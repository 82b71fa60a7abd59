' Builds character bitmaps from a chargen file and manages the editor's line store (EditLines,
' MaxEditLine, MaxDefLine) and its cursor and scroll state in EditInfo. It also converts text
' between clipboard form, with {name} tokens, and the editor's internal character codes. Pasted
' text goes into LineBuffer, where line breaks become vbNullChar and tokens are expanded before
' EditInsertBlock takes over. Copying runs the other way through EditConvertToPetCat, with each
' vbNullChar turned back into a line break. Other methods insert a binary file as DATA lines,
' compute per-line check values, and search, replace and jump. Each move sets EditInfo.X/Y
' relative to OffX/OffY and then calls EditNormalize to scroll.
Partial Module modUtility

    ''' <summary>
    ''' Renders 256 glyphs for each of six colour pairs, from two 2048-byte character sets, at two
    ''' sizes. imgChars is indexed (char code, set 0/1, size 0 = 16x16 doubled / 1 = 8x8, colour).
    ''' The file must hold at least 4096 bytes.
    ''' </summary>
    Public Sub MakeFonts()
        Dim Chars() As Byte
        Dim Bit As Integer

        ' When the file is missing, imgChars is left as it was.
        If Not IO.File.Exists(myConfig.Chargen) Then
            MsgBox("Problem!" & vbNewLine & "Missing " & NormalizeSeparator(myConfig.Chargen), vbCritical)
            myConfig.Chargen = ""
            Exit Sub
        End If

        Chars = My.Computer.FileSystem.ReadAllBytes(myConfig.Chargen)

        ' Col selects the same index in shBackColors and shForeColors, so each pair gives its own
        ' full set of glyph images.
        For Col As Integer = 0 To 5
            Dim myBrush As Brush
            Dim myBrush2 As Brush
            myBrush = New SolidBrush(myConfig.shBackColors(Col))
            myBrush2 = New SolidBrush(myConfig.shForeColors(Col))

            Dim myGraphics As Graphics
            Dim Row As Integer
            Dim Col2 As Integer
            Dim Byte1 As Integer
            Dim Line As Integer
            ' Col1 * 16 + Row is the char code 0..255. For example, Col1 2 and Row 1 give code 33.
            For Col1 As Integer = 0 To 15
                For Row = 0 To 15
                    ' 8x8
                    imgChars(Col1 * 16 + Row, 0, 0, Col) = New Bitmap(16, 16)
                    myGraphics = Graphics.FromImage(imgChars(Col1 * 16 + Row, 0, 0, Col))
                    myGraphics.FillRectangle(myBrush, 0, 0, 16, 16)
                    For Line = 0 To 7
                        ' Each glyph takes 8 bytes, one per pixel row. Char 33, row 0 is byte 33 *
                        ' 8 + 0 = 264.
                        Byte1 = Chars(((Col1 * 16) + Row) * 8 + Line)
                        ' The mask starts at 128, so the most significant bit is the leftmost
                        ' pixel. A row byte of 129 lights pixels 0 and 7.
                        Bit = 128
                        For Col2 = 0 To 7
                            If (Byte1 And Bit) = Bit Then
                                ' Each source pixel becomes a 2x2 block, so the 8x8 glyph fills
                                ' the 16x16 bitmap.
                                myGraphics.FillRectangle(myBrush2, Col2 * 2, Line * 2, 2, 2)
                            End If
                            Bit = (Bit >> 1)
                        Next Col2
                    Next Line
                    myGraphics.Dispose()
                    imgChars(Col1 * 16 + Row, 1, 0, Col) = New Bitmap(16, 16)
                    myGraphics = Graphics.FromImage(imgChars(Col1 * 16 + Row, 1, 0, Col))
                    myGraphics.FillRectangle(myBrush, 0, 0, 16, 16)
                    For Line = 0 To 7
                        ' The second set lies 2048 bytes further on. Char 33, row 0 is byte 2048 +
                        ' 264 = 2312.
                        Byte1 = Chars((2048 + ((Col1 * 16) + Row) * 8) + Line)
                        Bit = 128
                        For Col2 = 0 To 7
                            If (Byte1 And Bit) = Bit Then
                                myGraphics.FillRectangle(myBrush2, Col2 * 2, Line * 2, 2, 2)
                            End If
                            Bit = (Bit >> 1)
                        Next Col2
                    Next Line
                    myGraphics.Dispose()
                    ' Normal 8x8
                    imgChars(Col1 * 16 + Row, 0, 1, Col) = New Bitmap(8, 8)
                    myGraphics = Graphics.FromImage(imgChars(Col1 * 16 + Row, 0, 1, Col))
                    ' The fill is larger than the 8x8 bitmap and is clipped to it, so the whole
                    ' image still gets the background.
                    myGraphics.FillRectangle(myBrush, 0, 0, 16, 16)
                    For Line = 0 To 7
                        Byte1 = Chars(((Col1 * 16) + Row) * 8 + Line)
                        Bit = 128
                        For Col2 = 0 To 7
                            If (Byte1 And Bit) = Bit Then
                                myGraphics.FillRectangle(myBrush2, Col2, Line, 1, 1)
                            End If
                            Bit = (Bit >> 1)
                        Next Col2
                    Next Line
                    myGraphics.Dispose()
                    imgChars(Col1 * 16 + Row, 1, 1, Col) = New Bitmap(8, 8)
                    myGraphics = Graphics.FromImage(imgChars(Col1 * 16 + Row, 1, 1, Col))
                    myGraphics.FillRectangle(myBrush, 0, 0, 16, 16)
                    For Line = 0 To 7
                        Byte1 = Chars((2048 + ((Col1 * 16) + Row) * 8) + Line)
                        Bit = 128
                        For Col2 = 0 To 7
                            If (Byte1 And Bit) = Bit Then
                                myGraphics.FillRectangle(myBrush2, Col2, Line, 1, 1)
                            End If
                            Bit = (Bit >> 1)
                        Next Col2
                    Next Line
                    myGraphics.Dispose()
                Next Row
            Next Col1
            ' The brushes are released only after all 256 glyphs of this colour pair use them,
            ' both sets and both sizes.
            myBrush.Dispose()
            myBrush2.Dispose()
        Next Col

    End Sub

    ''' <summary>
    ''' Empties the editor: capacity goes back to MaxIncEdit + 1 slots, and MaxEditLine = -1 marks
    ''' no lines. With AddEmpty it adds one line holding a single space and forgets the file name
    ''' and start position.
    ''' </summary>
    Public Sub ClearSource(Optional ByVal AddEmpty As Boolean = True)
        MaxDefLine = MaxIncEdit
        MaxEditLine = -1
        ' ReDim drops all old lines. Slots stay empty until EditCheckLine gives them a clsLine.
        ReDim EditLines(MaxDefLine)
        EditInfo.Init(AddEmpty)
        If AddEmpty Then
            Call EditInsertLine(" ", -1)
            FileInfo.FName = ""
            FileInfo.StartPos = 0
        End If
    End Sub

    ''' <summary>
    ''' Looks up a character code in aPetCat entries 1..PetCatAnz and returns the first matching
    ''' name. With no match it returns the character itself, which is how callers detect "no token".
    ''' </summary>
    Private Function cpcCheckForToken(ByVal cNr As Integer) As String
        Dim p As Integer

        cpcCheckForToken = Chr(cNr)

        For p = 1 To PetCatAnz
            If cNr = aPetCat(p).Token Then
                cpcCheckForToken = aPetCat(p).Name
                ' Setting p to the upper bound makes Next leave the loop, so the first match wins.
                p = PetCatAnz
            End If
        Next
    End Function

    ''' <summary>
    ''' Looks up a name in aPetCat and returns its token as a single character. With no match it
    ''' returns Name unchanged, because the result is assigned before any lowercasing. Callers rely
    ''' on this to compare against their input.
    ''' </summary>
    Private Function cpcCheck(ByVal Name As String) As String
        Dim p As Integer

        cpcCheck = Name
        If Not PetCatCaseSensitive Then
            Name = Name.ToLower
        End If
        For p = 1 To PetCatAnz
            If Name = aPetCat(p).Name Then
                cpcCheck = Chr(aPetCat(p).Token)
                p = PetCatAnz
            End If
        Next
    End Function

    ''' <summary>
    ''' Expands one braced token, braces included, into its character repeated Count times. Three
    ''' repeat forms are parsed. "{3 down}" gives Count 3 from the digits after "{". "{3*down}" does
    ''' the same when PetCatMultiplierType is below 2. "{down*3}" reads the digits after "*". Each
    ''' form reduces to "{down}" before the lookup. An unknown name gives back the original text
    ''' once.
    ''' </summary>
    Public Function CheckPetCat(ByVal Name As String) As String
        Dim Count As Integer
        Dim Result As String
        Dim Zeile As String
        Dim x As Integer
        Dim Org As String

        Org = Name
        Result = cpcCheck(Name)
        If Result = Name Then
            x = Name.IndexOf("*")
            If x > 0 Then
                ' For type 0 or 1, Val reads the leading digits. For example, Val("3*down}") is 3,
                ' and the name becomes "{" + "down}".
                If PetCatMultiplierType < 2 Then
                    Count = CInt(Val(Name.Substring(1)))
                Else
                    Count = 0
                End If
                If Count = 0 Then
                    ' The postfix form: "{down*3}" gives Val("3}") = 3, and the name "{down" & "}"
                    ' = "{down}".
                    Count = CInt(Val(Name.Substring(x + 1)))
                    Name = Name.Substring(0, x).Trim & "}"
                Else
                    Name = Name.Substring(0, 1) + Name.Substring(x + 1).Trim
                End If
            Else
                ' With no "*", "{3 down}" gives Count 3. The digits are then cut using their
                ' printed length, leaving "{down}". A name without leading digits gives Val 0, and
                ' Count becomes 1.
                Count = CInt(Val(Name.Substring(1)))
                If Count = 0 Then
                    Count = 1
                Else
                    Name = Name.Substring(0, 1) + Name.Substring(1 + Count.ToString.Length).Trim
                End If
            End If
            ' A name starting "{$" is passed to BasVal, and the value is used directly as a
            ' character code instead of a table lookup.
            If Name.Substring(1, 1) = "$" Then
                Result = Chr(BasVal(Name))
            Else
                Result = cpcCheck(Name)
                If Result = Name Then
                    Count = 1
                    Result = Org
                End If
            End If
        Else
            Count = 1
        End If
        ' A Count of 0 from a parsed "0" prefix or suffix would yield an empty string.
        Zeile = ""
        For x = 1 To Count
            Zeile += Result
        Next x
        CheckPetCat = Zeile
    End Function

    ''' <summary>
    ''' Converts clipboard text to internal codes. Outside quotes, every character is uppercased.
    ''' Inside quotes, lowercase letters become uppercase and uppercase letters become Chr(193) to
    ''' Chr(218). {...} tokens anywhere are expanded by CheckPetCat.
    ''' </summary>
    Public Function EditReplacePetCat(ByVal Org As String) As String
        Dim cNr As String
        Dim x As Integer
        Dim InPetCat As Boolean
        Dim Result As String
        Dim Name As String
        Dim InString As Boolean

        Result = ""
        InPetCat = False
        Name = ""

        x = 0
        InString = False
        While x < Org.Length
            cNr = Org.Substring(x, 1)
            ' A string left open ends with its line.
            If cNr = vbLf Then InString = False
            If cNr = """" Then
                ' A quote directly after an opening brace belongs to a token and does not open or
                ' close a string.
                If Name <> "{" Then
                    InString = Not InString
                End If
            End If
            ' A new opening brace restarts the token, so text collected since an earlier unclosed
            ' brace is dropped.
            If cNr = "{" Then
                Name = cNr
                InPetCat = True
            ElseIf cNr = "}" And InPetCat Then
                Name = Name + cNr
                Result = Result + CheckPetCat(Name)
                InPetCat = False
                Name = ""
            ElseIf InPetCat Then
                Name = Name + cNr
            ElseIf Not InString Then
                Result = Result + cNr.ToUpper
            Else
                If cNr >= "a" And cNr <= "z" Then
                    Result = Result + cNr.ToUpper
                ElseIf cNr >= "A" And cNr <= "Z" Then
                    ' A maps to 193 + 0 = 193, and C maps to 193 + 2 = 195.
                    Result = Result + Chr(193 + (Asc(cNr) - Asc("A")))
                Else
                    Result = Result + cNr
                End If
            End If

            x += 1
        End While
        ' A token still open at the end is appended as raw text, including its brace, without
        ' expansion.
        Result += Name

        Return Result
    End Function

    ''' <summary>
    ''' Maps one internal code to display text. For example, 192..227 drop by 128, so 193 becomes
    ''' 65. 64..93 rise by 32, so 65 becomes 97. 95 becomes 63. All other codes pass through.
    ''' </summary>
    Public Function CBMtoASCII(ByVal cNr As String) As String
        Dim Nr As Integer

        Nr = Asc(cNr)
        If Nr >= 192 And Nr < 228 Then
            Nr = Nr - 128
        ElseIf Nr >= 64 And Nr < 94 Then
            Nr = Nr + 32
        ElseIf Nr = 95 Then
            Nr = 63
        End If

        CBMtoASCII = Chr(Nr)
    End Function

    ''' <summary>
    ''' Shifts codes per character: 65..94 gain 32, 95 becomes 63, and codes above 222 lose 32. For
    ''' example, 65 becomes 97 and 223 becomes 191.
    ''' </summary>
    Public Function CBMtoVICE(ByVal Org As String) As String
        Dim x As Integer
        Dim Result As String = ""
        Dim cNr As Integer

        For x = 0 To Org.Length - 1
            cNr = Asc(Org.Substring(x, 1))
            If cNr > 64 And cNr < 95 Then
                cNr = cNr + 32
            ElseIf cNr = 95 Then
                cNr = 63
            ElseIf cNr > 222 Then
                cNr = cNr - 32
            End If
            Result += Chr(cNr)
        Next x

        Return Result
    End Function

    ''' <summary>
    ''' Reverses the letter and 95/63 mappings of CBMtoVICE: 97..126 lose 32 and 63 becomes 95.
    ''' Codes that CBMtoVICE moved down from above 222 are not shifted back.
    ''' </summary>
    Public Function VICEtoCBM(ByVal Org As String) As String
        Dim Result As String = ""
        Dim x As Integer
        Dim cNr As Integer

        For x = 0 To Org.Length - 1
            cNr = Asc(Org.Substring(x, 1))
            If cNr > 96 And cNr < 127 Then
                cNr = cNr - 32
            ElseIf cNr = 63 Then
                cNr = 95
            End If
            Result += Chr(cNr)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Turns the internal buffer back into text. vbNullChar separators become line breaks, and
    ''' characters outside quotes go through CBMtoASCII. Inside quotes, characters that have an
    ''' aPetCat name are written as tokens, and runs of the same character are compressed into the
    ''' repeat forms that CheckPetCat parses.
    ''' </summary>
    Public Function EditConvertToPetCat(ByVal Buffer As String) As String
        Dim cNr As String
        Dim x As Integer
        Dim InString As Boolean
        Dim Result As String
        Dim Last As String
        Dim y As Integer
        Dim getData As Boolean
        Dim Name As String

        Result = ""
        InString = False
        x = 0
        Last = ""
        While x < Buffer.Length
            cNr = Buffer.Substring(x, 1)
            ' A line break also closes any open string, so a quote left unclosed does not carry
            ' into the next line.
            If cNr = vbNullChar Then
                InString = False
                Result += vbNewLine
            ElseIf cNr = """" And Not Last = "{" Then
                InString = Not InString
                Result += cNr
            ElseIf InString Then
                ' Count collects the run of identical characters starting at x. Its length is the
                ' repeat number.
                Dim Count As String
                Count = ""
                y = x
                getData = True
                While y < Buffer.Length And getData
                    If Buffer.Substring(y, 1) = cNr Then
                        Count += cNr
                        y += 1
                    Else
                        getData = False
                    End If
                End While
                Name = cpcCheckForToken(Asc(cNr))
                If Name <> cNr Then
                    ' The character's token is just its own lowercase letter. Runs of one or two
                    ' are written plainly, one character per pass, and only runs of three or more
                    ' are compressed.
                    If Name = "{" & cNr.ToLower & "}" Then
                        If Count.Length < 3 Then
                            Result += cNr.ToLower
                        Else
                            ' Type 1 writes "{3*down}", type 2 writes "{down*3}", and any other
                            ' type writes "{3 down}".
                            Select Case PetCatMultiplierType
                                Case 1
                                    Result += Name.Substring(0, 1) + Count.Length.ToString + "*" + Name.Substring(1)
                                Case 2
                                    Result += Name.Substring(0, Name.Length - 1) + "*" + Count.Length.ToString + Name.Substring(Name.Length - 1, 1)
                                Case Else
                                    Result += Name.Substring(0, 1) + Count.Length.ToString + " " + Name.Substring(1)
                            End Select
                            ' This skips the rest of the run, since x += 1 below lands on the
                            ' first different character.
                            x = y - 1
                        End If
                    ElseIf Count.Length > 1 Then
                        Select Case PetCatMultiplierType
                            Case 1
                                Result += Name.Substring(0, 1) + Count.Length.ToString + "*" + Name.Substring(1)
                            Case 2
                                Result += Name.Substring(0, Name.Length - 1) + "*" + Count.Length.ToString + Name.Substring(Name.Length - 1, 1)
                            Case Else
                                If Name.Length > 0 Then
                                    Result += Name.Substring(0, 1) + Count.Length.ToString + " " + Name.Substring(1)
                                Else
                                    Result += Count
                                End If
                        End Select
                        x = y - 1
                    Else
                        Result += Name
                    End If
                Else
                    Result += CBMtoASCII(cNr)
                End If
            Else
                Result += CBMtoASCII(cNr)
            End If
            Last = cNr
            x += 1
        End While
        Return Result
    End Function

    ''' <summary>
    ''' Only non-empty text is placed on the clipboard, so an empty block leaves the clipboard as it
    ''' was.
    ''' </summary>
    Public Sub EditBlockToClipboard()
        Dim Zeile As String

        Zeile = EditConvertToPetCat(LineBuffer)
        If Zeile <> "" Then
            Clipboard.SetText(Zeile)
        End If
    End Sub

    ''' <summary>
    ''' Pastes clipboard text at the cursor. lUpper uppercases the text, lPetCat expands tokens, and
    ''' EditInsertBlock does the insert.
    ''' </summary>
    Public Sub EditInsertClipBoard(ByVal lPetCat As Boolean, ByVal lUpper As Boolean)
        Dim MBTest As MsgBoxResult

        If Clipboard.ContainsText Then
            LineBuffer = Clipboard.GetText
            If lUpper Then
                ' When uppercasing, token expansion is dropped if either brace is missing. Without
                ' lUpper, lPetCat stays as passed.
                lPetCat = lPetCat And (LineBuffer.IndexOf("{") >= 0 And LineBuffer.IndexOf("}") >= 0)
                If lPetCat Then
                    MBTest = MsgBox("Clipboard contains {...} indicating PetCat tokens." & vbNewLine & _
                                    "Changing all input to upper case may destroy info!" & vbNewLine & _
                                    "Proceed with conversion to upper case?", MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel)
                    ' Yes uppercases the text. No keeps its case but continues. Cancel aborts the
                    ' paste.
                    If MBTest = MsgBoxResult.Yes Then
                        LineBuffer = LineBuffer.ToUpper
                    ElseIf MBTest = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                Else
                    LineBuffer = LineBuffer.ToUpper
                End If
            End If

            ' Text with bare LF breaks and no CRLF is normalised first, so every break becomes a
            ' separator below.
            If LineBuffer.IndexOf(ControlChars.Lf) >= 0 AndAlso LineBuffer.IndexOf(vbNewLine) < 0 Then
                LineBuffer = LineBuffer.Replace(vbLf, vbNewLine)
            End If
            ' vbNullChar is the internal line separator, the same one EditConvertToPetCat turns
            ' back into line breaks.
            LineBuffer = LineBuffer.Replace(vbNewLine, vbNullChar)
            ' BlockLines is 1 when the text contains at least one separator, and 0 when it is a
            ' single line.
            If LineBuffer.IndexOf(ControlChars.NullChar) >= 0 Then
                EditInfo.BlockLines = 1
            Else
                EditInfo.BlockLines = 0
            End If
            If lPetCat Then
                ' Token expansion runs after the separator conversion, so EditReplacePetCat sees
                ' vbNullChar, not line breaks.
                LineBuffer = EditReplacePetCat(LineBuffer)
            End If
            EditInsertBlock()
        End If
    End Sub

    ''' <summary>
    ''' Appends a file's bytes as numbered DATA lines after the highest existing line number. It can
    ''' first add a loop line that reads the data back into memory from the chosen start address.
    ''' </summary>
    Public Sub EditInsertBinary(ByVal FName As String)
        Dim Content() As Byte
        Dim i As Integer
        Dim LineNo As Integer
        Dim BinLine As String
        Dim FlagLo As Boolean
        Dim Anzahl As Integer
        Dim x As Integer
        Dim Start As Integer
        Dim AddLoop As Boolean

        Content = IO.File.ReadAllBytes(FName)

        If Content.Length > 2 Then
            ' The first two bytes are read low byte first as the suggested address. For example,
            ' bytes 1 and 8 give 1 + 2048 = 2049.
            Start = Content(0) + 256 * Content(1)
        Else
            Start = 0
        End If
        dlgGetAddress.txtAddress1.Text = Start.ToString
        dlgGetAddress.txtAddress2.Text = "0"
        If dlgGetAddress.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' optStart1 skips the two address bytes, so they are not emitted as data.
            If dlgGetAddress.optStart1.Checked Then
                i = 2
            Else
                i = 0
            End If
            Start = dlgGetAddress.StartAddress
            AddLoop = dlgGetAddress.chkAddLoop.Checked
            If dlgGetAddress.optData1.Checked Then
                Anzahl = 8
            ElseIf dlgGetAddress.optData2.Checked Then
                Anzahl = 16
            Else
                ' Anzahl -1 packs each line up to the length limit. Otherwise it puts exactly 8 or
                ' 16 values per line, and the last line may hold fewer.
                Anzahl = -1
            End If
            LineNo = EditGetMaxLineNo(False)
            If LineNo = -1 Then
                LineNo = 10
            Else
                LineNo += 10
            End If
            If AddLoop Then
                ' The TO bound covers exactly the emitted bytes. A 10-byte file with the header
                ' skipped and start 2049 gives FOR I=2049 TO 2056.
                Call EditInsertLine(LineNo.ToString & " FORI=" & Start.ToString & "TO" & (Start + Content.Length - i - 1).ToString & ":READA:POKEI,A:NEXT", -1)
                LineNo += 1
            End If
            While (i < Content.Length)
                BinLine = LineNo.ToString & " DATA"
                FlagLo = False
                If Anzahl = -1 Then
                    ' The 4 leaves room for a comma plus up to three digits, since a byte is at
                    ' most 255.
                    While (i < Content.Length) And (BinLine.Length + 4 < myConfig.MaxLength)
                        If FlagLo Then BinLine = BinLine & ","
                        BinLine = BinLine & Content(i).ToString
                        FlagLo = True
                        i += 1
                    End While
                Else
                    For x = 1 To Anzahl
                        If i < Content.Length Then
                            If FlagLo Then BinLine = BinLine & ","
                            BinLine = BinLine & Content(i).ToString
                            FlagLo = True
                            i += 1
                        End If
                    Next x
                End If
                Call EditInsertLine(BinLine, -1)
                LineNo += 1
            End While
            EditInfo.ShowAll = True
        End If
    End Sub

    ''' <summary>
    ''' Returns the smallest line number present. 65536 is above any valid number, so it means none
    ''' was found. Lines with a negative GetLineNr result are skipped. With lRange, an empty result
    ''' becomes 0.
    ''' </summary>
    Public Function EditGetMinLineNo(ByVal lRange As Boolean) As Integer
        Dim x As Integer
        Dim No As Integer
        Dim MinNo As Integer
        MinNo = 65536
        For x = 0 To MaxEditLine
            No = GetLineNr(EditLines(x).Line, False)
            If No >= 0 Then
                If No < MinNo Then
                    MinNo = No
                End If
            End If
        Next x
        If lRange And MinNo = 65536 Then
            MinNo = 0
        End If
        EditGetMinLineNo = MinNo
    End Function

    ''' <summary>
    ''' Returns the largest line number, or -1 when none is found. With lRange, the -1 becomes 63999
    ''' so that callers get a usable upper bound.
    ''' </summary>
    Public Function EditGetMaxLineNo(ByVal lRange As Boolean) As Integer
        Dim x As Integer
        Dim No As Integer
        Dim MaxNo As Integer
        MaxNo = -1
        For x = 0 To MaxEditLine
            No = GetLineNr(EditLines(x).Line, False)
            If No > MaxNo Then
                MaxNo = No
            End If
        Next x
        If lRange And MaxNo = -1 Then
            MaxNo = 63999
        End If
        EditGetMaxLineNo = MaxNo
    End Function

    ''' <summary>
    ''' Computes a check value for one line. Method 1 is the sum of the non-space character codes
    ''' mod 256, padded to three characters. For example, "10 A" gives 49 + 48 + 65 = 162. Method 2
    ''' returns two characters, or "" when the line has no number. Any other method shows a message
    ''' and returns "xx".
    ''' </summary>
    Public Function EditCalcProof(ByVal Zeile As String, ByVal Proof As Integer) As String
        Dim Buffer As String
        Dim cNr As Integer
        Dim x As Integer
        Dim y As Integer
        Dim Flag As Boolean
        Dim Lev As Integer

        Buffer = ""
        Select Case Proof
            Case 1
                y = 0
                For x = 0 To Zeile.Length - 1
                    cNr = Asc(Zeile.Substring(x, 1))
                    If cNr <> 32 Then
                        y = (y + cNr) Mod 256
                    End If
                Next x
                Buffer = y.ToString.PadLeft(3)
            Case 2
                y = 0
                Flag = False
                x = GetLineNr(Zeile, False)
                Lev = x.ToString.Length
                ' Lev is reset, so the scan starts at the first character, including the line
                ' number digits.
                Lev = 0
                If x >= 0 Then
                    y = x
                    For x = Lev To Zeile.Length - 1
                        cNr = Asc(Zeile.Substring(x, 1))
                        ' Quote characters are counted themselves and toggle Flag, so spaces
                        ' inside strings also count.
                        If cNr = 34 Then
                            Flag = Not Flag
                        End If
                        If cNr <> 32 Or Flag Then
                            ' Each counted character is weighted by its 1-based position among the
                            ' counted characters, starting from the line number itself.
                            Lev += 1
                            y = (y + (cNr * Lev)) Mod 65536
                        End If
                    Next x
                    ' The 16-bit sum is folded: high byte XOR low byte, split into nibbles, each
                    ' plus 1, low nibble first. For example, 4660 gives 18 XOR 52 = 38, then
                    ' Chr(7) & Chr(3).
                    x = y >> 8
                    y = y Mod 256
                    y = y Xor x
                    x = (y >> 4) + 1
                    y = (y Mod 16) + 1
                    Buffer = Chr(y) & Chr(x)
                End If

            Case Else
                MsgBox("Proof function #" + Proof.ToString + " not implemented yet...")
                Buffer = "xx"
        End Select

        Return Buffer
    End Function

    ''' <summary>
    ''' Opens the shared search form in find-only mode. EditReplaceStart opens the same form with
    ''' replace enabled.
    ''' </summary>
    Public Sub EditSearchStart()
        frmSearch.SearchOnly = True
        frmSearch.Show()
    End Sub

    Public Sub EditReplaceStart()
        frmSearch.SearchOnly = False
        frmSearch.Show()
    End Sub

    ''' <summary>
    ''' Finds the next occurrence of What, or of the last search text when What is empty. The search
    ''' runs forward from the cursor or the last match to the end of the text, without wrapping, and
    ''' the match is selected as a one-line block.
    ''' </summary>
    Public Sub EditSearch(ByVal What As String, ByVal lNext As Boolean)
        Dim Found As Boolean
        Dim BackToTop As Boolean
        Dim j As Integer
        Dim StartPos As Integer
        Dim StartLine As Integer
        Dim Count As Integer

        Found = False
        BackToTop = False
        If What <> "" Then
            EditLastSearch = What
        End If
        ' Search again before any search has nothing to look for.
        If EditLastSearch = "" Then Exit Sub
        ' A new search starts at the cursor's absolute position. Search-next continues from the
        ' last match.
        If Not lNext Then
            EditSearchLastX = EditInfo.X + EditInfo.OffX
            EditSearchLastY = EditInfo.Y + EditInfo.OffY
        End If
        ' The search begins one column past the stored position, so repeating it does not find the
        ' same match again.
        EditSearchLastX += 1
        StartPos = EditSearchLastX
        StartLine = EditSearchLastY
        Count = EditLastSearch.Length
        While Not Found And Not BackToTop
            ' A line whose remainder is shorter than the search text is skipped without calling
            ' IndexOf.
            If StartPos + Count > EditLines(StartLine).Line.Length Then
                StartLine += 1
                StartPos = 0
            Else
                j = EditLines(StartLine).Line.IndexOf(EditLastSearch, StartPos)
                If j = -1 Then
                    StartLine += 1
                    StartPos = 0
                Else
                    EditSearchLastX = j
                    EditSearchLastY = StartLine
                    Found = True
                End If
            End If
            ' Reaching past the last line ends the loop, and that counts as not found.
            If StartLine > MaxEditLine Then
                BackToTop = True
            End If
        End While
        If Found Then
            'Display
            EditInfo.X = EditSearchLastX - EditInfo.OffX
            EditInfo.Y = EditSearchLastY - EditInfo.OffY
            EditNormalize()
            ' This scrolls further right so the whole match is visible. For example, MaxX 40, X 38
            ' and length 5 give an overflow of 3, so OffX gains 3 and X becomes 35.
            If EditInfo.X + Count > EditInfo.MaxX Then
                EditInfo.OffX += (EditInfo.X + Count - EditInfo.MaxX)
                EditInfo.X -= (EditInfo.X + Count - EditInfo.MaxX)
            End If
            EditInfo.HasBlock = True
            EditInfo.BlockStartY = EditSearchLastY
            EditInfo.BlockEndY = EditSearchLastY
            EditInfo.BlockStartX = EditSearchLastX
            EditInfo.BlockEndX = EditSearchLastX + Count - 1
            EditInfo.ShowAll = True
        Else
            If lNext Then
                MsgBox("No more matches found!", vbInformation)
            Else
                MsgBox("No match found!", vbInformation)
            End If
            EditInfo.ShowAll = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces every occurrence in all lines with no confirmation, using the case-sensitive
    ''' comparison of String.Replace. What must not be empty, or Replace throws.
    ''' </summary>
    Public Sub EditReplace(ByVal What As String, ByVal Repl As String)
        Dim i As Integer

        For i = 0 To MaxEditLine
            EditLines(i).Line = EditLines(i).Line.Replace(What, Repl)
        Next
        EditInfo.ShowAll = True
    End Sub

    ''' <summary>
    ''' Keeps the screen-relative cursor inside 0..MaxX-1 and 0..MaxY-1 by moving any overflow into
    ''' the scroll offsets, and asks for a full redraw whenever it scrolls. For example, X 45 with
    ''' MaxX 40 gives OffX + 6 and X 39.
    ''' </summary>
    Public Sub EditNormalize()
        If EditInfo.X < 0 Then
            EditInfo.OffX += EditInfo.X
            EditInfo.X = 0
            EditInfo.ShowAll = True
        End If
        If EditInfo.X >= EditInfo.MaxX Then
            EditInfo.OffX += EditInfo.X - EditInfo.MaxX + 1
            EditInfo.X = EditInfo.MaxX - 1
            EditInfo.ShowAll = True
        End If
        If EditInfo.Y < 0 Then
            EditInfo.OffY += EditInfo.Y
            EditInfo.Y = 0
            EditInfo.ShowAll = True
        End If
        If EditInfo.Y >= EditInfo.MaxY Then
            EditInfo.OffY += EditInfo.Y - EditInfo.MaxY + 1
            EditInfo.Y = EditInfo.MaxY - 1
            EditInfo.ShowAll = True
        End If
    End Sub

    ''' <summary>
    ''' Moves the cursor to the first line whose GetLineNr result equals LineNo, scanning from the
    ''' top. The target row is set relative to OffY, and EditNormalize scrolls it into view.
    ''' </summary>
    Public Sub EditJumpTo(ByVal LineNo As Integer)
        Dim i As Integer
        Dim Found As Boolean
        Dim BackToTop As Boolean

        i = 0
        Found = False
        BackToTop = False
        While Not Found And Not BackToTop
            If GetLineNr(EditLines(i).Line, True) = LineNo Then
                Found = True
            Else
                i += 1
                If i > MaxEditLine Then
                    BackToTop = True
                End If
            End If
        End While
        If Found Then
            EditInfo.Y = i - EditInfo.OffY
            EditNormalize()
            ' The cursor goes to column 0, and the view scrolls fully left if it was scrolled.
            EditInfo.X = 0
            If EditInfo.OffX > 0 Then
                EditInfo.OffX = 0
                EditInfo.ShowAll = True
            End If
        Else
            MsgBox("Line no " & LineNo.ToString & " not found!", MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Moves to the first line that starts with Label. An empty Label matches the first line at
    ''' once.
    ''' </summary>
    Public Sub EditJumpToLabel(ByVal Label As String)
        Dim i As Integer
        Dim NewLine As String
        Dim Found As Boolean
        Dim BackToTop As Boolean

        i = 0
        Found = False
        BackToTop = False
        While Not Found And Not BackToTop
            NewLine = EditLines(i).Line
            If NewLine.Length >= Label.Length Then
                If NewLine.Substring(0, Label.Length) = Label Then
                    Found = True
                End If
            End If
            If Not Found Then
                i += 1
                If i > MaxEditLine Then
                    BackToTop = True
                End If
            End If
        End While
        If Found Then
            EditInfo.Y = i - EditInfo.OffY
            EditNormalize()
            EditInfo.X = 0
            If EditInfo.OffX > 0 Then
                EditInfo.OffX = 0
                EditInfo.ShowAll = True
            End If
        Else
            MsgBox("Label " & Label & " not found!", MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected columns, inclusive at both ends, but only when the block lies on one
    ''' line. Multi-line blocks are left untouched.
    ''' </summary>
    Public Sub EditDelBlock()
        Dim Sign As Integer
        Dim Start As Integer
        Dim Ende As Integer
        Dim NewLine As String
        Dim TrimLine As String
        Dim y As Integer

        Sign = EditGetSign()
        If EditInfo.BlockStartY = EditInfo.BlockEndY Then
            y = EditInfo.BlockStartY
            ' A negative EditGetSign result takes the block ends in reverse order.
            If Sign >= 0 Then
                Start = EditInfo.BlockStartX
                Ende = EditInfo.BlockEndX
            Else
                Start = EditInfo.BlockEndX
                Ende = EditInfo.BlockStartX
            End If
            ' A block from column 0 leaves an empty prefix. For example, with "HELLO", Start 1 and
            ' Ende 2 give "HLO".
            If Start >= 0 Then
                TrimLine = EditLines(y).Line.Substring(0, Start)
                If Ende >= EditLines(y).Line.Length Then
                    NewLine = ""
                Else
                    NewLine = EditLines(y).Line.Substring(Ende + 1)
                End If
                EditLines(y).Line = TrimLine & NewLine
                EditInfo.X = Start
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shifts later lines up by one slot. Capacity is unchanged, and the old last slot keeps a
    ''' reference to the same clsLine as the new last line until EditCheckLine replaces it.
    ''' </summary>
    Public Sub EditDelLine(ByVal atPos As Integer)
        Dim x As Integer

        For x = atPos To MaxEditLine - 1
            EditLines(x) = EditLines(x + 1)
        Next x
        MaxEditLine -= 1
    End Sub

    ''' <summary>
    ''' Extends the line count so that ActLine exists. Capacity grows in whole steps of MaxIncEdit.
    ''' For example, MaxDefLine 100 with step 100 and ActLine 250 gives 300.
    ''' </summary>
    Public Sub EditCheckLine(ByVal ActLine As Integer)
        If ActLine > MaxEditLine Then
            MaxEditLine = ActLine
            If MaxEditLine > MaxDefLine Then
                While MaxDefLine < MaxEditLine
                    MaxDefLine += MaxIncEdit
                End While
                ReDim Preserve EditLines(MaxDefLine)
            End If
            ' Only slot ActLine receives a fresh clsLine. Slots skipped between the old end and
            ' ActLine keep whatever they held.
            EditLines(MaxEditLine) = New clsLine
        End If
    End Sub

End Module

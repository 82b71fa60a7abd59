' Handles block and cursor editing for a line-based text buffer: copying or cutting a selection
' into LineBuffer, pasting it back, inserting lines, moving the cursor with scrolling, jumping by
' words, testing block membership, stripping spaces, and filling a conversion table. All routines
' share EditInfo, where X/Y are cursor positions inside the visible window, OffX/OffY are the
' scroll offsets (absolute position = offset + cursor), and ShowLine/ShowAll tell the display what
' to redraw. EditLines holds the text from index 0 to MaxEditLine. EditCutOrCopyBlock fills
' LineBuffer and sets BlockLines; EditInsertBlock later reads both to decide between whole-line
' and in-line pasting, so the two must stay consistent.
Partial Module modUtility

    ''' <summary>
    ''' Copies the selection, or the current line if none is set, into LineBuffer; with CutFlag the
    ''' text is also removed. BlockLines records the buffer's shape for EditInsertBlock: a positive
    ''' count means whole lines, 0 means a fragment of one line.
    ''' </summary>
    Public Sub EditCutOrCopyBlock(ByVal CutFlag As Boolean)
        Dim i As Integer
        Dim MinY, MaxY, MinX, MaxX As Integer

        If EditInfo.HasBlock = False Then
            ' wenn kein Block definiert, aktuelle Zeile übernehmen
            i = EditInfo.OffY + EditInfo.Y
            ' OffY + Y converts the window row into the absolute line index.
            LineBuffer = EditLines(i).Line
            EditInfo.BlockLines = 1
            EditInfo.ShowAll = True
            If CutFlag Then
                EditDelLine(i)
                EditInfo.Changed = True
            End If
        Else
            ' Whole-line mode applies when the block spans several rows, or when both X values are
            ' -1, which marks a one-row line selection. Otherwise only a column range of
            ' BlockStartY is taken.
            If EditInfo.BlockStartY <> EditInfo.BlockEndY Or (EditInfo.BlockStartY = EditInfo.BlockEndY And EditInfo.BlockStartX = -1 And EditInfo.BlockEndX = -1) Then
                'Zeilen kopieren
                If EditInfo.BlockEndY < EditInfo.BlockStartY Then
                    ' The block may have been marked upward, so start and end are ordered first.
                    MinY = EditInfo.BlockEndY
                    MaxY = EditInfo.BlockStartY
                Else
                    MinY = EditInfo.BlockStartY
                    MaxY = EditInfo.BlockEndY
                End If

                LineBuffer = ""
                For i = MinY To MaxY
                    ' Each line gets a trailing null char as a separator; lines "A","B","C" give
                    ' "A\0B\0C\0", which EditInsertBlock splits again.
                    LineBuffer = LineBuffer & EditLines(i).Line & vbNullChar
                Next

                ' For example MinY=3 and MaxY=5 give 3 lines.
                EditInfo.BlockLines = MaxY - MinY + 1
                EditInfo.ShowAll = True

                If CutFlag Then
                    For i = MinY To MaxY
                        ' MinY is passed each time rather than i; the loop only counts how many
                        ' deletions to make, MaxY - MinY + 1 in total.
                        EditDelLine(MinY)
                    Next
                    ' Places the cursor on the row where the removed block started, keeping the
                    ' current scroll offset.
                    EditInfo.Y = MinY - EditInfo.OffY
                    EditInfo.Changed = True
                End If
            Else
                'innerhalb von Zeilen kopieren
                If EditInfo.BlockEndX < EditInfo.BlockStartX Then
                    ' Columns are ordered the same way, since the block may run right to left.
                    MinX = EditInfo.BlockEndX
                    MaxX = EditInfo.BlockStartX
                Else
                    MinX = EditInfo.BlockStartX
                    MaxX = EditInfo.BlockEndX
                End If

                ' i is the index of the last character. Three cases follow: the range lies wholly
                ' past the line end, runs past it, or fits inside it.
                i = EditLines(EditInfo.BlockStartY).Line.Length - 1
                If MinX > i Then
                    ' Nothing exists to copy here, so the buffer becomes spaces of the selection's
                    ' width and the line is left unchanged, even when cutting.
                    LineBuffer = Space(MaxX - MinX + 1)
                Else
                    If MaxX > i Then
                        ' Example: line "HELLO" (i=4), MinX=2, MaxX=6 gives "LLO" padded to 5
                        ' chars, "LLO  "; a cut leaves "HE".
                        LineBuffer = EditLines(EditInfo.BlockStartY).Line.Substring(MinX).PadRight(MaxX - MinX + 1)
                        If CutFlag Then
                            EditLines(EditInfo.BlockStartY).Line = EditLines(EditInfo.BlockStartY).Line.Substring(0, MinX)
                        End If
                    Else
                        ' Example: "HELLO" with MinX=1, MaxX=3 copies "ELL"; a cut joins "H" and
                        ' "O" into "HO".
                        LineBuffer = EditLines(EditInfo.BlockStartY).Line.Substring(MinX, MaxX - MinX + 1)
                        If CutFlag Then
                            EditLines(EditInfo.BlockStartY).Line = EditLines(EditInfo.BlockStartY).Line.Substring(0, MinX) & EditLines(EditInfo.BlockStartY).Line.Substring(MaxX + 1)
                        End If
                    End If

                End If

                ' BlockLines = 0 tells EditInsertBlock to paste inside a line; only the current
                ' row needs redrawing.
                EditInfo.BlockLines = 0
                EditInfo.ShowLine = True

                If CutFlag Then
                    ' Puts the cursor at the first removed column, converted back to window
                    ' coordinates.
                    EditInfo.X = MinX - EditInfo.OffX
                    EditInfo.Changed = True 'Modified
                End If
            End If

            ' The selection is cleared after a copy as well as after a cut.
            EditInfo.HasBlock = False
            EditNormalize()
        End If
    End Sub


    ''' <summary>
    ''' Pastes LineBuffer at the cursor, either into the current line or as whole lines, depending
    ''' on the BlockLines value left by EditCutOrCopyBlock. An empty buffer changes nothing.
    ''' </summary>
    Public Sub EditInsertBlock()
        Dim nY As Integer = EditInfo.OffY + EditInfo.Y
        Dim nx As Integer = EditInfo.OffX + EditInfo.X
        Dim p As Integer
        Dim Zeile, Line As String
        If LineBuffer.Length > 0 Then
            If EditInfo.BlockLines = 0 Then
                'innerhalb von Zeilen einfügen
                EditCheckLine(nY)
                ' With the cursor past the line end, the line is padded with spaces up to the
                ' cursor column; e.g. "AB" with nx=5 becomes "AB   " followed by the buffer.
                If nx > EditLines(nY).Line.Length Then
                    EditLines(nY).Line = EditLines(nY).Line.PadRight(nx) & LineBuffer
                Else
                    ' Insert mode pushes the rest of the line right; otherwise the buffer
                    ' overwrites as many characters as it holds.
                    If EditInfo.Insert Then
                        EditLines(nY).Line = EditLines(nY).Line.Substring(0, nx) & LineBuffer & EditLines(nY).Line.Substring(nx)
                    Else
                        ' p is the first column after the overwritten range. "HELLO", nx=3, buffer
                        ' "XYZ": p=6 lies past the end, so the result is "HELXYZ"; buffer "X":
                        ' p=4, result "HELXO".
                        p = (nx + LineBuffer.Length)
                        If p > EditLines(nY).Line.Length Then
                            EditLines(nY).Line = EditLines(nY).Line.Substring(0, nx) & LineBuffer
                        Else
                            EditLines(nY).Line = EditLines(nY).Line.Substring(0, nx) & LineBuffer & EditLines(nY).Line.Substring(p)
                        End If

                    End If
                End If
                ' The result is cut to myConfig.MaxLength, which can drop part of the pasted text.
                If EditLines(nY).Line.Length > myConfig.MaxLength Then
                    EditLines(nY).Line = EditLines(nY).Line.Substring(0, myConfig.MaxLength)
                End If
                ' nx is free to reuse as a counter; moving right once per pasted character through
                ' EditRight also scrolls the window when the cursor reaches its edge.
                For nx = 1 To Len(LineBuffer)
                    EditRight()
                Next
            Else
                'Zeilen einfügen
                Zeile = LineBuffer
                ' Splits the buffer at null chars. A trailing separator leaves Zeile empty and
                ' ends the loop without an extra blank line, so "A\0B\0" inserts exactly "A" and
                ' "B"; a buffer without any separator inserts one line.
                While Zeile.Length > 0
                    p = Zeile.IndexOf(ControlChars.NullChar)
                    If p = -1 Then
                        Line = Zeile
                        Zeile = ""
                    Else
                        Line = Zeile.Substring(0, p)
                        Zeile = Zeile.Substring(p + 1)
                    End If
                    ' Each line goes in at the current absolute row and EditDown then moves below
                    ' it, so the pasted lines keep their order.
                    EditInsertLine(Line, EditInfo.OffY + EditInfo.Y)
                    EditDown()
                    ' nY follows the absolute row in step with the cursor for EditCheckLine.
                    nY = nY + 1
                    EditCheckLine(nY)
                End While
                EditInfo.ShowAll = True
            End If
            EditInfo.Changed = True
        End If
    End Sub

    ''' <summary>
    ''' Inserts a line at atPos and shifts later lines down; the default of -1 appends after
    ''' MaxEditLine.
    ''' </summary>
    Public Sub EditInsertLine(ByVal Zeile As String, Optional ByVal atPos As Integer = -1)
        Dim i As Integer
        ' MaxEditLine is the highest used index and MaxDefLine the array's upper bound; when they
        ' meet, the array grows by MaxIncEdit and ReDim Preserve keeps the existing lines.
        If MaxEditLine = MaxDefLine Then
            MaxDefLine += MaxIncEdit
            ReDim Preserve EditLines(MaxDefLine)
        End If
        If atPos >= 0 Then
            ' Copies from the top downward, so each entry moves before its own slot is
            ' overwritten.
            For i = MaxEditLine To atPos Step -1
                EditLines(i + 1) = EditLines(i)
            Next
        Else
            atPos = MaxEditLine + 1
        End If
        MaxEditLine += 1
        ' A new clsLine is created because EditLines(atPos) is still the entry that was just
        ' copied one slot up.
        EditLines(atPos) = New clsLine()
        EditLines(atPos).Line = Zeile
    End Sub


    ''' <summary>
    ''' At the window's left edge the view scrolls instead of the cursor; at X=0 and OffX=0 nothing
    ''' happens. MoveLeft tells the display about the scroll.
    ''' </summary>
    Public Sub EditLeft()
        If EditInfo.X > 0 Then
            EditInfo.X -= 1
            EditInfo.ShowLine = True
        Else
            If EditInfo.OffX > 0 Then
                EditInfo.OffX -= 1
                EditInfo.ShowAll = True
                EditInfo.MoveLeft = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' X stays within 0..MaxX-1; with MaxX=40, X goes from 38 to 39, and the next call raises OffX
    ''' instead. No right limit exists, so scrolling continues past the line end.
    ''' </summary>
    Public Sub EditRight()
        If EditInfo.X < EditInfo.MaxX - 1 Then
            EditInfo.X += 1
            EditInfo.ShowLine = True
        Else
            EditInfo.OffX += 1
            EditInfo.ShowAll = True
            EditInfo.MoveRight = True
        End If
    End Sub


    ''' <summary>
    ''' Mirrors EditLeft for rows: scrolls up only while OffY is above 0.
    ''' </summary>
    Public Sub EditUp()
        If EditInfo.Y > 0 Then
            EditInfo.Y -= 1
            EditInfo.ShowLine = True
        Else
            If EditInfo.OffY > 0 Then
                EditInfo.OffY -= 1
                EditInfo.ShowAll = True
                EditInfo.MoveUp = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Stops at MaxEditLine, so the cursor never moves below the last line.
    ''' </summary>
    Public Sub EditDown()
        If (EditInfo.OffY + EditInfo.Y) < MaxEditLine Then
            If EditInfo.Y < EditInfo.MaxY - 1 Then
                EditInfo.Y += 1
                EditInfo.ShowLine = True
            Else
                EditInfo.OffY += 1
                EditInfo.ShowAll = True
                EditInfo.MoveDown = True
            End If
        End If
    End Sub

    Public Sub EditWordLeft()
        Dim x As String
        If EditInfo.Y + EditInfo.OffY <= MaxEditLine Then
            Dim nX As Integer = EditInfo.X + EditInfo.OffX - 1
            ' At absolute column 1, nX is 0 and the cursor goes straight to column 0 below; at
            ' column 0, nX is -1 and the cursor stays put.
            If (nX > 0) Then
                Dim i As Integer
                Dim s As String = EditLines(EditInfo.Y + EditInfo.OffY).Line
                ' A cursor past the line end starts from the last character; an empty line has
                ' none, and the cursor goes to column 0.
                If nX >= s.Length Then
                    nX = s.Length - 1
                End If
                x = If(nX >= 0, s.Substring(nX, 1), "")
                ' First skips any separators directly left of the cursor.
                While (InStr(" :()+-*/=<>", x) > 0 And x <> "")
                    nX = nX - 1
                    If (nX >= 0) Then
                        x = s.Substring(nX, 1)
                    Else
                        x = ""
                    End If
                End While
                If (x <> "") Then
                    i = nX
                    nX = 0
                    ' Then scans left to the nearest separator; the word begins one column after
                    ' it. Setting i to 0 ends the For loop, and with no separator found nX stays
                    ' 0. Example: "PRINT A+BC" with the cursor at 10 starts at 9 ('C') and stops
                    ' at '+' (7), giving 8.
                    For i = i To 0 Step -1
                        x = s.Substring(i, 1)
                        If (InStr(" :()+-*/=<>", x) > 0) Then
                            nX = i + 1
                            i = 0
                        End If
                    Next
                Else
                    nX = 0
                End If
            End If
            If (nX >= 0) Then
                ' Converts the absolute column back to a window column.
                EditInfo.X = nX - EditInfo.OffX
                EditInfo.ShowLine = True
            End If
        End If
    End Sub

    Public Sub EditWordRight()
        Dim x As String
        Dim nX As Integer
        If (EditInfo.Y + EditInfo.OffY <= MaxEditLine) Then
            Dim s As String = EditLines(EditInfo.Y + EditInfo.OffY).Line
            ' The search starts one column right of the cursor; if that is already at or past the
            ' line end, the check below leaves the cursor unmoved.
            nX = EditInfo.X + EditInfo.OffX + 1
            If (nX < s.Length) Then
                x = s.Substring(nX, 1)
                ' Skips the rest of the current word until a separator or the end of the line.
                While (InStr(" :()+-*/=<>", x) = 0)
                    nX = nX + 1
                    If (nX < s.Length) Then
                        x = s.Substring(nX, 1)
                    Else
                        x = ""
                    End If
                End While
                If (x <> "") Then
                    While (InStr(" :()+-*/=<>", x) = 0)
                        nX = nX + 1
                        If (nX < s.Length) Then
                            x = s.Substring(nX, 1)
                        Else
                            x = ""
                        End If
                    End While
                    ' Steps past the separator, e.g. "PRINT A+BC" from column 0 stops at the space
                    ' (5) and lands on 6.
                    If (nX < s.Length) Then
                        nX = nX + 1
                    End If
                Else
                    ' No separator remains, so the cursor goes to the end of the line.
                    nX = s.Length
                End If
            End If
            If (nX >= 0 And nX <= s.Length) Then
                EditInfo.X = nX - EditInfo.OffX
                EditInfo.ShowLine = True
            End If
        End If
    End Sub


    Public Function EditGetSign() As Integer
        ' Gives the block's direction: the row difference, or the column difference when both ends
        ' share a row. Zero or positive means the start lies before the end.
        Dim Rslt As Integer = EditInfo.BlockEndY - EditInfo.BlockStartY
        If Rslt = 0 Then
            Rslt = EditInfo.BlockEndX - EditInfo.BlockStartX
        End If
        Return Rslt
    End Function

    ''' <summary>
    ''' Tests whether column x, row y lies in the current block; without a block the result is
    ''' False.
    ''' </summary>
    Public Function EditIsInBlock(ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim Rslt As Boolean = False
        Dim Sign As Integer = EditGetSign()
        If EditInfo.HasBlock Then
            If EditInfo.BlockStartX = -1 And EditInfo.BlockEndX = -1 Then
                ' A line selection (both X -1) matches whole rows between the two Y values, in
                ' either order.
                If y >= Math.Min(EditInfo.BlockStartY, EditInfo.BlockEndY) And y <= Math.Max(EditInfo.BlockStartY, EditInfo.BlockEndY) Then Rslt = True
            Else
                If Sign >= 0 Then
                    ' Otherwise the test is a rectangle between start and end: start (2,1) and end
                    ' (5,3) include (4,2) but not (6,2).
                    If x >= EditInfo.BlockStartX And x <= EditInfo.BlockEndX And y >= EditInfo.BlockStartY And y <= EditInfo.BlockEndY Then
                        Rslt = True
                    End If
                Else
                    If x <= EditInfo.BlockStartX And x >= EditInfo.BlockEndX And y <= EditInfo.BlockStartY And y >= EditInfo.BlockEndY Then
                        Rslt = True
                    End If
                End If
            End If
        End If
        Return Rslt
    End Function

    Public Sub EditChangeFontsize()
        ' Switches between sizes 8 and 16; any other current size becomes 8.
        If (EditInfo.FontSize = 8) Then EditInfo.FontSize = 16 Else EditInfo.FontSize = 8
        ' With ProofEnabled, the text width MaxX shrinks by the length of EditCalcProof's result
        ' for "1 ".
        If ProofEnabled Then EditInfo.MaxX = EditInfo.MaxX - EditCalcProof("1 ", ProofFunction).Length
        EditInfo.ShowAll = True
    End Sub

    ''' <summary>
    ''' Removes spaces that lie outside double quotes, stopping at the first "REM" so that text from
    ''' there on is kept unchanged. With DelSimpleRem, an apostrophe outside quotes cuts the line
    ''' off at that point. Example: "A = 1 REM X Y" becomes "A=1REM X Y".
    ''' </summary>
    Public Function DelSpaces(ByVal Zeile As String, Optional ByVal DelSimpleRem As Boolean = False) As String
        Dim pRem As Integer = Zeile.IndexOf("REM")
        Dim i As Integer
        Dim s As Boolean
        Dim l As Integer

        If pRem >= 0 Then
            l = pRem
        Else
            l = Zeile.Length
        End If

        i = 0
        s = False
        While i < l
            ' The quote toggles the flag before the test below, so every character between a pair
            ' of quotes is kept.
            If Zeile.Substring(i, 1) = """" Then
                s = Not s
            End If
            If s = False Then
                If Zeile.Substring(i, 1) = "'" And DelSimpleRem = True Then
                    Zeile = Zeile.Substring(0, i)
                    ' Setting i to l ends the loop once the line has been cut.
                    i = l
                Else
                    If Zeile.Substring(i, 1) = " " Then

                        Zeile = Zeile.Substring(0, i) & Zeile.Substring(i + 1)
                        ' The following characters moved one place left, so i steps back to test
                        ' the new character at this index, and l shrinks because the REM position
                        ' moved left too.
                        i = i - 1
                        l = l - 1
                    End If
                End If
            End If
            i = i + 1
        End While
        Return Zeile
    End Function


    ''' <summary>
    ''' Sets every index of AsciiToCBM from 0 to 255 to a fixed value, one assignment each, so the
    ''' array needs an upper bound of at least 255.
    ''' </summary>
    Public Sub InitAscii()
        AsciiToCBM(0) = 128
        AsciiToCBM(1) = 129
        AsciiToCBM(2) = 130
        AsciiToCBM(3) = 131
        AsciiToCBM(4) = 132
        AsciiToCBM(5) = 133
        AsciiToCBM(6) = 134
        AsciiToCBM(7) = 135
        AsciiToCBM(8) = 136
        AsciiToCBM(9) = 137
        AsciiToCBM(10) = 138
        AsciiToCBM(11) = 139
        AsciiToCBM(12) = 140
        AsciiToCBM(13) = 141
        AsciiToCBM(14) = 142
        AsciiToCBM(15) = 143
        AsciiToCBM(16) = 144
        AsciiToCBM(17) = 145
        AsciiToCBM(18) = 146
        AsciiToCBM(19) = 147
        AsciiToCBM(20) = 148
        AsciiToCBM(21) = 149
        AsciiToCBM(22) = 150
        AsciiToCBM(23) = 151
        AsciiToCBM(24) = 152
        AsciiToCBM(25) = 153
        AsciiToCBM(26) = 154
        AsciiToCBM(27) = 155
        AsciiToCBM(28) = 156
        AsciiToCBM(29) = 157
        AsciiToCBM(30) = 158
        AsciiToCBM(31) = 159
        AsciiToCBM(32) = 32
        AsciiToCBM(33) = 33
        AsciiToCBM(34) = 34
        AsciiToCBM(35) = 35
        AsciiToCBM(36) = 36
        AsciiToCBM(37) = 37
        AsciiToCBM(38) = 38
        AsciiToCBM(39) = 39
        AsciiToCBM(40) = 40
        AsciiToCBM(41) = 41
        AsciiToCBM(42) = 42
        AsciiToCBM(43) = 43
        AsciiToCBM(44) = 44
        AsciiToCBM(45) = 45
        AsciiToCBM(46) = 46
        AsciiToCBM(47) = 47
        AsciiToCBM(48) = 48
        AsciiToCBM(49) = 49
        AsciiToCBM(50) = 50
        AsciiToCBM(51) = 51
        AsciiToCBM(52) = 52
        AsciiToCBM(53) = 53
        AsciiToCBM(54) = 54
        AsciiToCBM(55) = 55
        AsciiToCBM(56) = 56
        AsciiToCBM(57) = 57
        AsciiToCBM(58) = 58
        AsciiToCBM(59) = 59
        AsciiToCBM(60) = 60
        AsciiToCBM(61) = 61
        AsciiToCBM(62) = 62
        AsciiToCBM(63) = 63
        AsciiToCBM(64) = 0
        AsciiToCBM(65) = 1
        AsciiToCBM(66) = 2
        AsciiToCBM(67) = 3
        AsciiToCBM(68) = 4
        AsciiToCBM(69) = 5
        AsciiToCBM(70) = 6
        AsciiToCBM(71) = 7
        AsciiToCBM(72) = 8
        AsciiToCBM(73) = 9
        AsciiToCBM(74) = 10
        AsciiToCBM(75) = 11
        AsciiToCBM(76) = 12
        AsciiToCBM(77) = 13
        AsciiToCBM(78) = 14
        AsciiToCBM(79) = 15
        AsciiToCBM(80) = 16
        AsciiToCBM(81) = 17
        AsciiToCBM(82) = 18
        AsciiToCBM(83) = 19
        AsciiToCBM(84) = 20
        AsciiToCBM(85) = 21
        AsciiToCBM(86) = 22
        AsciiToCBM(87) = 23
        AsciiToCBM(88) = 24
        AsciiToCBM(89) = 25
        AsciiToCBM(90) = 26
        AsciiToCBM(91) = 27
        AsciiToCBM(92) = 28
        AsciiToCBM(93) = 29
        AsciiToCBM(94) = 30
        AsciiToCBM(95) = 31
        AsciiToCBM(96) = 0
        AsciiToCBM(97) = 65
        AsciiToCBM(98) = 66
        AsciiToCBM(99) = 67
        AsciiToCBM(100) = 68
        AsciiToCBM(101) = 69
        AsciiToCBM(102) = 70
        AsciiToCBM(103) = 71
        AsciiToCBM(104) = 72
        AsciiToCBM(105) = 73
        AsciiToCBM(106) = 74
        AsciiToCBM(107) = 75
        AsciiToCBM(108) = 76
        AsciiToCBM(109) = 77
        AsciiToCBM(110) = 78
        AsciiToCBM(111) = 79
        AsciiToCBM(112) = 80
        AsciiToCBM(113) = 81
        AsciiToCBM(114) = 82
        AsciiToCBM(115) = 83
        AsciiToCBM(116) = 84
        AsciiToCBM(117) = 85
        AsciiToCBM(118) = 86
        AsciiToCBM(119) = 87
        AsciiToCBM(120) = 88
        AsciiToCBM(121) = 89
        AsciiToCBM(122) = 90
        AsciiToCBM(123) = 91
        AsciiToCBM(124) = 92
        AsciiToCBM(125) = 93
        AsciiToCBM(126) = 94
        AsciiToCBM(127) = 95
        AsciiToCBM(128) = 192
        AsciiToCBM(129) = 193
        AsciiToCBM(130) = 194
        AsciiToCBM(131) = 195
        AsciiToCBM(132) = 196
        AsciiToCBM(133) = 197
        AsciiToCBM(134) = 198
        AsciiToCBM(135) = 199
        AsciiToCBM(136) = 200
        AsciiToCBM(137) = 201
        AsciiToCBM(138) = 202
        AsciiToCBM(139) = 203
        AsciiToCBM(140) = 204
        AsciiToCBM(141) = 205
        AsciiToCBM(142) = 206
        AsciiToCBM(143) = 207
        AsciiToCBM(144) = 208
        AsciiToCBM(145) = 209
        AsciiToCBM(146) = 210
        AsciiToCBM(147) = 211
        AsciiToCBM(148) = 212
        AsciiToCBM(149) = 213
        AsciiToCBM(150) = 214
        AsciiToCBM(151) = 215
        AsciiToCBM(152) = 216
        AsciiToCBM(153) = 217
        AsciiToCBM(154) = 218
        AsciiToCBM(155) = 219
        AsciiToCBM(156) = 220
        AsciiToCBM(157) = 221
        AsciiToCBM(158) = 222
        AsciiToCBM(159) = 223
        AsciiToCBM(160) = 96
        AsciiToCBM(161) = 97
        AsciiToCBM(162) = 98
        AsciiToCBM(163) = 99
        AsciiToCBM(164) = 100
        AsciiToCBM(165) = 101
        AsciiToCBM(166) = 102
        AsciiToCBM(167) = 103
        AsciiToCBM(168) = 104
        AsciiToCBM(169) = 105
        AsciiToCBM(170) = 106
        AsciiToCBM(171) = 107
        AsciiToCBM(172) = 108
        AsciiToCBM(173) = 109
        AsciiToCBM(174) = 110
        AsciiToCBM(175) = 111
        AsciiToCBM(176) = 112
        AsciiToCBM(177) = 113
        AsciiToCBM(178) = 114
        AsciiToCBM(179) = 115
        AsciiToCBM(180) = 116
        AsciiToCBM(181) = 117
        AsciiToCBM(182) = 118
        AsciiToCBM(183) = 119
        AsciiToCBM(184) = 120
        AsciiToCBM(185) = 121
        AsciiToCBM(186) = 122
        AsciiToCBM(187) = 123
        AsciiToCBM(188) = 124
        AsciiToCBM(189) = 125
        AsciiToCBM(190) = 126
        AsciiToCBM(191) = 127
        AsciiToCBM(192) = 64
        AsciiToCBM(193) = 65
        AsciiToCBM(194) = 66
        AsciiToCBM(195) = 67
        AsciiToCBM(196) = 68
        AsciiToCBM(197) = 69
        AsciiToCBM(198) = 70
        AsciiToCBM(199) = 71
        AsciiToCBM(200) = 72
        AsciiToCBM(201) = 73
        AsciiToCBM(202) = 74
        AsciiToCBM(203) = 75
        AsciiToCBM(204) = 76
        AsciiToCBM(205) = 77
        AsciiToCBM(206) = 78
        AsciiToCBM(207) = 79
        AsciiToCBM(208) = 80
        AsciiToCBM(209) = 81
        AsciiToCBM(210) = 82
        AsciiToCBM(211) = 83
        AsciiToCBM(212) = 84
        AsciiToCBM(213) = 85
        AsciiToCBM(214) = 86
        AsciiToCBM(215) = 87
        AsciiToCBM(216) = 88
        AsciiToCBM(217) = 89
        AsciiToCBM(218) = 90
        AsciiToCBM(219) = 91
        AsciiToCBM(220) = 92
        AsciiToCBM(221) = 93
        AsciiToCBM(222) = 94
        AsciiToCBM(223) = 95
        AsciiToCBM(224) = 96
        AsciiToCBM(225) = 97
        AsciiToCBM(226) = 98
        AsciiToCBM(227) = 99
        AsciiToCBM(228) = 100
        AsciiToCBM(229) = 101
        AsciiToCBM(230) = 102
        AsciiToCBM(231) = 103
        AsciiToCBM(232) = 104
        AsciiToCBM(233) = 105
        AsciiToCBM(234) = 106
        AsciiToCBM(235) = 107
        AsciiToCBM(236) = 108
        AsciiToCBM(237) = 109
        AsciiToCBM(238) = 110
        AsciiToCBM(239) = 111
        AsciiToCBM(240) = 112
        AsciiToCBM(241) = 113
        AsciiToCBM(242) = 114
        AsciiToCBM(243) = 115
        AsciiToCBM(244) = 116
        AsciiToCBM(245) = 117
        AsciiToCBM(246) = 118
        AsciiToCBM(247) = 119
        AsciiToCBM(248) = 120
        AsciiToCBM(249) = 121
        AsciiToCBM(250) = 122
        AsciiToCBM(251) = 123
        AsciiToCBM(252) = 124
        AsciiToCBM(253) = 125
        AsciiToCBM(254) = 126
        AsciiToCBM(255) = 94
    End Sub

End Module

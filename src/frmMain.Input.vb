' Turns keys, mouse clicks and window events into edits of the program listing held in EditLines,
' rows 0 to MaxEditLine. All of it shares the EditInfo state. Cursor position is a window cell (X,
' Y) plus scroll offsets (OffX, OffY), and there are block bounds in listing coordinates and the
' flags ShowAll, ShowLine and Changed, which the handlers set instead of drawing. KeyDown handles
' navigation keys itself and passes other keys through ScanToAscii. The result is read as
' Backspace (8), Tab (9), a command code above 255, or a character to type. A double-click jumps
' to the line number or label under the cell and first pushes the current row onto BackJump.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' The listing takes every typed letter in frmMain_KeyDown: a menu mnemonic needs Alt, as on Windows.
    ' An Alt+character that no menu claims is a code the listing took, so it does not go on to the menu bar.
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        If (Control.ModifierKeys And Keys.Alt) <> Keys.Alt Then Return False
        ' The base call still opens a menu whose mnemonic matches; its result is dropped, so every
        ' Alt+character is reported as handled.
        MyBase.ProcessMnemonic(charCode)
        Return True
    End Function

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim LineNr As Integer

        ' Ctrl+Shift with the left Control key held flips FontNr between 0 and 1 (1 - 0 = 1, 1 - 1
        ' = 0) and asks for a full redraw; the key still goes through all the handling below.
        If (e.Modifiers = (Keys.Control + Keys.Shift)) AndAlso GetKeyState(Keys.LControlKey) Then
            EditInfo.FontNr = 1 - EditInfo.FontNr
            EditInfo.ShowAll = True
            EditInfo.Changed = True
        End If
        Dim X, Y, i, Key As Integer
        Dim s As String
        Dim Shift As Boolean
        Dim Indenting As Boolean
        Dim BlockStart As Integer
        Dim m As Integer

        ' Modifier packs the held keys as bits, Shift 1, Control 2, Alt 4, so Ctrl+Shift gives 3
        ' and Alt+Shift gives 5; ScanToAscii receives this with the key code.
        Dim Modifier As Integer = 0
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then Modifier = 1
        If (e.Modifiers And Keys.Control) = Keys.Control Then Modifier += 2
        If (e.Modifiers And Keys.Alt) = Keys.Alt Then
            Modifier += 4
        ElseIf (e.Modifiers And Keys.Menu) = Keys.Menu Then
            Modifier += 4
        End If

        ' Pressing Shift, Control or Alt on its own arrives with its own modifier already set, so
        ' such a press ends here before anything moves.
        If (e.KeyCode = Keys.ShiftKey Or e.KeyCode = Keys.ControlKey Or e.KeyCode = Keys.Menu) And (Not (e.Modifiers = Keys.None)) Then Exit Sub

        Shift = False
        Key = 0
        ' Y and X are listing positions, the window cell plus the scroll offset; EditLines is
        ' indexed by Y and each line's text by X. For example, OffY 40 and window row 3 give
        ' listing row 43.
        Y = EditInfo.OffY + EditInfo.Y
        X = EditInfo.OffX + EditInfo.X

        EditNormalize()
        ' BlockStart keeps the old column so that Shift+Home or Shift+End can select from it to
        ' the edge of the line. Blocks count columns and rows from the start of the listing.
        BlockStart = X

        Select Case e.KeyCode
            Case Keys.Home
                ' With Alt held, Home only inserts its code below, at the cursor.
                If Modifier >= 4 Then Exit Select
                ' EditInfo.X is a window column, so it reaches listing column 0 only together with
                ' the OffX reset below. Scrolling back needs a full redraw, otherwise only the
                ' cursor line is redrawn.
                EditInfo.X = 0
                If Modifier = 1 Then
                    Shift = True
                    EditInfo.HasBlock = True
                    EditInfo.BlockStartX = EditInfo.X
                    EditInfo.BlockStartY = Y
                    EditInfo.BlockEndX = BlockStart
                    EditInfo.BlockEndY = Y
                End If
                If EditInfo.OffX > 0 Then
                    EditInfo.OffX = 0
                    EditInfo.ShowAll = True
                Else
                    EditInfo.ShowLine = True
                End If
            Case Keys.End
                ' The cursor goes just past the last character, as a window column. If that is
                ' beyond MaxX the view scrolls: a 100-character line with OffX 0 and MaxX 80 gives
                ' X 100, then OffX 21 and X 79, and 21 + 79 is again 100.
                EditInfo.X = Len(EditLines(Y).Line) - EditInfo.OffX
                If Modifier = 1 Then
                    Shift = True
                    EditInfo.HasBlock = True
                    EditInfo.BlockStartX = BlockStart
                    EditInfo.BlockStartY = Y
                    EditInfo.BlockEndX = EditInfo.X + EditInfo.OffX
                    EditInfo.BlockEndY = Y
                End If
                If EditInfo.X >= EditInfo.MaxX Then
                    EditInfo.OffX += (EditInfo.X - EditInfo.MaxX + 1)
                    EditInfo.X = EditInfo.MaxX - 1
                End If
                EditInfo.ShowAll = True
        End Select

        ' These navigation keys are handled here only when no modifier is held; with any modifier
        ' the key goes through ScanToAscii and lands in the command codes further down.
        If e.Modifiers = Keys.None Then
            Select Case e.KeyCode
                Case Keys.Insert
                    EditInfo.Insert = Not EditInfo.Insert
                Case Keys.Left
                    EditLeft()
                    EditInfo.Inv = True
                    EditInfo.InvCnt = 0
                Case Keys.Right
                    EditRight()
                    EditInfo.Inv = True
                    EditInfo.InvCnt = 0
                Case Keys.Up
                    EditUp()
                    EditInfo.Inv = True
                    EditInfo.InvCnt = 0
                Case Keys.Down
                    EditDown()
                    EditInfo.Inv = True
                    EditInfo.InvCnt = 0
                Case Keys.Enter
                    If EditInfo.Insert Then
                        If AutoEnabled And AutoIntelli And Not EditInfo.IsLabel Then
                            Dim LineNo As Integer = GetLineNr(EditLines(Y).Line, False)
                            If Y < MaxEditLine Then
                                m = GetLineNr(EditLines(Y + 1).Line, False)
                                If m = -1 Then
                                    m = LineNo + AutoStep
                                ElseIf m - LineNo > AutoStep Then
                                    m = LineNo + AutoStep
                                ElseIf m = LineNo + 1 Then
                                    If Y + 1 < MaxEditLine Then
                                        LineNr = -1
                                        i = 2
                                        Do
                                            If GetLineNr(EditLines(Y + i).Line, False) > GetLineNr(EditLines(Y + i - 1).Line, False) + 1 Then
                                                LineNr = GetLineNr(EditLines(Y + i).Line, False) - 1
                                            Else
                                                i = i + 1
                                            End If
                                        Loop Until i + Y > MaxEditLine Or LineNr > 0
                                        If LineNr = -1 Then LineNr = EditGetMaxLineNo(True)
                                        Renumber(m, LineNr, m + 1, 1, False)
                                        EditInfo.ShowAll = True
                                    Else
                                        ' The next line is the last one, so Renumber is called
                                        ' with m, m, m + AutoStep and step AutoStep, and the new
                                        ' line keeps m, which is LineNo + 1.
                                        Renumber(m, m, m + AutoStep, AutoStep, False)
                                        EditInfo.ShowAll = True
                                    End If
                                Else
                                    m = CInt(LineNo + (m - LineNo) / 2)
                                End If
                            Else
                                m = LineNo + AutoStep
                            End If
                        End If

                        ' i counts the leading spaces of the current line ("   X" gives 3). A line
                        ' of only spaces stops one short ("   " gives 2). This becomes the new
                        ' line's prefix when auto numbering is off and the cursor column after the
                        ' move.
                        s = EditLines(Y).Line
                        i = 0
                        Indenting = i < s.Length
                        Do While Indenting
                            If s.Substring(i, 1) = " " Then
                                i = i + 1
                                Indenting = i < s.Length
                                If Not Indenting Then i = i - 1
                            Else
                                Indenting = False
                            End If
                        Loop
                        ' With the cursor inside the text, the line is split. Row Y keeps the part
                        ' before X, and row Y+1 is set to the number or indent prefix followed by
                        ' the rest of the text.
                        If X < s.Length Then
                            EditInsertLine("", Y)
                            EditLines(Y).Line = s.Substring(0, X)
                            If AutoEnabled And Not EditInfo.IsLabel Then
                                If AutoIntelli Then
                                    EditLines(Y + 1).Line = m.ToString() + " "
                                    i = m.ToString().Length + 1
                                Else
                                    ' Without the intelligent mode, numbers come from a running
                                    ' counter, AutoStart, which advances by AutoStep on each Enter
                                    ' regardless of the numbers around it.
                                    EditLines(Y + 1).Line = AutoStart.ToString() + " "
                                    i = AutoStart.ToString().Length + 1
                                    AutoStart = AutoStart + AutoStep
                                End If
                            Else
                                EditLines(Y + 1).Line = Space(i)
                            End If
                            EditLines(Y + 1).Line += s.Substring(X)
                            EditInfo.Changed = True
                        Else
                            ' With the cursor at or past the end, a new line is added below
                            ' holding only the prefix. Without auto numbering it is empty, yet the
                            ' cursor still goes to column i, and typing there pads the line with
                            ' spaces.
                            If AutoEnabled And Not EditInfo.IsLabel Then
                                If AutoIntelli Then
                                    EditInsertLine(m.ToString() + " ", Y + 1)
                                    i = m.ToString().Length + 1
                                Else
                                    EditInsertLine(AutoStart.ToString() + " ", Y + 1)
                                    i = AutoStart.ToString().Length + 1
                                    AutoStart = AutoStart + AutoStep
                                End If
                            Else
                                EditInsertLine("", Y + 1)
                            End If
                            EditInfo.Changed = True
                        End If
                    Else
                        ' In overwrite mode Enter changes nothing and just moves to column 0 of
                        ' the next row.
                        i = 0
                    End If

                    EditDown()
                    EditInfo.X = i
                    EditInfo.OffX = 0
                    EditNormalize()
                    EditInfo.ShowAll = True
                Case Keys.PageUp
                    ' PageUp scrolls by one window less a row; any part that the offset cannot
                    ' absorb moves the cursor row instead, floored at 0. MaxY 25, OffY 10 and Y 5
                    ' give OffY -14, so Y becomes -9, then 0, with OffY 0.
                    EditInfo.OffY -= EditInfo.MaxY - 1
                    If EditInfo.OffY < 0 Then
                        EditInfo.Y += EditInfo.OffY
                        EditInfo.OffY = 0
                        If EditInfo.Y < 0 Then EditInfo.Y = 0
                    End If

                    EditInfo.ShowAll = True
                Case Keys.PageDown
                    EditInfo.OffY += EditInfo.MaxY - 1
                    ' The offset is backed off one row at a time until the cursor row is no later
                    ' than the last listing line.
                    While EditInfo.OffY + EditInfo.Y > MaxEditLine
                        EditInfo.OffY -= 1
                    End While
                    EditInfo.ShowAll = True
                Case Else
                    Key = ScanToAscii(e.KeyCode, Modifier)
            End Select
        Else
            Key = ScanToAscii(e.KeyCode, Modifier)
        End If

        ' Codes from ScanToAscii are read as follows: 8 is Backspace, 9 is Tab, above 255 is a
        ' command, and any other value is typed as the character Chr(Key).
        If Key <> 0 Then
            If Key = 8 Then
                ' Backspace removes a selected block first. Past the end of the line it only moves
                ' left. At column 0 it joins this line onto the end of the previous one and puts
                ' the cursor at the join.
                If EditInfo.HasBlock Then
                    EditDelBlock()
                ElseIf X > 0 Then
                    If X <= EditLines(Y).Line.Length Then EditLines(Y).Line = EditLines(Y).Line.Substring(0, X - 1) + EditLines(Y).Line.Substring(X)
                    EditInfo.Changed = True
                    EditLeft()
                ElseIf Y > 0 Then
                    ' The cursor column is set to the previous line's length before the join, so
                    ' EditUp leaves the cursor where the two texts meet.
                    EditInfo.X = EditLines(Y - 1).Line.Length
                    EditInfo.OffX = 0
                    EditNormalize()
                    EditLines(Y - 1).Line += EditLines(Y).Line
                    EditDelLine((Y))
                    EditInfo.ShowAll = True
                    EditUp()
                    EditInfo.Changed = True
                End If
            ElseIf Key = 9 Then
                ' TAB
                If EditInfo.Insert Then
                    ' Spaces are added until the listing column is a multiple of Indent, always at
                    ' least one. With Indent 4, column 5 gets three spaces and ends at 8, and
                    ' column 4 gets four spaces. Past the end of the line the cursor moves without
                    ' adding anything.
                    Do
                        If EditLines(Y).Line.Length >= EditInfo.X + EditInfo.OffX Then
                            EditLines(Y).Line = EditLines(Y).Line.Substring(0, EditInfo.X + EditInfo.OffX) + " " + EditLines(Y).Line.Substring(EditInfo.X + EditInfo.OffX)
                        End If
                        EditInfo.X += 1
                    Loop Until (EditInfo.X + EditInfo.OffX) Mod myConfig.Indent = 0
                Else
                    ' In overwrite mode Tab only moves the cursor to the next multiple of Indent.
                    Do
                        EditInfo.X += 1
                    Loop Until (EditInfo.X + EditInfo.OffX) Mod myConfig.Indent = 0
                End If

                EditInfo.ShowLine = True
                EditNormalize()
                EditInfo.Inv = True
                EditInfo.InvCnt = 0

            ElseIf Key > 255 Then
                Select Case Key
                    Case 262
                        ' With a block the block is deleted; otherwise the character under the
                        ' cursor is removed. On an empty line the line itself is removed. At the
                        ' end of a non-empty line nothing happens.
                        If EditInfo.HasBlock Then
                            EditDelBlock()
                        ElseIf X < EditLines(Y).Line.Length Then
                            EditLines(Y).Line = EditLines(Y).Line.Substring(0, X) + EditLines(Y).Line.Substring(X + 1)
                            EditInfo.ShowLine = True
                            EditInfo.Changed = True
                        ElseIf EditLines(Y).Line.Length = 0 Then
                            EditDelLine((Y))
                            EditInfo.ShowAll = True
                            EditInfo.Changed = True
                        End If
                    Case 774
                        ' One code passes True and another passes False to EditCutOrCopyBlock; two
                        ' other codes both insert the block.
                        EditCutOrCopyBlock(True)
                    Case 1286
                        EditCutOrCopyBlock(False)
                    Case 773
                        EditInsertBlock()
                    Case 1285
                        EditInsertBlock()
                    ' Moving left while selecting starts a one-cell block at the new column. On a
                    ' one-row block, a cursor before the start pulls the start back; otherwise the
                    ' end follows. Blocks over several rows keep their columns.
                    Case 769
                        Shift = True
                        EditLeft()
                        If Not EditInfo.HasBlock Then
                            EditInfo.HasBlock = True
                            EditInfo.BlockStartX = EditInfo.X + EditInfo.OffX
                            EditInfo.BlockEndX = EditInfo.X + EditInfo.OffX
                            EditInfo.BlockStartY = EditInfo.Y + EditInfo.OffY
                            EditInfo.BlockEndY = EditInfo.Y + EditInfo.OffY
                        ElseIf EditInfo.BlockStartY = EditInfo.BlockEndY Then
                            If EditInfo.X + EditInfo.OffX < EditInfo.BlockStartX Then
                                EditInfo.BlockStartX = EditInfo.X + EditInfo.OffX
                                EditInfo.BlockStartY = EditInfo.Y + EditInfo.OffY
                            Else
                                EditInfo.BlockEndX = EditInfo.X + EditInfo.OffX
                                EditInfo.BlockEndY = EditInfo.Y + EditInfo.OffY
                            End If
                        End If
                    Case 770
                        Shift = True
                        ' Selecting upward sets both block columns to -1 and tracks only rows. It
                        ' records the row before EditUp moves, either extending the start upward
                        ' or moving the end.
                        EditInfo.BlockStartX = -1
                        EditInfo.BlockEndX = -1

                        If Not EditInfo.HasBlock Then
                            EditInfo.HasBlock = True
                            EditInfo.BlockStartY = EditInfo.Y + EditInfo.OffY
                            EditInfo.BlockEndY = EditInfo.Y + EditInfo.OffY
                        ElseIf EditInfo.Y + EditInfo.OffY < EditInfo.BlockStartY Then
                            EditInfo.BlockStartY = EditInfo.Y + EditInfo.OffY
                        Else
                            EditInfo.BlockEndY = EditInfo.Y + EditInfo.OffY
                        End If

                        EditUp()
                    Case 771
                        Shift = True

                        ' Selecting to the right stops at myConfig.MaxLength. A one-row block
                        ' grows its end while the cursor is past it; otherwise its start follows.
                        If EditInfo.X + EditInfo.OffX < myConfig.MaxLength Then
                            If Not EditInfo.HasBlock Then
                                EditInfo.HasBlock = True
                                EditInfo.BlockStartX = EditInfo.X + EditInfo.OffX
                                EditInfo.BlockEndX = EditInfo.X + EditInfo.OffX
                                EditInfo.BlockStartY = EditInfo.Y + EditInfo.OffY
                                EditInfo.BlockEndY = EditInfo.Y + EditInfo.OffY
                            ElseIf EditInfo.BlockStartY = EditInfo.BlockEndY Then
                                If EditInfo.X + EditInfo.OffX > EditInfo.BlockEndX Then
                                    EditInfo.BlockEndX = EditInfo.X + EditInfo.OffX
                                    EditInfo.BlockEndY = EditInfo.Y + EditInfo.OffY
                                Else
                                    EditInfo.BlockStartX = EditInfo.X + EditInfo.OffX
                                    EditInfo.BlockStartY = EditInfo.Y + EditInfo.OffY
                                End If
                            End If
                            EditRight()
                        End If
                    Case 772
                        Shift = True
                        ' Here EditDown runs first, so the row just left is the new row minus one,
                        ' and that row becomes the block end (and also the start for a new block).
                        EditDown()
                        EditInfo.BlockStartX = -1
                        EditInfo.BlockEndX = -1

                        If Not EditInfo.HasBlock Then
                            EditInfo.HasBlock = True
                            EditInfo.BlockStartY = EditInfo.Y + EditInfo.OffY - 1
                            EditInfo.BlockEndY = EditInfo.Y + EditInfo.OffY - 1
                        Else
                            EditInfo.BlockEndY = EditInfo.Y + EditInfo.OffY - 1
                        End If
                    Case 1281
                        EditWordLeft()
                    Case 1283
                        EditWordRight()
                    Case 1287
                        ' This code jumps to the first character of the listing by resetting both
                        ' offsets and the cell.
                        EditInfo.OffX = 0
                        EditInfo.OffY = 0
                        EditInfo.X = 0
                        EditInfo.Y = 0
                        EditInfo.ShowAll = True
                    Case 1288
                        ' The cursor goes to the end of the last line. With MaxEditLine 100 and
                        ' MaxY 25, OffY becomes 76 and Y becomes 24, and 76 + 24 = 100. A shorter
                        ' listing stays unscrolled with Y on its last row.
                        If MaxEditLine > EditInfo.MaxY Then
                            EditInfo.OffY = (MaxEditLine - EditInfo.MaxY) + 1
                            EditInfo.Y = EditInfo.MaxY - 1
                        Else
                            EditInfo.OffY = 0
                            EditInfo.Y = MaxEditLine
                        End If
                        EditInfo.X = EditLines(MaxEditLine).Line.Length
                        EditInfo.OffX = 0
                        EditNormalize()
                        EditInfo.ShowAll = True
                    Case 1289
                        EditInfo.OffY = 0
                        EditInfo.Y = 0
                        EditInfo.ShowAll = True
                    Case 1290
                        ' A listing shorter than the window keeps OffY at 0, as Ctrl+End does.
                        EditInfo.OffY = Math.Max(0, (MaxEditLine - EditInfo.MaxY) + 1)
                        ' The cursor row goes to the last line and the column is left as it was.
                        ' With MaxEditLine 10 and MaxY 25, OffY is 0 and Y is Min(25, 11) - 1 =
                        ' 10.
                        EditInfo.Y = Math.Min(EditInfo.MaxY, MaxEditLine + 1) - 1
                        EditInfo.ShowAll = True
                    Case 301
                        ' The following codes start other parts of the program, such as help, the
                        ' character set form, search, replace, run, syntax check, the proofreader,
                        ' save and font size. Search codes set Shift so that a block they mark
                        ' survives the end of the handler.
                        ShowHelp()
                    Case 302
                        My.Forms.frmCharSet.Show()
                    Case 303
                        EditSearchStart()
                        Shift = True
                    Case 815
                        EditSearch("", True)
                        Shift = True
                    Case 304
                        EditReplaceStart()
                    Case 305
                        RunPrg()
                    Case 817
                        EditSyntaxCheck()
                    Case 308
                        ProofreaderF8ToolStripMenuItem_Click(Nothing, Nothing)
                    Case 309
                        SavePrg()
                    Case 269
                        EditChangeFontsize()
                    Case 521
                        ' This code moves left to the previous multiple of Indent. With Indent 4,
                        ' column 6 goes to 4 and column 4 goes to 0. At column 0 nothing happens.
                        If EditInfo.X + EditInfo.OffX > 0 Then
                            Do
                                EditInfo.X -= 1
                            Loop Until (EditInfo.X + EditInfo.OffX) Mod myConfig.Indent = 0
                            EditInfo.ShowLine = True
                            EditInfo.Inv = True
                            EditInfo.InvCnt = 0
                            EditNormalize()
                        End If
                End Select
            Else
                ' Typing past the end pads the line with spaces up to the cursor and then appends,
                ' in both insert and overwrite mode.
                If X >= EditLines(Y).Line.Length Then
                    EditLines(Y).Line = EditLines(Y).Line.PadRight(X) + Chr(Key)
                    EditInfo.ShowLine = True
                    EditRight()
                    EditInfo.Inv = True
                    EditInfo.InvCnt = 0
                    EditInfo.Changed = True
                Else
                    If EditInfo.Insert Then
                        ' Insert adds the character only while the line is shorter than MaxLength;
                        ' otherwise the key is dropped and the cursor stays put.
                        If EditLines(Y).Line.Length < myConfig.MaxLength Then
                            EditLines(Y).Line = EditLines(Y).Line.Substring(0, X) + Chr(Key) + EditLines(Y).Line.Substring(X)
                            EditInfo.ShowLine = True
                            EditRight()
                            EditInfo.Inv = True
                            EditInfo.InvCnt = 0
                            EditInfo.Changed = True
                        End If
                    Else
                        EditLines(Y).Line = EditLines(Y).Line.Substring(0, X) + Chr(Key) + EditLines(Y).Line.Substring(X + 1)
                        EditInfo.ShowLine = True
                        EditRight()
                        EditInfo.Inv = True
                        EditInfo.InvCnt = 0
                        EditInfo.Changed = True
                    End If
                End If

                ' A line longer than MaxLength is cut to MaxLength - 1 characters, so with
                ' MaxLength 80 an 81-character line keeps 79.
                If EditLines(Y).Line.Length > myConfig.MaxLength Then
                    EditLines(Y).Line = EditLines(Y).Line.Substring(0, myConfig.MaxLength - 1)
                    EditInfo.Changed = True
                End If
                EditNormalize()
            End If
        End If

        ' A key that did not set Shift ends any selection, and a full redraw clears the block that
        ' was shown. A block spanning rows needs a full redraw while it grows.
        If Not Shift Then
            If EditInfo.HasBlock Then EditInfo.ShowAll = True
            EditInfo.HasBlock = False
        Else
            If EditInfo.BlockStartY <> EditInfo.BlockEndY Then
                EditInfo.ShowAll = True
            End If
        End If

    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Until EditInfo.FontSize is nonzero, resizing does nothing. Otherwise the window size
        ' minus the status strip is stored and FontSize is assigned again with its own value.
        Dim FontSize As Integer = EditInfo.FontSize

        If Not (FontSize = 0) Then
            EditInfo.WinX = Me.ClientSize.Width
            EditInfo.WinY = Me.ClientSize.Height - StatusStrip1.Height
            EditInfo.FontSize = FontSize

            ' With the proofreader on, MaxX is reduced by the length of the proof text that
            ' EditCalcProof gives for the minimal line "1 ".
            If ProofEnabled Then EditInfo.MaxX -= EditCalcProof("1 ", ProofFunction).Length

            EditInfo.ShowAll = True
        End If
    End Sub


    Private Sub frmMain_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim x As Integer = -1
        Dim y As Integer = -1

        ' Pixels map to cells by dividing both axes by FontSize, and the rows start at MinY. With
        ' FontSize 16, a click at (50, MinY + 40) gives cell (3, 2). Rows below the listing's last
        ' line are ignored.
        x = Math.Truncate(e.Location.X / EditInfo.FontSize)
        y = Math.Truncate((e.Location.Y - MinY) / EditInfo.FontSize)
        If y + EditInfo.OffY <= MaxEditLine Then
            EditInfo.Y = y
            EditInfo.X = x
            EditInfo.ShowLine = True
        End If
    End Sub

    Private Sub frmMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Paint draws nothing here and only flags the whole listing for redrawing.
        EditInfo.ShowAll = True
    End Sub

    Private Sub frmMain_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        Dim x As Integer = -1
        Dim y As Integer = -1

        x = Math.Truncate(e.Location.X / EditInfo.FontSize)
        y = Math.Truncate((e.Location.Y - MinY) / EditInfo.FontSize)

        ' In label mode a double-click looks for a label name; otherwise it looks for a line
        ' number under the clicked cell.
        If EditInfo.IsLabel Then
            JumpToLabel(x, y)
        Else
            JumpToLine(x, y)
        End If
    End Sub

    ''' <summary>
    ''' Returns the number under cell x, y. It gives 0 when the row lies outside the listing, -1
    ''' when there is no number there or the digits do not convert, and any value below -1 that
    ''' GetLineNr returns for the row.
    ''' </summary>
    Private Function GetJumpLineNo(ByVal x As Integer, ByVal y As Integer) As Integer
        Dim s As String
        Dim i, j As Integer
        Dim ok As Boolean
        Dim LineNo As Integer
        Dim c As String

        If y + EditInfo.OffY <= MaxEditLine And y >= 0 Then
            c = EditLines(y + EditInfo.OffY).Line
            LineNo = GetLineNr(c, False)
            If LineNo >= -1 Then

                s = ""
                i = x + EditInfo.OffX
                If i >= 0 And i < c.Length Then
                    ' A number is only found when the clicked character is a digit. The scan walks
                    ' left to the first digit of the run. In "10 GOTO 250", a click at index 9
                    ' stops at i = 8.
                    ok = (InStr("01234567890", c.Substring(i, 1)) <> 0)
                    If ok Then
                        While ok
                            i = i - 1
                            If i >= 0 Then
                                ok = (InStr("01234567890", c.Substring(i, 1)) <> 0)
                            Else
                                ok = False
                            End If
                        End While
                        i = i + 1

                        ' The right scan starts one past the clicked position and stops on the
                        ' first non-digit or at the last character. In "10 GOTO 250" it reaches j
                        ' = 10, so s = "250".
                        j = x + EditInfo.OffX + 1
                        If j < c.Length - 1 Then
                            ok = (InStr("01234567890", c.Substring(j, 1)) <> 0)
                            While ok
                                j = j + 1
                                If j >= c.Length Then
                                    j = c.Length - 1
                                    ok = False
                                Else
                                    ok = (InStr("01234567890", c.Substring(j, 1)) <> 0)
                                End If
                            End While
                        Else
                            j = c.Length - 1
                        End If

                        ' When the right scan stopped on a non-digit, it steps back so the
                        ' substring ends on the number's last digit.
                        If (InStr("01234567890", c.Substring(j, 1)) = 0) Then j = j - 1
                        s = c.Substring(i, j - i + 1)
                        If Not s = "" Then
                            Try
                                ' The implicit String to Integer conversion can fail, for example
                                ' on a run of digits too long for Integer, and the Catch turns
                                ' that into -1.
                                LineNo = s
                            Catch ex As Exception
                                LineNo = -1
                            End Try
                        Else
                            LineNo = -1
                        End If
                    Else
                        LineNo = -1
                    End If
                Else
                    LineNo = -1
                End If
            End If
        End If

        Return LineNo
    End Function

    ''' <summary>
    ''' F9: saves to the current file. Without a file name, this goes through Save As; the crunch
    ''' flag is the "Crunch lines" check mark.
    ''' </summary>
    Private Sub SavePrg()
        If Not (FileInfo.FName = "") Then
            SavePrgFile(FileInfo.FName, CrunchLinesToolStripMenuItem1.Checked)
            EditInfo.ShowAll = True
        Else
            SaveToolStripMenuItem_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Double-click or "Jump to ..." on a line number: the cursor row goes onto BackJump and the
    ''' cursor moves to that line. Cells outside the listing or not on a number do nothing.
    ''' </summary>
    Private Sub JumpToLine(ByVal x As Integer, ByVal y As Integer)
        Dim LineNo As Integer = GetJumpLineNo(x, y)

        ' GetJumpLineNo gives 0 for rows outside the listing, so those are left out here.
        If LineNo >= 0 And y >= 0 And y + EditInfo.OffY <= MaxEditLine Then
            BackJump.Add(EditInfo.Y + EditInfo.OffY)
            EditJumpTo(LineNo)
            EditInfo.ShowAll = True
        End If
    End Sub

    ''' <summary>
    ''' Label mode: the name under the cell x, y (letters, digits and "_") is looked up as a label
    ''' line "NAME:", and the cursor moves there. A name followed by "=" before the next ":" is an
    ''' assignment and is not taken.
    ''' </summary>
    Private Sub JumpToLabel(ByVal x As Integer, ByVal y As Integer)
        Dim Label As String = GetJumpLabel(x, y)

        If Label <> "" AndAlso LabelExists(Label) Then
            BackJump.Add(EditInfo.Y + EditInfo.OffY)
            EditJumpToLabel(Label)
            EditInfo.ShowAll = True
        End If
    End Sub

    ''' <summary>
    ''' Returns "NAME:" for the name under the cell x, y, or "" when there is none.
    ''' </summary>
    Private Function GetJumpLabel(ByVal x As Integer, ByVal y As Integer) As String
        Dim c As String
        Dim i, j As Integer

        ' Rows outside the listing and clicks past the line's end give "".
        If y < 0 Or y + EditInfo.OffY > MaxEditLine Then Return ""
        c = EditLines(y + EditInfo.OffY).Line
        i = x + EditInfo.OffX
        If i < 0 Or i >= c.Length Then Return ""
        j = i
        ' j runs right and i runs left over letters, digits and "_" around the clicked cell. If j
        ' does not move, the clicked character is not part of a name. In "GOSUB DRAW_BOX", a click
        ' in DRAW returns "DRAW_BOX:".
        Do While j < c.Length AndAlso (Char.IsLetterOrDigit(c, j) Or c.Substring(j, 1) = "_")
            j = j + 1
        Loop
        Do While i > 0 AndAlso (Char.IsLetterOrDigit(c, i - 1) Or c.Substring(i - 1, 1) = "_")
            i = i - 1
        Loop
        If j = x + EditInfo.OffX OrElse Not Check4Label(c, i) Then Return ""
        Return c.Substring(i, j - i) + ":"
    End Function

    Private Function LabelExists(ByVal Label As String) As Boolean
        Dim exists As Boolean = False
        Dim i As Integer

        ' Only a line that begins with the exact text "NAME:" counts. A line "DRAW_BOXES:" does
        ' not match "DRAW_BOX:", and an indented "  DRAW_BOX:" is not found either. The search
        ' stops at the first match.
        For i = 0 To MaxEditLine
            If EditLines(i).Line.Length >= Label.Length Then
                If EditLines(i).Line.Substring(0, Label.Length) = Label Then
                    exists = True
                    Exit For
                End If
            End If
        Next

        Return exists
    End Function

End Class

' Renders the editor text onto the form with per-character syntax colours and a blinking cursor,
' and applies typed characters and wheel scrolling to the shared EditInfo state. A timer tick
' drives it all. Each tick applies a pending character through InsertChar and advances the blink
' counter. It then redraws either the whole window through ShowText or only the cursor rows
' through ShowLine, depending on the ShowAll and ShowLine flags. Both renderers pass each row to
' ShowOneLine, which scans characters left to right while tracking string, remark, DATA and number
' state, and draws glyphs from imgChars indexed by code, font, size and colour. LastCurLine
' remembers the row drawn with the inverted cursor so the next partial redraw can restore it.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "private functions"

    ''' <summary>
    ''' Draws document row y, choosing a colour index per character: 0 plain, 1 keyword token, 2
    ''' string, 3 number or label, 4 remark, 5 selected block. Column i and row y are document
    ''' coordinates; OffX and OffY turn them into cells of FontSize pixels, shifted down by MinY.
    ''' With ShowSpace False, spaces are not drawn, which relies on the caller having cleared the
    ''' background.
    ''' </summary>
    Private Sub ShowOneLine(ByVal myGraphic As Graphics, ByVal Zeile As String, ByVal y As Integer, ByVal ShowSpace As Boolean)
        Dim AscCode As Integer
        Dim SizeIndex As Integer
        Dim Token As String
        Dim AktColor As Integer
        Dim InString As Boolean = False
        Dim CheckDec As Boolean
        Dim InRem As Boolean = False
        Dim InData As Boolean
        Dim TokenStart As Integer = -1
        Dim DecStart As Integer
        Dim DecEnd As Integer
        Dim sShow As String = ""
        Dim DontShowInv As Boolean = False

        ' Font size 8 selects the 8x8 glyphs, index 1 of imgChars' third index, and every other
        ' size the 16x16 glyphs, index 0.
        If EditInfo.FontSize = 8 Then
            SizeIndex = 1
        Else
            SizeIndex = 0
        End If

        ' In label mode only a line ending in ':' starts with CheckDec set, so its text up to the
        ' colon is coloured 3. Otherwise CheckDec starts set so leading digits are coloured 3, and
        ' a proof value may be computed for the row.
        If EditInfo.IsLabel Then
            If Zeile.Trim.Length > 0 Then
                CheckDec = (Zeile.Trim.Substring(Zeile.Trim.Length - 1, 1) = ":")
            Else
                CheckDec = False
            End If
        Else
            CheckDec = True
            If ProofEnabled Then
                sShow = EditCalcProof(Zeile, ProofFunction)
            End If
        End If
        AktColor = 0
        InData = False
        ' Characters left of OffX are scanned but not drawn, so string, remark and token state
        ' stays correct when the row is scrolled sideways; only MaxX columns are drawn.
        For i As Integer = 0 To Zeile.Length - 1
            If i - EditInfo.OffX < EditInfo.MaxX Then
                AscCode = Asc(Zeile.Substring(i, 1))
                AscCode = AsciiToCBM(AscCode)

                ' At the cursor cell during the visible blink phase, overwrite mode flips bit 7 to
                ' pick the reversed glyph (65 becomes 193, 193 becomes 65). Insert mode keeps the
                ' glyph and draws a narrow bar over its left edge afterwards.
                If EditInfo.Inv Then
                    If i = EditInfo.X + EditInfo.OffX And y = EditInfo.Y + EditInfo.OffY Then
                        If EditInfo.Insert Then
                            DontShowInv = True
                        Else
                            If AscCode > 127 Then
                                AscCode = AscCode - 128
                            Else
                                AscCode = AscCode + 128
                            End If
                        End If
                    End If
                End If

                ' Block selection overrides all other colouring. While i is still inside a keyword
                ' already found (i <= TokenStart), the token keeps colour 1 and no new lookup is
                ' made.
                If EditIsInBlock(i, y) Then
                    AktColor = 5
                ElseIf i <= TokenStart Then
                    AktColor = 1
                Else
                    TokenStart = -1
                    ' Once a remark starts, every later character in the row is colour 4. An
                    ' opening quote is coloured 2 before InString is toggled below, and a closing
                    ' quote is coloured 2 while InString is still set.
                    If InRem Then
                        AktColor = 4
                    ElseIf InString Or (AscCode And 127) = 34 Then
                        AktColor = 2
                    Else
                        Dim vTokenType As Integer

                        ' After DATA, no keyword lookup happens until a ':' ends the statement.
                        If InData Then
                            Token = ""
                            If (AscCode And 127) = 58 Then
                                InData = False
                            End If
                        Else
                            Token = GetToken(Zeile.Substring(i))
                            vTokenType = CheckToken(Token)
                        End If
                        If Token = "rem" Then
                            InRem = True
                            CheckDec = False
                        ElseIf Token = "data" Then
                            CheckDec = False
                            InData = True
                        ElseIf Token <> "" Then
                            ' A token with a nonzero line type turns on number colouring, unless
                            ' an '=' comes before the next ':' in the rest of the row measured
                            ' from the token start. For a rest like "x a=1:y", '=' at 3 precedes
                            ' ':' at 5, so CheckDec is cleared.
                            If GetLineType(vTokenType) <> 0 Then
                                CheckDec = True
                                DecStart = Zeile.Substring(i).IndexOf("=")
                                If DecStart > -1 Then
                                    DecEnd = Zeile.Substring(i).IndexOf(":")
                                    If DecEnd = -1 Then
                                        DecEnd = Zeile.Substring(i).Length
                                    End If
                                    If DecStart < DecEnd Then
                                        CheckDec = False
                                    End If
                                End If
                            Else
                                CheckDec = False
                            End If
                        Else
                            ' An apostrophe starts a remark only when HasSimpleRem is set or in
                            ' label mode.
                            If AscCode = 39 And (HasSimpleRem Or EditInfo.IsLabel = True) Then
                                InRem = True
                                CheckDec = False
                            End If
                        End If
                        ' TokenStart becomes the token's last index: a 4-character token at i=10
                        ' gives 13, so columns 11 to 13 take the i <= TokenStart branch.
                        If Token <> "" Then
                            TokenStart = i + Token.Length - 1
                            AktColor = 1
                        ElseIf EditInfo.IsLabel Then
                            ' In label mode the colon ending the label is drawn plain and ends
                            ' label colouring.
                            If CheckDec Then
                                If AscCode = 58 Then
                                    CheckDec = False
                                    AktColor = 0
                                Else
                                    AktColor = 3
                                End If
                            Else
                                AktColor = 0
                            End If
                        ElseIf AscCode >= 48 And AscCode < 58 And CheckDec Then
                            AktColor = 3
                        Else
                            AktColor = 0
                            If CheckDec And ((AscCode And 127) <> 44) And ((AscCode And 127) <> 32) Then
                                CheckDec = False
                            End If
                        End If
                    End If
                    If (AscCode And 127) = 34 Then
                        InString = Not InString
                    End If
                End If

                If i >= EditInfo.OffX Then
                    ' ShowText clears its bitmap first, so blanks need no glyph. ShowLine draws
                    ' straight onto the window and passes ShowSpace True, so spaces overwrite what
                    ' was there.
                    If AscCode <> 32 Or ShowSpace Then
                        myGraphic.DrawImageUnscaled(imgChars(AscCode, EditInfo.FontNr, SizeIndex, AktColor), (i - EditInfo.OffX) * EditInfo.FontSize, (y - EditInfo.OffY) * EditInfo.FontSize + MinY)
                    End If
                    If DontShowInv Then
                        ' The bar is white over a reversed glyph (code above 127) and black
                        ' otherwise.
                        If AscCode > 127 Then
                            myGraphic.DrawRectangle(Pens.White, (i - EditInfo.OffX) * EditInfo.FontSize, (y - EditInfo.OffY) * EditInfo.FontSize + MinY, 1, EditInfo.FontSize - 1)
                        Else
                            myGraphic.DrawRectangle(Pens.Black, (i - EditInfo.OffX) * EditInfo.FontSize, (y - EditInfo.OffY) * EditInfo.FontSize + MinY, 1, EditInfo.FontSize - 1)
                        End If
                        DontShowInv = False
                    End If
                End If
            End If
        Next i

        ' The proof value is drawn in the columns after the MaxX visible ones, in colour 3, with
        ' 128 added to each code so it appears reversed.
        If sShow <> "" Then
            AktColor = 3
            For i As Integer = 0 To sShow.Length - 1
                AscCode = Asc(sShow.Substring(i, 1))
                AscCode += 128
                myGraphic.DrawImageUnscaled(imgChars(AscCode, EditInfo.FontNr, SizeIndex, AktColor), (EditInfo.MaxX + i) * EditInfo.FontSize, (y - EditInfo.OffY) * EditInfo.FontSize + MinY)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Redraws all visible rows into an offscreen WinX by WinY bitmap, copies it to the form in one
    ''' call, and reports the elapsed milliseconds. Nothing happens while either size is zero.
    ''' </summary>
    Private Sub ShowText()
        Dim myBitmap As Bitmap
        Dim EndLine As Integer
        Dim myGraphic As Graphics
        Dim myWatch As New Stopwatch

        If EditInfo.WinX > 0 And EditInfo.WinY > 0 Then
            myWatch.Start()
            myBitmap = New Bitmap(EditInfo.WinX, EditInfo.WinY)
            myGraphic = Graphics.FromImage(myBitmap)
            myGraphic.Clear(myConfig.shBackColors(0))
            EditInfo.ShowAll = False

            ' The loop below is inclusive, so up to MaxY+1 rows are drawn, clamped to MaxEditLine.
            EndLine = EditInfo.OffY + EditInfo.MaxY

            If EndLine > MaxEditLine Then EndLine = MaxEditLine

            ' LastCurLine is cleared and then set to the cursor row only if the cursor was drawn
            ' inverted, so the next ShowLine restores just that row.
            EditInfo.LastCurLine = -1

            For i As Integer = EditInfo.OffY To EndLine
                Dim yLine As String = EditLines(i).Line

                ' The cursor row is padded to the right edge because ShowOneLine only visits
                ' existing characters; without padding, a cursor past the end of the text would
                ' not be drawn.
                If i - EditInfo.OffY = EditInfo.Y Then
                    yLine = yLine.PadRight(EditInfo.MaxX + EditInfo.OffX)
                End If
                ShowOneLine(myGraphic, yLine, i, False)
            Next i

            If EditInfo.Inv Then
                EditInfo.LastCurLine = EditInfo.Y + EditInfo.OffY
            End If

            myGraphic.Dispose()
            myGraphic = Graphics.FromHwnd(Me.Handle)
            myGraphic.DrawImageUnscaled(myBitmap, 0, 0)
            myGraphic.Dispose()
            myBitmap.Dispose()
            myWatch.Stop()
            ToolStripStatusLabel1.Text = myWatch.ElapsedMilliseconds.ToString & " ms"
            EditInfo.Changed = False
        End If
    End Sub

    ''' <summary>
    ''' Repaints only the cursor row and the row last drawn with the inverted cursor, straight onto
    ''' the window, for blinking and one-row edits. Rows are padded so trailing spaces erase stale
    ''' glyphs.
    ''' </summary>
    Private Sub ShowLine()
        Dim myGraphic As Graphics
        Dim myWatch As New Stopwatch

        myWatch.Start()
        myGraphic = Graphics.FromHwnd(Me.Handle)
        ' Only the visible rows OffY to OffY+MaxY-1 are considered, so a LastCurLine scrolled out
        ' of view is not drawn.
        For i As Integer = EditInfo.OffY To EditInfo.OffY + EditInfo.MaxY - 1
            If i = EditInfo.Y + EditInfo.OffY Or i = EditInfo.LastCurLine Then
                Dim yLine As String = EditLines(i).Line
                yLine = yLine.PadRight(EditInfo.MaxX + EditInfo.OffX)
                ShowOneLine(myGraphic, yLine, i, True)
            End If
        Next i

        If EditInfo.Inv Then
            EditInfo.LastCurLine = EditInfo.Y + EditInfo.OffY
        End If
        myGraphic.Dispose()
        myWatch.Stop()

        ToolStripStatusLabel1.Text = myWatch.ElapsedMilliseconds.ToString & " ms"
        EditInfo.ShowLine = False
        EditInfo.Changed = False
    End Sub

    ''' <summary>
    ''' Puts AscKey at the cursor's document position and sets the flag for the redraw that is
    ''' needed.
    ''' </summary>
    Private Sub InsertChar(ByVal AscKey As Integer)
        Dim LineNr As Integer
        Dim ColNr As Integer

        ' Codes 97 to 127 are shifted up by 96, so 97 becomes 193. A resulting 222, whether from
        ' 126 or passed in directly, is stored as 255.
        If AscKey > 96 And AscKey < 128 Then
            AscKey += 96
        End If
        LineNr = EditInfo.OffY + EditInfo.Y
        ColNr = EditInfo.OffX + EditInfo.X
        If AscKey = 222 Then
            AscKey = 255
        End If
        ' With the cursor beyond the line end, the line is padded with spaces up to ColNr and the
        ' character appended. Only this row changes, so a single-row redraw is enough.
        If ColNr > EditLines(LineNr).Line.Length Then
            EditLines(LineNr).Line = EditLines(LineNr).Line.PadRight(ColNr) & Chr(AscKey)
            EditInfo.ShowLine = True
        ElseIf EditInfo.Insert Then
            ' Insert mode refuses the character once the line has reached MaxLength.
            If EditLines(LineNr).Line.Length < myConfig.MaxLength Then
                EditLines(LineNr).Line = EditLines(LineNr).Line.Substring(0, ColNr) & Chr(AscKey) & EditLines(LineNr).Line.Substring(ColNr)
                EditInfo.ShowAll = True
            End If
        Else
            If ColNr < EditLines(LineNr).Line.Length Then
                EditLines(LineNr).Line = EditLines(LineNr).Line.Substring(0, ColNr) & Chr(AscKey) & EditLines(LineNr).Line.Substring(ColNr + 1)
            Else
                EditLines(LineNr).Line = EditLines(LineNr).Line.Substring(0, ColNr) & Chr(AscKey)
            End If
            EditInfo.ShowAll = True
        End If
        ' Padding or overwriting at the end can push the line past MaxLength, so it is cut back
        ' here.
        If EditLines(LineNr).Line.Length > myConfig.MaxLength Then
            EditLines(LineNr).Line = EditLines(LineNr).Line.Substring(0, myConfig.MaxLength)
        End If
        EditRight()
        EditInfo.Changed = True
    End Sub

    Private Sub ShowHelp()
        My.Forms.dlgHelp.ShowDialog()
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' inTimer marks a running tick. A character queued in EditInsChar (-1 means none) is inserted
    ''' here, so text changes and redraws happen in the same tick.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        inTimer = True
        If EditInsChar <> -1 Then
            InsertChar(EditInsChar)
            EditInsChar = -1
        End If
        ' The cursor changes phase every BlinkCounter ticks: with BlinkCounter 5, every fifth tick
        ' flips Inv and asks for a row redraw.
        EditInfo.InvCnt += 1
        If EditInfo.InvCnt = myConfig.BlinkCounter Then
            EditInfo.InvCnt = 0
            EditInfo.Inv = Not EditInfo.Inv
            EditInfo.ShowLine = True
        End If
        ' A full redraw takes precedence over a row redraw. It restarts the blink cycle with the
        ' cursor visible, so the cursor shows at once after an edit or scroll.
        If EditInfo.ShowAll Then
            If EditInfo.ShowAll Then
                EditInfo.Inv = True
                EditInfo.InvCnt = 0
            End If
            ShowText()
        ElseIf EditInfo.ShowLine Then
            ShowLine()
        End If
        ' Line and column are shown 1-based and include the scroll offsets.
        ToolStripStatusLabel2.Text = "Line " + (EditInfo.Y + EditInfo.OffY + 1).ToString + " / Column " + (EditInfo.X + EditInfo.OffX + 1).ToString
        inTimer = False
    End Sub

    Private Sub frmMain_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Dim nOff As Integer
        Dim SystemLines As Integer
        Dim myLines As Integer
        Dim OldOffY As Integer

        OldOffY = EditInfo.OffY
        SystemLines = SystemInformation.MouseWheelScrollLines
        ' Each wheel notch reports Delta 120, so one notch toward the user with 3 scroll lines
        ' gives 3 rows down. CInt rounds, so Delta 20 with 3 lines gives -0.5, which rounds to 0
        ' and scrolls nothing.
        myLines = CInt(-e.Delta * SystemLines / 120)

        If myLines <> 0 Then
            EditInfo.OffY += myLines
            ' OffY is limited so the last window row sits at MaxEditLine, then kept at least 0. Y
            ' is shifted by the amount actually scrolled so the cursor stays on the same document
            ' line.
            If EditInfo.OffY + EditInfo.MaxY > MaxEditLine Then EditInfo.OffY = MaxEditLine - EditInfo.MaxY + 1
            If EditInfo.OffY < 0 Then EditInfo.OffY = 0
            nOff = EditInfo.OffY - OldOffY
            EditInfo.Y -= nOff
            EditInfo.ShowAll = True
        End If
    End Sub

#End Region

#Region "GetKeyState"

    ''' <summary>
    ''' Fills a static buffer, reused between calls, with the state of every key, and returns False
    ''' when that call fails. Key is used directly as the index into the buffer.
    ''' </summary>
    Private Function GetKeyState(ByVal Key As Keys) As Boolean
        Static KeyState(0 To 256) As Byte

        If GetKeyboardState(KeyState) Then
            ' The high bit marks a key that is down; the low bit only toggles with each press.
            Return (KeyState(Key) And &H80) <> 0
        End If

        Return False
    End Function

#End Region

End Class

''' <summary>
''' Replacement for old Searchbox
''' </summary>
Public Class frmSearch

    ''' <summary>
    ''' Local variables used here
    ''' </summary>
    Dim sSearch As String
    ''' <summary>
    ''' Replacement text, edited in the same way as sSearch whenever lSearch is False.
    ''' </summary>
    Dim sReplace As String
    ''' <summary>
    ''' Cursor index into whichever field lSearch selects. It is kept between 0 and that field's
    ''' length, because AddKey and backspace slice the string at this index.
    ''' </summary>
    Dim AktPos As Integer
    ''' <summary>
    ''' True inserts at the cursor; False overwrites the character under it (see AddKey).
    ''' </summary>
    Dim lInsert As Boolean
    ''' <summary>
    ''' True when the search field is active, False when the replace field is active.
    ''' </summary>
    Dim lSearch As Boolean

    ''' <summary>
    ''' No replace permitted ?
    ''' </summary>
    Public SearchOnly As Boolean

    ''' <summary>
    ''' Zeichensatz zeichnen...
    ''' </summary>
    Private Sub ShowCharset()
        Dim g As Graphics
        Dim y As Integer
        Dim x As Integer
        Dim i As Integer

        ' Drawing goes straight onto the form's window rather than through a paint buffer, so
        ' every Show* routine redraws its own area each time it runs.
        g = Graphics.FromHwnd(Me.Handle)

        ' Lays out a 16 x 16 grid of the 256 glyphs in 16-pixel cells, covering pixels 0 to 255 on
        ' both axes. InsertChar maps mouse clicks back to this grid.
        For y = 0 To 15
            For x = 0 To 15
                g.DrawImage(imgChars(y * 16 + x, EditInfo.FontNr, 0, 0), x * 16, y * 16)
            Next
        Next

        Dim s As String

        ' Labels are drawn at y 270 and 320. The fields sit just below them, at y 290 and 340;
        ' MouseClick hit-tests those same rows.
        s = "SEARCH FOR:"
        For x = 0 To s.Length - 1
            i = Asc(s.Substring(x, 1))
            i = AsciiToCBM(i)
            g.DrawImage(imgChars(i, EditInfo.FontNr, 0, 0), x * 16, 270)
        Next
        If Not SearchOnly Then
            s = "REPLACE WITH:"
            For x = 0 To s.Length - 1
                i = Asc(s.Substring(x, 1))
                i = AsciiToCBM(i)
                g.DrawImage(imgChars(i, EditInfo.FontNr, 0, 0), x * 16, 320)
            Next
        End If

        ' Both fields are redrawn here so that a repaint of the form restores them as well.
        ShowSearch()
        ShowReplace()

        g.Dispose()
    End Sub

    Private Sub frmSearch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each time the form opens it starts in insert mode, with an empty search field active and
        ' the cursor at 0.
        sSearch = ""
        sReplace = ""
        lInsert = True
        AktPos = 0
        lSearch = True

        If SearchOnly Then
            lblInfo.Text = "Return to search, ESC to cancel"
        Else
            lblInfo.Text = "Return to replace all, ESC to cancel"
        End If

    End Sub

    Private Sub frmSearch_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ShowCharset()
    End Sub

    Private Sub ShowSearch()
        Dim g As Graphics
        Dim i As Integer
        Dim a As Integer

        g = Graphics.FromHwnd(Me.Handle)

        ' Always draws exactly 16 cells. Positions past the end of the text are drawn as code 32,
        ' so characters beyond the 16th are not shown.
        For i = 0 To 15
            If i > sSearch.Length - 1 Then
                a = 32
            Else
                a = Asc(sSearch.Substring(i, 1))
            End If
            a = AsciiToCBM(a)
            ' The cursor cell is drawn with its code shifted by 128 after AsciiToCBM, for example
            ' 65 becomes 193 and 200 becomes 72. With the cursor at the end of the text, the
            ' shifted blank cell is what appears.
            If lSearch AndAlso i = AktPos Then
                If a > 127 Then
                    a = a - 128
                Else
                    a = a + 128
                End If
            End If
            g.DrawImage(imgChars(a, EditInfo.FontNr, 0, 0), i * 16, 290)
        Next

        g.Dispose()
    End Sub

    Private Sub ShowReplace()
        ' In search-only mode the replace row at y 340 is never drawn.
        If SearchOnly Then Exit Sub

        Dim g As Graphics
        Dim i As Integer
        Dim a As Integer

        g = Graphics.FromHwnd(Me.Handle)

        For i = 0 To 15
            If i > sReplace.Length - 1 Then
                a = 32
            Else
                a = Asc(sReplace.Substring(i, 1))
            End If
            a = AsciiToCBM(a)
            If Not lSearch AndAlso i = AktPos Then
                If a > 127 Then
                    a = a - 128
                Else
                    a = a + 128
                End If
            End If
            g.DrawImage(imgChars(a, EditInfo.FontNr, 0, 0), i * 16, 340)
        Next

        g.Dispose()
    End Sub

    ''' <summary>
    ''' Puts the key in at the cursor, over the character there when insert mode is off. A code of
    ''' 0 adds nothing and leaves the cursor alone.
    ''' </summary>
    Private Function AddKey(ByVal sOrg As String, ByVal AscKey As Integer) As String
        If AscKey > 0 Then
            ' With "ABC" and AktPos 1, insert mode gives "A" & "X" & "BC" = "AXBC", while
            ' overwrite gives "AXC". At the end of the text, Math.Min keeps the second Substring
            ' in range, so overwrite appends.
            sOrg = sOrg.Substring(0, AktPos) & Chr(AscKey) & sOrg.Substring(Math.Min(sOrg.Length, AktPos + If(lInsert, 0, 1)))
            AktPos += 1
        End If
        Return sOrg
    End Function

    Private Sub frmSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim Key As Integer
        Dim s As String

        ' Key handling works on this copy of the active field, and the result is written back at
        ' the end of the routine.
        If lSearch Then
            s = sSearch
        Else
            s = sReplace
        End If

        ' Exactly Shift+Ctrl switches FontNr between 0 and 1 and flags the editor to redraw. The
        ' same key then still goes through ScanToAscii below with Col 3.
        If e.Modifiers = (Keys.Shift Or Keys.Control) Then
            EditInfo.FontNr = 1 - EditInfo.FontNr
            EditInfo.ShowAll = True
            EditInfo.Changed = True
            ShowSearch()
            ShowReplace()
            ShowCharset()
        End If

        Dim Col As Integer

        ' Col is a modifier mask with Shift = 1, Ctrl = 2 and Alt = 4, so Shift+Alt gives 5.
        Col = 0
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then
            Col = 1
        End If
        If (e.Modifiers And Keys.Control) = Keys.Control Then
            Col += 2
        End If
        If (e.Modifiers And Keys.Alt) = Keys.Alt Then
            Col += 4
        ElseIf (e.Modifiers And Keys.Menu) = Keys.Menu Then
            Col += 4
        End If
        Key = 0
        ' Navigation and control keys are handled only when no modifier is held.
        If e.Modifiers = Keys.None Then
            Select Case e.KeyCode
                Case Keys.Tab
                    If Not SearchOnly Then
                        lSearch = Not lSearch
                        If lSearch Then
                            ' Switching fields puts the cursor at the end of the newly active
                            ' field.
                            AktPos = sSearch.Length
                        Else
                            AktPos = sReplace.Length
                        End If

                        ShowSearch()
                        ShowReplace()
                        Exit Sub
                    Else
                        ' Without a replace field, Tab is treated as a character key instead.
                        Key = ScanToAscii(e.KeyCode, Col)
                    End If
                Case Keys.Enter
                    If SearchOnly Then
                        ' Enter hands the current strings to EditSearch or EditReplace and then
                        ' closes the form.
                        EditSearch(sSearch, False)
                    Else
                        EditReplace(sSearch, sReplace)
                    End If

                    Me.Close()
                    Exit Sub
                Case Keys.Escape
                    Me.Close()
                    Exit Sub

                Case Keys.Insert
                    lInsert = Not lInsert

                Case Keys.Left
                    If AktPos > 0 Then AktPos -= 1
                Case Keys.Right
                    If AktPos < s.Length Then AktPos += 1
                Case Keys.Home
                    AktPos = 0
                Case Keys.End
                    AktPos = s.Length

                Case Else
                    Key = ScanToAscii(e.KeyCode, Col)
            End Select

            ' Cursor moves and insert toggles leave the text unchanged, so only the active field
            ' is redrawn.
            If Key = 0 Then
                If lSearch Then
                    ShowSearch()
                Else
                    ShowReplace()
                End If
            End If
        ElseIf (Not SearchOnly) And (Col = 1) And (e.KeyCode = Keys.Tab) Then
            ' Shift+Tab switches fields just as Tab does. Key stays 0, so the routine exits below.
            lSearch = Not lSearch
            AktPos = If(lSearch, sSearch, sReplace).Length
            ShowSearch()
            ShowReplace()
        Else
            Key = ScanToAscii(e.KeyCode, Col)
        End If

        ' A code of 0 means nothing was mapped, so the text is left alone.
        If Key = 0 Then Exit Sub
        ' Code 8 removes the character before the cursor. At AktPos 1, "AB" becomes "B".
        If Key = 8 Then
            If AktPos > 0 Then
                If AktPos = 1 Then
                    s = s.Substring(1)
                    AktPos = 0
                Else
                    ' Substring(AktPos) is empty when the cursor is at the end, so "AB" with
                    ' AktPos 2 gives "A". Spaces typed into the field stay.
                    s = s.Substring(0, AktPos - 1) & s.Substring(AktPos)
                    AktPos -= 1
                End If

            End If
        ElseIf Key <= 255 Then
            ' Codes above 255 are ignored.
            s = AddKey(s, Key)
        End If


        If lSearch Then
            sSearch = s
            ShowSearch()
        Else
            sReplace = s
            ShowReplace()
        End If
    End Sub

    Public Sub InsertChar(ByVal X As Integer, ByVal Y As Integer)
        Dim x1 As Integer
        Dim y1 As Integer
        Dim Ch As Integer

        ' Converts pixels to grid cells; X 35 gives column 2.
        x1 = Int(X / 16)
        y1 = Int(Y / 16)
        ' Clicks outside the 256-pixel grid, including on the labels and fields, are ignored.
        If x1 >= 16 Or y1 >= 16 Then Exit Sub

        Ch = GetAsciiFromPoke(x1 + y1 * 16)
        ' Codes 97 to 127 are moved up by 96, for example 100 becomes 196. Codes outside that
        ' range are inserted unchanged.
        If (Ch > 96) And (Ch < 128) Then Ch += 96

        If lSearch Then
            sSearch = AddKey(sSearch, Ch)
            ShowSearch()
        Else
            sReplace = AddKey(sReplace, Ch)
            ShowReplace()
        End If
    End Sub

    Private Sub frmSearch_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        ' A double-click on a glyph types it into the active field at the cursor.
        InsertChar(e.Location.X, e.Location.Y)
    End Sub

    Private Sub frmSearch_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim y As Integer

        ' A single click on a field's row makes that field active, with the cursor at its end.
        ' This only applies when a replace field exists.
        If SearchOnly Then Exit Sub

        y = e.Location.Y
        ' The search row spans y 290 to 305, matching where ShowSearch draws.
        If (y >= 290) And (y < 290 + 16) Then
            If lSearch = False Then
                lSearch = True
                AktPos = sSearch.Length
                ShowSearch()
                ShowReplace()
            End If
        End If
        If (y >= 340) And (y < 340 + 16) Then
            If lSearch = True Then
                lSearch = False
                AktPos = sReplace.Length
                ShowSearch()
                ShowReplace()
            End If
        End If
    End Sub

End Class

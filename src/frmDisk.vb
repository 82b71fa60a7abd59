''' <summary>
''' Shows the directory of the open disk image as a grid of 16-pixel character cells and lets the
''' user pick or type a file name, which it hands back through DiskSelFile and DiskSelType. Paint
''' and most state changes go through ShowDir, which redraws the header, the visible slice of
''' non-scratched entries and the name line, and recounts MaxEntry. While a row is highlighted (AktY
''' not -1), ShowDir copies that entry's name into FName, so editing keys clear AktY before they
''' repaint. Ok and Cancel set the outputs and close the form. With DirOnly set, the name line is
''' hidden and typed codes other than &amp;H12D are dropped.
''' </summary>
Public Class frmDisk

    ''' <summary>
    ''' Number of list rows on screen: rows 2 to 33, between the two header rows and the name line
    ''' at row 36.
    ''' </summary>
    Const MaxY As Integer = 32

    ''' <summary>
    ''' Number of rows scrolled off the top: screen row r shows the entry whose list row is r +
    ''' OffY.
    ''' </summary>
    Dim OffY As Integer
    ''' <summary>
    ''' Highlighted entry as a list row counted before scrolling, with the first entry at 2 because
    ''' of the two header rows, or -1 for none. Entry rows run from 2 to MaxEntry + 1.
    ''' </summary>
    Dim AktY As Integer
    ''' <summary>
    ''' Count of non-scratched entries, recomputed by each ShowDir; the 1 set in Load holds only
    ''' until the first paint.
    ''' </summary>
    Dim MaxEntry As Integer

    ''' <summary>
    ''' Text of the name line. AktPos is the cursor index in it, from 0 up to its length.
    ''' </summary>
    Dim FName As String
    Dim FType As Byte
    Dim AktPos As Integer
    Dim lInsert As Boolean

    ''' <summary>
    ''' Set by the caller before showing the form. When true, the name line is not drawn and the
    ''' cursor and text keys do nothing.
    ''' </summary>
    Public DirOnly As Boolean

    ''' <summary>
    ''' Draws s as l cells of 16 by 16 pixels from column x of row y, padding past the end of s with
    ''' spaces and cutting it at l. Inv flips bit 7 of every code, and the cursor cell at AktPos is
    ''' flipped once more, so inside an inverse field the cursor shows as a normal cell. fNr2 is
    ''' passed on as the last index of imgChars; the header and name lines pass 5.
    ''' </summary>
    Private Sub ShowString(ByVal s As String, ByVal x As Integer, ByVal y As Integer, ByVal l As Integer, ByVal myGraphic As System.Drawing.Graphics, ByVal Inv As Boolean, Optional ByVal fNr2 As Integer = 0, Optional ByVal ShowCursor As Boolean = False)
        Dim i As Integer
        Dim Cd As Integer

        For i = 0 To l - 1
            If i < s.Length Then
                Cd = Asc(s.Substring(i, 1))
                ' Code 160 is drawn as a space (screen code 32), like the padding, instead of being
                ' converted.
                If Cd = 160 Then
                    Cd = 32
                Else
                    Cd = AsciiToCBM(Cd)
                End If
            Else
                Cd = 32
            End If
            If Inv Then
                Cd = Cd Xor &H80
            End If
            ' The cursor may sit one past the text, e.g. AktPos 3 on "ABC" marks a padding cell,
            ' which is why the name field is 17 cells for names of up to 16 characters.
            If ShowCursor AndAlso i = AktPos Then
                Cd = Cd Xor &H80
            End If
            myGraphic.DrawImage(imgChars(Cd, EditInfo.FontNr, 0, fNr2), (x + i) * 16, y * 16)
        Next i
    End Sub

    ''' <summary>
    ''' Draws one entry row of 38 cells: blocks in columns 0-4, name in 7-22, type in 25-29 and
    ''' bytes in 32-37, lined up under the column titles. With Akt the name is drawn inverse and
    ''' also loaded into FName, FType and AktPos, which is how highlighting an entry fills the name
    ''' line.
    ''' </summary>
    Private Sub ShowFileInfo(ByVal Directory As clsDirEntry, ByVal y As Integer, ByVal myGraphic As System.Drawing.Graphics, ByVal Akt As Boolean)
        Dim s As String
        Dim x As Integer

        x = 0
        ' DEL entries show 0 blocks and 0 bytes whatever the entry holds.
        If Directory.FileType = clsDirEntry.FileTypeEnum.DEL Then
            s = "    0"
        Else
            s = Directory.NumBlocks.ToString.PadLeft(5)
        End If
        ShowString(s, 0, y, 5, myGraphic, False)
        x = x + 5 + 2
        ShowString(Directory.FileName, x, y, 16, myGraphic, Akt)
        If Akt Then
            FName = Directory.FileName
            FType = Directory.FileType
            ' The cursor is put after the last character, so typing appends.
            AktPos = FName.Length
        End If
        x = x + 16 + 2
        Select Case Directory.FileType
            Case clsDirEntry.FileTypeEnum.DEL
                s = "DEL"
            Case clsDirEntry.FileTypeEnum.PRG
                s = "PRG"
            Case clsDirEntry.FileTypeEnum.REL
                s = "REL"
            Case clsDirEntry.FileTypeEnum.SEQ
                s = "SEQ"
            Case Else
                s = "ILL"
        End Select
        ' The type cell is a lock mark, a scratch mark and three letters, e.g. a locked PRG gives
        ' "> PRG".
        If Directory.FileScratched Then
            s = "*" & s
        Else
            s = " " & s
        End If
        If Directory.FileLocked Then
            s = ">" & s
        Else
            s = " " & s
        End If
        ShowString(s, x, y, 5, myGraphic, False)
        x = x + 5 + 2
        If Directory.FileType = clsDirEntry.FileTypeEnum.DEL Then
            s = "     0"
        Else
            s = Directory.NumBytes.ToString.PadLeft(6)
        End If
        ShowString(s, x, y, 6, myGraphic, False)
    End Sub

    ''' <summary>
    ''' Draws straight onto the window rather than through PaintEventArgs, so the key and mouse
    ''' handlers can call it as well as Paint.
    ''' </summary>
    Private Sub ShowDir()
        Dim i As Integer
        Dim y As Integer
        Dim myGraphics As Graphics

        If DiskOpen Then

            MaxEntry = 0
            myGraphics = Graphics.FromHwnd(Me.Handle)
            ' Header: free blocks, disk name, ID, filler and DOS version, padded and then cut at
            ' 38 cells, drawn inverse.
            ShowString(DiskImage.FreeBlocks.ToString.PadRight(5) & "  " & DiskImage.BAM.DiskName.PadRight(16) & "  " & DiskImage.BAM.DiskID & DiskImage.BAM.Filler & DiskImage.BAM.DOSVersion & "        ", 0, 0, 38, myGraphics, True, 5)
            ShowString("BLOCKS    FILENAMES        TYPE  BYTES", 0, 1, 38, myGraphics, False, 5)
            ' y counts list rows from 2, like AktY, and advances only for non-scratched entries,
            ' so scratched entries take no row and are left out of MaxEntry.
            y = 2
            For i = 0 To DiskImage.DirEntries - 1
                If Not DiskImage.Directory(i).FileScratched Then
                    ' Only list rows OffY + 2 to OffY + 33 are drawn, at screen row y - OffY; e.g.
                    ' with OffY 3 the rows 5 to 36 appear on screen rows 2 to 33.
                    If (y >= OffY + 2) And ((y - OffY) < (34)) Then
                        ShowFileInfo(DiskImage.Directory(i), y - OffY, myGraphics, y = AktY)
                    End If
                    y = y + 1
                    MaxEntry = MaxEntry + 1
                End If
            Next i
            ' Drawn after the entries, so a name copied into FName during this same pass is the
            ' one that appears.
            If Not DirOnly Then
                ShowString("FILE: ", 0, 36, 6, myGraphics, True, 5)
                ShowString(FName, 7, 36, 17, myGraphics, True, 5, True)
            End If
            myGraphics.Dispose()
        Else
            ' Closed as cancelled, or the repaint after the message would show it again.
            MsgBox("No disk image attached!")
            Cancel()
        End If
    End Sub

    ''' <summary>
    ''' Redraws only the name line, for changes that touch only the text or the cursor.
    ''' </summary>
    Private Sub ShowFName()
        Dim myGraphics As Graphics

        If DiskOpen And Not DirOnly Then
            myGraphics = Graphics.FromHwnd(Me.Handle)
            ShowString("FILE: ", 0, 36, 6, myGraphics, True, 5)
            ShowString(FName, 7, 36, 17, myGraphics, True, 5, True)
            myGraphics.Dispose()
        End If
    End Sub

    Private Sub frmDisk_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ShowDir()
    End Sub

    ''' <summary>
    ''' AktY -1 starts with no highlight, and FName starts from the previous selection in
    ''' DiskSelFile with the cursor at 0.
    ''' </summary>
    Private Sub frmDisk_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OffY = 0
        AktY = -1
        MaxEntry = 1
        FName = DiskSelFile
        FType = 0
        lInsert = True
        AktPos = 0
    End Sub

    Private Sub frmDisk_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Dim WheelDelta As Integer
        Dim OldOffY As Integer
        Dim ScrollLines As Integer
        Dim dy As Integer

        OldOffY = OffY
        ScrollLines = SystemInformation.MouseWheelScrollLines
        ' Each 120-unit wheel notch moves one row whatever the system setting; a positive Delta
        ' gives -1 and scrolls up.
        ScrollLines = 1
        WheelDelta = CInt(-e.Delta * ScrollLines / 120)
        If WheelDelta <> 0 Then
            ' A wheel step is kept only while OffY + MaxY stays within MaxEntry, so the last page
            ' ends on the last entry. Otherwise OffY is restored.
            OffY = OffY + WheelDelta

            'Haben wir überhaupt mehr als eine Seite
            If (OffY + MaxY) <= MaxEntry Then
                If OffY >= MaxEntry Then OffY = MaxEntry - 1
                ' Example: with MaxEntry 40, OffY ranges from 0 to 8, and a step down from 8 gives
                ' 41 > 40 and is undone. A step up from OffY 0 passes the test as -1 and is
                ' clamped back to 0 here, leaving dy 0, so nothing is redrawn.
                If OffY < 0 Then OffY = 0
                dy = OffY - OldOffY
                If dy <> 0 Then
                    ShowDir()
                End If
            Else
                OffY = OldOffY
            End If
        End If
    End Sub

    Private Sub frmDisk_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim OldY As Integer

        OldY = AktY
        ' The list area lies below two header rows of 16 pixels; 34 * 16 is its bottom.
        If e.Y < (34 * 16) And e.Y >= (2 * 16) Then
            ' e.Y >> 4 is the screen row, and adding OffY gives the list row, e.g. OffY 4 and e.Y
            ' 40 give 2 + 4 = 6, the fifth shown entry.
            AktY = (e.Y >> 4) + OffY
            If AktY <> OldY Then
                ' Rows past the last entry (MaxEntry + 1) are rejected and the old highlight is
                ' kept. For an accepted row, the redraw loads its name into FName.
                If AktY < (MaxEntry + 2) Then
                    ShowDir()
                Else
                    AktY = OldY
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts FName in DiskSelFile even when no entry matches, and takes the type from any
    ''' non-scratched entry whose trimmed name equals FName exactly. With several matches the last
    ''' one wins; with none, DiskSelType gets FType as it stood, from the last highlighted entry or
    ''' 0 from Load.
    ''' </summary>
    Private Sub Ok()
        Dim i As Integer
        Dim doPopup As Boolean
        Dim TrackList As String

        doPopup = False

        TrackList = ""

        DiskSelFile = FName
        For i = 0 To DiskImage.DirEntries - 1
            If Not DiskImage.Directory(i).FileScratched Then
                If DiskImage.Directory(i).FileName.Trim = FName Then
                    FType = DiskImage.Directory(i).FileType
                    TrackList = DiskImage.Directory(i).TrackList
                End If
            End If
        Next i
        DiskSelType = FType

        If TrackList <> "" And doPopup Then
            MsgBox(TrackList)
        End If

        Me.Close()
    End Sub

    ''' <summary>
    ''' Clears both outputs so the caller sees no selection, then closes.
    ''' </summary>
    Private Sub Cancel()
        DiskSelFile = ""
        DiskSelType = 0

        Me.Close()
    End Sub

    Private Sub frmDisk_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim i As Integer
        Dim Key As Integer
        Dim Repaint As Boolean

        Repaint = False

        ' Ctrl+Shift together switches between the two fonts and marks EditInfo for a full redraw;
        ' the key still goes on to ScanToAscii below.
        If e.Modifiers = (Keys.Shift Or Keys.Control) Then
            EditInfo.FontNr = 1 - EditInfo.FontNr
            EditInfo.ShowAll = True
            EditInfo.Changed = True
            ShowDir()
        End If

        ' i passes the modifiers to ScanToAscii as bits: Shift 1, Ctrl 2, Alt 4.
        i = 0
        If (e.Modifiers And Keys.Shift) = Keys.Shift Then
            i = 1
        End If
        If (e.Modifiers And Keys.Control) = Keys.Control Then
            i = i + 2
        End If
        If (e.Modifiers And Keys.Alt) = Keys.Alt Then
            i = i + 4
        ElseIf (e.Modifiers And Keys.Menu) = Keys.Menu Then
            i = i + 4
        End If
        Key = 0
        If e.Modifiers = Keys.None Then
            Select Case e.KeyCode
                Case Keys.Enter, Keys.Return
                    Ok()
                    Exit Sub
                Case Keys.Escape
                    Cancel()
                    Exit Sub
                Case Keys.Insert
                    lInsert = Not lInsert
                Case Keys.Up
                    ' With no highlight (AktY -1), Up and Down do nothing, so a row must be
                    ' clicked first.
                    If AktY > 2 Then
                        AktY = AktY - 1
                        ' Keeps the highlight on screen: e.g. OffY 5 and AktY 7 going up gives
                        ' AktY 6, which is above the top row 7, so OffY becomes 4.
                        If AktY < OffY + 2 Then
                            OffY = AktY - 2
                        End If
                        Repaint = True
                    End If
                Case Keys.Down
                    ' This caps AktY at MaxEntry + 1, the last entry's row.
                    If AktY >= 2 And AktY <= MaxEntry Then
                        AktY = AktY + 1
                        ' The bottom visible row is OffY + MaxY + 1, e.g. with OffY 0, moving AktY
                        ' to 34 sets OffY to 1.
                        If AktY > OffY + MaxY + 1 Then
                            OffY = AktY - MaxY - 1
                        End If
                        Repaint = True
                    End If
                Case Keys.Left
                    If Not DirOnly Then
                        If AktPos > 0 Then
                            AktPos = AktPos - 1
                            ' The highlight is cleared before any redraw; otherwise ShowDir would
                            ' copy the entry name back into FName and move the cursor to its end,
                            ' undoing the edit.
                            If AktY <> -1 Then
                                AktY = -1
                                Repaint = True
                            End If
                        End If
                    End If
                Case Keys.Right
                    If Not DirOnly Then
                        ' The cursor may reach FName.Length, one past the last character.
                        If AktPos <= (FName.Length - 1) Then
                            AktPos = AktPos + 1
                            If AktY <> -1 Then
                                AktY = -1
                                Repaint = True
                            End If
                        End If
                    End If
                Case Keys.Home
                    If Not DirOnly Then
                        AktPos = 0
                        If AktY <> -1 Then
                            AktY = -1
                            Repaint = True
                        End If
                    End If
                Case Keys.End
                    If Not DirOnly Then
                        AktPos = FName.Length
                        If AktY <> -1 Then
                            AktY = -1
                            Repaint = True
                        End If
                    End If
                Case Else
                    Key = ScanToAscii(e.KeyCode, i)
                    ' In DirOnly mode every code except &H12D, the one that opens the BAM dialog,
                    ' is dropped.
                    If DirOnly AndAlso Key <> &H12D Then
                        Key = 0
                    End If
            End Select
            ' Keys that yield no code still redraw, so a cursor move or highlight change shows at
            ' once.
            If Key = 0 Then
                If Repaint Then
                    ShowDir()
                Else
                    ShowFName()
                End If
            End If
        Else
            Key = ScanToAscii(e.KeyCode, i)
            If DirOnly AndAlso Key <> &H12D Then
                Key = 0
            End If
        End If

        If Key <> 0 Then
            ' &H8 deletes the character before the cursor; at AktPos 1 that is the first
            ' character.
            If Key = &H8 Then
                If AktPos > 0 Then
                    If AktPos = 1 Then
                        FName = FName.Substring(1)
                        AktPos = 0
                    Else
                        ' Substring(AktPos) is empty when the cursor is at the end. Example: "AB"
                        ' with AktPos 2 gives "A". Spaces of the name stay.
                        FName = FName.Substring(0, AktPos - 1) & FName.Substring(AktPos)
                        AktPos = AktPos - 1
                    End If
                    If AktY <> -1 Then
                        AktY = -1
                        Repaint = True
                    End If
                End If
            ElseIf Key > 255 Then
                ' Codes above 255 are commands rather than characters: &H106 deletes the character
                ' under the cursor and leaves the cursor in place, and &H12D opens dlgBAM on the
                ' disk's BAM map.
                If Key = &H106 Then
                    If AktPos < FName.Length Then
                        FName = FName.Substring(0, AktPos) & FName.Substring(AktPos + 1)
                        If AktY <> -1 Then
                            AktY = -1
                            Repaint = True
                        End If
                    End If
                End If
                If Key = &H12D Then
                    My.Forms.dlgBAM.sMap = DiskImage.BAM.Map
                    My.Forms.dlgBAM.ShowDialog()
                End If
            Else
                ' Codes from 1 to 255 are inserted at the cursor by AddKey.
                FName = AddKey(FName, Key)
                If AktY <> -1 Then
                    AktY = -1
                    Repaint = True
                End If
            End If

            If Repaint Then
                ShowDir()
            Else
                ShowFName()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts the character at AktPos and moves AktPos on, e.g. "AB" with AktPos 1 and key X gives
    ''' "AXB" and AktPos 2. A name already 16 characters long, or code 0, comes back unchanged, with
    ''' the cursor where it was.
    ''' </summary>
    Private Function AddKey(ByVal sOrg As String, ByVal AscKey As Integer) As String
        If AscKey > 0 AndAlso sOrg.Length < 16 Then
            If AktPos < sOrg.Length Then
                If AktPos = 0 Then
                    sOrg = Chr(AscKey) & sOrg
                Else
                    sOrg = sOrg.Substring(0, AktPos) & Chr(AscKey) & sOrg.Substring(AktPos)
                End If
            Else
                sOrg = sOrg & Chr(AscKey)
            End If
            AktPos = AktPos + 1
        End If
        Return sOrg
    End Function

    Private Sub frmDisk_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        Dim OldY As Integer

        OldY = AktY
        If e.Y < (34 * 16) And e.Y >= (2 * 16) Then
            ' Same row mapping as a single click. ShowDir runs before Ok because the redraw is
            ' what copies the clicked entry's name into FName, which Ok then uses.
            AktY = (e.Y >> 4) + OffY
            If AktY < (MaxEntry + 2) Then
                ShowDir()
                Ok()
            Else
                ' Below the last entry, as in a single click, the old selection stays.
                AktY = OldY
            End If
        End If
    End Sub

End Class

' Manages a disk image beside a host folder: the left pane lists the image's live directory
' entries, the right pane the files of AktDir, and keys or mouse select, reorder, rename, delete,
' copy and add files. Full redraws go through ShowDir, which paints both panes straight onto the
' window in 16-pixel character cells via ShowString, re-reads the host folder and recounts
' MaxEntry. Drawing the selected disk row loads FName, FType and AktPos, and drawing the selected
' host row sets HostName, so the key handlers need a redraw after each selection change. Load
' clears RealSave; Ok sets it and saves the image, and Cancel reopens the image from RealFilename
' before closing.
Imports System.IO

Partial Public Class frmDiskManager

    ''' <summary>
    ''' Entry rows visible per pane; entries use screen rows 2 to 33, below the two header rows.
    ''' </summary>
    Private Const MaxY As Integer = 32

    ''' <summary>
    ''' Number of live disk entries scrolled off the top of the left pane.
    ''' </summary>
    Private OffY1 As Integer
    ''' <summary>
    ''' Selected disk entry in list positions, where the first live entry is 2 and its screen row is
    ''' AktY1 - OffY1; below 2 means none.
    ''' </summary>
    Private AktY1 As Integer
    Private OffY2 As Integer
    Private AktY2 As Integer
    ''' <summary>
    ''' Count of live entries, reset by ShowDir and rebuilt by ShowDiskDir, so it is current only
    ''' after a full redraw; the last entry sits at position MaxEntry + 1.
    ''' </summary>
    Private MaxEntry As Integer
    ''' <summary>
    ''' Copied from the selected disk entry on each redraw outside rename mode, edited in place
    ''' while renaming, and used by Copy, Delete and Ok.
    ''' </summary>
    Private FName As String
    Private HostName As String
    Private FType As Byte
    ''' <summary>
    ''' Cursor index in FName, from 0 to FName.Length.
    ''' </summary>
    Private AktPos As Integer
    Private lInsert As Boolean

    ''' <summary>
    ''' Refetched by every ShowHostDir; item AktY2 - 2 is the selected host file.
    ''' </summary>
    Private files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)

    Public AktDir As String

    Private lEdit As Boolean

    ''' <summary>
    ''' Active pane: 0 for the disk image, 1 for the host folder. The selected row of the active
    ''' pane is drawn with variant 2.
    ''' </summary>
    Private AktScroll As Integer

    ''' <summary>
    ''' Draws s as exactly l cells from cell column x on row y, mapping characters with AsciiToCBM
    ''' and taking images from imgChars with the current font and variant fNr2. Inv and the cursor
    ''' each XOR the cell index with 128, so inside an inverted field the cursor cell gets its
    ''' original index back.
    ''' </summary>
    Private Sub ShowString(ByVal s As String, ByVal x As Integer, ByVal y As Integer, ByVal l As Integer, ByVal myGraphic As System.Drawing.Graphics, ByVal Inv As Boolean, Optional ByVal fNr2 As Integer = 0, Optional ByVal ShowCursor As Boolean = False)

        Dim c As Integer
        Dim i As Integer

        For i = 0 To l - 1
            If i < s.Length Then
                c = Asc(s.Substring(i, 1))
                ' Code 160 and the padding past the end of the string are both drawn as cell 32,
                ' a space.
                If c = 160 Then
                    c = 32
                Else
                    c = AsciiToCBM(c)
                End If
            Else
                c = 32
            End If

            If Inv Then c = c Xor 128
            If ShowCursor AndAlso i = AktPos Then c = c Xor 128

            myGraphic.DrawImage(imgChars(c, EditInfo.FontNr, 0, fNr2), (x + i) * 16, y * 16)

        Next

    End Sub
    ''' <summary>
    ''' Draws one disk entry on screen row y: blocks in cells 0 to 4, name in 7 to 22, attributes
    ''' and type in 25 to 29. For the highlighted row outside rename mode it also copies the entry's
    ''' name and type into FName and FType and puts the cursor after the name.
    ''' </summary>
    Private Sub ShowFileInfo(ByVal Directory As clsDirEntry, ByVal y As Integer, ByVal myGraphic As System.Drawing.Graphics, ByVal Akt As Boolean)
        Dim s As String
        Dim x As Integer

        x = 0

        ' DEL entries always show 0 blocks, whatever NumBlocks holds.
        If Directory.FileType = clsDirEntry.FileTypeEnum.DEL Then
            s = "    0"
        Else
            s = Directory.NumBlocks.ToString.PadLeft(5)
        End If

        ShowString(s, 0, y, 5, myGraphic, False)
        x = x + 5 + 2

        ShowString(Directory.FileName, x, y, 16, myGraphic, Akt, CType(IIf(AktScroll = 0 And Akt, 2, 0), Integer), False)
        If Akt And Not lEdit Then
            FName = Directory.FileName
            FType = Directory.FileType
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

        ' The prefixes build a five-cell field: a locked, unscratched PRG gives "> PRG", an
        ' unlocked scratched SEQ gives " *SEQ".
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

    End Sub
    ''' <summary>
    ''' Scratched entries are skipped entirely, so list positions count only live entries, as
    ''' DirIndex does.
    ''' </summary>
    Private Sub ShowDiskDir(ByVal myGraphic As System.Drawing.Graphics)
        Dim i As Integer
        Dim y As Integer

        Me.ShowString(DiskImage.FreeBlocks.ToString.PadRight(5) & "  " & DiskImage.BAM.DiskName.PadRight(16) & "  " & _
                        DiskImage.BAM.DiskID & DiskImage.BAM.Filler & DiskImage.BAM.DOSVersion & " ", 0, 0, 31, myGraphic, True, 5, False)

        ShowString("BLOCKS    FILENAMES       TYPE", 0, 1, 31, myGraphic, False, 5)

        y = 2

        For i = 0 To DiskImage.DirEntries - 1

            If Not DiskImage.Directory(i).FileScratched Then

                ' Only positions OffY1 + 2 to OffY1 + 33 are drawn; with OffY1 = 3 the fourth live
                ' entry, at y = 5, lands on screen row 2. With no selection, the first visible
                ' entry becomes selected.
                If y >= OffY1 + 2 And y - OffY1 < 34 Then
                    If AktY1 < 2 Then AktY1 = y
                    ShowFileInfo(DiskImage.Directory(i), y - OffY1, myGraphic, y = AktY1)
                End If
                y = y + 1
                ' Counted for every live entry, visible or not.
                MaxEntry = MaxEntry + 1
            End If

        Next

    End Sub
    ''' <summary>
    ''' The letters in parentheses are the command keys KeyDown handles outside rename mode.
    ''' </summary>
    Private Sub ShowButtons(ByVal myGraphic As System.Drawing.Graphics)

        ShowString("(-) UP", 1, 36, 9, myGraphic, True, 3, False)
        ShowString("(+) DOWN", 11, 36, 9, myGraphic, True, 3, False)
        ShowString("D(I)VIDER", 21, 36, 9, myGraphic, True, 3, False)
        ShowString("(C)OPY", 1, 37, 9, myGraphic, True, 3, False)
        ShowString("(R)ENAME", 11, 37, 9, myGraphic, True, 3, False)
        ShowString("(D)EL", 21, 37, 9, myGraphic, True, 3, False)

        ShowString("(A)DD", 34, 36, 9, myGraphic, True, 3, False)
        ShowString("F10 CHDIR", 54, 36, 9, myGraphic, True, 3, False)

    End Sub
    ''' <summary>
    ''' Draws one host file on screen row y: blocks at column 33, base name at 40 over 18 cells,
    ''' extension without its dot at 60. An empty FName blanks 30 cells of the row instead. The
    ''' parameter FName hides the field of that name.
    ''' </summary>
    Private Sub ShowHostFileInfo(ByVal FName As String, ByVal Size As Integer, ByVal y As Integer, ByVal myGraphic As System.Drawing.Graphics, ByVal Akt As Boolean)
        Dim s As String

        If FName <> "" Then
            ' Rounds the byte size up to whole 254-byte blocks: 254 bytes give 1, 255 give 2, 0
            ' gives 0.
            s = Int((Size + 253) / 254).ToString
            ShowString(s, 33, y, 5, myGraphic, False)
            s = IO.Path.GetFileNameWithoutExtension(FName)
            ShowString(s, 40, y, 18, myGraphic, Akt, CType(IIf((AktScroll = 1) And Akt, 2, 0), Integer), False)
            s = IO.Path.GetExtension(FName)
            If s.Length > 0 Then s = s.Substring(1)
            ShowString(s, 60, y, 3, myGraphic, False)

            If Akt Then HostName = FName

        Else
            ShowString(Space(30), 33, y, 30, myGraphic, False)

        End If

    End Sub
    ''' <summary>
    ''' Paints the right pane: the folder path as an inverted header, the files of AktDir from row
    ''' 2, then blank rows down to screen row 33 so a shorter or scrolled list leaves no old text.
    ''' </summary>
    Private Sub ShowHostDir(ByVal myGraphic As System.Drawing.Graphics)

        Dim sDir As String
        Dim i As Integer
        Dim y As Integer

        sDir = VICEtoCBM(AktDir)
        sDir = sDir.Replace("\"c, "/"c)
        ' Long paths keep their first 3 and last 25 characters around "...", 31 cells in all.
        If sDir.Length > 31 Then
            sDir = sDir.Substring(0, 3) & "..." & sDir.Substring(sDir.Length - 25)
        End If

        Me.ShowString(sDir, 33, 0, 31, myGraphic, True, 5)

        ShowString("BLOCKS    FILENAMES       TYPE", 33, 1, 31, myGraphic, False, 5)

        ' Re-read on every redraw, so files.Count follows the folder as it changes.
        files = My.Computer.FileSystem.GetFiles(AktDir)

        y = 2
        For i = 0 To files.Count - 1
            If y >= OffY2 + 2 And y - OffY2 < 34 Then
                ShowHostFileInfo(VICEtoCBM(IO.Path.GetFileName(files.Item(i))), CType(My.Computer.FileSystem.GetFileInfo(files.Item(i)).Length, Integer), y - OffY2, myGraphic, y = AktY2)
            End If
            y = y + 1
        Next

        Do While (y - OffY2) < 34
            ShowHostFileInfo("", 0, y - OffY2, myGraphic, False)
            y = y + 1
        Loop

    End Sub
    ''' <summary>
    ''' Draws both panes, the buttons and the name line on row 38, then the divider at x = 512
    ''' between the panes. The Graphics comes from the window handle, so any handler can call this,
    ''' not only Paint.
    ''' </summary>
    Private Sub ShowDir()
        Dim myGraphics As Graphics

        If DiskOpen Then

            MaxEntry = 0
            myGraphics = Graphics.FromHwnd(Me.Handle)
            ShowDiskDir(myGraphics)
            ShowHostDir(myGraphics)
            ShowButtons(myGraphics)
            If lEdit Then
                ShowString("FILE: ", 0, 38, 6, myGraphics, True, 5)
                ShowString(FName, 7, 38, 17, myGraphics, True, 5, True)
            Else
                ' Outside rename mode the name line is overwritten with 24 blank cells drawn with
                ' Inv set.
                ShowString("", 0, 38, 24, myGraphics, True, 5)
            End If
            myGraphics.DrawLine(Pens.Black, 512, 0, 512, 32 * 19)
            myGraphics.Dispose()

        Else
            ' Closed, or the repaint after the message would show it again.
            MsgBox("No disk image attached!")
            Me.Close()

        End If

    End Sub
    ''' <summary>
    ''' Redraws only the name line, for keys that move the cursor or change FName without touching
    ''' the lists.
    ''' </summary>
    Private Sub ShowFName()
        Dim myGraphics As Graphics

        If DiskOpen And lEdit Then

            myGraphics = Graphics.FromHwnd(Me.Handle)
            ShowString("FILE: ", 0, 38, 6, myGraphics, True, 5)
            ShowString(FName, 7, 38, 17, myGraphics, True, 5, True)
            myGraphics.Dispose()

        End If
    End Sub
    Private Sub frmDiskManager_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ShowDir()
    End Sub

    ''' <summary>
    ''' Starts with nothing selected in either pane, both lists at the top, the disk pane active and
    ''' FName taken from DiskSelFile.
    ''' </summary>
    Private Sub frmDiskManager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OffY1 = 0
        AktY1 = -1
        OffY2 = 0
        AktY2 = -1
        MaxEntry = 1
        FName = DiskSelFile
        FType = 0
        lInsert = True
        AktPos = 0
        lEdit = False
        AktScroll = 0
        DiskImage.RealSave = False
    End Sub

    Private Sub frmDiskManager_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        Dim Lines As Integer
        Dim ScrollLines As Integer
        Dim OldOffset As Integer
        Dim Moved As Integer

        Lines = SystemInformation.MouseWheelScrollLines
        ' Each notch scrolls one row, whatever the system setting.
        Lines = 1

        ' A notch is 120 units; a positive Delta gives -1 and scrolls the list up.
        ScrollLines = CType((-e.Delta * Lines / 120), Integer)

        ' Pixels 0 to 480 cover the left pane, 528 to 1008 the right pane from cell 33 on.
        If ((e.X >= 0) And (e.X <= 480)) Then

            OldOffset = OffY1
            If ScrollLines <> 0 Then
                OffY1 = OffY1 + ScrollLines
                ' Both panes scroll while the window ends on or before the last entry. A rejected
                ' step restores the old offset.
                If OffY1 + MaxY <= Me.MaxEntry Then
                    ' An upward step from offset 0 clamps back to 0, and with nothing moved no
                    ' redraw happens.
                    If OffY1 >= MaxEntry Then OffY1 = MaxEntry - 1
                    If OffY1 < 0 Then OffY1 = 0
                    Moved = OffY1 - OldOffset
                    If Moved <> 0 Then
                        ShowDir()
                    End If
                Else
                    OffY1 = OldOffset
                End If
            End If
        End If

        If ((e.X >= 528) And (e.X <= 1008)) Then

            OldOffset = OffY2
            If ScrollLines <> 0 Then
                OffY2 = OffY2 + ScrollLines
                ' The host side bounds the scroll by files.Count instead of MaxEntry.
                If OffY2 + MaxY <= files.Count Then
                    If OffY2 >= files.Count Then OffY2 = files.Count
                    If OffY2 < 0 Then OffY2 = 0
                    Moved = OffY2 - OldOffset
                    If Moved <> 0 Then
                        ShowDir()
                    End If
                Else
                    OffY2 = OldOffset
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Selects the clicked row and activates the pane under the pointer. The row is e.Y / 16, only
    ''' rows 2 to 33 select, and the position is row + OffY1: y = 40 with OffY1 = 3 gives row 2 and
    ''' AktY1 = 5.
    ''' </summary>
    Private Sub frmDiskManager_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        Dim oldAktY As Integer

        If ((e.X >= 0) And (e.X < 512 - 32)) Then

            oldAktY = AktY1

            If ((e.Y < 34 * 16) And (e.Y >= 2 * 16)) Then

                AktY1 = (e.Y >> 4) + OffY1

                If AktY1 <> oldAktY Then
                    ' A row past the last entry restores the previous selection.
                    If AktY1 < MaxEntry + 2 Then
                        ShowDir()
                    Else
                        AktY1 = oldAktY
                    End If
                End If
            End If

            ' Any click in the pane, even on its headers, makes it active.
            If (AktScroll <> 0) Then
                AktScroll = 0
                ShowDir()
            End If
        End If

        If ((e.X >= 528) And (e.X < 1008)) Then
            oldAktY = AktY2
            If ((e.Y < 34 * 16) And (e.Y >= 2 * 16)) Then
                AktY2 = (e.Y >> 4) + OffY2
                If AktY2 <> oldAktY Then
                    If AktY2 < files.Count + 2 Then
                        ShowDir()
                    Else
                        AktY2 = oldAktY
                    End If
                End If
            End If

            If (AktScroll <> 1) Then

                AktScroll = 1
                ShowDir()
            End If
        End If
    End Sub
    ''' <summary>
    ''' FType comes from the last live entry whose trimmed name equals FName; with no match it keeps
    ''' the type loaded when the row was drawn.
    ''' </summary>
    Private Sub Ok()

        Dim i As Integer
        Dim lDirty As Boolean
        Dim sTracks As String

        DiskImage.RealSave = True
        DiskImage.SaveDxx()
        lDirty = False
        sTracks = ""
        DiskSelFile = FName
        For i = 0 To DiskImage.DirEntries - 1
            If (Not DiskImage.Directory(i).FileScratched) AndAlso DiskImage.Directory(i).FileName.Trim = FName Then
                FType = DiskImage.Directory(i).FileType
                sTracks = DiskImage.Directory(i).TrackList
            End If
        Next i

        DiskSelType = FType

        If sTracks <> "" And lDirty Then MsgBox(sTracks)
        Me.Close()

    End Sub
    ''' <summary>
    ''' Discards changes in memory by reopening the image file, clears the selection and closes.
    ''' </summary>
    Private Sub Cancel()

        DiskImage.OpenDxx(DiskImage.RealFilename)
        DiskSelFile = ""
        DiskSelType = 0
        Me.Close()

    End Sub
    ''' <summary>
    ''' Navigation keys without modifiers are handled directly; every other key goes through
    ''' ScanToAscii, and the code it returns either edits FName in rename mode or runs a command.
    ''' lDirty chooses a full redraw over redrawing only the name line.
    ''' </summary>
    Private Sub frmDiskManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim Ascii As Integer
        Dim lDirty As Boolean
        Dim fNr As Integer

        lDirty = False

        If e.Modifiers = (Keys.Control Or Keys.Shift) Then

            ' Ctrl+Shift switches between fonts 0 and 1; handling continues afterwards.
            EditInfo.FontNr = 1 - EditInfo.FontNr
            EditInfo.ShowAll = True
            EditInfo.Changed = True
            ShowDir()

        End If

        fNr = 0

        ' Modifier mask for ScanToAscii: Shift 1, Ctrl 2, Alt 4, so Ctrl+Shift gives 3.
        If ((e.Modifiers And Keys.Shift) = Keys.Shift) Then fNr = 1
        If ((e.Modifiers And Keys.Control) = Keys.Control) Then fNr = fNr + 2
        If ((e.Modifiers And Keys.Alt) = Keys.Alt) Then
            fNr = fNr + 4
        ElseIf ((e.Modifiers And Keys.Menu) = Keys.Menu) Then
            fNr = fNr + 4
        End If

        Ascii = 0

        If e.Modifiers = Keys.None Then

            Select Case e.KeyCode

                Case Keys.Tab

                    If Not lEdit Then
                        ' Swaps panes and selects the first entry of a pane that has no selection.
                        AktScroll = 1 - AktScroll
                        If AktScroll = 0 Then
                            If AktY1 < 2 Then AktY1 = 2
                        Else
                            If AktY2 < 2 Then AktY2 = 2
                        End If
                        lDirty = True
                    End If

                Case Keys.Enter
                    If lEdit Then
                        ' The entry shown on the current row is renamed.
                        DiskImage.ChangeName(DirIndex(AktY1), FName)
                        lEdit = False
                        lDirty = True
                    Else
                        Ok()
                        Exit Sub
                    End If

                Case Keys.Escape
                    If lEdit Then
                        ' The full redraw reloads FName from the selected entry, dropping the
                        ' edit.
                        lEdit = False
                        lDirty = True
                    Else
                        Cancel()
                        Exit Sub
                    End If

                Case Keys.Insert
                    If lEdit Then lInsert = Not lInsert

                Case Keys.Up
                    If Not lEdit Then
                        If AktScroll = 0 Then
                            If AktY1 > 2 Then
                                AktY1 = AktY1 - 1
                                ' Scrolls just enough that the selection becomes the top visible
                                ' row.
                                If AktY1 < OffY1 + 2 Then
                                    OffY1 = AktY1 - 2
                                End If
                                lDirty = True
                            End If
                        Else
                            If AktY2 > 2 Then
                                AktY2 = AktY2 - 1
                                If AktY2 < OffY2 + 2 Then
                                    OffY2 = AktY2 - 2
                                End If
                                lDirty = True
                            End If
                        End If
                    End If

                Case Keys.Down
                    If Not lEdit Then
                        If AktScroll = 0 Then
                            ' Entries use positions 2 to MaxEntry + 1, so moving down stops at the
                            ' last one.
                            If (AktY1 >= 2) And (AktY1 <= MaxEntry) Then
                                AktY1 = AktY1 + 1
                                ' Scrolls so the selection becomes the bottom row: with OffY1 = 0,
                                ' moving from 33 to 34 sets OffY1 to 1.
                                If AktY1 > OffY1 + MaxY + 1 Then
                                    OffY1 = AktY1 - MaxY - 1
                                End If
                                lDirty = True
                            End If
                        Else
                            If (AktY2 >= 2) And (AktY2 <= files.Count) Then
                                AktY2 = AktY2 + 1
                                If AktY2 > OffY2 + MaxY + 1 Then
                                    OffY2 = AktY2 - MaxY - 1
                                End If
                                lDirty = True
                            End If
                        End If
                    End If

                Case Keys.Left

                    If lEdit Then
                        If AktPos > 0 Then
                            AktPos = AktPos - 1
                        End If
                    End If

                Case Keys.Right
                    If lEdit Then
                        ' The cursor can go one past the last character, where typing appends.
                        If AktPos <= FName.Length - 1 Then
                            AktPos = AktPos + 1
                        End If
                    End If


                Case Keys.Home
                    If lEdit Then
                        AktPos = 0
                    End If


                Case Keys.End

                    If lEdit Then
                        AktPos = FName.Length

                    End If

                Case Else
                    Ascii = ScanToAscii(e.KeyCode, fNr)

            End Select

            ' Navigation keys leave Ascii at 0 and finish here.
            If (Ascii = 0) Then

                If lDirty Then
                    ShowDir()
                Else
                    ShowFName()
                End If

            End If

        Else
            Ascii = ScanToAscii(e.KeyCode, fNr)

        End If

        If Ascii = 0 Then Exit Sub

        If lEdit Then

            If Ascii = 8 Then

                'Backspace

                If AktPos > 0 Then

                    If AktPos = 1 Then
                        ' "ABC" with the cursor at 1 becomes "BC", with the cursor at 0.
                        FName = FName.Substring(1)
                        AktPos = 0
                    Else
                        ' Substring(AktPos) is empty when the cursor is at the end, so "ABC" with
                        ' AktPos 3 gives "AB". Spaces of the name stay.
                        FName = FName.Substring(0, AktPos - 1) & FName.Substring(AktPos)
                        AktPos = AktPos - 1
                    End If

                End If

            ElseIf Ascii > 255 Then

                Select Case Ascii

                    Case 262

                        'Del
                        If AktPos < FName.Length Then
                            ' Removes the character under the cursor and keeps the cursor: "ABC"
                            ' at 1 becomes "AC".
                            FName = FName.Substring(0, AktPos) & FName.Substring(AktPos + 1)
                        End If

                End Select


            Else

                FName = AddKey(FName, Ascii)

            End If

        Else

            Select Case Ascii

                Case 301

                    'BAM
                    My.Forms.dlgBAM.sMap = DiskImage.BAM.Map()
                    My.Forms.dlgBAM.ShowDialog()

                Case 310

                    'CHDIR
                    FolderBrowserDialog1.SelectedPath = AktDir
                    ' A dialog that returns an empty path keeps the folder.
                    FolderBrowserDialog1.ShowDialog()
                    If FolderBrowserDialog1.SelectedPath <> "" Then
                        AktDir = FolderBrowserDialog1.SelectedPath
                        ' The new folder's list starts at its top, with no file selected.
                        OffY2 = 0
                        AktY2 = -1
                        lDirty = True
                    End If

                Case 43

                    '(+) DOWN
                    If AktY1 < MaxEntry + 1 Then
                        ' The selection follows the moved entry; the last entry cannot move down.
                        DiskImage.SwapDirEntries(DirIndex(AktY1), DirIndex(AktY1 + 1))
                        AktY1 = AktY1 + 1
                        If AktY1 > OffY1 + MaxY + 1 Then
                            OffY1 = AktY1 - MaxY - 1
                        End If
                        lDirty = True
                    End If

                Case 45

                    '(-) UP
                    If AktY1 > 2 Then
                        ' The first entry, at position 2, cannot move up.
                        DiskImage.SwapDirEntries(DirIndex(AktY1), DirIndex(AktY1 - 1))
                        AktY1 = AktY1 - 1
                        If AktY1 < OffY1 + 2 Then
                            OffY1 = AktY1 - 2
                        End If
                        lDirty = True
                    End If

                Case 67

                    '(C)OPY
                    Dim sSaveName As String

                    Try
                        ' The default name is the entry's name; an empty answer or a failed prompt
                        ' copies nothing.
                        sSaveName = InputBox("Save as ", "Copy to filesystem", FName)
                    Catch ex As Exception
                        sSaveName = ""
                    End Try

                    If sSaveName <> "" Then
                        ' The copy goes into AktDir, and the redraw shows it in the right pane.
                        If Not DiskImage.CopyToHost(FName, AktDir & PathSeparator & sSaveName) Then
                            MsgBox("Error while copying to filesystem!", MsgBoxStyle.Information)
                        End If
                        lDirty = True
                    End If

                Case 82

                    '(R)ENAME
                    lEdit = True

                Case 68

                    '(D)EL
                    If FName <> "" Then
                        If MsgBox("Delete selected file from diskimage?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                            ' Deletes by name; Invalidate raises Paint, which redraws through
                            ' ShowDir.
                            DiskImage.DelFile(FName)
                            Me.Invalidate()
                        End If
                    End If

                Case 73

                    'D(I)VIDER

                    If Not DiskImage.AddDirEntry("----------------") Then
                        MsgBox("Error while adding divider to directory!", MsgBoxStyle.Information)
                    End If
                    lDirty = True

                Case 65

                    '(A)DD
                    ' HostName is the name as shown; the file is the one on that row of the host pane.
                    ' With no host file selected there is nothing to add.
                    If AktY2 < 2 Then Exit Select
                    If Not DiskImage.CopyToDisk(HostName, files.Item(AktY2 - 2)) Then
                        MsgBox("Error while copying to diskimage!", MsgBoxStyle.Information)
                    End If
                    lDirty = True

            End Select

        End If

        ' Full redraw when a list, the selection or the mode changed; otherwise only the name
        ' line.
        If lDirty Then
            ShowDir()
        Else
            ShowFName()
        End If

    End Sub
    ''' <summary>
    ''' The Directory index of the entry shown on screen row Row (the first entry is on row 2), or
    ''' -1. Scratched entries have no row.
    ''' </summary>
    Private Function DirIndex(ByVal Row As Integer) As Integer
        ' With entry 0 scratched and entries 1 and 2 live, row 2 gives 1, row 3 gives 2 and row 4
        ' gives -1.
        For i As Integer = 0 To DiskImage.DirEntries - 1
            If Not DiskImage.Directory(i).FileScratched Then
                If Row = 2 Then Return i
                Row = Row - 1
            End If
        Next
        Return -1
    End Function

    Private Sub frmDiskManager_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Load switched the writes to the image file off; Ok and Cancel switch them on again, and
        ' so does closing the window any other way.
        DiskImage.RealSave = True
    End Sub

    ''' <summary>
    ''' Inserts AscKey at AktPos and advances the cursor: "AC" with AktPos 1 and code 66 gives "ABC"
    ''' with AktPos 2. A code of 0 or a 16-character name returns sOrg unchanged.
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

End Class

''' <summary>
''' Creates empty D64, D71 and D81 images through modDisk, then saves, deletes, renames and reorders
''' entries in modDisk.DiskImage. Most tests read the results back through a separate clsDxx, so
''' only what reached the image file counts. Two tests open the disk dialogs through Editor.Dialog,
''' raise mouse or key events, and read private fields with Editor.Field. Both set DiskOpen to False
''' at the end.
''' </summary>
Public Class DiskTests

    ''' <summary>
    ''' Each extension has one fixed temp name, deleted first so CreateEmptyDisk starts from no
    ''' file.
    ''' </summary>
    Private Shared Function NewImage(ByVal Extension As String) As String
        Dim Name As String = Path.Combine(Path.GetTempPath(), "basedit-disk" & Extension)
        File.Delete(Name)
        modDisk.CreateEmptyDisk(Name)
        Return Name
    End Function

    ''' <summary>
    ''' Asserts that OpenDxx succeeds, so a later failure points at the contents rather than the
    ''' opening.
    ''' </summary>
    Private Shared Function Reopen(ByVal Name As String) As clsDxx
        Dim Image As New clsDxx
        Assert.True(Image.OpenDxx(Name))
        Return Image
    End Function

    ' Program bytes as TokenizeProg leaves them: one spare element at the end.
    Private Shared Function Program(ByVal Size As Integer) As Byte()
        ' Bytes are (i*7+Size) mod 251, so different sizes give different contents. For example,
        ' Program(3) is 3, 10, 17, 24. Callers compare only the first Size bytes.
        Return Enumerable.Range(0, Size + 1).Select(Function(i) CByte((i * 7 + Size) Mod 251)).ToArray()
    End Function

    <Theory>
    <InlineData(".d64")>
    <InlineData(".d81")>
    Public Sub SavedProgramsAndHostFilesComeBackByteForByte(ByVal Extension As String)
        Dim Name As String = NewImage(Extension)
        ' The sizes straddle the 254 data bytes of a block: 253 and 254 fill one block, 255 needs
        ' two, and 508 fills exactly two.
        Dim Sizes() As Integer = {1, 100, 253, 254, 255, 508, 600, 1000, 3}
        For i As Integer = 0 To Sizes.Length - 1
            Assert.True(modDisk.DiskImage.SaveFile("PROG" & i, Program(Sizes(i)), 2))
        Next
        Dim Host As String = Path.Combine(Path.GetTempPath(), "basedit-host.prg")
        File.WriteAllBytes(Host, {1, 8, 42, 43})
        Assert.True(modDisk.DiskImage.CopyToDisk("HOST.PRG", Host))

        Dim Image As clsDxx = Reopen(Name)
        For i As Integer = 0 To Sizes.Length - 1
            ' Only Size bytes must come back, so the spare element is never stored.
            Assert.Equal(Program(Sizes(i)).Take(Sizes(i)), Image.GetFile("PROG" & i))
        Next
        ' The entry copied as HOST.PRG is found as HOST, with all four bytes, load address
        ' included.
        Assert.Equal(New Byte() {1, 8, 42, 43}, Image.GetFile("HOST"))
        ' NumBytes must equal each stored length, including 4 for the host file.
        Assert.Equal(Sizes.Concat({4}), Image.Directory.Take(Sizes.Length + 1).Select(Function(d) d.NumBytes))
        ' Blocks per file are (s+253)\254. For example, 254 gives 507\254 = 1 and 255 gives
        ' 508\254 = 2. The sizes total 16 blocks, plus 1 for the host file, so 17.
        Dim Used As Integer = Sizes.Sum(Function(s) (s + 253) \ 254) + 1
        ' An empty D64 has 664 free blocks and a D81 has 3160, so 647 and 3143 are expected.
        Assert.Equal(If(Extension = ".d64", 664, 3160) - Used, Image.FreeBlocks)
        ' The first 256 bytes of a D81 must still be zero after all the writes.
        If Extension = ".d81" Then Assert.All(Image.RawData.Take(256), Sub(b) Assert.Equal(0, CInt(b)))
    End Sub

    <Theory>
    <InlineData(".d71")>
    <InlineData(".d81")>
    Public Sub DeletingAFileFreesItsBlocks(ByVal Extension As String)
        Dim Name As String = NewImage(Extension)
        Dim Free As Integer = modDisk.DiskImage.FreeBlocks
        ' 1000 bytes take (1000+253)\254 = 4 blocks.
        Assert.True(modDisk.DiskImage.SaveFile("GONE", Program(1000), 2))
        Assert.Equal(Free - 4, modDisk.DiskImage.FreeBlocks)
        Assert.True(modDisk.DiskImage.DelFile("GONE"))
        Assert.Equal(Free, modDisk.DiskImage.FreeBlocks)
        ' The freed blocks must also be free in the file itself, not only in memory.
        Assert.Equal(Free, Reopen(Name).FreeBlocks)
    End Sub

    <Fact>
    Public Sub DeletedEntriesAndMissingNamesGiveNoFile()
        NewImage(".d64")
        Assert.True(modDisk.DiskImage.SaveFile("OLD", Program(300), 2))
        Assert.True(modDisk.DiskImage.SaveFile("NEW", Program(10), 2))
        Assert.True(modDisk.DiskImage.DelFile("OLD"))
        ' Entry 1 is NEW. After renaming it to OLD, GetFile must skip the deleted OLD and return
        ' NEW's ten bytes.
        modDisk.DiskImage.ChangeName(1, "OLD")
        Assert.Equal(Program(10).Take(10), modDisk.DiskImage.GetFile("OLD"))
        Dim Host As String = Path.Combine(Path.GetTempPath(), "basedit-missing.prg")
        File.Delete(Host)
        ' A missing name must return False and create no host file.
        Assert.False(modDisk.DiskImage.CopyToHost("GONE", Host))
        Assert.False(File.Exists(Host))
    End Sub

    <Fact>
    Public Sub TheWheelScrollsTheDirectoryToItsLastEntry()
        Dim Name As String = NewImage(".d64")
        For i As Integer = 1 To 33
            Assert.True(modDisk.DiskImage.SaveFile("P" & i, Program(3), 2))
        Next
        Dim Offset As Integer = -1
        Editor.Run(Sub()
                       modDisk.OpenDisk(Name)
                       ' Clears the preselected file before the load dialog opens.
                       modDisk.DiskSelFile = ""
                       Editor.Dialog = Sub(f)
                                           f.Refresh()
                                           For Each Notch In {1, 2}
                                               ' Two downward notches (delta -120) are raised. With
                                               ' 33 entries, OffY is expected to end at 1.
                                               Editor.Raise(f, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 10, 100, -120))
                                           Next
                                           Offset = CInt(Editor.Field("OffY", f))
                                           f.DialogResult = DialogResult.Cancel
                                       End Sub
                       Editor.CallMain("LoadFromDiskToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                       ' Closes the image so later tests do not find it open.
                       modDisk.DiskOpen = False
                   End Sub)
        Assert.Equal(1, Offset)
    End Sub

    <Fact>
    Public Sub ChangingTheHostFolderStartsItsListAfresh()
        Dim Name As String = NewImage(".d64")
        Dim Many As String = Path.Combine(Path.GetTempPath(), "basedit-many"), One As String = Path.Combine(Path.GetTempPath(), "basedit-one")
        For Each Folder In {Many, One}
            If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
            Directory.CreateDirectory(Folder)
        Next
        For i As Integer = 1 To 5
            File.WriteAllBytes(Path.Combine(Many, "f" & i & ".prg"), {1, 8, 0})
        Next
        File.WriteAllBytes(Path.Combine(One, "only.prg"), {1, 8, 0})
        ' Row is 0 until the manager has been handled once. Before keeps the working folder so it
        ' can be restored.
        Dim Row As Integer = 0, Before As String = Environment.CurrentDirectory
        Editor.Run(Sub()
                       modDisk.OpenDisk(Name)
                       Environment.CurrentDirectory = Many
                       Dim Manager As frmDiskManager = BasEdit.My.MyProject.Forms.frmDiskManager
                       Editor.Dialog = Sub(f)
                                           ' The hook sees both the manager and the folder
                                           ' browser. The browser is answered with One and OK.
                                           If f IsNot Manager Then
                                               Manager.FolderBrowserDialog1.SelectedPath = One
                                               f.DialogResult = DialogResult.OK
                                           ElseIf Row = 0 Then
                                               Row = 1
                                               f.Refresh()
                                               ' A click is raised in the list before the folder
                                               ' changes, so there is a row position to lose.
                                               Editor.Raise(f, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 600, 6 * 16 + 4, 0))
                                               ' F10 opens the folder dialog, which the next ticks answer.
                                               f.BeginInvoke(Sub()
                                                                 Editor.Press(Keys.F10, f)
                                                                 ' AktY2 is read after F10 has switched to One.
                                                                 Row = CInt(Editor.Field("AktY2", f))
                                                                 f.DialogResult = DialogResult.Cancel
                                                             End Sub)
                                           End If
                                       End Sub
                       Editor.CallMain("DirectoryToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                       Environment.CurrentDirectory = Before
                       modDisk.DiskOpen = False
                   End Sub)
        ' The new folder's list must start with no row, -1, even after a row was clicked in the
        ' old one.
        Assert.Equal(-1, Row)
    End Sub

    <Fact>
    Public Sub OpeningABrokenImageLeavesNoImageOpen()
        Dim Good As String = NewImage(".d64"), Broken As String = Path.Combine(Path.GetTempPath(), "basedit-broken.d64")
        ' Three bytes cannot form an image, so the second OpenDisk must fail.
        File.WriteAllBytes(Broken, {1, 2, 3})
        Editor.Run(Sub()
                       Assert.True(modDisk.OpenDisk(Good))
                       Assert.False(modDisk.OpenDisk(Broken))
                   End Sub)
        ' The failed open must close the good image that was open before it.
        Assert.False(modDisk.DiskOpen)
    End Sub

    <Fact>
    Public Sub MovingEntriesKeepsTheDirectoryChain()
        Dim Name As String = NewImage(".d64")
        For i As Integer = 0 To 8
            Assert.True(modDisk.DiskImage.SaveFile("PROG" & i, Program(10 + i), 2))
        Next
        ' Swaps the first two directory entries, then checks the file on disk.
        modDisk.DiskImage.SwapDirEntries(0, 1)

        Dim Image As clsDxx = Reopen(Name)
        Assert.Equal({"PROG1", "PROG0"}, {Image.Directory(0).FileName, Image.Directory(1).FileName})
        ' PROG8 is the ninth entry. A D64 directory sector holds eight 32-byte entries, so reading
        ' it checks that the link to the next directory sector survived the swap.
        Assert.Equal(Program(18).Take(18), Image.GetFile("PROG8"))
    End Sub

End Class

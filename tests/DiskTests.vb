Public Class DiskTests

    Private Shared Function NewImage(ByVal Extension As String) As String
        Dim Name As String = Path.Combine(Path.GetTempPath(), "basedit-disk" & Extension)
        File.Delete(Name)
        modDisk.CreateEmptyDisk(Name)
        Return Name
    End Function

    Private Shared Function Reopen(ByVal Name As String) As clsDxx
        Dim Image As New clsDxx
        Assert.True(Image.OpenDxx(Name))
        Return Image
    End Function

    ' Program bytes as TokenizeProg leaves them: one spare element at the end.
    Private Shared Function Program(ByVal Size As Integer) As Byte()
        Return Enumerable.Range(0, Size + 1).Select(Function(i) CByte((i * 7 + Size) Mod 251)).ToArray()
    End Function

    <Theory>
    <InlineData(".d64")>
    <InlineData(".d81")>
    Public Sub SavedProgramsAndHostFilesComeBackByteForByte(ByVal Extension As String)
        Dim Name As String = NewImage(Extension)
        Dim Sizes() As Integer = {1, 100, 253, 254, 255, 508, 600, 1000, 3}
        For i As Integer = 0 To Sizes.Length - 1
            Assert.True(modDisk.DiskImage.SaveFile("PROG" & i, Program(Sizes(i)), 2))
        Next
        Dim Host As String = Path.Combine(Path.GetTempPath(), "basedit-host.prg")
        File.WriteAllBytes(Host, {1, 8, 42, 43})
        Assert.True(modDisk.DiskImage.CopyToDisk("HOST.PRG", Host))

        Dim Image As clsDxx = Reopen(Name)
        For i As Integer = 0 To Sizes.Length - 1
            Assert.Equal(Program(Sizes(i)).Take(Sizes(i)), Image.GetFile("PROG" & i))
        Next
        Assert.Equal(New Byte() {1, 8, 42, 43}, Image.GetFile("HOST"))
        Assert.Equal(Sizes.Concat({4}), Image.Directory.Take(Sizes.Length + 1).Select(Function(d) d.NumBytes))
        Dim Used As Integer = Sizes.Sum(Function(s) (s + 253) \ 254) + 1
        Assert.Equal(If(Extension = ".d64", 664, 3160) - Used, Image.FreeBlocks)
        If Extension = ".d81" Then Assert.All(Image.RawData.Take(256), Sub(b) Assert.Equal(0, CInt(b)))
    End Sub

    <Theory>
    <InlineData(".d71")>
    <InlineData(".d81")>
    Public Sub DeletingAFileFreesItsBlocks(ByVal Extension As String)
        Dim Name As String = NewImage(Extension)
        Dim Free As Integer = modDisk.DiskImage.FreeBlocks
        Assert.True(modDisk.DiskImage.SaveFile("GONE", Program(1000), 2))
        Assert.Equal(Free - 4, modDisk.DiskImage.FreeBlocks)
        Assert.True(modDisk.DiskImage.DelFile("GONE"))
        Assert.Equal(Free, modDisk.DiskImage.FreeBlocks)
        Assert.Equal(Free, Reopen(Name).FreeBlocks)
    End Sub

    <Fact>
    Public Sub MovingEntriesKeepsTheDirectoryChain()
        Dim Name As String = NewImage(".d64")
        For i As Integer = 0 To 8
            Assert.True(modDisk.DiskImage.SaveFile("PROG" & i, Program(10 + i), 2))
        Next
        modDisk.DiskImage.SwapDirEntries(0, 1)

        Dim Image As clsDxx = Reopen(Name)
        Assert.Equal({"PROG1", "PROG0"}, {Image.Directory(0).FileName, Image.Directory(1).FileName})
        Assert.Equal(Program(18).Take(18), Image.GetFile("PROG8"))
    End Sub

End Class

Public Class SmokeTests
    <Fact>
    Public Sub F9SavesTheListing()
        Dim Name As String = Path.Combine(Path.GetTempPath(), "basedit-f9.prg")
        File.Delete(Name)
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT ""HELLO""")
                       modUtility.FileInfo.FName = Name
                       Editor.Press(Keys.F9)
                   End Sub)
        Assert.Equal(New Byte() {1, 8, 15, 8, 10, 0, &H99, 32, 34, 72, 69, 76, 76, 79, 34, 0, 0, 0}, File.ReadAllBytes(Name))
    End Sub
End Class

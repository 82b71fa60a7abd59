' Stand-in for the C64 emulator that BasEdit starts with F5 (VICE on a desktop): it runs nothing.
' It appends to emulator.log beside itself the command line it was given and the load address
' and length of the program it was handed, a file or an entry of a D64/D71/D81 image
' ("image.d64:name"), so that a run can be checked.
Imports System.IO

Module Emulator

    Function Main(ByVal Args() As String) As Integer
        Dim Log As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "emulator.log")
        Dim Target As String = If(Args.Length > 0, Args(Args.Length - 1), "")
        Dim Report As String = "args: " & String.Join(" ", Args) & vbLf & "program: " & Target & vbLf
        Dim Data() As Byte = Nothing

        Dim Colon As Integer = Target.IndexOf(":", Math.Min(3, Target.Length))
        If Colon > 0 AndAlso File.Exists(Target.Substring(0, Colon)) Then
            Data = ReadEntry(File.ReadAllBytes(Target.Substring(0, Colon)), Target.Substring(Colon + 1))
        ElseIf File.Exists(Target) Then
            Data = File.ReadAllBytes(Target)
        End If

        If Data Is Nothing OrElse Data.Length < 2 Then
            Report &= "error: program not found" & vbLf
        Else
            Report &= "load address: $" & (Data(0) + 256 * Data(1)).ToString("X4") & vbLf & _
                      "length: " & (Data.Length - 2).ToString & vbLf
        End If
        File.AppendAllText(Log, Report)
        Return If(Data Is Nothing, 1, 0)
    End Function

    ' Byte offset of a track and sector (both counted as on the disk: tracks from 1).
    Private Function Offset(ByVal ImageSize As Integer, ByVal Track As Integer, ByVal Sector As Integer) As Integer
        If ImageSize = 819200 Then Return ((Track - 1) * 40 + Sector) * 256
        Dim Side As Integer = 0
        If Track > 35 Then
            Side = 174848
            Track -= 35
        End If
        Dim Blocks As Integer = Sector
        For t As Integer = 1 To Track - 1
            Blocks += If(t <= 17, 21, If(t <= 24, 19, If(t <= 30, 18, 17)))
        Next
        Return Side + Blocks * 256
    End Function

    ' The data of the closed directory entry whose name (as VICE writes it: PETSCII letters in
    ' lower case) is Name, or Nothing.
    Private Function ReadEntry(ByVal Image() As Byte, ByVal Name As String) As Byte()
        Dim Track As Integer = If(Image.Length = 819200, 40, 18)
        Dim Sector As Integer = If(Image.Length = 819200, 3, 1)

        Do While Track <> 0
            Dim DirSector As Integer = Offset(Image.Length, Track, Sector)
            For e As Integer = DirSector To DirSector + 255 Step 32
                If (Image(e + 2) And &H80) <> 0 AndAlso EntryName(Image, e + 5) = Name.ToLower Then
                    Return ReadChain(Image, Image(e + 3), Image(e + 4))
                End If
            Next
            Track = Image(DirSector)
            Sector = Image(DirSector + 1)
        Loop
        Return Nothing
    End Function

    Private Function EntryName(ByVal Image() As Byte, ByVal At As Integer) As String
        Dim Name As String = ""
        For i As Integer = At To At + 15
            Dim c As Integer = Image(i)
            If c = &HA0 Then Exit For
            If c >= 65 And c <= 90 Then c += 32
            If c >= 193 And c <= 218 Then c -= 128
            Name &= ChrW(c)
        Next
        Return Name.ToLower
    End Function

    Private Function ReadChain(ByVal Image() As Byte, ByVal Track As Integer, ByVal Sector As Integer) As Byte()
        Dim Data As New List(Of Byte)
        Do
            Dim Block As Integer = Offset(Image.Length, Track, Sector)
            Track = Image(Block)
            Sector = Image(Block + 1)
            ' The last block holds the index of its last used byte in its second byte.
            Dim Last As Integer = If(Track = 0, Sector, 255)
            For i As Integer = Block + 2 To Block + Last
                Data.Add(Image(i))
            Next
        Loop While Track <> 0
        Return Data.ToArray
    End Function

End Module

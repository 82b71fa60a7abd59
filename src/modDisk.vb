' Keeps one shared disk image and its state in module fields used across the program. OpenDisk and
' CreateEmptyDisk each replace DiskImage with a new clsDxx. LoadFromDisk reads from that image
' only once OpenDisk has set DiskOpen to True.
Imports System.IO

Module modDisk

    Public DiskImage As clsDxx
    Public DiskOpen As Boolean

    Public DiskFile As String
    Public ImageFile As String

    Public DiskSelFile As String
    Public DiskSelType As Byte

    Public Function OpenDisk(ByVal FName As String) As Boolean
        ' A fresh clsDxx replaces any earlier image; ImageFile is set only on success, and
        ' DiskOpen tells whether the new image opened.
        DiskImage = New clsDxx
        DiskImage.ShowMessages = True
        Dim rv As Boolean = DiskImage.OpenDxx(FName)
        If rv = True Then
            ImageFile = FName
        End If
        DiskOpen = rv
        Return rv
    End Function

    Public Function CreateEmptyDisk(ByVal FName As String) As Boolean
        'create selected file
        Dim rv As Boolean = True

        ' DiskOpen and ImageFile keep whatever values they had before.
        DiskImage = New clsDxx

        ' ToUpper makes the match case-insensitive, so ".d71" selects EmptyD71. Extensions not
        ' listed fall back to the D64 layout.
        Dim sExt As String = Path.GetExtension(FName).ToUpper
        Select Case sExt
            Case ".D64"
                DiskImage.EmptyD64(FName)
            Case ".D41"
                DiskImage.EmptyD64(FName)
            Case ".D71"
                DiskImage.EmptyD71(FName)
            Case ".D81"
                DiskImage.EmptyD81(FName)
            Case Else
                DiskImage.EmptyD64(FName)
        End Select

        Return rv
    End Function

    Public Function LoadFromDisk(ByVal FName As String) As Byte()
        If DiskOpen = True Then
            Dim rt() As Byte = DiskImage.GetFile(FName)
            ' DiskFile is updated only on this path, which runs when an image is open.
            DiskFile = FName
            Return rt
        Else
            ' When no image is open, the caller gets a one-byte array holding zero rather than
            ' Nothing.
            Return New Byte() {0}
        End If
    End Function

End Module

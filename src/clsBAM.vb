' Holds a disk image's block availability map in memory. InitBAM copies the header and BAM bytes
' out of a caller's sector buffer and parses them, EmptyBAM builds a blank one, and SaveBAM writes
' the edited fields back into a buffer at the given offsets. D81 images keep name, ID and DOS
' fields in a separate info sector, with 40 six-byte track entries in each of two BAM sectors.
' Other types keep those fields in the first BAM sector, with four-byte entries for tracks 1-35
' and split entries for tracks 36-70 when the double-sided flag is set. Per-track state lives in
' clsBAMTrack objects that only InitBAM or EmptyBAM create, so one of them must run before
' SaveBAM, GetFreeBlocks or Map.
Imports BasEdit.clsDxx.DiskTypeEnum

Public Class clsBAM
    ''' <summary>
    ''' Raw copy of the two BAM sectors: bytes 0-255 hold the first and 256-511 the second; index
    ''' 512 is not used by these methods.
    ''' </summary>
    Public BAMData(512) As Byte
    ''' <summary>
    ''' Raw D81 info sector, bytes 0-255; the other disk types leave it untouched.
    ''' </summary>
    Public InfoData(256) As Byte
    Public DirTrack As Byte
    Public DirSector As Byte
    Public DoubleSided As Boolean
    Public DOSVersion As String
    Public Filler As String
    Public DiskName As String
    Public DiskID As String
    Public DOSVersionType As String
    ''' <summary>
    ''' Indexed by track number, so slot 0 stays empty; D81 fills 1-80, and other types fill 1-35,
    ''' or 1-70 when double-sided.
    ''' </summary>
    Public BAMTracks(80) As clsBAMTrack
    ''' <summary>
    ''' Disk type from the latest InitBAM, EmptyBAM or SaveBAM call; Map reads it to choose between
    ''' 40 and 35 rows.
    ''' </summary>
    Dim DType As clsDxx.DiskTypeEnum

    Public Sub InitBAM(ByVal Sector() As Byte, ByVal SecOff1 As Integer, ByVal SecOff2 As Integer, ByVal SecTab() As Byte,
                       ByVal DiskType As clsDxx.DiskTypeEnum, Optional ByVal InfoSecOff As Integer = 0)
        'initialises the clsBAM object from the original virtual disk format

        Dim c As Integer
        DType = DiskType

        If DiskType = clsDxx.DiskTypeEnum.D81 Then
            For c = 0 To 255
                InfoData(c) = Sector(InfoSecOff + c)
            Next
            For c = 0 To 255
                BAMData(c) = Sector(c + SecOff1)
            Next
            For c = 0 To 255
                BAMData(c + 256) = Sector(c + SecOff2)
            Next
            DoubleSided = True
            DirTrack = InfoData(0)
            DirSector = InfoData(1)
            DOSVersionType = Chr(InfoData(2))
            DiskName = ""
            For c = 4 To 19
                DiskName &= Chr(InfoData(c))
            Next
            DiskID = Chr(InfoData(22)) & Chr(InfoData(23))
            Filler = Chr(InfoData(24))
            DOSVersion = Chr(InfoData(25)) & Chr(InfoData(26))
            For c = 1 To 40
                BAMTracks(c) = New clsBAMTrack
                ' Each track owns six bytes starting at 16, so track 3 reads from 28 in the first
                ' sector and its partner track 43 from 284; SecTab is indexed by track number.
                BAMTracks(c).InitTrack(BAMData, 16 + ((c - 1) * 6), 0, SecTab(c))
                BAMTracks(c + 40) = New clsBAMTrack
                BAMTracks(c + 40).InitTrack(BAMData, 16 + ((c - 1) * 6) + 256, 0, SecTab(c))
            Next
        Else
            For c = 0 To 255
                BAMData(c) = Sector(c + SecOff1)
            Next
            ' The side flag comes from byte 3 of the first sector, and only the value 128 counts;
            ' without it the second sector is not read, and BAMData 256-511 keep whatever they
            ' held before.
            DoubleSided = (BAMData(3) = 128)
            If DoubleSided Then
                For c = 0 To 255
                    BAMData(c + 256) = Sector(c + SecOff2)
                Next
            End If

            DirTrack = BAMData(0)
            DirSector = BAMData(1)
            DOSVersionType = Chr(BAMData(2))

            DiskID = Chr(BAMData(162)) & Chr(BAMData(163))
            Filler = Chr(BAMData(164))
            DOSVersion = Chr(BAMData(165)) & Chr(BAMData(166))
            DiskName = ""
            For c = 144 To 159
                DiskName &= Chr(BAMData(c))
            Next
            For c = 1 To 35
                BAMTracks(c) = New clsBAMTrack
                ' Four bytes per track starting at track*4, so track 1 is at 4 and track 35 at
                ' 140, ending just before the name at 144.
                BAMTracks(c).InitTrack(BAMData, c * 4, 0, SecTab(c))
            Next
            If DoubleSided Then
                For c = 36 To 70
                    BAMTracks(c) = New clsBAMTrack
                    ' Tracks 36-70 are split into one byte from 221 in the first sector plus three
                    ' bytes in the second, so track 40 uses byte 225 and bytes 268-270.
                    BAMTracks(c).InitTrack(BAMData, 221 + (c - 36), 256 + ((c - 36) * 3), SecTab(c))
                Next
            End If
        End If
    End Sub

    Public Sub EmptyBAM(ByVal DTrack As Byte, ByVal DSector As Byte, ByVal SecTab() As Byte, ByVal DoubleS As Boolean, ByVal DiskType As clsDxx.DiskTypeEnum)
        'initialises a clsBAM object to represent a completely empty disk

        Dim c As Integer
        DType = DiskType

        If DiskType = clsDxx.DiskTypeEnum.D81 Then
            For c = 0 To 255
                InfoData(c) = 0
            Next
            For c = 0 To 511
                BAMData(c) = 0
            Next


            DoubleSided = True
            DirTrack = DTrack
            DirSector = DSector
            DOSVersionType = "A"
            DiskID = "01"
            Filler = " "
            DOSVersion = "3D"
            ' The name is padded to 16 characters with Chr(160), the same filler SaveBAM pads
            ' with.
            DiskName = "EMPTY".PadRight(16, Chr(160))

            'Reset the BAM, set all tracks available, except directory track. 
            BAMData(0) = 40
            BAMData(1) = 2
            BAMData(2) = &H44
            BAMData(3) = &HBB
            BAMData(4) = &H30
            BAMData(5) = &H31
            BAMData(6) = 0
            BAMData(7) = 0
            BAMData(256) = 0
            BAMData(257) = 0
            BAMData(258) = &H44
            BAMData(259) = &HBB
            BAMData(260) = &H30
            BAMData(261) = &H31
            BAMData(262) = 0
            BAMData(263) = 0

            ' D81 creates all 80 tracks whatever the caller passes as DoubleS.
            For c = 1 To 80
                BAMTracks(c) = New clsBAMTrack
                BAMTracks(c).EmptyTrack(SecTab(c))
            Next

        Else
            For c = 0 To 511
                BAMData(c) = 0
            Next

            ' Unlike D81, the caller's DoubleS decides whether tracks 36-70 are created.
            DoubleSided = DoubleS
            DirTrack = DTrack
            DirSector = DSector
            DOSVersionType = "A"
            DiskID = "01"
            Filler = " "
            DOSVersion = "2A"
            DiskName = "EMPTY".PadRight(16, Chr(160))

            For c = 1 To 35
                BAMTracks(c) = New clsBAMTrack
                BAMTracks(c).EmptyTrack(SecTab(c))
            Next
            If DoubleSided Then
                For c = 36 To 70
                    BAMTracks(c) = New clsBAMTrack
                    BAMTracks(c).EmptyTrack(SecTab(c))
                Next
            End If
        End If
    End Sub

    Public Sub SaveBAM(ByVal Sector() As Byte, ByVal SecOff1 As Integer, ByVal SecOff2 As Integer, ByVal SecTab() As Byte,
                       ByVal DiskType As clsDxx.DiskTypeEnum, Optional ByVal InfoSecOff As Integer = 0)
        'stores the data from a clsBAM object back into the Vdisk format to re-save
        ' the file

        Dim c As Integer, d As Integer
        DType = DiskType

        If DiskType = clsDxx.DiskTypeEnum.D81 Then
            InfoData(0) = DirTrack
            InfoData(1) = DirSector
            ' DOSVersionType and Filler must hold at least one character, and DiskID and
            ' DOSVersion at least two, or the Asc and Substring calls below throw.
            InfoData(2) = Asc(DOSVersionType)
            ' The D81 header keeps byte 3 at zero; the double-sided flag belongs to the D71 BAM.
            InfoData(3) = 0
            InfoData(22) = Asc(DiskID.Substring(0, 1))
            InfoData(23) = Asc(DiskID.Substring(1, 1))
            InfoData(24) = Asc(Filler)
            InfoData(25) = Asc(DOSVersion.Substring(0, 1))
            InfoData(26) = Asc(DOSVersion.Substring(1, 1))

            ' Padding is assigned back to DiskName, so after a save the field holds the padded
            ' form; a name longer than 16 characters has only its first 16 written.
            DiskName = DiskName.PadRight(16, Chr(160))
            For c = 4 To 19
                InfoData(c) = Asc(DiskName.Substring(c - 4, 1))
            Next

            For c = 1 To 40
                ' Encode refreshes TrackData from the track's state before its six bytes are
                ' copied to the same offsets InitBAM read from.
                BAMTracks(c).Encode()
                For d = 0 To 5
                    BAMData(16 + ((c - 1) * 6) + d) = BAMTracks(c).TrackData(d)
                Next

                BAMTracks(c + 40).Encode()
                For d = 0 To 5
                    BAMData(16 + ((c - 1) * 6) + 256 + d) = BAMTracks(c + 40).TrackData(d)
                Next
            Next

            ' The info sector and both BAM sectors go back to the three offsets supplied by the
            ' caller, each of which must leave 256 bytes in Sector.
            For c = 0 To 255
                Sector(InfoSecOff + c) = InfoData(c)
            Next
            For c = 0 To 255
                Sector(SecOff1 + c) = BAMData(c)
            Next
            For c = 0 To 255
                Sector(SecOff2 + c) = BAMData(c + 256)
            Next
        Else
            BAMData(0) = DirTrack
            BAMData(1) = DirSector
            BAMData(2) = Asc(DOSVersionType)
            ' Writing 0x80 restores the flag InitBAM tests, so a loaded image keeps its side
            ' setting across a save.
            BAMData(3) = IIf(DoubleSided, &H80, 0)
            BAMData(162) = Asc(DiskID.Substring(0, 1))
            BAMData(163) = Asc(DiskID.Substring(1, 1))
            BAMData(164) = Asc(Filler)
            BAMData(165) = Asc(DOSVersion.Substring(0, 1))
            BAMData(166) = Asc(DOSVersion.Substring(1, 1))

            DiskName = DiskName.PadRight(16, Chr(160))
            For c = 144 To 159
                BAMData(c) = Asc(DiskName.Substring(c - 144, 1))
            Next

            For c = 1 To 35
                BAMTracks(c).Encode()
                ' Mirrors the four-byte layout InitBAM reads, so track c lands at c*4 to c*4+3.
                BAMData(c * 4) = BAMTracks(c).TrackData(0)
                BAMData(c * 4 + 1) = BAMTracks(c).TrackData(1)
                BAMData(c * 4 + 2) = BAMTracks(c).TrackData(2)
                BAMData(c * 4 + 3) = BAMTracks(c).TrackData(3)
            Next
            If DoubleSided Then
                For c = 36 To 70
                    BAMTracks(c).Encode()
                    ' The first byte goes to the first sector and the other three to the second,
                    ' matching the split layout InitBAM reads.
                    BAMData(221 + c - 36) = BAMTracks(c).TrackData(0)
                    BAMData(256 + ((c - 36) * 3)) = BAMTracks(c).TrackData(1)
                    BAMData(256 + ((c - 36) * 3) + 1) = BAMTracks(c).TrackData(2)
                    BAMData(256 + ((c - 36) * 3) + 2) = BAMTracks(c).TrackData(3)
                Next
            End If

            For c = 0 To 255
                Sector(c + SecOff1) = BAMData(c)
                ' The second sector is copied only for double-sided disks, so the bytes at SecOff2
                ' of a single-sided buffer are left unchanged.
                If DoubleSided Then Sector(c + SecOff2) = BAMData(c + 256)
            Next
        End If
    End Sub

    Public Function GetFreeBlocks(ByVal MaxTrack As Integer) As Integer
        'Returns the total number of unallocated blocks available, based on 
        'the fact the vector is limited to MaxTrack tracks

        Dim TotalFreeB As Integer = 0

        For c As Integer = 1 To MaxTrack
            ' The directory track is left out of the sum, so with MaxTrack 35 and DirTrack 18 it
            ' covers 34 tracks; every track up to MaxTrack must already exist in BAMTracks.
            If c <> DirTrack Then TotalFreeB += BAMTracks(c).FreeSectors
        Next
        Return TotalFreeB
    End Function

    Public Function Map() As String
        'Displays the BAM as a 16 column grid of free(.), allocated(x) and locked (*) sectors

        Dim retval As String, c As Integer, d As Integer

        retval = ""
        ' D81 shows 40 rows pairing track c with c+40; other types show 35 rows, pairing c with
        ' c+35 only when double-sided.
        If DType = clsDxx.DiskTypeEnum.D81 Then
            d = 40
        Else : d = 35
        End If
        For c = 1 To d
            ' The track number is zero-padded to two digits, so track 3 starts its row with "03:
            ' ".
            retval &= c.ToString.PadLeft(2, "0"c) & ": " & BAMTracks(c).Map
            If DoubleSided Then retval &= " | " & BAMTracks(c + d).Map
            retval &= vbCrLf
        Next
        Return retval
    End Function

End Class

''' <summary>
''' Keeps one track's allocation record as raw bytes (a free count, then a bitmap where a set bit
''' means free) and as a per-sector Boolean array where True means used. InitTrack copies the bytes
''' out of a sector buffer and calls Decode to fill SecData. After SecData changes, Encode must run
''' to rebuild the bytes and the free count before they are written out. A Max of 40 selects a
''' five-byte bitmap; any other value uses three bytes.
''' </summary>
Public Class clsBAMTrack
    Public TrackData(6) As Byte
    Public MaxSecs As Byte
    Public FreeSectors As Byte
    Public SecData(40) As Boolean

    ''' <summary>
    ''' SecOff1 locates the free-count byte. A nonzero SecOff2 takes the three bitmap bytes from
    ''' there instead of straight after the count, so zero means the count and bitmap are
    ''' contiguous.
    ''' </summary>
    Public Sub InitTrack(ByVal Sector() As Byte, ByVal SecOff1 As Integer, ByVal SecOff2 As Integer, ByVal Max As Byte)
        Dim i As Integer, k As Integer

        MaxSecs = Max
        If Max = 40 Then
            For i = 0 To 5
                TrackData(i) = Sector(i + SecOff1)
            Next i
        Else
            If SecOff2 = 0 Then
                For i = 0 To 3
                    TrackData(i) = Sector(i + SecOff1)
                Next i
            Else
                TrackData(0) = Sector(SecOff1)
                For k = 1 To 3
                    TrackData(k) = Sector(k - 1 + SecOff2)
                Next k
            End If
        End If
        Decode()
    End Sub

    ''' <summary>
    ''' Marks the first Max sectors free and, on short tracks, slots Max to 39 as used, so Encode
    ''' counts exactly Max free sectors; for example, Max 21 yields a free count of 21.
    ''' </summary>
    Public Sub EmptyTrack(ByVal Max As Byte)
        Dim i As Integer
        MaxSecs = Max
        If Max = 40 Then
            TrackData(0) = Max
            For i = 0 To Max - 1 : SecData(i) = False : Next i
        Else
            TrackData(0) = Max
            For i = 0 To Max - 1 : SecData(i) = False : Next i
            For i = Max To 39 : SecData(i) = True : Next i
        End If
        Encode()
        Decode()
    End Sub

    ''' <summary>
    ''' A clear bit decodes to True: TrackData(1) = 5 leaves sectors 0 and 2 False (free) and
    ''' sectors 1 and 3 to 7 True. FreeSectors is copied from byte 0, not recounted.
    ''' </summary>
    Public Sub Decode()
        Dim i As Integer, k As Integer, bitfield As Integer
        If MaxSecs = 40 Then
            FreeSectors = TrackData(0)
            For i = 1 To 5
                bitfield = 1
                For k = 0 To 7
                    SecData((i - 1) * 8 + k) = (TrackData(i) And bitfield) = 0
                    bitfield = bitfield << 1
                Next k
            Next i
        Else
            FreeSectors = TrackData(0)
            For i = 1 To 3
                bitfield = 1
                For k = 0 To 7
                    SecData((i - 1) * 8 + k) = (TrackData(i) And bitfield) = 0
                    bitfield = bitfield << 1
                Next k
            Next i
        End If

    End Sub

    ''' <summary>
    ''' Recounts FreeSectors over every bitmap bit, 24 or 40 of them rather than MaxSecs, and then
    ''' overwrites TrackData(0) with the count.
    ''' </summary>
    Public Sub Encode()
        Dim i As Integer, k As Integer, bitfield As Byte
        FreeSectors = 0
        If MaxSecs = 40 Then
            For i = 1 To 5
                bitfield = 1
                TrackData(i) = 0
                For k = 0 To 7
                    If Not SecData((i - 1) * 8 + k) Then
                        TrackData(i) = TrackData(i) Or bitfield
                        FreeSectors += 1
                    End If
                    bitfield = bitfield << 1
                Next k
            Next i
        Else
            For i = 1 To 3
                bitfield = 1
                TrackData(i) = 0
                For k = 0 To 7
                    If Not SecData((i - 1) * 8 + k) Then
                        TrackData(i) = TrackData(i) Or bitfield
                        FreeSectors += 1
                    End If
                    bitfield = bitfield << 1
                Next k
            Next i
        End If
        TrackData(0) = FreeSectors
    End Sub

    ''' <summary>
    ''' Shows one character per sector, * for used and - for free, padded to 24 or 40 columns so
    ''' rows line up.
    ''' </summary>
    Public Function Map() As String
        Dim i As Integer

        Map = ""
        For i = 0 To MaxSecs - 1
            If SecData(i) Then Map &= "*" Else Map &= "-"
        Next i
        If MaxSecs < 40 Then Map = Map.PadRight(24) Else Map = Map.PadRight(40)

    End Function

End Class

''' <summary>
''' Unpacks a 32-byte directory slot at a given offset into fields, and Save packs the fields back
''' into the same offsets, so each field has a fixed position. Clear resets an entry to an unused
''' DEL state. NumBlocks, NumBytes and TrackList are not stored in the slot: InitEntry and Clear
''' reset them, and Save ignores them.
''' </summary>
Public Class clsDirEntry
    ''' <summary>
    ''' Has one member for each value of the four-bit type field, so FileType (Temp And 15) always
    ''' matches a member.
    ''' </summary>
    Public Enum FileTypeEnum As Byte
        DEL
        SEQ
        PRG
        USR
        REL
        ILL5
        ILL6
        ILL7
        ILL8
        ILL9
        ILL10
        ILL11
        ILL12
        ILL13
        ILL14
        ILL15
    End Enum

    Public LinkTrack As Byte
    Public LinkSector As Byte
    Public FileType As Byte
    Public FileLocked As Boolean
    Public FileScratched As Boolean
    Public FirstTrack As Byte
    Public FirstSector As Byte
    Public FileName As String
    Public FirstTrackSS As Byte
    Public FirstSectorSS As Byte
    Public RelRecords As Byte
    Public FileSize As Integer

    Public NumBlocks As Integer
    Public NumBytes As Integer
    Public TrackList As String

    Public Sub InitEntry(ByVal Sector() As Byte, ByVal SecOff As Integer)
        Dim CharIn As Byte, i As Integer, Temp As Byte

        LinkTrack = Sector(SecOff + 0)
        LinkSector = Sector(SecOff + 1)

        Temp = Sector(SecOff + 2)
        FileType = Temp And 15
        FileLocked = Temp And 64
        ' Not binds before And, so FileScratched is True only when bit 7 is clear; Save writes the
        ' inverse back.
        FileScratched = Not Temp And 128

        FirstTrack = Sector(SecOff + 3)
        FirstSector = Sector(SecOff + 4)

        FirstTrackSS = Sector(SecOff + 21)
        FirstSectorSS = Sector(SecOff + 22)

        RelRecords = Sector(SecOff + 23)
        ' Little-endian: bytes 16 and 2 give 16 + 256 * 2 = 528.
        FileSize = Sector(SecOff + 30) + 256 * Sector(SecOff + 31)

        FileName = ""
        ' Reads the sixteen name bytes 5 to 20, then trims trailing spaces.
        For i = 5 To 20
            CharIn = Sector(SecOff + i)
            If CharIn = 160 Then CharIn = 32
            FileName &= Chr(Sector(SecOff + i))
        Next i
        FileName = FileName.TrimEnd()

        NumBlocks = 0
        NumBytes = 0
        TrackList = ""
    End Sub

    Public Sub Clear()
        FileName = ""
        FileScratched = True
        FileLocked = False
        FileSize = 0
        FileType = FileTypeEnum.DEL
        FirstSector = 0
        FirstSectorSS = 0
        FirstTrack = 0
        FirstTrackSS = 0
        LinkSector = 0
        LinkTrack = 0
        NumBlocks = 0
        NumBytes = 0
        RelRecords = 0
        TrackList = ""
    End Sub

    Public Sub Save(ByVal Sector() As Byte, ByVal SecOff As Integer)
        Dim Temp As Byte, CharIn As Byte, i As Integer

        Sector(SecOff + 0) = LinkTrack
        Sector(SecOff + 1) = LinkSector

        ' For example, a locked PRG that is in use gives 2 + 64 + 128 = 194.
        Temp = FileType + CByte(IIf(FileLocked, 64, 0)) + CByte(IIf(FileScratched, 0, 128))
        Sector(SecOff + 2) = Temp

        Sector(SecOff + 3) = FirstTrack
        Sector(SecOff + 4) = FirstSector

        Sector(SecOff + 21) = FirstTrackSS
        Sector(SecOff + 22) = FirstSectorSS

        Sector(SecOff + 23) = RelRecords
        Sector(SecOff + 30) = CByte(FileSize Mod 256)
        Sector(SecOff + 31) = CByte(FileSize >> 8)

        For i = 5 To 20
            ' Writes the first sixteen characters and fills the rest with 160, so longer names are
            ' cut.
            If (i - 5) < FileName.Length Then CharIn = CByte(Asc(FileName.Substring(i - 5, 1))) Else CharIn = CByte(160)
            Sector(SecOff + i) = CharIn
        Next i

    End Sub

End Class

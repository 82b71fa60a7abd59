    
Public Class clsDxx
    
    Public Enum DiskTypeEnum
        D41
        D64
        D71
        D81
    End Enum
    
    Public RealFilename As String
    Public DiskType As DiskTypeEnum
    ' How many Sectors per Track?
    Public TrackTable(80) As Byte
    Public InfoTrack, InfoSector As Byte
    Public DirTrack, DirSector As Byte
    Public BAMSector1, BAMTrack1 As Byte
    Public BAMSector2, BAMTrack2 As Byte
    Public Tracks, TracksPerSide As Byte
    Public SectorSize As Integer
    Public DirInterleave, DataInterleave As Byte
    Public RawData() As Byte
    Public BAM As clsBAM
    Public Directory() As clsDirEntry
    ' How many directory entries are there?
    Public DirEntries As Integer
    ' How many blocks are free on this disk?
    Public FreeBlocks As Integer
    ' Protects against unwanted real disk access!
    Public RealSave As Boolean
    ' Toggles if error messages are shown!
    Public ShowMessages As Boolean
    ' Used only for SaveFile/GetNextFreeSector
    Private NextFreeTrack, NextFreeSector As Byte
    
    Public Sub InitD64(Optional ByVal NumTracks As Byte = 35)

        ' Create the sector table for a D64
        Dim Counter As Integer

        ' 21 sectors per track 1 - 17
        For Counter = 1 To 17
            TrackTable(Counter) = 21
        Next
        
        ' 19 sectors per track 18 - 24
        For Counter = 18 To 24
            TrackTable(Counter) = 19
        Next
        
        ' 18 sectors per track 25 - 30
        For Counter = 25 To 30
            TrackTable(Counter) = 18
        Next
        
        ' 17 sectors per track 31 - 40
        For Counter = 31 To 40
            TrackTable(Counter) = 17
        Next

        TracksPerSide = NumTracks
        Tracks = NumTracks
        InfoTrack = 0
        InfoSector = 0
        DirTrack = 18
        DirSector = 1
        BAMTrack1 = 18
        BAMSector1 = 0
        BAMTrack2 = 0
        BAMSector2 = 0
        SectorSize = 256
        DirInterleave = 3
        DataInterleave = 10
        RealSave = True

    End Sub


    Public Sub InitD71(Optional ByVal NumTracks As Byte = 35)

        ' Create the sector table for a D71
        Dim Counter As Integer

        ' 21 sectors per track 1 - 17
        For Counter = 1 To 17
            TrackTable(Counter) = 21
            TrackTable(Counter + NumTracks) = 21
        Next
        
        ' 19 sectors per track 18 - 24
        For Counter = 18 To 24
            TrackTable(Counter) = 19
            TrackTable(Counter + NumTracks) = 19
        Next
        
        ' 18 sectors per track 25 - 30
        For Counter = 25 To 30
            TrackTable(Counter) = 18
            TrackTable(Counter + NumTracks) = 18
        Next
        
        ' 17 sectors per track 31 - NumTracks
        For Counter = 31 To NumTracks
            TrackTable(Counter) = 17
            TrackTable(Counter + NumTracks) = 17
        Next
        
        TracksPerSide = NumTracks
        Tracks = NumTracks * 2
        InfoTrack = 0
        InfoSector = 0
        DirTrack = 18
        DirSector = 1
        BAMTrack1 = 18
        BAMSector1 = 0
        BAMTrack2 = 53
        BAMSector2 = 0
        SectorSize = 256
        DirInterleave = 3
        DataInterleave = 6
        RealSave = True

    End Sub


    Public Sub InitD81(Optional ByVal NumTracks As Byte = 40)

        ' Create the sector table for a D81
        Dim Counter As Integer

        For Counter = 1 To 40
            TrackTable(Counter) = 40
            TrackTable(Counter + NumTracks) = 40
        Next

        TracksPerSide = NumTracks
        Tracks = NumTracks * 2
        InfoTrack = 40
        InfoSector = 0
        DirTrack = 40
        DirSector = 3
        BAMTrack1 = 40
        BAMSector1 = 1
        BAMTrack2 = 40
        BAMSector2 = 2
        SectorSize = 256
        DirInterleave = 1
        DataInterleave = 1
        RealSave = True

    End Sub


    Public Function OpenDxx(ByVal FName As String) As Boolean

        Dim Res As Boolean = False

        ' Does the file exist?
        If System.IO.File.Exists(FName) Then

            Res = True

            ' Read an image into a byte array
            RawData = System.IO.File.ReadAllBytes(FName)

            Select Case RawData.GetUpperBound(0)

                Case 174847
                    ' Is a D64 file!
                    DiskType = DiskTypeEnum.D64
                    InitD64(35)

                Case 349695
                    ' Is a D71 file!
                    DiskType = DiskTypeEnum.D71
                    InitD71(35)

                Case 819199
                    ' Is a D81 file!
                    DiskType = DiskTypeEnum.D81
                    InitD81(40)

                Case Else
                    If (ShowMessages) Then
                        MsgBox("Unsupported filesize...")
                    End If
                    Res = False
            End Select

            If Res Then

                RealFilename = FName

                BAM = New clsBAM
                BAM.InitBAM(RawData, CalcSector(BAMTrack1, BAMSector1) * SectorSize, CalcSector(BAMTrack2, BAMSector2) * SectorSize, TrackTable, DiskType, CalcSector(InfoTrack, InfoSector) * SectorSize)
                FreeBlocks = BAM.GetFreeBlocks(Tracks)

                ReadDirectory()

            End If

        End If

        RealSave = True

        Return (Res)

    End Function


    Private Function FileInUse(ByVal sFile As String) As Boolean

        Dim hFile As Integer

        Dim Result As Boolean = False

        If System.IO.File.Exists(sFile) Then

            Try

                hFile = FreeFile()

                FileOpen(hFile, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)

                FileClose(hFile)

            Catch
                Result = True
            End Try

        End If

        Return (Result)

    End Function


    Public Sub SaveDxx()

        If RealSave Then
            If FileInUse(RealFilename) Then
                If (ShowMessages) Then
                    MsgBox("Can not open " & RealFilename & " for write access!" & vbCrLf & "Changes not saved to diskimage!", MsgBoxStyle.Critical)
                End If
            Else
                System.IO.File.WriteAllBytes(RealFilename, RawData)
            End If
        End If

    End Sub


    Public Sub EmptyD64(ByVal FName As String)

        ' Reformats a D64 to the empty state

        InitD64()
        DiskType = DiskTypeEnum.D64

        RealFilename = FName

        ' Creates an empty RawDisk
        ReDim RawData(174847)

        DiskImage.BAM = New clsBAM
        DiskImage.BAM.EmptyBAM(DirTrack, DirSector, TrackTable, False, DiskTypeEnum.D64)

        OccupySector(BAMTrack1, BAMSector1)
        OccupySector(DirTrack, DirSector)

        ReadDirectory()

        FreeBlocks = BAM.GetFreeBlocks(Tracks)

        SaveDxx()

    End Sub


    Public Sub EmptyD71(ByVal FName As String)

        ' Reformats a D71 to the empty state
        Dim Counter As Integer

        InitD71()
        DiskType = DiskTypeEnum.D71

        RealFilename = FName

        ' Creates an empty RawDisk
        ReDim RawData(349695)

        DiskImage.BAM = New clsBAM
        DiskImage.BAM.EmptyBAM(DirTrack, DirSector, TrackTable, True, DiskTypeEnum.D71)

        OccupySector(BAMTrack1, BAMSector1)

        For Counter = 0 To TrackTable(BAMTrack2) - 1
            OccupySector(BAMTrack2, Counter)
        Next

        OccupySector(DirTrack, DirSector)

        BAM.SaveBAM(RawData, CalcSector(BAMTrack1, BAMSector1) * SectorSize, CalcSector(BAMTrack2, BAMSector2) * SectorSize, TrackTable, DiskTypeEnum.D71)

        ReadDirectory()

        FreeBlocks = BAM.GetFreeBlocks(Tracks)

        SaveDxx()

    End Sub


    Public Sub EmptyD81(ByVal FName As String)

        ' Reformats a D81 to the empty state

        InitD81()
        DiskType = DiskTypeEnum.D81

        RealFilename = FName

        ' Creates an empty RawDisk
        ReDim RawData(819199)

        DiskImage.BAM = New clsBAM
        DiskImage.BAM.EmptyBAM(DirTrack, DirSector, TrackTable, True, DiskTypeEnum.D81)

        OccupySector(DirTrack, DirSector)
        OccupySector(BAMTrack1, BAMSector1)
        OccupySector(BAMTrack2, BAMSector2)
        OccupySector(InfoTrack, InfoSector)

        BAM.SaveBAM(RawData, CalcSector(BAMTrack1, BAMSector1) * SectorSize, CalcSector(BAMTrack2, BAMSector2) * SectorSize, TrackTable, DiskTypeEnum.D81, CalcSector(InfoTrack, InfoSector) * SectorSize)

        ReadDirectory()

        FreeBlocks = BAM.GetFreeBlocks(Tracks)

        SaveDxx()

    End Sub


    Public Function CalcSector(ByVal Track As Integer, ByVal Sector As Integer) As Integer

        Dim Count As Integer
        Dim Secs As Integer = 0

        For Count = 1 To Track - 1
            Secs += TrackTable(Count)
        Next

        Secs += Sector
        Return (Secs)

    End Function


    Private Function IsValidSector(ByVal Track As Integer, ByVal Sector As Integer) As Boolean

        Return (Track >= 1 AndAlso Track <= Tracks AndAlso Sector >= 0 AndAlso Sector < TrackTable(Track))

    End Function


    Public Sub ReadDirectory()

        Dim Cnt1 As Integer
        Dim CntEntries As Integer
        Dim Track, Sector As Integer

        Dim MaxSectors As Integer = CalcSector(Tracks + 1, 0)

        ' Allocate 9 arrays: 1 primary & 8 secondary entries
        ReDim Directory(8)

        ' Fill the first 8 arrays with Defaults to prevent NULL's!
        For Cnt1 = 0 To 7
            Directory(Cnt1) = New clsDirEntry
            Directory(Cnt1).Clear()
        Next

        Cnt1 = 0
        Track = DirTrack
        Sector = DirSector

        ' Loop through the entries one track at a time
        Do
            ' Get the primary entry
            Directory(Cnt1).InitEntry(RawData, CalcSector(Track, Sector) * SectorSize)
            SetSizes(Cnt1)

            ' Loop through the 7 secondary entries
            For CntEntries = 1 To 7
                ' Get the secondary entry values
                Directory(Cnt1 + CntEntries).InitEntry(RawData, (CalcSector(Track, Sector) * SectorSize) + (CntEntries * 32))
                SetSizes(Cnt1 + CntEntries)
            Next
            ' If there is a link track entry go parse it

            ' Get the link track & sector 
            Track = Directory(Cnt1).LinkTrack
            Sector = Directory(Cnt1).LinkSector
            Cnt1 = Cnt1 + 8

            ' Stop at a link that leaves the disk or revisits sectors
            If (Track <> 0) AndAlso (Not IsValidSector(Track, Sector) OrElse Cnt1 \ 8 >= MaxSectors) Then
                Track = 0
            End If

            ' Increase the array one full track
            ' Continue loop only when more than 144
            ' files on the disk

            If (Track) Then
                ' Fill 8 arrays with Defaults to prevent NULL's
                NewDirEntries(Cnt1)
            End If

            ' Continue the loop only when there is another
            ' track to parse
        Loop While (Track)

        DirEntries = Cnt1

    End Sub


    Public Sub SaveDirectory()

        Dim Cnt1 As Integer
        Dim CntEntries As Integer
        Dim Track, Sector As Integer

        Cnt1 = 0
        Track = DirTrack
        Sector = DirSector

        ' Loop through the entries one track at a time
        Do
            ' Save the primary entry
            Directory(Cnt1).Save(RawData, CalcSector(Track, Sector) * SectorSize)

            ' Loop through the 7 secondary entries
            For CntEntries = 1 To 7
                ' Save the secondary entry
                Directory(Cnt1 + CntEntries).Save(RawData, (CalcSector(Track, Sector) * SectorSize) + (CntEntries * 32))
            Next

            ' Get the link track & sector 
            Track = Directory(Cnt1).LinkTrack
            Sector = Directory(Cnt1).LinkSector
            Cnt1 = Cnt1 + 8

            ' Continue the loop only when there is another
            ' track to parse
        Loop While (Cnt1 < DirEntries)

    End Sub


    Public Sub ChangeName(ByVal Nr As Integer, ByVal NewName As String)

        If (Nr >= 0 And Nr < DirEntries) Then
            If (NewName.Length > 16) Then
                NewName = NewName.Substring(0, 16)
            End If
            Directory(Nr).FileName = NewName
            SaveDirectory()
            SaveDxx()
        End If
        
    End Sub
    
    
    Public Sub SwapDirEntries(ByVal Nr1 As Integer, ByVal Nr2 As Integer)

        Dim Temp As New clsDirEntry

        ' The link track and sector belong to the directory sector, not to the entry: they stay.
        If (Nr1 >= 0 And Nr2 >= 0 And Nr1 < DirEntries And Nr2 < DirEntries) Then
            With Temp
                .FileType = Directory(Nr1).FileType
                .FileLocked = Directory(Nr1).FileLocked
                .FileScratched = Directory(Nr1).FileScratched
                .FirstTrack = Directory(Nr1).FirstTrack
                .FirstSector = Directory(Nr1).FirstSector
                .FileName = Directory(Nr1).FileName
                .FirstTrackSS = Directory(Nr1).FirstTrackSS
                .FirstSectorSS = Directory(Nr1).FirstSectorSS
                .RelRecords = Directory(Nr1).RelRecords
                .FileSize = Directory(Nr1).FileSize
                .NumBlocks = Directory(Nr1).NumBlocks
                .NumBytes = Directory(Nr1).NumBytes
                .TrackList = Directory(Nr1).TrackList
            End With
            With Directory(Nr1)
                .FileType = Directory(Nr2).FileType
                .FileLocked = Directory(Nr2).FileLocked
                .FileScratched = Directory(Nr2).FileScratched
                .FirstTrack = Directory(Nr2).FirstTrack
                .FirstSector = Directory(Nr2).FirstSector
                .FileName = Directory(Nr2).FileName
                .FirstTrackSS = Directory(Nr2).FirstTrackSS
                .FirstSectorSS = Directory(Nr2).FirstSectorSS
                .RelRecords = Directory(Nr2).RelRecords
                .FileSize = Directory(Nr2).FileSize
                .NumBlocks = Directory(Nr2).NumBlocks
                .NumBytes = Directory(Nr2).NumBytes
                .TrackList = Directory(Nr2).TrackList
            End With
            With Directory(Nr2)
                .FileType = Temp.FileType
                .FileLocked = Temp.FileLocked
                .FileScratched = Temp.FileScratched
                .FirstTrack = Temp.FirstTrack
                .FirstSector = Temp.FirstSector
                .FileName = Temp.FileName
                .FirstTrackSS = Temp.FirstTrackSS
                .FirstSectorSS = Temp.FirstSectorSS
                .RelRecords = Temp.RelRecords
                .FileSize = Temp.FileSize
                .NumBlocks = Temp.NumBlocks
                .NumBytes = Temp.NumBytes
                .TrackList = Temp.TrackList
            End With

            SaveDirectory()
            SaveDxx()
        End If

    End Sub
    
    
    Public Function FindFile(ByVal FName As String) As Integer

        Dim Res As Integer = -1
        Dim Cnt1 As Integer

        ' Deleted entries keep their names, so they are passed over.
        For Cnt1 = 0 To DirEntries - 1
            If Not Directory(Cnt1).FileScratched AndAlso Directory(Cnt1).FileName = FName Then
                Res = Cnt1
                Exit For
            End If
        Next
        Return (Res)

    End Function


    Public Function GetFile(ByVal FName As String) As Byte()

        Dim IndexC64 As Integer
        Dim Data() As Byte
        Dim ReadPtr As Integer
        Dim NextTrack, NextSector As Byte
        Dim x As Integer

        ' Empty, as CopyToHost and the loaders expect for a name that is not on the disk.
        ReDim Data(-1)

        IndexC64 = FindFile(FName)

        If (IndexC64 >= 0) Then
            NextTrack = Directory(IndexC64).FirstTrack
            NextSector = Directory(IndexC64).FirstSector
            ReadPtr = CalcSector(NextTrack, NextSector) * SectorSize

            ' Am I going to make a track table?
            ' No need...
            Dim Cnt1 As Integer = 0
            Dim Cnt2 As Integer = 0
            Dim Finished As Boolean = False
            Dim Cnt3 As Integer
            Dim MaxSectors As Integer = CalcSector(Tracks + 1, 0)

            Do While Not Finished
                ' Stop at a link that leaves the disk or revisits sectors
                If Not IsValidSector(NextTrack, NextSector) OrElse Cnt2 \ 254 >= MaxSectors Then
                    Exit Do
                End If

                ' How many bytes did I read then
                ReadPtr = CalcSector(NextTrack, NextSector) * SectorSize

                ' Copy the read values to local Vars
                NextTrack = RawData(ReadPtr)
                NextSector = RawData(ReadPtr + 1)

                ' If this file continues
                If (NextTrack > 0) Then
                    ' Increment filesize and resize Array
                    Cnt1 += 254
                    ReDim Preserve Data(Cnt1)

                    ' Copy data to Allocated Array
                    For Cnt3 = 0 To 253
                        Data(Cnt2 + Cnt3) = RawData(ReadPtr + 2 + Cnt3)
                    Next

                    ' Increment write cursor
                    Cnt2 += 254

                    ' Is this the final block of the file
                Else
                    ' Increment filesize and resize Array
                    Cnt1 += CInt(RawData(ReadPtr + 1)) - 2
                    ReDim Preserve Data(Cnt1)
                    ' Copy the rest of the data in the last block
                    For x = 0 To CInt(RawData(ReadPtr + 1)) - 2
                        Data(Cnt2 + x) = RawData(ReadPtr + 2 + x)
                    Next
                    ' This is the end of the file
                    Finished = True
                End If
            Loop
        End If
        Return (Data)

    End Function
    
    
    Public Function CopyToHost(ByVal OrgName As String, ByVal HostName As String) As Boolean
        Dim Res As Boolean = True
        Dim Data() As Byte = GetFile(OrgName)
        If (Data.Length = 0) Then
            Res = False
        Else
            Try
                System.IO.File.WriteAllBytes(HostName, Data)
            Catch ex As Exception
                Res = False
            End Try
        End If
        Return (Res)
    End Function

    Public Function CopyToDisk(ByVal OrgName As String, ByVal HostName As String) As Boolean
        Dim Res As Boolean = True
        ' Do I have a PRG and an extension?
        If (System.IO.Path.GetExtension(OrgName).ToUpper() = ".PRG") Then
            ' Must be removed to make SaveFile work correctly!
            OrgName = OrgName.Substring(0, OrgName.Length - 4)
        End If
        Dim Data() As Byte = System.IO.File.ReadAllBytes(HostName)
        If (Data.Length = 0) Then
            Res = False
        Else
            ' SaveFile leaves out the last element, the spare one of TokenizeProg's arrays.
            ReDim Preserve Data(Data.Length)
            Res = SaveFile(OrgName, Data, clsDirEntry.FileTypeEnum.PRG)
        End If
        Return (Res)
    End Function

    Public Function AddDirEntry(ByVal FName As String) As Boolean

        Dim Res As Boolean = True
        Dim CntEntries As Integer
        Dim Cnt As Integer
        Dim Track, Sector As Byte
        Dim NextTrack, NextSector As Byte
        Dim FoundEntry, NoDirSpace As Boolean
        Dim Finished As Boolean = True
        Dim FoundIndex As Integer

        CntEntries = 0
        Track = DirTrack
        Sector = DirSector

        FoundEntry = False
        NoDirSpace = False

        ' Loop through the entries one track at a time
        Do

            ' Get the link track & sector 
            NextTrack = Directory(CntEntries).LinkTrack
            NextSector = Directory(CntEntries).LinkSector

            ' There's still an entry available
            If (Directory(CntEntries).FileScratched) Then
                ' Is the primary entry available
                FoundIndex = CntEntries
                FoundEntry = True
            Else
                ' Check for an available secondary entry
                For Cnt = 1 To 7
                    If (Directory(CntEntries + Cnt).FileScratched) Then
                        FoundIndex = CntEntries + Cnt
                        FoundEntry = True
                        Exit For
                    End If
                Next
            End If

            ' Did we find an empty entry
            If Not FoundEntry Then

                ' Is there another directory block to check?
                If (NextTrack = 0) Or (CntEntries + 8 >= DirEntries) Then
                    ' No, then make one

                    ' Ask BAM for a free directory sector
                    If (GetNextFreeSector(Track, Sector)) Then
                        ' Mark the sector on the bam occupied
                        Directory(CntEntries).LinkTrack = NextFreeTrack
                        Directory(CntEntries).LinkSector = NextFreeSector
                        OccupySector(NextFreeTrack, NextFreeSector)
                        CntEntries += 8
                        DirEntries += 8
                        NewDirEntries(CntEntries)
                        FoundIndex = CntEntries
                        FoundEntry = True
                    Else
                        NoDirSpace = True
                        Res = False
                        FoundIndex = -1
                    End If
                Else
                    ' Still a directory sector available
                    CntEntries += 8
                    Track = NextTrack
                    Sector = NextSector
                End If
            End If

        Loop While Not (FoundEntry Or NoDirSpace)

        ' Found an empty slot and there's space left?
        If (FoundEntry And Not NoDirSpace) Then

            ' Then set the basic values and filename
            Directory(FoundIndex).FileType = clsDirEntry.FileTypeEnum.DEL
            Directory(FoundIndex).FileScratched = False
            Directory(FoundIndex).FileLocked = False
            Directory(FoundIndex).FileSize = 0
            Directory(FoundIndex).FileName = FName
            Directory(FoundIndex).FileSize = 0
            Directory(FoundIndex).FirstTrack = 0
            Directory(FoundIndex).FirstSector = 0

            SaveDirectory()

        End If

        Return (Res)

    End Function


    ' Creates the eight empty entries of a directory sector that starts at index First.
    Private Sub NewDirEntries(ByVal First As Integer)

        ReDim Preserve Directory(First + 8)
        For Cnt As Integer = First To First + 7
            Directory(Cnt) = New clsDirEntry
            Directory(Cnt).Clear()
        Next

    End Sub


    Public Function DelFile(ByVal FName As String) As Boolean

        Dim FileIndex As Integer
        Dim Res As Boolean = True
        Dim NextTrack, NextSector As Byte
        Dim ReadPtr As Integer

        FileIndex = FindFile(FName)

        If (FileIndex = -1) Then

            Res = False

        Else
            ' Free all blocks used be file
            NextTrack = Directory(FileIndex).FirstTrack
            NextSector = Directory(FileIndex).FirstSector

            Dim Freed As Integer = 0
            Do While (NextTrack <> 0) AndAlso IsValidSector(NextTrack, NextSector) AndAlso Freed < CalcSector(Tracks + 1, 0)
                ' How many bytes did I read then
                ReadPtr = CalcSector(NextTrack, NextSector) * SectorSize
                FreeSector(NextTrack, NextSector)
                Freed += 1
                ' Copy the read values to local Vars
                NextTrack = RawData(ReadPtr)
                NextSector = RawData(ReadPtr + 1)
            Loop

            ' Mark the DirEntry deleted
            Directory(FileIndex).FileScratched = True
            SaveDirectory()

            ' Calculate free blocks
            FreeBlocks = BAM.GetFreeBlocks(Tracks)
            SaveDxx()

        End If

        Return (Res)

    End Function


    Public Sub SetSizes(ByVal Entry As Integer)

        Dim FSize As Integer
        Dim IsLastBlock As Boolean
        Dim FirstTrack, FirstSector As Byte
        Dim NextTrack, NextSector As Byte
        Dim FilePtr As Integer

        Dim NumBlocks As Integer
        Dim NumBytes As Integer  ' N byte helper var
        Dim TrackList As String

        If (Directory(Entry).FileScratched) Then
            NumBlocks = 0
            NumBytes = 0
            TrackList = ""
        Else
            TrackList = ""
            ' Get the pointer to the start of file
            FirstTrack = Directory(Entry).FirstTrack
            FirstSector = Directory(Entry).FirstSector
            TrackList = FirstTrack.ToString & "/" & FirstSector.ToString
            NextTrack = FirstTrack
            NextSector = FirstSector
            FilePtr = CalcSector(NextTrack, NextSector) * SectorSize

            FSize = 0
            NumBytes = 0
            NumBlocks = 0
            IsLastBlock = False

            Do While Not (IsLastBlock)

                ' Stop at a link that leaves the disk or revisits sectors
                If Not IsValidSector(NextTrack, NextSector) OrElse NumBlocks >= CalcSector(Tracks + 1, 0) Then
                    Exit Do
                End If

                ' How many bytes did I read then
                FilePtr = CalcSector(NextTrack, NextSector) * SectorSize

                ' Copy the read values to local Vars
                NextTrack = RawData(FilePtr)
                NextSector = RawData(FilePtr + 1)
                TrackList = TrackList & "|" & NextTrack.ToString & "/" & NextSector.ToString
                NumBlocks = NumBlocks + 1
                ' If this file continues
                If (NextTrack > 0) Then
                    ' Increment filesize
                    NumBytes += 254
                Else
                    ' Increment filesize
                    NumBytes += CInt(RawData(FilePtr + 1)) - 1
                    ' This is the end of the file
                    IsLastBlock = True
                End If
            Loop
        End If

        Directory(Entry).NumBlocks = NumBlocks
        Directory(Entry).NumBytes = NumBytes
        Directory(Entry).TrackList = TrackList

    End Sub


    Public Sub WriteBlock(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Anz As Integer, ByVal Track As Integer, ByVal Sector As Integer)

        Dim Targ As Integer
        Dim Cnt As Integer

        Targ = CalcSector(Track, Sector) * SectorSize

        ' Do I have to create a chain? SaveFile clears NextFreeTrack for the last block.
        If (NextFreeTrack = 0) Then

            ' No, then fill 2 bytes: no next track, and the index of the last used byte
            RawData(Targ) = 0
            RawData(Targ + 1) = CByte(Anz + 1)

        Else
            RawData(Targ) = NextFreeTrack
            RawData(Targ + 1) = NextFreeSector
        End If

        ' Copy 1 data block
        For Cnt = 0 To Anz - 1
            RawData(Targ + 2 + Cnt) = Data(Offset + Cnt)
        Next

    End Sub


    Public Function SaveFile(ByVal FName As String, ByVal Data() As Byte, ByVal FileType As Byte) As Boolean

        Dim FileIndex As Integer
        Dim AllFine As Boolean
        Dim NumSec As Integer
        Dim Size As Integer
        Dim Cnt As Integer
        Dim DirTrack, DirSector As Byte
        Dim NewEntry, NoDirSpace As Boolean
        Dim CntEntries As Integer
        Dim NextDirTrack, NextDirSector As Byte
        Dim NextTrack, NextSector As Byte
        Dim NeedToAllocate As Boolean
        Dim FilePtr As Integer

        Size = Data.GetUpperBound(0)
        NumSec = CInt(Int((Size + 253) / 254))

        ' Is Enough space free on the disk?
        If (NumSec > FreeBlocks) Then

            If (ShowMessages) Then
                MsgBox("Not enough free blocks!" & vbCrLf & NumSec.ToString() & " needed, " & FreeBlocks.ToString & " available!", MsgBoxStyle.Critical)
            End If

            AllFine = False

        Else
            AllFine = True
            Dim FileFound As Boolean
            FileFound = False
            NewEntry = False
            FileIndex = -1

            ' Scann through the directory looking for a valid file
            For Cnt = 0 To DirEntries - 1
                If Not Directory(Cnt).FileScratched Then
                    If (Directory(Cnt).FileName = FName) Then
                        FileIndex = Cnt
                        FileFound = True
                        Exit For
                    End If
                End If
            Next

            ' Did I find the file?
            If Not (FileFound) Then

                ' Nope, setup for directory adds
                NewEntry = True
                CntEntries = 0

                DirTrack = Me.DirTrack
                DirSector = Me.DirSector

                FileFound = False
                NoDirSpace = False

                ' Loop through the entries one track at a time
                Do

                    ' Get the link track & sector 
                    NextDirTrack = Directory(CntEntries).LinkTrack
                    NextDirSector = Directory(CntEntries).LinkSector

                    ' There's still an entry available
                    If (Directory(CntEntries).FileScratched) Then
                        ' Is the primary entry available
                        FileIndex = CntEntries
                        FileFound = True
                    Else
                        ' Check for an available secondary entry
                        For Cnt = 1 To 7
                            If (Directory(CntEntries + Cnt).FileScratched) Then
                                FileIndex = CntEntries + Cnt
                                FileFound = True
                                Exit For
                            End If
                        Next
                    End If

                    ' Did we find an empty entry
                    If Not FileFound Then

                        ' Is there another directory block to check?
                        If (NextDirTrack = 0) Or (CntEntries + 8 >= DirEntries) Then
                            ' No, then make one

                            ' Ask BAM for a free directory sector
                            If (GetNextFreeSector(DirTrack, DirSector)) Then
                                ' Mark the sector on the bam occupied
                                Directory(CntEntries).LinkTrack = NextFreeTrack
                                Directory(CntEntries).LinkSector = NextFreeSector
                                OccupySector(NextFreeTrack, NextFreeSector)

                                FilePtr = CalcSector(NextFreeTrack, NextFreeSector) * SectorSize
                                ' Mark data as unused
                                RawData(FilePtr) = 0
                                RawData(FilePtr + 1) = 255

                                CntEntries += 8
                                DirEntries += 8
                                NewDirEntries(CntEntries)
                                FileIndex = CntEntries
                                FileFound = True
                            Else
                                NoDirSpace = True
                                AllFine = False
                                FileIndex = -1
                            End If
                        Else
                            ' Still a directory sector available
                            CntEntries += 8
                            DirTrack = NextDirTrack
                            DirSector = NextDirSector
                        End If
                    End If

                Loop While Not (FileFound Or NoDirSpace)
            End If

            If (FileFound And Not NoDirSpace) Then

                ' Savefile needs to search
                ' for the last file block

                If (NewEntry) Then

                    ' Setup the base vars
                    Directory(FileIndex).FileType = FileType
                    Directory(FileIndex).FileScratched = False
                    Directory(FileIndex).FileLocked = False
                    Directory(FileIndex).FileSize = 0
                    Directory(FileIndex).FileName = FName
                    If (GetFreeSector()) Then
                        Directory(FileIndex).FirstTrack = NextFreeTrack
                        Directory(FileIndex).FirstSector = NextFreeSector
                    Else
                        If (ShowMessages) Then
                            MsgBox("Disk full!", MsgBoxStyle.Information)
                        End If
                        ' Nothing is written: the new entry is given up again.
                        Directory(FileIndex).FileScratched = True
                        Return False
                    End If

                    NeedToAllocate = True
                Else
                    NeedToAllocate = False
                End If

                Directory(FileIndex).FileSize = NumSec

                ' Move the directory back to disk
                SaveDirectory()

                NextTrack = Directory(FileIndex).FirstTrack
                NextSector = Directory(FileIndex).FirstSector

                Cnt = 0

                Do While (Cnt < Size)
                    ' How many bytes did I read then
                    FilePtr = CalcSector(NextTrack, NextSector) * SectorSize

                    ' Copy the read values to local Vars
                    DirTrack = RawData(FilePtr)
                    DirSector = RawData(FilePtr + 1)

                    OccupySector(NextTrack, NextSector)

                    If ((Size - Cnt) > 254) Then
                        If (DirTrack = 0) Or NeedToAllocate Or Not IsValidSector(DirTrack, DirSector) Then
                            NeedToAllocate = True
                            GetNextFreeSector(NextTrack, NextSector)
                        Else
                            NextFreeTrack = DirTrack
                            NextFreeSector = DirSector
                        End If
                        WriteBlock(Data, Cnt, 254, NextTrack, NextSector)
                        NextTrack = NextFreeTrack
                        NextSector = NextFreeSector
                        Cnt += 254
                    Else
                        NextFreeTrack = 0
                        WriteBlock(Data, Cnt, Size - Cnt, NextTrack, NextSector)
                        Cnt = Size
                    End If
                Loop

                If Not (NeedToAllocate) And DirTrack <> 0 Then
                    Dim Freed As Integer = 0
                    Do While DirTrack <> 0 AndAlso IsValidSector(DirTrack, DirSector) AndAlso Freed < CalcSector(Tracks + 1, 0)
                        FreeSector(DirTrack, DirSector)
                        
                        FilePtr = CalcSector(DirTrack, DirSector) * SectorSize
                        DirTrack = RawData(FilePtr)
                        DirSector = RawData(FilePtr + 1)
                        Freed += 1

                    Loop
                End If

                SetSizes(FileIndex)

                ' Calculate free blocks
                FreeBlocks = BAM.GetFreeBlocks(Tracks)
                SaveDxx()

                AllFine = True

            Else

                If (ShowMessages) Then
                    MsgBox("Directory full!", MsgBoxStyle.Information)
                End If
                AllFine = False

            End If
        End If

        Return (AllFine)

    End Function


    Public Sub OccupySector(ByVal Track As Integer, ByVal Sector As Integer)

        BAM.BAMTracks(Track).SecData(Sector) = True
        BAM.BAMTracks(Track).Encode()
        BAM.SaveBAM(RawData, CalcSector(BAMTrack1, BAMSector1) * SectorSize, CalcSector(BAMTrack2, BAMSector2) * SectorSize, TrackTable, DiskType, CalcSector(InfoTrack, InfoSector) * SectorSize)

    End Sub


    Public Sub FreeSector(ByVal Track As Integer, ByVal Sector As Integer)

        BAM.BAMTracks(Track).SecData(Sector) = False
        BAM.BAMTracks(Track).Encode()
        BAM.SaveBAM(RawData, CalcSector(BAMTrack1, BAMSector1) * SectorSize, CalcSector(BAMTrack2, BAMSector2) * SectorSize, TrackTable, DiskType, CalcSector(InfoTrack, InfoSector) * SectorSize)

    End Sub


    Public Function CheckTrack(ByVal Track As Integer) As Boolean

        Dim Free As Boolean

        Free = (BAM.BAMTracks(Track).FreeSectors > 0)

        Return (Free)

    End Function


    Public Function CheckSector(ByVal Track As Integer, ByVal Sector As Integer) As Boolean

        Dim Free As Boolean

        Free = Not BAM.BAMTracks(Track).SecData(Sector)

        Return (Free)

    End Function


    Public Function GetFreeSector() As Boolean

        Dim TSec As Boolean

        NextFreeTrack = 0
        NextFreeSector = 0

        TSec = GetNextFreeSector(DirTrack - 1, 0, False)

        Return (TSec)

    End Function


    Public Function GetNextFreeSector(ByVal FirstTrack As Byte, ByVal FirstSector As Byte, Optional ByVal SecSkip As Boolean = True) As Boolean

        Dim FoundTrack As Boolean = False
        Dim SectorFinished As Boolean
        Dim Interleave As Byte
        Dim Track, Sector, StartSector As Byte

        Track = FirstTrack
        Sector = FirstSector

        ' 18/0 -> 18/1 -> 18/2 -> BAM1 -> 19/0
        ' 1/0 -> 1/1 -> 14/0 (BAM, Truelink)
        ' 17/20 -> 17/19 -> 17/18 -> 17/17 -> 17/16 -> 17/15 -> 17/14 -> 17/13 -> 0/0

        ' Set the interleave for free track searching
        If (Track = DirTrack) Then
            ' #####################
            ' Are we searching the directory tree???
            ' #####################
            SectorFinished = False
            FoundTrack = Not CheckTrack(Track)

            If Not (FoundTrack) Then
                ' Yes, then set the interleave
                Interleave = DirInterleave
                Do While (Not SectorFinished And Not FoundTrack)
                    If Not SecSkip Then
                        SecSkip = True
                    Else
                        Sector += Interleave
                    End If
                    If (Sector >= TrackTable(Track)) Then
                        Sector -= TrackTable(Track)
                        If (Sector = FirstSector) Then
                            FoundTrack = True
                        End If
                    End If
                    SectorFinished = CheckSector(Track, Sector)
                Loop

            End If

            If (SectorFinished) Then
                NextFreeTrack = Track
                NextFreeSector = Sector
            End If
            
        Else

            ' #####################
            ' no data searching
            ' #####################
            Interleave = DataInterleave
            SectorFinished = False
            FoundTrack = False

            Do While (Not SectorFinished And Not FoundTrack)
                SectorFinished = CheckTrack(Track)
                If Not (SectorFinished) Then
                    If (Track < DirTrack) Then
                        Track -= 1
                        If (Track = 0) Then
                            Track = DirTrack + 1
                        End If
                    Else
                        Track += 1
                        If (Track > Tracks) Then
                            FoundTrack = True
                        End If
                    End If
                End If
            Loop

            If Not (FoundTrack) Then

                SectorFinished = False
                Sector = Sector + Interleave

                If (Sector >= TrackTable(Track)) Then
                    Sector -= TrackTable(Track)
                    If (Sector = FirstSector) Then
                        FoundTrack = True
                    End If
                End If

                ' The track has a free sector, so the scan ends at the latest when it comes round to
                ' the sector it started from.
                StartSector = Sector
                Do While (Not SectorFinished And Not FoundTrack)
                    SectorFinished = CheckSector(Track, Sector)
                    If Not (SectorFinished) Then
                        Sector += 1
                        If (Sector >= TrackTable(Track)) Then
                            Sector -= TrackTable(Track)
                        End If
                        If (Sector = StartSector) Then
                            FoundTrack = True
                        End If
                    End If
                Loop

                If (SectorFinished) Then
                    NextFreeTrack = Track
                    NextFreeSector = Sector
                End If
            End If
        End If

        Return (Not FoundTrack)

    End Function
    
End Class

' Builds the key-translation table ScanToAscii, loads BASIC programs as tokenized PRG bytes or as
' text, and saves them back. Loading reads bytes into FileInfo.OrgFile, then LoadBinary with
' ParseFile (or LoadText with SplitFile) turns them into editor lines through EditInsertLine.
' Saving either runs TokenizeProg and writes FileInfo.OrgFile, or writes the edit lines directly.
' FileInfo, the EditInfo flags and EditLines are shared module state that each load overwrites, so
' a failed load calls ClearSource(True). InitScan first fills every table slot with defaults, and
' only then lets an optional key map file override entries.
Imports System.IO

Partial Module modUtility

    ''' <summary>
    ''' Fills ScanToAscii, indexed by key code (0 to 255) and a modifier column (0 to 7). Column 0
    ''' holds unmodified values, column 1 the ones under the 'Shift comment, column 2 the ones under
    ''' 'Commodore and column 4 the ones under 'Control. Column 5 gets a single entry, and columns
    ''' 3, 6 and 7 keep only the zeros from the clearing loop.
    ''' </summary>
    Sub InitScan()
        Dim i As Integer
        Dim j As Integer

        ' Clearing every slot first means any key or column not listed below yields 0.
        For j = 0 To 255
            For i = 0 To 7
                ScanToAscii(j, i) = 0
            Next
        Next

        'Escape
        ScanToAscii(27, 0) = 27

        'Funktionstasten
        ScanToAscii(112, 0) = 301
        ' Together with the entry above, the twelve codes 112 to 123 get the consecutive values
        ' 301 to 312.
        ScanToAscii(113, 0) = 302
        ScanToAscii(114, 0) = 303
        ScanToAscii(115, 0) = 304
        ScanToAscii(116, 0) = 305
        ScanToAscii(117, 0) = 306
        ScanToAscii(118, 0) = 307
        ScanToAscii(119, 0) = 308
        ScanToAscii(120, 0) = 309
        ScanToAscii(121, 0) = 310
        ScanToAscii(122, 0) = 311
        ScanToAscii(123, 0) = 312

        'Crsr
        ScanToAscii(145, 0) = 267
        ScanToAscii(19, 0) = 268

        '<- <-
        ScanToAscii(220, 0) = 94

        ' Ziffernreihe
        ScanToAscii(48, 0) = 48
        ' In column 0 the digit row passes its key code through unchanged, so key 49 yields 49.
        ScanToAscii(49, 0) = 49
        ScanToAscii(50, 0) = 50
        ScanToAscii(51, 0) = 51
        ScanToAscii(52, 0) = 52
        ScanToAscii(53, 0) = 53
        ScanToAscii(54, 0) = 54
        ScanToAscii(55, 0) = 55
        ScanToAscii(56, 0) = 56
        ScanToAscii(57, 0) = 57

        ' sz
        ScanToAscii(219, 0) = Asc("ß")
        ' ´ `
        ScanToAscii(221, 0) = Asc("\")

        ' Key 8 also passes through unchanged in column 0.
        ScanToAscii(8, 0) = 8

        ' Tab (No Tabstop)
        ScanToAscii(9, 0) = 9

        ' 1. Buchstabenreihe
        ScanToAscii(81, 0) = 81
        ' Letter keys in column 0 store their own code, which lies between 65 and 90, so key 81
        ' yields 81.
        ScanToAscii(87, 0) = 87
        ScanToAscii(69, 0) = 69
        ScanToAscii(82, 0) = 82
        ScanToAscii(84, 0) = 84
        ScanToAscii(90, 0) = 90
        ScanToAscii(85, 0) = 85
        ScanToAscii(73, 0) = 73
        ScanToAscii(79, 0) = 79
        ScanToAscii(80, 0) = 80

        'ü
        ScanToAscii(186, 0) = 64
        '+ *
        ScanToAscii(187, 0) = 43

        ' Return
        ScanToAscii(13, 0) = 13

        ' Caps lock
        ScanToAscii(20, 0) = 256

        ' 2. Buchstabenreihe
        ScanToAscii(65, 0) = 65
        ' Same pass-through rule as the first letter row.
        ScanToAscii(83, 0) = 83
        ScanToAscii(68, 0) = 68
        ScanToAscii(70, 0) = 70
        ScanToAscii(71, 0) = 71
        ScanToAscii(72, 0) = 72
        ScanToAscii(74, 0) = 74
        ScanToAscii(75, 0) = 75
        ScanToAscii(76, 0) = 76

        'ö
        ScanToAscii(192, 0) = 91
        'ä
        ScanToAscii(222, 0) = 93
        ' #
        ScanToAscii(191, 0) = 35

        ' < >
        ScanToAscii(226, 0) = 60

        ' 3. Buchstabenreihe
        ScanToAscii(89, 0) = 89
        ' Same pass-through rule for the third letter row.
        ScanToAscii(88, 0) = 88
        ScanToAscii(67, 0) = 67
        ScanToAscii(86, 0) = 86
        ScanToAscii(66, 0) = 66
        ScanToAscii(78, 0) = 78
        ScanToAscii(77, 0) = 77
        '; ,
        ScanToAscii(188, 0) = 44
        ': .
        ScanToAscii(190, 0) = 46
        ' _ -
        ScanToAscii(189, 0) = 45

        'Shift
        ScanToAscii(16, 0) = 0
        'Ctrl
        ScanToAscii(17, 0) = 0
        'Alt
        ScanToAscii(18, 0) = 0

        'Windows
        ScanToAscii(91, 0) = 0
        ' These zeros match what the clearing loop already wrote; they only document that these
        ' keys produce nothing.
        ScanToAscii(92, 0) = 0
        'Menü
        ScanToAscii(93, 0) = 0

        'Funktionstasten
        ScanToAscii(37, 0) = 257
        ' The ten navigation keys get the consecutive values 257 to 266 in the order listed, not
        ' in key-code order.
        ScanToAscii(38, 0) = 258
        ScanToAscii(39, 0) = 259
        ScanToAscii(40, 0) = 260
        ScanToAscii(45, 0) = 261
        ScanToAscii(46, 0) = 262
        ScanToAscii(36, 0) = 263
        ScanToAscii(35, 0) = 264
        ScanToAscii(33, 0) = 265
        ScanToAscii(34, 0) = 266

        ' Insert
        ScanToAscii(144, 0) = 269

        ' /, -, +, ENTER
        ScanToAscii(111, 0) = 47
        ' The keypad operator keys get the same values in columns 0, 1 and 2, so the modifiers do
        ' not change them.
        ScanToAscii(106, 0) = 42
        ScanToAscii(109, 0) = 45
        ScanToAscii(107, 0) = 43
        ScanToAscii(110, 0) = 44

        ' Keypad digits 96 to 105 map to 48 to 57, their key code minus 48, giving the same output
        ' as the main digit row: key 97 yields 49.
        ScanToAscii(96, 0) = 48
        ScanToAscii(97, 0) = 49
        ScanToAscii(98, 0) = 50
        ScanToAscii(99, 0) = 51
        ScanToAscii(100, 0) = 52
        ScanToAscii(101, 0) = 53
        ScanToAscii(102, 0) = 54
        ScanToAscii(103, 0) = 55
        ScanToAscii(104, 0) = 56
        ScanToAscii(105, 0) = 57

        ' Space yields 32 in columns 0, 1 and 2.
        ScanToAscii(32, 0) = 32

        'Shift
        ScanToAscii(27, 1) = 539
        ' Funktionstasten
        ScanToAscii(112, 1) = 813
        ' For function keys the column-1 value is the column-0 value plus 512: 302 becomes 814.
        ScanToAscii(113, 1) = 814
        ScanToAscii(114, 1) = 815
        ScanToAscii(115, 1) = 816
        ScanToAscii(116, 1) = 817
        ScanToAscii(117, 1) = 818
        ScanToAscii(118, 1) = 819
        ScanToAscii(119, 1) = 820
        ScanToAscii(120, 1) = 821
        ScanToAscii(121, 1) = 822
        ScanToAscii(122, 1) = 823
        ScanToAscii(123, 1) = 824

        'Crsr
        ScanToAscii(145, 1) = 779
        ' The same plus-512 rule holds here: 268 becomes 780, and 267 above becomes 779.
        ScanToAscii(19, 1) = 780
        ' °
        ScanToAscii(220, 1) = Asc("°")

        'Ziffernreihe
        ScanToAscii(48, 1) = 61
        ' Shifted digits have no offset; each gets its own value, and key 51 yields 35 in both
        ' columns 0 and 1.
        ScanToAscii(49, 1) = 33
        ScanToAscii(50, 1) = 34
        ScanToAscii(51, 1) = 35
        ScanToAscii(52, 1) = 36
        ScanToAscii(53, 1) = 37
        ScanToAscii(54, 1) = 38
        ScanToAscii(55, 1) = 47
        ScanToAscii(56, 1) = 40
        ScanToAscii(57, 1) = 41

        ' ß ?
        ScanToAscii(219, 1) = Asc("?")
        '` ´
        ScanToAscii(221, 1) = Asc("´")

        'Back Space
        ScanToAscii(8, 1) = 520

        ' Tab
        ScanToAscii(9, 1) = 521

        '1. Buchstabenreihe
        'Q
        ScanToAscii(81, 1) = 209
        'W
        ScanToAscii(87, 1) = 215
        'E
        ScanToAscii(69, 1) = 197
        'R
        ScanToAscii(82, 1) = 210
        'T
        ScanToAscii(84, 1) = 212
        'Z
        ScanToAscii(90, 1) = 218
        'U
        ScanToAscii(85, 1) = 213
        'I
        ScanToAscii(73, 1) = 201
        'O
        ScanToAscii(79, 1) = 207
        'P
        ScanToAscii(80, 1) = 208

        'ü
        ScanToAscii(186, 1) = Asc("ü")
        '+ *
        ScanToAscii(187, 1) = 42

        'ENTER
        ScanToAscii(13, 1) = 525

        'Caps Lock
        ScanToAscii(20, 1) = 256

        ' 2. Buchstabenreihe
        'A
        ScanToAscii(65, 1) = 193
        'S
        ScanToAscii(83, 1) = 211
        'D
        ScanToAscii(68, 1) = 196
        'F
        ScanToAscii(70, 1) = 198
        'G
        ScanToAscii(71, 1) = 199
        'H
        ScanToAscii(72, 1) = 200
        'J
        ScanToAscii(74, 1) = 202
        'K
        ScanToAscii(75, 1) = 203
        'L
        ScanToAscii(76, 1) = 204

        'ö
        ScanToAscii(192, 1) = Asc("ö")
        'ä
        ScanToAscii(222, 1) = Asc("ä")

        ' # '
        ScanToAscii(191, 1) = 39

        ' < >
        ScanToAscii(226, 1) = 62

        ' 3. Buchstabenreihe
        'Y
        ScanToAscii(89, 1) = 217
        'X
        ScanToAscii(88, 1) = 216
        'C
        ScanToAscii(67, 1) = 195
        'V
        ScanToAscii(86, 1) = 214
        'B
        ScanToAscii(66, 1) = 194
        'N
        ScanToAscii(78, 1) = 206
        'M
        ScanToAscii(77, 1) = 205
        '; ,
        ScanToAscii(188, 1) = 59
        ': .
        ScanToAscii(190, 1) = 58
        ' _ -
        ScanToAscii(189, 1) = 95

        'Shift
        ScanToAscii(16, 1) = 0
        'Ctrl
        ScanToAscii(17, 1) = 0
        'Alt
        ScanToAscii(18, 1) = 0

        'Windows
        ScanToAscii(91, 1) = 0
        ' Zero again, as in column 0.
        ScanToAscii(92, 1) = 0
        'Menü
        ScanToAscii(93, 1) = 0

        'Funktionstasten
        ScanToAscii(37, 1) = 769
        ' Navigation keys in column 1 follow the plus-512 rule as well, so 258 becomes 770 and
        ' Insert's 269 becomes 781.
        ScanToAscii(38, 1) = 770
        ScanToAscii(39, 1) = 771
        ScanToAscii(40, 1) = 772
        ScanToAscii(45, 1) = 773
        ScanToAscii(46, 1) = 774
        ScanToAscii(36, 1) = 775
        ScanToAscii(35, 1) = 776
        ScanToAscii(33, 1) = 777
        ScanToAscii(34, 1) = 778

        ' Insert
        ScanToAscii(144, 1) = 781

        ' /, *, -, +, ENTER
        ScanToAscii(111, 1) = 47
        ' Keypad operators repeat the column-0 values.
        ScanToAscii(106, 1) = 42
        ScanToAscii(109, 1) = 45
        ScanToAscii(107, 1) = 43
        ScanToAscii(110, 1) = 44

        ' Keypad digits repeat the column-0 values too.
        ScanToAscii(96, 1) = 48
        ScanToAscii(97, 1) = 49
        ScanToAscii(98, 1) = 50
        ScanToAscii(99, 1) = 51
        ScanToAscii(100, 1) = 52
        ScanToAscii(101, 1) = 53
        ScanToAscii(102, 1) = 54
        ScanToAscii(103, 1) = 55
        ScanToAscii(104, 1) = 56
        ScanToAscii(105, 1) = 57

        ' Space stays 32 under this modifier.
        ScanToAscii(32, 1) = 32

        'Commodore
        ScanToAscii(27, 2) = 1051
        ' Funktionstasten
        ScanToAscii(112, 2) = 0
        ' These explicit zeros leave the function keys without any column-2 value.
        ScanToAscii(113, 2) = 0
        ScanToAscii(114, 2) = 0
        ScanToAscii(115, 2) = 0
        ScanToAscii(116, 2) = 0
        ScanToAscii(117, 2) = 0
        ScanToAscii(118, 2) = 0
        ScanToAscii(119, 2) = 0
        ScanToAscii(120, 2) = 0
        ScanToAscii(121, 2) = 0
        ScanToAscii(122, 2) = 0
        ScanToAscii(123, 2) = 0

        'Crsr
        ScanToAscii(145, 2) = 0
        ScanToAscii(19, 2) = 0
        ' °
        ScanToAscii(220, 2) = 0

        'Ziffernreihe
        ScanToAscii(48, 2) = 0
        ' The digit row yields nothing in column 2.
        ScanToAscii(49, 2) = 0
        ScanToAscii(50, 2) = 0
        ScanToAscii(51, 2) = 0
        ScanToAscii(52, 2) = 0
        ScanToAscii(53, 2) = 0
        ScanToAscii(54, 2) = 0
        ScanToAscii(55, 2) = 0
        ScanToAscii(56, 2) = 0
        ScanToAscii(57, 2) = 0
        ' ß ?
        ScanToAscii(219, 2) = 0
        ' ´ `
        ScanToAscii(221, 2) = 0

        'Back Space
        ScanToAscii(8, 2) = 1032

        ' Tab
        ScanToAscii(9, 2) = 1033

        '1. Buchstabenreihe
        'Q
        ScanToAscii(81, 2) = 171
        'W
        ScanToAscii(87, 2) = 179
        'E
        ScanToAscii(69, 2) = 177
        'R
        ScanToAscii(82, 2) = 178
        'T
        ScanToAscii(84, 2) = 163
        'Z
        ScanToAscii(90, 2) = 183
        'U
        ScanToAscii(85, 2) = 184
        'I
        ScanToAscii(73, 2) = 162
        'O
        ScanToAscii(79, 2) = 185
        'P
        ScanToAscii(80, 2) = 175

        'ü
        ScanToAscii(186, 2) = 164
        '+ *
        ScanToAscii(187, 2) = 223

        'ENTER
        ScanToAscii(13, 2) = 1037

        'Caps Lock
        ScanToAscii(20, 2) = 1280

        ' 2. Buchstabenreihe
        'A
        ScanToAscii(65, 2) = 176
        'S
        ScanToAscii(83, 2) = 174
        'D
        ScanToAscii(68, 2) = 172
        'F
        ScanToAscii(70, 2) = 187
        'G
        ScanToAscii(71, 2) = 165
        'H
        ScanToAscii(72, 2) = 180
        'J
        ScanToAscii(74, 2) = 181
        'K
        ScanToAscii(75, 2) = 161
        'L
        ScanToAscii(76, 2) = 182

        'ö
        ScanToAscii(192, 2) = 0
        'ä
        ScanToAscii(222, 2) = 0

        ' #
        ScanToAscii(191, 2) = 0

        ' < >
        ScanToAscii(226, 2) = 0

        ' 3. Buchstabenreihe
        'Y
        ScanToAscii(89, 2) = 173
        'X
        ScanToAscii(88, 2) = 189
        'C
        ScanToAscii(67, 2) = 188
        'V
        ScanToAscii(86, 2) = 190
        'B
        ScanToAscii(66, 2) = 191
        'N
        ScanToAscii(78, 2) = 170
        'M
        ScanToAscii(77, 2) = 167
        '; ,
        ScanToAscii(188, 2) = 0
        ': .
        ScanToAscii(190, 2) = 0
        ' _ -
        ScanToAscii(189, 2) = 0

        'Shift
        ScanToAscii(16, 2) = 0
        'Ctrl
        ScanToAscii(17, 2) = 0
        'Alt
        ScanToAscii(18, 2) = 0

        'Windows
        ScanToAscii(91, 2) = 0
        ' Zero, as in the other columns.
        ScanToAscii(92, 2) = 0
        'Menü
        ScanToAscii(93, 2) = 0

        'Funktionstasten
        ScanToAscii(37, 2) = 1281
        ' Column-2 navigation keys use the column-0 value plus 1024: 258 becomes 1282. Escape,
        ' Backspace, Tab, Enter, Caps Lock and Insert follow the same rule, so 27 becomes 1051.
        ScanToAscii(38, 2) = 1282
        ScanToAscii(39, 2) = 1283
        ScanToAscii(40, 2) = 1284
        ScanToAscii(45, 2) = 1285
        ScanToAscii(46, 2) = 1286
        ScanToAscii(36, 2) = 1287
        ScanToAscii(35, 2) = 1288
        ScanToAscii(33, 2) = 1289
        ScanToAscii(34, 2) = 1290

        ' Insert
        ScanToAscii(144, 2) = 1293

        ' /, *, -, +, ENTER
        ScanToAscii(111, 2) = 47
        ' Keypad operators keep the column-0 values here as well.
        ScanToAscii(106, 2) = 42
        ScanToAscii(109, 2) = 45
        ScanToAscii(107, 2) = 43
        ScanToAscii(110, 2) = 44

        ' Keypad digits keep their column-0 values.
        ScanToAscii(96, 2) = 48
        ScanToAscii(97, 2) = 49
        ScanToAscii(98, 2) = 50
        ScanToAscii(99, 2) = 51
        ScanToAscii(100, 2) = 52
        ScanToAscii(101, 2) = 53
        ScanToAscii(102, 2) = 54
        ScanToAscii(103, 2) = 55
        ScanToAscii(104, 2) = 56
        ScanToAscii(105, 2) = 57

        ' Space is 32 in column 2 as well.
        ScanToAscii(32, 2) = 32

        'Control
        ScanToAscii(48, 4) = 146
        ' Column 4 gets values only for the digit row, the four arrow keys and key 36. Every other
        ' key stays 0 in this column.
        ScanToAscii(49, 4) = 144
        ScanToAscii(50, 4) = 5
        ScanToAscii(51, 4) = 28
        ScanToAscii(52, 4) = 159
        ScanToAscii(53, 4) = 156
        ScanToAscii(54, 4) = 30
        ScanToAscii(55, 4) = 31
        ScanToAscii(56, 4) = 158
        ScanToAscii(57, 4) = 18


        ' The four arrow keys in column 4.
        ScanToAscii(37, 4) = 157
        ScanToAscii(38, 4) = 145
        ScanToAscii(39, 4) = 29
        ScanToAscii(40, 4) = 17

        ' Key 36 is the only key with entries in both columns 4 and 5.
        ScanToAscii(36, 4) = 19

        ' This is the only entry ever written to column 5.
        ScanToAscii(36, 5) = 147

        ' The key map is read after all the defaults, so each line in that file overwrites one
        ' default slot. An empty or missing path leaves the defaults untouched.
        If myConfig.KeyMap <> "" AndAlso File.Exists(myConfig.KeyMap) Then
            LoadKeyMapping(myConfig.KeyMap)
        End If
    End Sub

    Sub LoadKeyMapping(ByVal FName As String)
        Dim IFile As StreamReader
        Dim TextLine As String

        Dim ScanCode As Integer
        Dim Switch As Integer
        Dim Pos As Integer
        Dim KeyCode As Integer


        ' The reader is created before the Using block, so a failure to open the file propagates
        ' to the caller without anything being read.
        IFile = New StreamReader(FName)
        ' Using closes the file also when a bad line throws.
        Using IFile
            Do While Not IFile.EndOfStream
                TextLine = IFile.ReadLine
                TextLine = Trim(TextLine)
                ' Blank lines and lines starting with an apostrophe are skipped as comments.
                If Left(TextLine, 1) <> "'" And Len(TextLine) > 0 Then
                    ' Val reads only the leading number and stops at the comma, so "65, 1 = 7"
                    ' gives 65.
                    ScanCode = Val(TextLine)

                    'Switch
                    Pos = InStr(TextLine, ",")
                    ' InStr returns 0 when the line has no comma, and Mid from position 1 then
                    ' keeps the whole line, so Switch is parsed from the start again.
                    TextLine = Trim(Mid(TextLine, Pos + 1))
                    Switch = Val(TextLine)

                    'KeyCode
                    Pos = InStr(TextLine, "=")
                    TextLine = Trim(Mid(TextLine, Pos + 1))
                    ' In the quoted form only the single character after the quote counts. Cutting
                    ' from position 3 drops that character, and any "+ n" after it is added to its
                    ' code.
                    If Left(TextLine, 1) = Chr(34) Then
                        KeyCode = Asc(Mid(TextLine, 2, 1))
                        TextLine = Trim(Mid(TextLine, 3))
                        Pos = InStr(TextLine, "+")
                        If Pos > 0 Then
                            KeyCode += Val(Mid(TextLine, Pos + 1))
                        End If
                    Else
                        ' In the unquoted form, "100+5" is split at the plus sign and both parts
                        ' are summed; without a plus the whole text is the code.
                        Pos = InStr(TextLine, "+")
                        If Pos > 0 Then
                            KeyCode = Val(Left(TextLine, Pos - 1)) + Val(Mid(TextLine, Pos + 1))
                        Else
                            KeyCode = Val(TextLine)
                        End If
                    End If
                    ' A scan code above 255 or a switch above 7 throws here and ends the load.
                    ' Entries stored before the failing line stay in the table.
                    ScanToAscii(ScanCode, Switch) = KeyCode
                End If
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Reverse lookup in AsciiToCBM: it returns the lowest index from 0 to 255 whose entry equals
    ''' Poke, or -1 when no entry matches.
    ''' </summary>
    Function GetAsciiFromPoke(ByVal Poke As Integer) As Integer
        Dim Ascii As Integer
        Dim tAscii As Integer

        Ascii = -1
        tAscii = 0
        ' The loop stops at the first match, so when several entries hold the same value the
        ' smallest index wins.
        Do While tAscii < 256 And Ascii = -1
            If AsciiToCBM(tAscii) = Poke Then
                Ascii = tAscii
            Else
                tAscii += 1
            End If
        Loop

        GetAsciiFromPoke = Ascii
    End Function

    ''' <summary>
    ''' Loads a PRG file from disk. The file name is stored only when parsing succeeds; otherwise it
    ''' is cleared and an error box is shown.
    ''' </summary>
    Sub LoadPrgFile(ByVal FName As String)

        ' ReadAllBytes throws for a missing or unreadable file, and that exception reaches the
        ' caller.
        FileInfo.OrgFile = My.Computer.FileSystem.ReadAllBytes(FName)
        If LoadBinary() Then
            ' Store FileName only on success
            FileInfo.FName = FName
        Else
            FileInfo.FName = ""
            MsgBox("Parse Error - Can't load file " & FName, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as LoadPrgFile, but the bytes come from the open disk image instead of the file
    ''' system.
    ''' </summary>
    Sub LoadDiskPrgFile(ByVal FName As String)

        FileInfo.OrgFile = DiskImage.GetFile(FName)
        If LoadBinary() Then
            FileInfo.FName = FName
        Else
            FileInfo.FName = ""
            MsgBox("Parse Error - Can't load file " & FName, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Treats FileInfo.OrgFile as a PRG image, a two-byte load address followed by linked BASIC
    ''' lines, and fills the editor through ParseFile. Returns False, after clearing the source,
    ''' when the data has fewer than three bytes or parsing fails.
    ''' </summary>
    Function LoadBinary() As Boolean
        Dim Result As Boolean

        ' An upper bound above 1 means at least three bytes. Shorter data leaves Result at its
        ' default False.
        If FileInfo.OrgFile.GetUpperBound(0) > 1 Then
            Result = True

            ' The load address is little-endian: the bytes 01 08 give 1 + 256 * 8 = 2049, which is
            ' &H801.
            Dim StartAdr As Integer = FileInfo.OrgFile(0) + 256 * FileInfo.OrgFile(1)

            FileInfo.Size = FileInfo.OrgFile.Length
            FileInfo.StartPos = StartAdr

            If ParseFile() Then
                EditInfo.ShowAll = True
                EditInfo.IsLabel = False
                ' Known load addresses are recorded as index 1 to 6 in StartAdrInfo; any other
                ' address is recorded as 0.
                Select Case StartAdr
                    Case &H401 : myConfig.StartAdrInfo = 1
                    Case &H801 : myConfig.StartAdrInfo = 2
                    Case &H1001 : myConfig.StartAdrInfo = 3
                    Case &H1201 : myConfig.StartAdrInfo = 4
                    Case &H1C01 : myConfig.StartAdrInfo = 5
                    Case &H3 : myConfig.StartAdrInfo = 6
                    Case Else : myConfig.StartAdrInfo = 0
                End Select
            Else
                Result = False
            End If
        End If

        ' A failed load resets the editor, so half-parsed lines from ParseFile do not remain.
        If Not Result Then
            ClearSource(True)
        End If
        EditInfo.ShowAll = True

        Return Result
    End Function

    ''' <summary>
    ''' Loads a text file into the editor. The file name is stored only when LoadText succeeds.
    ''' </summary>
    Sub LoadTxtFile(ByVal FName As String, ByVal lPetCat As Boolean)

        FileInfo.OrgFile = My.Computer.FileSystem.ReadAllBytes(FName)
        If LoadText(lPetCat) Then
            ' Store File Name only on success
            FileInfo.FName = FName
        Else
            MsgBox("Error - Can't load file " & FName, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Loads text from the disk image, always through the plain line splitter, and clears the file
    ''' name on failure.
    ''' </summary>
    Sub LoadDiskTxtFile(ByVal FName As String)
        FileInfo.OrgFile = DiskImage.GetFile(FName)
        If LoadText(False) Then
            FileInfo.FName = FName
        Else
            FileInfo.FName = ""
            MsgBox("Error - Can't load file " & FName, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Treats FileInfo.OrgFile as text, so StartPos is set to 0. The lPetCat flag chooses between
    ''' the clipboard import path and plain line splitting.
    ''' </summary>
    Function LoadText(ByVal lPetCat As Boolean) As Boolean
        Dim Result As Boolean

        If FileInfo.OrgFile.GetUpperBound(0) > 1 Then
            Result = True

            FileInfo.Size = FileInfo.OrgFile.Length
            FileInfo.StartPos = 0

            ' The PetCat path decodes the bytes as ASCII and replaces the system clipboard
            ' contents with that text, because EditInsertClipBoard reads its input from there.
            ' Result stays True on this path.
            If lPetCat Then
                Dim Text As String = System.Text.Encoding.ASCII.GetString(FileInfo.OrgFile)
                Clipboard.SetText(Text)
                EditInsertClipBoard(lPetCat, False)
            Else
                Result = SplitFile()
            End If

            If Result Then
                EditInfo.ShowAll = True
                ' If the first line starts with a line number the source is treated as numbered
                ' BASIC; otherwise it is marked as label source.
                If GetLineNr(EditLines(0).Line, False) >= 0 Then
                    EditInfo.IsLabel = False
                Else
                    EditInfo.IsLabel = True
                End If
            End If
        Else
            Result = False
        End If

        If Not Result Then
            ClearSource(True)
        End If
        EditInfo.ShowAll = True

        Return Result
    End Function

    ''' <summary>
    ''' Tokenizes the editor contents and writes them as a PRG file. Label source is first converted
    ''' to numbered BASIC and afterwards restored, so the editor keeps showing the label form.
    ''' </summary>
    Sub SavePrgFile(ByVal FName As String, ByVal Crunch As Boolean)
        Dim fOut As FileStream
        Dim Cont As Boolean = True

        ' A single blank line counts as nothing to save, and the method then does nothing.
        If MaxEditLine = 0 AndAlso EditLines(0).Line.Trim = "" Then
            Cont = False
        End If

        If Cont Then
            FileInfo.FName = FName
            ' GenerateBasicSource replaces the lines in place, so a backup is taken first. On
            ' failure the backup is restored and nothing is written.
            If EditInfo.IsLabel Then
                EditBackupSource()
                If Not GenerateBasicSource(Crunch) Then
                    EditRestoreSource()
                    EditInfo.IsLabel = True
                    Return
                End If
                EditInfo.IsLabel = True
            End If

            ' Text loads set StartPos to 0, so such sources get the configured default load
            ' address here.
            If FileInfo.StartPos = 0 Then
                FileInfo.StartPos = myConfig.StartAdr
            End If
            If TokenizeProg() Then
                ' The existing file is deleted first because File.OpenWrite does not truncate, and
                ' leftover bytes of a longer old file would otherwise remain.
                If File.Exists(FName) Then
                    File.Delete(FName)
                End If
                fOut = File.OpenWrite(FName)
                fOut.Write(FileInfo.OrgFile, 0, FileInfo.OrgFile.Length() - 1)
                fOut.Close()
            Else
                MsgBox("Error tokenizing program!", MsgBoxStyle.Critical)
            End If
            ' Puts the label source back after the converted copy was tokenized and written.
            If EditInfo.IsLabel Then
                EditRestoreSource()
                EditInfo.ShowAll = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the PRG image as a string with one character per byte: the load address, then for
    ''' each numbered line its link, its line number, its code and a 0 byte, then a closing 0 0
    ''' pair.
    ''' </summary>
    Function PrepareBinary() As String
        Dim NewText As String

        NewText = ""

        ' Low byte first: StartPos 2049 gives Chr(1) followed by Chr(8).
        NewText &= Chr(FileInfo.StartPos Mod 256)
        NewText &= Chr(FileInfo.StartPos >> 8)

        Dim Line As Integer

        For Line = 0 To MaxEditLine
            With EditLines(Line)
                ' Lines with a negative line number are left out of the image entirely.
                If .ZeilenNr >= 0 Then
                    NewText &= Chr(.Link Mod 256)
                    NewText &= Chr(.Link >> 8)

                    NewText &= Chr(.ZeilenNr Mod 256)
                    NewText &= Chr(.ZeilenNr >> 8)

                    NewText &= .Code
                    NewText &= Chr(0)
                End If
            End With
        Next

        ' The two zero bytes form the zero link that ends the program, and ParseFile stops on that
        ' link.
        NewText &= Chr(0)
        NewText &= Chr(0)

        Return NewText
    End Function

    ''' <summary>
    ''' Detokenizes FileInfo.OrgFile into editor lines. Each line is a link word, a line-number word
    ''' and token bytes up to a 0. Any read past the end of the data throws, is caught, and makes
    ''' the result False.
    ''' </summary>
    Function ParseFile() As Boolean
        Dim Pos As Integer
        Dim NextVal As Integer
        Dim InString As Boolean
        Dim ZNr As Integer

        ClearSource(False)

        ' Offset 2 skips the two-byte load address.
        Pos = 2

        Try
            Dim Zeichen As Integer
            Dim Additional As Integer
            Dim Text As String
            Dim Line As String

            NextVal = -1
            ' Parsing ends at a zero link word. Data that runs out before such a word throws on
            ' the next read and fails.
            Do While Pos <= FileInfo.OrgFile.Length And NextVal <> 0
                NextVal = FileInfo.OrgFile(Pos) + 256 * FileInfo.OrgFile(Pos + 1)
                If NextVal <> 0 Then

                    ZNr = FileInfo.OrgFile(Pos + 2) + 256 * FileInfo.OrgFile(Pos + 3)

                    Pos += 4
                    Line = Trim(Str(ZNr)) & " "
                    InString = False
                    ' A line number of 10 starts the text as "10 ", and each decoded token or
                    ' character is appended until the terminating 0 byte.
                    Do While FileInfo.OrgFile(Pos) <> 0

                        Zeichen = FileInfo.OrgFile(Pos)
                        If Not InString Then
                            ' Outside strings, GetSwitch reports whether this byte is a prefix. If
                            ' it is, the following byte is the actual token, looked up in that
                            ' prefix's table.
                            Additional = GetSwitch(Zeichen, False)
                            If Additional <> 0 Then
                                Pos += 1
                                Zeichen = FileInfo.OrgFile(Pos)
                            End If

                            Text = GetTokenName(Zeichen, Additional)
                            ' Some tokens consume extra bytes; their count comes from the aToken
                            ' entry and is skipped here.
                            Pos += aToken(Zeichen, Additional).Additional
                        Else
                            Text = Chr(Zeichen)
                        End If
                        ' A quote toggles string mode, and bytes inside strings are copied as
                        ' characters without token lookup.
                        If Text = Chr(34) Then
                            InString = Not InString
                        End If
                        Line &= Text
                        Pos += 1
                    Loop
                    ' Steps over the 0 byte that ends the line.
                    Pos += 1
                    EditInsertLine(Line, -1)
                End If
            Loop
            ParseFile = True
        Catch ex As Exception
            ParseFile = False
        End Try
    End Function

    ''' <summary>
    ''' Rewrites every editor line by mapping each character outside strings through GetSwitch and
    ''' GetTokenName. Returns False if a line ends right after a prefix character.
    ''' </summary>
    Function EditReParse() As Boolean
        Dim Result As Boolean = True
        Dim Line As Integer

        Try
            Dim InString As Boolean
            Dim Zeichen As Integer
            Dim Additional As Integer
            Dim Text As String
            Dim Pos As Integer

            Dim NewLine As String
            Dim LineText As String

            For Line = 0 To MaxEditLine
                LineText = EditLines(Line).Line.Trim

                NewLine = ""
                Pos = 0
                InString = False
                Do While Pos < LineText.Length
                    Zeichen = Asc(LineText.Substring(Pos, 1))
                    ' Here the quote is toggled before the check. The opening quote is therefore
                    ' copied as a plain character, and the closing one goes through the token
                    ' lookup.
                    If Zeichen = 34 Then
                        InString = Not InString
                    End If
                    If Not InString Then
                        ' A prefix character pulls in the next character as the token and skips
                        ' any extra characters counted in aToken.
                        Additional = GetSwitch(Zeichen, False)
                        If Additional <> 0 Then
                            Pos += 1
                            Zeichen = Asc(LineText.Substring(Pos, 1))
                            Pos += aToken(Zeichen, Additional).Additional
                        End If

                        Text = GetTokenName(Zeichen, Additional)
                    Else
                        Text = Chr(Zeichen)
                    End If
                    NewLine &= Text

                    Pos += 1
                Loop
                EditLines(Line).Line = NewLine
            Next
        Catch ex As Exception
            ' Lines rewritten before the failing line keep their new text, because the changes are
            ' not rolled back.
            Result = False
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Splits FileInfo.OrgFile into editor lines on LF, dropping CR. For example, "A" CR LF "B"
    ''' gives the lines "A" and "B". Empty lines in the middle are kept, but a final LF adds no
    ''' empty line.
    ''' </summary>
    Function SplitFile() As Boolean
        Dim Pos As Integer

        ClearSource(False)

        Pos = 0

        Try
            Dim Text As String = ""
            Do While Pos < FileInfo.OrgFile.Length
                If FileInfo.OrgFile(Pos) = 13 Then
                    ' Skip Char
                ElseIf FileInfo.OrgFile(Pos) = 10 Then
                    EditInsertLine(Text, -1)
                    Text = ""
                Else
                    Text &= Chr(FileInfo.OrgFile(Pos))
                End If
                Pos += 1
            Loop
            ' The last line is kept even when the data does not end with LF.
            If Text <> "" Then
                EditInsertLine(Text, -1)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves the editor lines in PetCat form, converted by EditConvertToPetCat, with one byte per
    ''' character; an existing file is overwritten.
    ''' </summary>
    Sub SaveASCIIFile(ByVal FName As String)
        Dim Line As Integer
        Dim Source As String
        Dim Dest() As Byte
        Dim Pos As Integer

        Source = ""
        For Line = 0 To MaxEditLine
            ' Each trimmed line is followed by a 0 character, so Source is empty only when the
            ' loop runs zero times.
            Source &= EditLines(Line).Line.Trim & Chr(0)
        Next

        If Source <> "" Then

            Source = EditConvertToPetCat(Source)
            ReDim Dest(0 To Source.Length() - 1)
            For Pos = 0 To Source.Length - 1
                Dest(Pos) = Asc(Source.Substring(Pos, 1))
            Next

            ' Passing False for append replaces any existing file content.
            My.Computer.FileSystem.WriteAllBytes(FName, Dest, False)
        End If

    End Sub

    ''' <summary>
    ''' Writes each editor line as single-byte characters followed by CR LF.
    ''' </summary>
    Sub SaveTxtFile(ByVal FName As String)
        Dim Line As Integer
        Dim Dest() As Byte
        Dim Pos As Integer
        Dim fOut As FileStream

        If File.Exists(FName) Then
            File.Delete(FName)
        End If

        fOut = File.OpenWrite(FName)

        For Line = 0 To MaxEditLine
            ' The array is three bytes longer than the line. For the 8-character line "10 PRINT"
            ' it has 11 slots: 8 characters, CR at 8, LF at 9, and slot 10 stays unused.
            ReDim Dest(0 To EditLines(Line).Line.Length + 2)
            For Pos = 0 To EditLines(Line).Line.Length - 1
                ' Asc uses only the first character of the substring, so this reads the character
                ' at Pos.
                Dest(Pos) = Asc(EditLines(Line).Line.Substring(Pos))
            Next
            Dest(EditLines(Line).Line.Length) = 13
            Dest(EditLines(Line).Line.Length + 1) = 10
            ' Writing Length - 1 bytes leaves out the unused last slot, so "10 PRINT" produces 10
            ' bytes.
            fOut.Write(Dest, 0, Dest.Length - 1)
        Next
        fOut.Close()
    End Sub

End Module

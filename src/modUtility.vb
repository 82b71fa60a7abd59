Imports System.IO

Partial Module modUtility

    ''' <summary>
    ''' Settings read by LoadIni; every field gets a default there before BasEdit.ini is read, so
    ''' keys absent from the file keep those defaults.
    ''' </summary>
    Public Structure ConfigType

        Dim Chargen As String
        Dim PopupChar As Boolean
        Dim SuperExpander As Boolean
        Dim StartAdr As Integer
        ''' <summary>
        ''' 0 when STARTADDRESS gave a literal address; otherwise the number of the negative preset
        ''' chosen, from 1 to 6.
        ''' </summary>
        Dim StartAdrInfo As Integer
        Dim MaxLength As Integer
        Dim KeepSpaces As Boolean
        Dim TimerResolution As Integer
        Dim BlinkCounter As Integer
        ''' <summary>
        ''' Entries 0 to 5 can be set by FORECOLOR(n) and BACKCOLOR(n) ini keys.
        ''' </summary>
        Dim shForeColors() As System.Drawing.Color
        Dim shBackColors() As System.Drawing.Color
        Dim TokenFile As String
        Dim Indent As Integer
        ''' <summary>
        ''' Slot 0 comes from the EMU key and slots 1 to 6 from EMU-1 to EMU-6; EmuParams pairs with
        ''' it by the same index.
        ''' </summary>
        Dim Emu() As String
        Dim EmuParams() As String
        Dim PetCat As String
        Dim KeyMap As String

    End Structure

    Structure FileInfoType

        Dim FName As String
        Dim StartPos As Integer
        Dim Size As Integer
        Dim OrgFile() As Byte

    End Structure

    Structure LabelType

        Dim Name As String
        Dim ZNr As Integer

    End Structure

    Structure PetCatType

        Dim Name As String
        Dim Token As Integer

    End Structure

    ''' <summary>
    ''' Reset and filled by LoadProject and written by SaveProject; the text and PRG names are
    ''' relative to WorkDir, and the token file names are looked up in WorkDir or StartDir
    ''' subfolders.
    ''' </summary>
    Structure ProjectType

        Dim ProjectName As String
        Dim ProjectFile As String
        Dim txtName As String
        Dim prgName As String
        Dim TokenFile As String
        Dim TokenizerFile As String
        Dim DoShorten As Boolean
        Dim UseExtended As Boolean

    End Structure

    Structure RefType

        Dim Ref As String
        Dim From As String

    End Structure

    Structure TokenType

        Dim TokenName As String
        Dim TokenAbbName As String
        Dim Token As Integer
        Dim Indent As Integer
        Dim LineType As Integer
        Dim Additional As Integer
        Dim Syntax As String

    End Structure

    Private Const MaxIncEdit As Integer = 100

    Public EditInfo As New clsEditInfo
    Public EditLines() As clsLine
    Public MaxDefLine As Integer
    Public MaxEditLine As Integer
    Public inTimer As Boolean
    Public EditInsChar As Integer
    Public EditLastSearch As String
    Public EditLastReplace As String
    Public EditSearchLastX As Integer
    Public EditSearchLastY As Integer
    Public sClip As String
    Public AutoStart As Integer
    Public AutoStep As Integer
    Public AutoEnabled As Boolean
    Public AutoIntelli As Boolean

    Public AsciiToCBM(256) As Integer
    Public ScanToAscii(256, 7) As Integer

    ' Basic v2 Tokens
    Private shToken() As String
    ''' <summary>
    ''' LoadProject patches entries in column 0 of this table directly; in this module SortTokens is
    ''' called after every load or patch of it.
    ''' </summary>
    Private aToken(256, 10) As TokenType
    Private aTokenSwitch(10) As Integer
    Private JumpToken() As TokenType
    Private MaxSwitch As Integer

    Private Labels() As LabelType
    Private MaxLabel As Integer
    Private MaxDefLabel As Integer

    Private Refs() As RefType
    Private MaxRef As Integer
    Private MaxDefRef As Integer

    Public LineBuffer As String

    Public FileInfo As New FileInfoType
    Public myConfig As New ConfigType
    Public Project As New ProjectType

    Private BackupSource As String

    Public imgChars(256, 2, 2, 6) As Bitmap

    ' PetCat
    Private aPetCat() As PetCatType
    ''' <summary>
    ''' LoadPetCat fills aPetCat from index 1 up to PetCatAnz; index 0 is never written there.
    ''' </summary>
    Private PetCatAnz As Integer
    ''' <summary>
    ''' Reset to False at the start of each LoadPetCat, then set only by a CASESENSITIVE line.
    ''' </summary>
    Private PetCatCaseSensitive As Boolean
    Private PetCatMultiplierType As Integer
    ''' <summary>
    ''' Set from the tokenizer's DESCRIPTION line and shown in the main form's menu; a file without
    ''' that line leaves the old name.
    ''' </summary>
    Public PetCatName As String
    Public BasTokenName As String

    Public ProofEnabled As Boolean
    Public ProofFunction As Integer

    Public LastLoadFromImage As Boolean

    ''' <summary>
    ''' Filled from Path.DirectorySeparatorChar at the start of LoadIni; NormalizeSeparator changes
    ''' nothing while it is unset.
    ''' </summary>
    Public PathSeparator As String

    Public StartDir As String
    Public WorkDir As String
    Public HasSimpleRem As Boolean

    Private KeywordLastkeyword As String
    Private KeywordLastLineType As Integer
    Private KeywordNextColon As Integer
    ' Syntax checker
    '  lAssignOnly: TRUE if the next expected element must be assignable (LET's
    '               synonym)
    '  scLastCheck: last syntax element successfully checked
    Private lAssignOnly As Boolean
    Private scLastCheck As String

    ''' <summary>
    ''' Builds the configuration in three steps: hard-wired defaults, overrides from
    ''' StartDir\BasEdit.ini, then loading the token list. Ini lines are trimmed, lines starting
    ''' with an apostrophe are skipped, keys are matched in upper case, and a key with an empty
    ''' value is ignored so its default stays.
    ''' </summary>
    Public Sub LoadIni()
        ' Must come first: every NormalizeSeparator call below depends on it.
        PathSeparator = CStr(Path.DirectorySeparatorChar)

        ' defaults
        myConfig.Chargen = NormalizeSeparator(StartDir & "\Fonts\CharGen20")
        myConfig.PopupChar = False
        myConfig.SuperExpander = False
        myConfig.StartAdr = 4097
        myConfig.StartAdrInfo = 0
        myConfig.MaxLength = 88
        myConfig.KeepSpaces = True

        myConfig.TimerResolution = 100
        myConfig.BlinkCounter = 3
        myConfig.TokenFile = NormalizeSeparator(StartDir & "\Basic-Tokens\TokenList_BasicV2.txt")
        ' Slots 0 to 6 start as empty strings, so an EMU key missing from the ini reads as empty
        ' rather than Nothing.
        ReDim myConfig.Emu(7)
        ReDim myConfig.EmuParams(7)
        Dim i As Integer
        For i = 0 To 6
            myConfig.Emu(i) = ""
            myConfig.EmuParams(i) = ""
        Next
        ReDim myConfig.shForeColors(6)
        ReDim myConfig.shBackColors(6)
        With myConfig
            .shForeColors(0) = Drawing.Color.FromArgb(255, 0, 0, 0)
            .shForeColors(1) = Drawing.Color.FromArgb(255, 0, 0, 255)
            .shForeColors(2) = Drawing.Color.FromArgb(255, 128, 0, 0)
            .shForeColors(3) = Drawing.Color.FromArgb(255, 0, 128, 0)
            .shForeColors(4) = Drawing.Color.FromArgb(255, 255, 0, 0)
            .shForeColors(5) = Drawing.Color.FromArgb(255, 255, 255, 255)
            .shBackColors(0) = Drawing.Color.FromArgb(255, 255, 255, 255)
            .shBackColors(1) = Drawing.Color.FromArgb(255, 255, 255, 255)
            .shBackColors(2) = Drawing.Color.FromArgb(255, 255, 255, 255)
            .shBackColors(3) = Drawing.Color.FromArgb(255, 255, 255, 255)
            .shBackColors(4) = Drawing.Color.FromArgb(255, 255, 255, 255)
            .shBackColors(5) = Drawing.Color.FromArgb(255, 0, 0, 255)
            .Indent = 2
            .PetCat = NormalizeSeparator(StartDir & "\ASCII-Tokenizer\PetCat-Tokens.txt")
            .KeyMap = ""
        End With

        ' The ini is read only from StartDir; a missing file leaves all defaults in place and also
        ' skips the tokenizer load below.
        If File.Exists(NormalizeSeparator(StartDir & "\BasEdit.ini")) = True Then
            Dim rIni As StreamReader = New StreamReader(NormalizeSeparator(StartDir & "\BasEdit.ini"))
            Do While rIni.EndOfStream = False
                Dim s As String = rIni.ReadLine()
                s = s.Trim()
                ' only if we have something to parse, KEEP in!!
                If s.Length > 0 Then
                    If (s.Length > 0) And Not (s.Substring(0, 1) = "'") Then
                        ' position of first "="
                        Dim l As Integer = s.IndexOf("=")
                        If l >= 0 Then
                            Dim aPara As String = s.Substring(0, l).ToUpper().Trim()
                            Dim aData As String = s.Substring(l + 1).Trim()
                            If Len(aData) > 0 Then
                                Select Case aPara
                                    Case "CHARGEN"
                                        ' CHARGEN, TOKENFILE and PETCAT values are file names
                                        ' inside fixed StartDir subfolders, and KEYMAP is relative
                                        ' to StartDir itself.
                                        myConfig.Chargen = NormalizeSeparator(StartDir & "\Fonts\" & aData)

                                    Case "STARTADDRESS"
                                        ' Val reads only the leading number, so "2049 ; x" gives
                                        ' 2049 and non-numeric text gives 0.
                                        myConfig.StartAdr = CInt(Val(aData))
                                        ' A negative value picks a preset: StartAdrInfo keeps its
                                        ' magnitude and the Select below swaps in the address, so
                                        ' -2 gives StartAdrInfo 2 and StartAdr 2049.
                                        If myConfig.StartAdr < 0 Then
                                            myConfig.StartAdrInfo = -myConfig.StartAdr
                                        Else
                                            myConfig.StartAdrInfo = 0
                                        End If
                                        Select Case myConfig.StartAdr
                                            Case -1
                                                myConfig.StartAdr = 1025
                                            Case -2
                                                myConfig.StartAdr = 2049
                                            Case -3
                                                myConfig.StartAdr = 4097
                                            Case -4
                                                myConfig.StartAdr = 4609
                                            Case -5
                                                myConfig.StartAdr = 7169
                                            Case -6
                                                myConfig.StartAdr = 3
                                        End Select

                                    Case "MAXLENGTH"
                                        myConfig.MaxLength = CInt(Val(aData))

                                    Case "KEEPSPACES"
                                        ' Any nonzero number turns it on; text that Val reads as 0
                                        ' turns it off.
                                        myConfig.KeepSpaces = IIf(Val(aData) = 0, False, True)

                                    Case "TIMERRESOLUTION"
                                        myConfig.TimerResolution = CInt(Val(aData))

                                    Case "BLINKCOUNTER"
                                        myConfig.BlinkCounter = CInt(Val(aData))

                                    Case "TOKENFILE"
                                        myConfig.TokenFile = NormalizeSeparator(StartDir & "\Basic-Tokens\" & aData)

                                    Case "TABWIDTH"
                                        myConfig.Indent = CInt(Val(aData))

                                        ' EMU
                                    Case "EMU"
                                        ' EMU paths are only separator-normalised, not joined to
                                        ' StartDir, so they are used as written; the params are
                                        ' stored unchanged.
                                        myConfig.Emu(0) = NormalizeSeparator(aData)
                                    Case "EMUPARAMS"
                                        myConfig.EmuParams(0) = aData
                                    Case "EMU-1"
                                        myConfig.Emu(1) = NormalizeSeparator(aData)
                                    Case "EMUPARAMS-1"
                                        myConfig.EmuParams(1) = aData
                                    Case "EMU-2"
                                        myConfig.Emu(2) = NormalizeSeparator(aData)
                                    Case "EMUPARAMS-2"
                                        myConfig.EmuParams(2) = aData
                                    Case "EMU-3"
                                        myConfig.Emu(3) = NormalizeSeparator(aData)
                                    Case "EMUPARAMS-3"
                                        myConfig.EmuParams(3) = aData
                                    Case "EMU-4"
                                        myConfig.Emu(4) = NormalizeSeparator(aData)
                                    Case "EMUPARAMS-4"
                                        myConfig.EmuParams(4) = aData
                                    Case "EMU-5"
                                        myConfig.Emu(5) = NormalizeSeparator(aData)
                                    Case "EMUPARAMS-5"
                                        myConfig.EmuParams(5) = aData
                                    Case "EMU-6"
                                        myConfig.Emu(6) = NormalizeSeparator(aData)
                                    Case "EMUPARAMS-6"
                                        myConfig.EmuParams(6) = aData

                                    Case "PETCAT"
                                        myConfig.PetCat = NormalizeSeparator(StartDir & "\ASCII-Tokenizer\" & aData)

                                    Case "KEYMAP"
                                        myConfig.KeyMap = NormalizeSeparator(StartDir & "\" & aData)


                                    ' Keys not listed above are checked for the FORECOLOR(n) and
                                    ' BACKCOLOR(n) forms; anything else is ignored.
                                    Case Else
                                        Dim j As Integer
                                        Dim Alpha As Integer
                                        Dim Red As Integer
                                        Dim Green As Integer
                                        ' Format is BACKCOLOR(n) = alpha, red, green, blue.
                                        ' Only n from 0 to 5 is accepted. A value with
                                        ' fewer than four fields leaves the default colour
                                        ' unchanged.
                                        If aPara.Length >= 9 AndAlso aPara.Substring(0, 9) = "BACKCOLOR" Then
                                            l = aPara.IndexOf("(")
                                            If l > -1 Then
                                                ' Val stops at the closing parenthesis, so
                                                ' BACKCOLOR(2) gives 2; with no digits it gives 0,
                                                ' so BACKCOLOR() sets entry 0.
                                                j = CInt(Val(aPara.Substring(l + 1)))
                                                If (j >= 0) And (j <= 5) Then
                                                    ' get alpha ...
                                                    Alpha = CInt(Val(aData))
                                                    ' Each field is read with Val and the text is cut
                                                    ' after the next comma, so "255, 10, 20, 30" gives
                                                    ' alpha 255, red 10, green 20 and blue 30.
                                                    l = aData.IndexOf(",")
                                                    If l > -1 Then
                                                        aData = aData.Substring(l + 1).Trim()
                                                        ' get red ...
                                                        Red = CInt(Val(aData))
                                                        l = aData.IndexOf(",")
                                                        If l > -1 Then
                                                            aData = aData.Substring(l + 1).Trim()
                                                            ' get green...
                                                            Green = CInt(Val(aData))
                                                            l = aData.IndexOf(",")
                                                            If l > -1 Then
                                                                aData = aData.Substring(l + 1).Trim()
                                                                ' get blue...
                                                                myConfig.shBackColors(j) = Drawing.Color.FromArgb(Alpha, Red, Green, CInt(Val(aData)))
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        ElseIf aPara.Length >= 9 AndAlso aPara.Substring(0, 9) = "FORECOLOR" Then
                                            ' Same parsing as BACKCOLOR, written to the foreground
                                            ' table.
                                            l = aPara.IndexOf("(")
                                            If l > -1 Then
                                                j = CInt(Val(aPara.Substring(l + 1)))
                                                If (j >= 0) And (j <= 5) Then
                                                    ' get alpha ...
                                                    Alpha = CInt(Val(aData))
                                                    l = aData.IndexOf(",")
                                                    If l > -1 Then
                                                        aData = aData.Substring(l + 1).Trim()
                                                        ' get red ...
                                                        Red = CInt(Val(aData))
                                                        l = aData.IndexOf(",")
                                                        If l > -1 Then
                                                            aData = aData.Substring(l + 1).Trim()
                                                            ' get green...
                                                            Green = CInt(Val(aData))
                                                            l = aData.IndexOf(",")
                                                            If l > -1 Then
                                                                aData = aData.Substring(l + 1).Trim()
                                                                ' get blue...
                                                                myConfig.shForeColors(j) = Drawing.Color.FromArgb(Alpha, Red, Green, CInt(Val(aData)))
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                End Select
                            End If
                        End If
                    End If
                End If
            Loop
            rIni.Close()
            ' Only reached when the ini exists, so without BasEdit.ini no tokenizer table is
            ' loaded here.
            If File.Exists(NormalizeSeparator(myConfig.PetCat)) = True Then
                LoadPetCat(NormalizeSeparator(myConfig.PetCat))
            End If
        End If
        ' load basic-tokens ASAP
        ClearTokens()
        ' Runs whether or not BasEdit.ini exists, after ClearTokens, so the default or configured
        ' token file replaces the old table; SortTokens follows the load, as in LoadProject.
        LoadToken(NormalizeSeparator(myConfig.TokenFile))
        SortTokens()
    End Sub

    ''' <summary>
    ''' Loads a project file and rebuilds the editor around it: settings first, then tokens and a
    ''' reparse, then the tokenizer, then the source, then optional extended keywords, and finally
    ''' label or number mode. A missing project file does nothing. Token and tokenizer files are
    ''' looked up in WorkDir first and then in the matching StartDir subfolder, with a message box
    ''' if neither exists.
    ''' </summary>
    Public Sub LoadProject(ByVal FName As String)
        If File.Exists(FName) Then
            ' Clears every field of the structure, so keys absent from this file do not carry over
            ' from a previous project.
            Project = Nothing
            Project.DoShorten = False
            Project.ProjectFile = FName

            Dim rProject As StreamReader = New StreamReader(FName)
            Do While rProject.EndOfStream = False
                Dim s As String = rProject.ReadLine()
                s = s.Trim()
                If s.Length > 0 AndAlso Not (s.Substring(0, 1) = "'") Then
                    Dim l As Integer = s.IndexOf("=")
                    ' Unlike LoadIni this needs l > 0, so a line starting with "=" has no key and
                    ' is skipped.
                    If l > 0 Then
                        Dim aPara As String = s.Substring(0, l).Trim().ToUpper()
                        Dim aData As String = s.Substring(l + 1).Trim()
                        Select Case aPara
                            Case "PROJECTNAME"
                                Project.ProjectName = aData
                            Case "PRGNAME"
                                Project.prgName = aData
                            Case "TXTNAME"
                                Project.txtName = aData
                            Case "BASICTOKENS"
                                Project.TokenFile = aData
                            Case "ASCIITOKENS"
                                Project.TokenizerFile = aData
                            Case "SHORTEN"
                                ' Any value other than "0" or empty is true, so "1" and "yes" both
                                ' enable it.
                                Project.DoShorten = (aData <> "0") And (aData <> "")
                            Case "EXTENDED"
                                Project.UseExtended = (aData <> "0") And (aData <> "")
                        End Select
                    End If
                End If
            Loop
            rProject.Close()

            ' The timer stays off while tokens are swapped and the source is reparsed, and is
            ' turned back on once the menu text is updated.
            frmMain.Timer1.Enabled = False
            ClearTokens()
            If File.Exists(NormalizeSeparator(WorkDir & "\" & Project.TokenFile)) = True Then
                LoadToken(NormalizeSeparator(WorkDir & "\" & Project.TokenFile))
            ElseIf File.Exists(NormalizeSeparator(StartDir & "\Basic-Tokens\" & Project.TokenFile)) Then
                LoadToken(NormalizeSeparator(StartDir & "\Basic-Tokens\" & Project.TokenFile))
            Else
                MsgBox("Can't localize Basic-tokenfile:" & Project.TokenFile, MsgBoxStyle.Information)
            End If

            SortTokens()
            ' reparse - get label-mode...
            If EditReParse() = False Then
                MsgBox("Problems while reparsing!", MsgBoxStyle.Information)
            End If
            frmMain.ChangeBasicDialectTokensToolStripMenuItem.Text = "Change BASIC version (" & BasTokenName & ")"
            frmMain.Timer1.Enabled = True

            EditInfo.ShowAll = True
            ' The tokenizer is loaded after the reparse, and the menu shows PetCatName as this
            ' project's file leaves it.
            If File.Exists(NormalizeSeparator(WorkDir & "\" & Project.TokenizerFile)) = True Then
                LoadPetCat(NormalizeSeparator(WorkDir & "\" & Project.TokenizerFile))
            ElseIf File.Exists(NormalizeSeparator(StartDir & "\ASCII-Tokenizer\" & Project.TokenizerFile)) = True Then
                LoadPetCat(NormalizeSeparator(StartDir & "\ASCII-Tokenizer\" & Project.TokenizerFile))
            Else
                MsgBox("Can't localize ASCII-tokenizer:" & Project.TokenizerFile, MsgBoxStyle.Information)
            End If
            frmMain.ChangeASCIITokenizerToolStripMenuItem.Text = "Change ASCII tokenizer (" & PetCatName & ")"

            ' The text file wins over the PRG file when both exist; with neither, the source is
            ' cleared.
            If File.Exists(NormalizeSeparator(WorkDir & "\" & Project.txtName)) Then
                LoadTxtFile(NormalizeSeparator(WorkDir & "\" & Project.txtName), False)
            ElseIf File.Exists(NormalizeSeparator(WorkDir & "\" & Project.prgName)) Then
                LoadPrgFile(NormalizeSeparator(WorkDir & "\" & Project.prgName))
            Else
                ClearSource(True)
            End If

            ' Extended keywords are only added to the BASIC V2 table, matched case-insensitively
            ' on BasTokenName. Entries &HCC to &HD5 in column 0 are overwritten with new names,
            ' with Indent 1 for the opening words, -1 for the closing ones and 0 for exit and
            ' continue, and empty syntax. This happens after the source has been loaded and
            ' reparsed, and SortTokens runs again after the changes.
            If Project.UseExtended = True Then
                If BasTokenName.ToUpper() = "BASIC V2" Then
                    aToken(&HA7, 0).Indent = 1
                    aToken(&HCC, 0).TokenName = "else"
                    aToken(&HCC, 0).Additional = 0
                    aToken(&HCC, 0).LineType = 0
                    aToken(&HCC, 0).Indent = 1
                    aToken(&HCC, 0).Syntax = ""
                    aToken(&HCD, 0).TokenName = "endif"
                    aToken(&HCD, 0).Additional = 0
                    aToken(&HCD, 0).LineType = 0
                    aToken(&HCD, 0).Indent = -1
                    aToken(&HCD, 0).Syntax = ""
                    aToken(&HCE, 0).TokenName = "while"
                    aToken(&HCE, 0).Additional = 0
                    aToken(&HCE, 0).LineType = 0
                    aToken(&HCE, 0).Indent = 1
                    aToken(&HCE, 0).Syntax = ""
                    aToken(&HCF, 0).TokenName = "wend"
                    aToken(&HCF, 0).Additional = 0
                    aToken(&HCF, 0).LineType = 0
                    aToken(&HCF, 0).Indent = -1
                    aToken(&HCF, 0).Syntax = ""
                    aToken(&HD0, 0).TokenName = "repeat"
                    aToken(&HD0, 0).Additional = 0
                    aToken(&HD0, 0).LineType = 0
                    aToken(&HD0, 0).Indent = 1
                    aToken(&HD0, 0).Syntax = ""
                    aToken(&HD1, 0).TokenName = "until"
                    aToken(&HD1, 0).Additional = 0
                    aToken(&HD1, 0).LineType = 0
                    aToken(&HD1, 0).Indent = -1
                    aToken(&HD1, 0).Syntax = ""
                    aToken(&HD2, 0).TokenName = "do"
                    aToken(&HD2, 0).Additional = 0
                    aToken(&HD2, 0).LineType = 0
                    aToken(&HD2, 0).Indent = 1
                    aToken(&HD2, 0).Syntax = ""
                    aToken(&HD3, 0).TokenName = "exit"
                    aToken(&HD3, 0).Additional = 0
                    aToken(&HD3, 0).LineType = 0
                    aToken(&HD3, 0).Indent = 0
                    aToken(&HD3, 0).Syntax = ""
                    aToken(&HD4, 0).TokenName = "loop"
                    aToken(&HD4, 0).Additional = 0
                    aToken(&HD4, 0).LineType = 0
                    aToken(&HD4, 0).Indent = -1
                    aToken(&HD4, 0).Syntax = ""
                    aToken(&HD5, 0).TokenName = "continue"
                    aToken(&HD5, 0).Additional = 0
                    aToken(&HD5, 0).LineType = 0
                    aToken(&HD5, 0).Indent = 0
                    aToken(&HD5, 0).Syntax = ""
                    SortTokens()
                End If
            End If
            ' The mode follows EditInfo.IsLabel as it stands after the source is loaded and the
            ' tokens patched.
            If EditInfo.IsLabel Then
                frmMain.SetLabelMode()
            Else
                frmMain.SetNumberMode()
            End If
            EditInfo.ShowAll = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the project keys that LoadProject reads, with Shorten and Extended as 1 or 0, then
    ''' saves the source as text and as PRG under WorkDir. In number mode the source is backed up,
    ''' GenerateLabels runs, the text is saved, IsLabel is set to False and the backup restored, so
    ''' the editor returns to its numbered source after saving.
    ''' </summary>
    Public Sub SaveProject(ByVal FName As String)
        Dim wProject As StreamWriter = New StreamWriter(FName)
        wProject.WriteLine("ProjectName = " & Project.ProjectName)
        wProject.WriteLine("PRGName = " & Project.prgName)
        wProject.WriteLine("TXTName = " & Project.txtName)
        wProject.WriteLine("BASICTokens = " & Project.TokenFile)
        wProject.WriteLine("ASCIITokens = " & Project.TokenizerFile)
        wProject.WriteLine("Shorten = " & CStr(IIf(Project.DoShorten = True, "1", "0")))
        wProject.WriteLine("Extended = " & CStr(IIf(Project.UseExtended = True, "1", "0")))
        wProject.Close()
        ' Updated only after the file has been written and closed.
        Project.ProjectFile = FName
        ' The text and PRG files go where LoadProject reads them from.
        Dim TxtFile As String = NormalizeSeparator(WorkDir & "\" & Project.txtName)
        If EditInfo.IsLabel Then
            SaveTxtFile(TxtFile)
        Else
            EditBackupSource()
            GenerateLabels()
            SaveTxtFile(TxtFile)
            ' Cleared before EditRestoreSource so the flag matches the numbered source being
            ' restored.
            EditInfo.IsLabel = False
            EditRestoreSource()
        End If
        ' The PRG is written in both modes, after the text file.
        SavePrgFile(NormalizeSeparator(WorkDir & "\" & Project.prgName), True)
    End Sub

    ''' <summary>
    ''' Converts BASIC-style number text to an integer: a leading "$" means hexadecimal, anything
    ''' else goes to Val. Value must not be empty, since its first character is read; LoadPetCat
    ''' checks for that before calling. Upper-casing first makes "$b2" the same as "$B2", which
    ''' gives 11 * 16 + 2 = 178, while " 12abc " gives 12 and "$" alone gives 0.
    ''' </summary>
    Public Function BasVal(ByVal Value As String) As Integer
        Value = Value.Trim().ToUpper()
        If Value.Substring(0, 1) = "$" Then
            ' oh well, hex..
            Dim number As Integer
            Dim digit As Integer
            number = 0
            For i As Integer = 1 To Value.Length - 1
                number *= &H10
                ' Digits map to 0 to 9 by subtracting the code of "0"; letters land above 10 and
                ' drop by 7, so "A" (65) gives 17 then 10, and "F" gives 15.
                digit = Asc(Value.Substring(i, 1)) - &H30
                If digit > &HA Then
                    digit -= 7
                End If
                number += digit
            Next
            Return number
        End If
        ' Val again will only return stuff before first non-number...
        Return CInt(Val(Value))
    End Function

    ''' <summary>
    ''' Turns both slash kinds into the separator held in PathSeparator, so the backslash paths used
    ''' throughout this module work where "/" is the separator; there "Fonts\CharGen20" becomes
    ''' "Fonts/CharGen20". Any other PathSeparator, including unset, leaves the name as it is.
    ''' </summary>
    Public Function NormalizeSeparator(ByVal FName As String) As String
        Select Case PathSeparator
            Case "/"
                FName = FName.Replace("\", PathSeparator)
            Case "\"
                FName = FName.Replace("/", PathSeparator)
        End Select
        Return FName
    End Function

    ''' <summary>
    ''' Reads an ASCII tokenizer table of name = value lines into aPetCat, restarting the entry
    ''' count. CASESENSITIVE, MULTIPLIERTYPE and DESCRIPTION set module settings, and every other
    ''' line adds one entry. The flags are reset at the start, and CASESENSITIVE only affects
    ''' entries that come after it in the file.
    ''' </summary>
    Public Sub LoadPetCat(ByVal FName As String)
        PetCatCaseSensitive = False
        PetCatMultiplierType = 0

        Dim rPetCat As StreamReader = New StreamReader(FName)
        ' Restarting the count means new entries overwrite from index 1; the array itself is not
        ' cleared first.
        PetCatAnz = 0
        Do While rPetCat.EndOfStream = False
            Dim s As String = rPetCat.ReadLine()
            s = s.Trim()
            If s.Length > 0 AndAlso ((s.Length > 0) And Not (s.Substring(0, 1) = "'")) Then
                Dim l As Integer = s.IndexOf("=")
                If l >= 0 Then
                    ' If a second "=" follows, the split moves to it, so a token name that is
                    ' itself "=" works: "= = $B2" gives name "=" and value 178. Only the second
                    ' "=" is used, not any later ones.
                    If s.IndexOf("=", l + 1) > l Then
                        l = s.IndexOf("=", l + 1)
                    End If
                    Dim aPara As String = s.Substring(0, l).Trim()
                    Dim aData As String = s.Substring(l + 1).Trim()
                    ' Every line's value goes through BasVal, including DESCRIPTION, where text
                    ' gives 0. An empty value after "=" gives 0 too.
                    Dim Value As Integer = If(aData = "", 0, BasVal(aData))
                    Select Case aPara.ToUpper()
                        Case "CASESENSITIVE"
                            PetCatCaseSensitive = (Value <> 0)

                        Case "MULTIPLIERTYPE"
                            PetCatMultiplierType = Value

                        Case "DESCRIPTION"
                            PetCatName = aData

                        Case Else
                            ' The count goes up before ReDim Preserve, so entries start at index 1
                            ' and the array grows by one slot per entry.
                            PetCatAnz += 1
                            ReDim Preserve aPetCat(PetCatAnz)

                            ' Names are lowercased unless CASESENSITIVE was set on an earlier
                            ' line.
                            If PetCatCaseSensitive = True Then
                                aPetCat(PetCatAnz).Name = aPara
                            Else
                                aPetCat(PetCatAnz).Name = aPara.ToLower()
                            End If
                            aPetCat(PetCatAnz).Token = Value
                    End Select
                End If
            End If
        Loop
        rPetCat.Close()
    End Sub

End Module

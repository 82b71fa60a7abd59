Imports System.Threading

Public Class EditorTests

    ''' <summary>
    ''' Builds a "basedit-" path in the temp folder and deletes any file an earlier run left there,
    ''' so a test's later check can only see what this run wrote; File.Delete does nothing when no
    ''' such file exists.
    ''' </summary>
    Private Shared Function Temp(ByVal Name As String) As String
        Dim FName As String = Path.Combine(Path.GetTempPath(), "basedit-" & Name)
        File.Delete(FName)
        Return FName
    End Function

    ''' <summary>Runs Action with the emulator stand-in as EMU and returns what it logged.</summary>
    Private Shared Function EmulatorLog(ByVal Action As Action) As String()
        ' The emulator is found relative to the test output folder, four levels up and then in the
        ' program's Debug build folder, so this helper depends on that build layout; its log is
        ' written beside the executable.
        Dim Emulator As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/bin/Debug/net48/Emulator.exe"))
        Dim Log As String = Path.Combine(Path.GetDirectoryName(Emulator), "emulator.log")
        ' Deleting the log first keeps the wait loop below from accepting a log left by an earlier
        ' test.
        File.Delete(Log)
        Editor.Run(Sub()
                       ' EMU is set only while Action runs and is cleared afterwards, so later
                       ' tests see no emulator configured.
                       modUtility.myConfig.Emu(0) = Emulator
                       Action()
                       modUtility.myConfig.Emu(0) = ""
                   End Sub)
        ' The emulator runs as its own process and may write its log after Run has returned, so
        ' the loop polls up to 100 times at 100 ms, about ten seconds. The extra 200 ms gives it
        ' time to finish writing; if no log appears, ReadAllLines throws and the test fails.
        For i As Integer = 1 To 100
            If File.Exists(Log) Then Exit For
            Thread.Sleep(100)
        Next
        Thread.Sleep(200)
        Return File.ReadAllLines(Log)
    End Function

    <Fact>
    Public Sub F9SavesTheListingAsPrg()
        Dim Name As String = Temp("f9.prg")
        Editor.Run(Sub()
                       ' Listing loads the line from a temporary text file, so FName is set
                       ' afterwards to make F9 write to this test's path.
                       Editor.Listing("10 PRINT ""HELLO""")
                       modUtility.FileInfo.FName = Name
                       Editor.Press(Keys.F9)
                   End Sub)
        ' The whole file is compared byte for byte against a fixed image of the tokenized program,
        ' so any change in how F9 tokenizes or lays out the file fails here.
        Assert.Equal(New Byte() {1, 8, 15, 8, 10, 0, &H99, 32, 34, 72, 69, 76, 76, 79, 34, 0, 0, 0}, File.ReadAllBytes(Name))
    End Sub

    <Fact>
    Public Sub F9InLabelModeCrunchesOnlyWhileCrunchLinesIsTicked()
        Dim Crunched As String = Temp("crunched.prg"), Plain As String = Temp("plain.prg")
        Editor.Run(Sub()
                       Editor.Listing("10 A=1", "20 B=2", "30 GOTO 10")
                       ' Converting to labels puts the listing in label mode, the case in which F9
                       ' honours the Crunch Lines item.
                       Editor.CallMain("ConvertLineToLabelsToolStripMenuItem1_Click", Nothing, Nothing)
                       modUtility.FileInfo.FName = Crunched
                       Editor.Press(Keys.F9)
                       ' The item is unticked only for the second save and ticked again
                       ' afterwards, so the shared form keeps the setting for later tests. The
                       ' assert needs the crunched file to be strictly shorter than the plain one.
                       Editor.Main.CrunchLinesToolStripMenuItem1.Checked = False
                       modUtility.FileInfo.FName = Plain
                       Editor.Press(Keys.F9)
                       Editor.Main.CrunchLinesToolStripMenuItem1.Checked = True
                   End Sub)
        Assert.True(File.ReadAllBytes(Crunched).Length < File.ReadAllBytes(Plain).Length)
    End Sub

    <Fact>
    Public Sub F5SavesAndHandsTheProgramToTheEmulator()
        Dim Name As String = Temp("f5.prg")
        Dim Log() As String = EmulatorLog(Sub()
                                              Editor.Listing("10 PRINT 1")
                                              modUtility.FileInfo.FName = Name
                                              Editor.Press(Keys.F5)
                                          End Sub)
        ' The emulator's log must hold exactly these four lines, so F5 must pass the saved file's
        ' path as its only argument, and the saved program must carry the load address and length
        ' shown.
        Assert.Equal({"args: " & Name, "program: " & Name, "load address: $0801", "length: 10"}, Log)
    End Sub

    <Fact>
    Public Sub F5WithoutAnEmulatorOnlyTellsSo()
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1")
                       ' EMU is cleared here as well, so the result does not hang on the
                       ' configuration file. The Editor module's timer answers the message box and
                       ' keeps its text, which must be the only message.
                       modUtility.myConfig.Emu(0) = ""
                       Editor.Press(Keys.F5)
                   End Sub)
        Assert.Equal({"No emulator configured (EMU in BasEdit.ini)!"}, Editor.Messages)
    End Sub

    <Fact>
    Public Sub F8ShowsChecksumsBesideTheText()
        Dim Width As Integer
        Editor.Run(Sub()
                       ' MaxX is read before F8 so that the width of the text area after F8 can be
                       ' compared with it.
                       Width = modUtility.EditInfo.MaxX
                       ' OK in the proofreader dialog turns the checksums on, and the text area
                       ' must then shrink by the width of one checksum string as EditCalcProof
                       ' gives it for a sample line.
                       Editor.Dialog = Sub(f) CType(f, dlgProofReader).OK_Button.PerformClick()
                       Editor.Press(Keys.F8)
                   End Sub)
        Assert.True(modUtility.ProofEnabled)
        Assert.Equal(Width - modUtility.EditCalcProof("1 ", 1).Length, modUtility.EditInfo.MaxX)
        Editor.Run(Sub()
                       ' A second F8 answered with Cancel must leave ProofEnabled False, which
                       ' also keeps the checksums off for the tests that follow.
                       Editor.Dialog = Sub(f) CType(f, dlgProofReader).Cancel_Button.PerformClick()
                       Editor.Press(Keys.F8)
                   End Sub)
        Assert.False(modUtility.ProofEnabled)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAJumpTargetGoesThereAndJumpBackReturns()
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1", "20 GOTO 40", "30 END", "40 GOSUB 30")
                       ' Column 9 of row 1 is the "0" in "20 GOTO 40", so the double click lands
                       ' on the jump target and the cursor moves to row 3, the line numbered 40.
                       ' Back To Last Position must then return to row 1.
                       Editor.DoubleClick(9, 1)
                       Assert.Equal(3, Editor.Row())
                       Editor.CallMain("BackToLastPositionToolStripMenuItem_Click", Nothing, Nothing)
                       Assert.Equal(1, Editor.Row())
                   End Sub)
    End Sub

    <Fact>
    Public Sub DoubleClickOnALabelGoesToIt()
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1", "20 GOTO 40", "30 END", "40 GOSUB 30")
                       Editor.CallMain("ConvertLineToLabelsToolStripMenuItem1_Click", Nothing, Nothing)
                       ' The search takes the first line that contains LBL40 without starting with
                       ' it, which is the converted GOTO line rather than the label itself. The
                       ' Nothing check is needed because EditLines can hold empty slots.
                       Dim Goto40 As Integer = Array.FindIndex(modUtility.EditLines, Function(l) l IsNot Nothing AndAlso l.Line.Contains("LBL40") AndAlso Not l.Line.StartsWith("LBL40"))
                       ' Adding 2 to the position of LBL40 puts the click on the label name's
                       ' third character, inside the name.
                       Editor.DoubleClick(modUtility.EditLines(Goto40).Line.IndexOf("LBL40") + 2, Goto40)
                       Assert.StartsWith("LBL40:", modUtility.EditLines(Editor.Row()).Line)
                   End Sub)
    End Sub

    <Fact>
    Public Sub SearchAgainBeforeAnySearchDoesNothing()
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1")
                       ' With no earlier search stored, Shift+F3 has nothing to repeat, and the
                       ' empty Messages list shows that no message box was raised.
                       modUtility.EditLastSearch = Nothing
                       Editor.Press(Keys.F3 Or Keys.Shift)
                   End Sub)
        Assert.Empty(Editor.Messages)
    End Sub

    <Fact>
    Public Sub F5OnAProgramFromTheImageSavesThereAndHandsOverTheEntry()
        Dim Image As String = Temp("run.d64")
        ' A fresh disk image holds a small program named HELLO before the editor starts; the image
        ' is then opened inside Run and HELLO is loaded from it.
        modDisk.CreateEmptyDisk(Image)
        modDisk.DiskImage.SaveFile("HELLO", {1, 8, 7, 8, 10, 0, &H80, 0, 0, 0, 0}, 2)
        Dim Log() As String = EmulatorLog(Sub()
                                              modDisk.OpenDisk(Image)
                                              modDisk.DiskSelType = 2
                                              Editor.CallMain("LoadAnyDiskFile", "HELLO", False, False)
                                              ' LastLoadFromImage marks the listing as loaded from
                                              ' the image, so F5 saves into the image under FName
                                              ' and passes the image path with the lowercased
                                              ' entry name to the emulator, as the assert expects.
                                              ' The flags are reset and the disk is marked closed
                                              ' before Run ends.
                                              modUtility.LastLoadFromImage = True
                                              Editor.Listing("10 PRINT 1")
                                              modUtility.FileInfo.FName = "HELLO"
                                              Editor.Press(Keys.F5)
                                              modUtility.LastLoadFromImage = False
                                              modDisk.DiskOpen = False
                                          End Sub)
        Assert.Equal({"args: " & Image & ":hello", "program: " & Image & ":hello", "load address: $0801", "length: 10"}, Log)
    End Sub

    <Fact>
    Public Sub SaveAllThenOpenProjectGivesBackTheListing()
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "basedit-project")
        ' The project folder is emptied and recreated, so every project file read later was
        ' written by this run.
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Folder)
        Dim Lines() As String = Nothing, Prg() As String = Nothing
        Editor.Run(Sub()
                       modUtility.WorkDir = Folder
                       Editor.Dialog = Sub(f)
                                           ' Shorten and Extended are ticked in the new-project
                                           ' dialog, and the project is created while WorkDir is
                                           ' this folder.
                                           CType(f, dlgProject).chkShorten.Checked = True
                                           CType(f, dlgProject).chkExtended.Checked = True
                                           CType(f, dlgProject).OK_Button.PerformClick()
                                       End Sub
                       Editor.CallMain("NewProjectToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                       ' The listing has no line numbers and uses WHILE and WEND. The final assert
                       ' shows the saved program with line numbers, two-letter variable names, and
                       ' the loop turned into IF NOT ... THEN and GOTO.
                       Editor.Listing("COUNT=0", "COUNTER=100", "DIM BUCKET(9)", "WHILE COUNT<3", "  BUCKET(COUNT)=(COUNTER+1)*2", "  COUNT=COUNT+1", "WEND", "PRINT BUCKET(2)", "END")
                       ' WorkDir moves to the temp folder before the save, yet the project file
                       ' and program are later read from the project folder, so saving must use
                       ' the project's own folder.
                       modUtility.WorkDir = Path.GetTempPath()
                       Editor.CallMain("SaveProjectToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                       Editor.CallMain("CloseToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                       Editor.Dialog = Sub(f)
                                           ' The open dialog is answered by putting the project
                                           ' file's path into the main form's file dialog and
                                           ' closing the dialog with OK.
                                           Editor.Main.OpenFileDialog1.FileName = Path.Combine(Folder, "New.cbe")
                                           f.DialogResult = DialogResult.OK
                                       End Sub
                       Editor.CallMain("OpenProjectToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                       Lines = Editor.Text()
                       ' After the project is reopened, a numbered DO and LOOP listing converted
                       ' to labels must lose its numbers, with DO and LOOP indented two spaces and
                       ' the loop body two more.
                       Editor.Listing("10 DO", "20 PRINT 1", "30 CONTINUE", "40 LOOP")
                       Editor.CallMain("ConvertLineToLabelsToolStripMenuItem1_Click", Nothing, EventArgs.Empty)
                       Assert.Equal({"  DO", "    PRINT 1", "    CONTINUE", "  LOOP"}, Editor.Text())
                       Editor.CallMain("CloseToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                       Editor.CallMain("LoadAnyFile", Path.Combine(Folder, "New.prg"), False, False)
                       Prg = Editor.Text()
                   End Sub)
        Assert.Contains(Lines, Function(l) l.Contains("PRINT BUCKET(2)"))
        Assert.Equal({"10 CU=0:CO=100:DIMBU(9)", "20 IFNOT(CU<3)THEN40", "30 BU(CU)=(CO+1)*2:CU=CU+1:GOTO20", "40 PRINTBU(2):END"}, Prg)
    End Sub

    <Fact>
    Public Sub NewProjectTakesAProjectFileOutsideTheWorkFolder()
        ' The project file is placed outside WorkDir and deleted first, so its existence
        ' afterwards shows that creating the project wrote it.
        Dim Far As String = Path.Combine(Path.GetTempPath(), "basedit-far")
        Directory.CreateDirectory(Far)
        File.Delete(Path.Combine(Far, "Far.cbe"))
        Editor.Run(Sub()
                       modUtility.WorkDir = Path.GetTempPath()
                       Editor.Dialog = Sub(f)
                                           CType(f, dlgProject).txtProject.Text = "Far"
                                           CType(f, dlgProject).txtProjectfile.Text = Path.Combine(Far, "Far.cbe")
                                           ' A failed save leaves the dialog open: it is closed, and the check below tells.
                                           Try
                                               CType(f, dlgProject).OK_Button.PerformClick()
                                           Catch ex As Exception
                                               f.DialogResult = DialogResult.Cancel
                                           End Try
                                       End Sub
                       Editor.CallMain("NewProjectToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                       Editor.CallMain("CloseToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                   End Sub)
        Assert.True(File.Exists(Path.Combine(Far, "Far.cbe")))
    End Sub

    <Fact>
    Public Sub AltHomeInsertsItsCodeAtTheCursor()
        Dim Line As String = Nothing
        Editor.Run(Sub()
                       ' The line ends in an open quote. End puts the cursor after the quote, and
                       ' each Alt key then inserts one character there in the order pressed.
                       Editor.Listing("10 PRINT """)
                       Editor.Press(Keys.End)
                       Editor.Press(Keys.Home Or Keys.Alt)
                       Editor.Press(Keys.D2 Or Keys.Alt)
                       Line = modUtility.EditLines(0).Line
                   End Sub)
        Assert.Equal("10 PRINT """ & Chr(19) & Chr(5), Line)
    End Sub

    <Fact>
    Public Sub ProjectAsciiTokenizerKeepsTheBasicTokens()
        Editor.Run(Sub()
                       ' The dialog's default instance is used without being shown. Button4_Click
                       ' opens a file dialog, which is answered with the configured PetCat path,
                       ' and no message box may follow.
                       Dim Project As dlgProject = BasEdit.My.MyProject.Forms.dlgProject
                       Editor.Dialog = Sub(f)
                                           Project.OpenFileDialog1.FileName = modUtility.myConfig.PetCat
                                           f.DialogResult = DialogResult.OK
                                       End Sub
                       GetType(dlgProject).GetMethod("Button4_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Project, {Nothing, EventArgs.Empty})
                       Assert.Empty(Editor.Messages)
                   End Sub)
        Dim Indent As Integer = 0
        ' After the dialog has closed, tokenizing a lowercase "print" must still give the BASIC
        ' token.
        Assert.Contains(CStr(Chr(&H99)), modUtility.TokenizeLine("print 1", False, Indent))
    End Sub

    <Fact>
    Public Sub TypingAndPastingAtTheLineEndKeepTheText()
        ' "10 REM " has seven characters, so Full is exactly MaxLength long. A Y typed in
        ' overwrite mode at the line end must then be refused, leaving the line unchanged.
        Dim Full As String = "10 REM " & New String("X"c, modUtility.myConfig.MaxLength - 7)
        Editor.Run(Sub()
                       Editor.Listing(Full)
                       modUtility.EditInfo.Insert = False
                       Editor.Press(Keys.End)
                       Editor.CallMain("InsertChar", AscW("Y"))
                       ' Insert mode is turned back on, so the rest of this test and later tests
                       ' type in insert mode.
                       modUtility.EditInfo.Insert = True
                       Assert.Equal(Full, modUtility.EditLines(0).Line)
                       Editor.Listing("10 AB")
                       Editor.Press(Keys.Right Or Keys.Shift)
                       Editor.Press(Keys.Right Or Keys.Shift)
                       Editor.Press(Keys.Delete Or Keys.Control)
                       Editor.Press(Keys.End)
                       ' After End, the two Right presses move the cursor two columns past the
                       ' text. Pasting there must fill the gap with two spaces and then append the
                       ' line buffer's content.
                       Editor.Press(Keys.Right)
                       Editor.Press(Keys.Right)
                       Editor.Press(Keys.Insert Or Keys.Shift)
                       Assert.Equal("10 AB  " & modUtility.LineBuffer, modUtility.EditLines(0).Line)
                   End Sub)
    End Sub

    <Fact>
    Public Sub CursorKeysKeepToTheListing()
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1", "20 END")
                       ' Ctrl+PageDown in a two-line listing must stop on the last row, row 1,
                       ' without scrolling.
                       Editor.Press(Keys.PageDown Or Keys.Control)
                       Assert.Equal({0, 1}, {modUtility.EditInfo.OffY, Editor.Row()})
                       modUtility.EditInsertLine("", -1)
                       Editor.Press(Keys.Down)
                       Editor.Press(Keys.Right)
                       Editor.Press(Keys.Right)
                       Editor.Press(Keys.Left Or Keys.Control)
                       ' Ctrl+Left from inside the line must stop at column 0.
                       Assert.Equal(0, modUtility.EditInfo.X)
                       ' The new listing has MaxY + 5 lines, which is more than fit on screen, so
                       ' Ctrl+End must scroll. Shift+Home then marks a block of that one row, and
                       ' column 1 of it must lie inside the block.
                       Editor.Listing(Enumerable.Range(1, modUtility.EditInfo.MaxY + 5).Select(Function(n) n & " PRINT").ToArray())
                       Editor.Press(Keys.End Or Keys.Control)
                       Editor.Press(Keys.Home Or Keys.Shift)
                       Assert.Equal({Editor.Row(), Editor.Row()}, {modUtility.EditInfo.BlockStartY, modUtility.EditInfo.BlockEndY})
                       Assert.True(modUtility.EditIsInBlock(1, Editor.Row()))
                   End Sub)
    End Sub

    <Fact>
    Public Sub SaveAsciiCancelledWritesNothing()
        ' The relative name resolves against the current directory, the place the check below
        ' looks. No Dialog handler is set, so the save dialog is cancelled, and no file may be
        ' written.
        Dim Name As String = Path.GetFullPath("basedit-cancelled.txt")
        File.Delete(Name)
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1")
                       modUtility.FileInfo.FName = Path.Combine(Path.GetTempPath(), "basedit-cancelled.prg")
                       Editor.CallMain("SaveASCIIToolStripMenuItem1_Click", Nothing, EventArgs.Empty)
                   End Sub)
        Assert.False(File.Exists(Name))
    End Sub

    <Fact>
    Public Sub SearchFieldKeepsTheSpacesTyped()
        Dim Typed As String = Nothing
        Editor.Run(Sub()
                       modUtility.EditSearchStart()
                       Dim Search As frmSearch = BasEdit.My.MyProject.Forms.frmSearch
                       ' The keys go straight to the search form. Space must be kept, and Back
                       ' must remove the C, giving "AB D".
                       For Each Key In {Keys.A, Keys.B, Keys.Space, Keys.C, Keys.Back, Keys.D}
                           Editor.Press(Key, Search)
                       Next
                       Typed = CStr(Editor.Field("sSearch", Search))
                       ' The search form is closed so later tests do not find it open.
                       Search.Close()
                   End Sub)
        Assert.Equal("AB D", Typed)
    End Sub

    <Fact>
    Public Sub PlainLettersOpenNoMenu()
        Editor.Run(Sub()
                       For Each c As Char In "ef"
                           ' Each letter goes to the main form's message preprocessing without
                           ' Alt. DoEvents lets any menu open before the check, and neither the
                           ' File nor the Edit drop-down may be showing.
                           Editor.Main.PreProcessMessage(Message.Create(Editor.Main.Handle, &H102, New IntPtr(AscW(c)), IntPtr.Zero))
                           Application.DoEvents()
                           Assert.False(Editor.Main.FileToolStripMenuItem.DropDown.Visible Or Editor.Main.EditToolStripMenuItem.DropDown.Visible, c)
                       Next
                       ' An Alt+character comes as WM_SYSCHAR, with Alt down in the key state that Mono's X11
                       ' keyboard keeps for Control.ModifierKeys: the listing's code leaves the menu bar alone, F opens File.
                       Dim Keyboard As Object = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
                       ' Setting the Menu key's entry to &H80 marks Alt as held for
                       ' Control.ModifierKeys. The Finally block clears it, so later tests never
                       ' see Alt held.
                       Dim KeyState As Byte() = Editor.Field("key_state_table", Keyboard)
                       KeyState(Keys.Menu) = &H80
                       Try
                           For Each c As Char In "2f"
                               Editor.Main.PreProcessMessage(Message.Create(Editor.Main.Handle, &H106, New IntPtr(AscW(c)), IntPtr.Zero))
                               Application.DoEvents()
                               ' With Alt held, "2" must leave the File item unselected, while "f"
                               ' must select it and open its drop-down, which is then closed to
                               ' leave the form as it was.
                               Assert.Equal(c = "f"c, Editor.Main.FileToolStripMenuItem.Selected)
                           Next
                       Finally
                           KeyState(Keys.Menu) = 0
                       End Try
                       Assert.True(Editor.Main.FileToolStripMenuItem.DropDown.Visible)
                       Editor.Main.FileToolStripMenuItem.DropDown.Close()
                   End Sub)
    End Sub

End Class

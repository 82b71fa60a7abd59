' Menu handlers of the main editor form. Each one opens a dialog: a file picker, the disk image
' browser frmDisk, or a settings dialog. It then hands the pick to routines of modUtility, modDisk
' and the form's other parts, and most of them redraw the edit view by setting EditInfo.ShowAll.
' The handlers share form-wide state. WorkDir follows the folder of the last file picked. DiskOpen
' moves together with the enable state of the six disk-image menu items. DiskSelFile carries the
' frmDisk pick back to the caller. LastLoadFromImage records whether the source came from the
' attached image, and RunPrg reads it to choose where to save. ContextX and ContextY, kept on
' mouse move, feed the context menu's jump items.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "various Subs & Functions"
    ''' <summary>
    ''' Attaches a disk image in a loop that runs while aktFile is empty. A cancelled file dialog
    ''' sets aktFile to "xxx" and ends the loop. An OpenDisk that returns False leaves aktFile as
    ''' the path, which is not empty, so the loop also ends. Only ESC in frmDisk empties aktFile,
    ''' and then the file dialog opens again so another image can be picked.
    ''' </summary>
    Private Sub AttachDiskimageToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles AttachDiskimageToolStripMenuItem.Click

        Dim aktFile As String
        Do
            ' Any image already attached is detached first, together with its six menu items, so a
            ' cancelled pick leaves no image attached.
            If DiskOpen Then
                DiskOpen = False
                DetachDiskimageToolStripMenuItem.Enabled = False
                DirectoryToolStripMenuItem.Enabled = False
                LoadFromDiskToolStripMenuItem.Enabled = False
                SaveToDiskToolStripMenuItem.Enabled = False
                LoadPETSCIIFromDiskToolStripMenuItem.Enabled = False
                SavePETSCIIToDiskToolStripMenuItem.Enabled = False
                DiskSelFile = ""
            End If

            Try
                OpenFileDialog1.InitialDirectory = WorkDir
                ' The pattern *.d* matches every extension that starts with d, so one filter
                ' covers all image types.
                OpenFileDialog1.Filter = "Dxx files (*d*)|*.d*"
                OpenFileDialog1.FilterIndex = 1
                OpenFileDialog1.FileName = ""
                ' The dialog result is not read; FileName was reset to "" just above, so a cancel
                ' leaves it empty and File.Exists below fails.
                OpenFileDialog1.ShowDialog()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Information)
            End Try

            aktFile = OpenFileDialog1.FileName
            If File.Exists(aktFile) Then
                WorkDir = Path.GetDirectoryName(aktFile)
                ' Only an image that OpenDisk accepts reaches frmDisk; with DirOnly True the
                ' browser is used just to confirm the attach.
                If OpenDisk(aktFile) Then    ' open
                    ' DiskSelFile is preset to a non-empty value, so that only an empty value
                    ' after frmDisk closes counts as ESC.
                    DiskSelFile = "xx"
                    frmDisk.lblInfo.Text = "Return to attach or ESC to cancel"
                    frmDisk.DirOnly = True
                    frmDisk.ShowDialog()
                    ' ESC: an empty aktFile repeats the loop and reopens the file dialog.
                    If DiskSelFile = "" Then
                        aktFile = ""
                    Else
                        ' Return: the disk menu items are enabled and DiskOpen is set, the same
                        ' state that the detach code at the top of this loop undoes.
                        DetachDiskimageToolStripMenuItem.Enabled = True
                        DirectoryToolStripMenuItem.Enabled = True
                        LoadFromDiskToolStripMenuItem.Enabled = True
                        SaveToDiskToolStripMenuItem.Enabled = True
                        LoadPETSCIIFromDiskToolStripMenuItem.Enabled = True
                        SavePETSCIIToDiskToolStripMenuItem.Enabled = True
                        DiskSelFile = ""
                        DiskOpen = True
                    End If
                End If
            Else
                ' Any non-empty value would end the loop; "xxx" just marks that no existing file
                ' was picked.
                aktFile = "xxx"
            End If
        Loop While aktFile = ""

    End Sub
    ''' <summary>
    ''' Undoes the attach state, turning off DiskOpen and the six disk menu items in the same set
    ''' that attach enables.
    ''' </summary>
    Private Sub DetachDiskimageToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles DetachDiskimageToolStripMenuItem.Click

        If DiskOpen Then
            DiskOpen = False
            DetachDiskimageToolStripMenuItem.Enabled = False
            DirectoryToolStripMenuItem.Enabled = False
            LoadFromDiskToolStripMenuItem.Enabled = False
            SaveToDiskToolStripMenuItem.Enabled = False
            LoadPETSCIIFromDiskToolStripMenuItem.Enabled = False
            SavePETSCIIToDiskToolStripMenuItem.Enabled = False
        End If

    End Sub
    Private Sub DirectoryToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles DirectoryToolStripMenuItem.Click

        ' The disk manager starts in the process's current directory, not in WorkDir.
        frmDiskManager.AktDir = My.Computer.FileSystem.CurrentDirectory
        frmDiskManager.ShowDialog()

    End Sub

    Private Sub LoadFromDiskToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles LoadFromDiskToolStripMenuItem.Click

        ' With DirOnly False, frmDisk lets a file be chosen; it returns the chosen name in
        ' DiskSelFile, and an empty value means ESC.
        frmDisk.lblInfo.Text = "Return to use file, ESC to cancel"
        frmDisk.DirOnly = False
        frmDisk.ShowDialog()
        If DiskSelFile <> "" Then
            LoadAnyDiskFile(DiskSelFile, False, False)
            ' Marks the source as coming from the image, so RunPrg (F5) saves it back into the
            ' image instead of to a PRG file.
            LastLoadFromImage = True
        End If

    End Sub
    Private Sub LoadPETSCIIFromDiskToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles LoadPETSCIIFromDiskToolStripMenuItem.Click

        frmDisk.lblInfo.Text = "Return to use file, ESC to cancel"
        frmDisk.DirOnly = False
        frmDisk.ShowDialog()
        ' Chooses the file the same way as Load from disk, with the same LoadAnyDiskFile
        ' arguments.
        If DiskSelFile <> "" Then
            LoadAnyDiskFile(DiskSelFile, False, False)
            LastLoadFromImage = True
        End If

    End Sub
    Private Sub ChangeFontToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ChangeFontToolStripMenuItem.Click

        Dim aktFile As String
        Dim Temp As String

        Try
            ' The dialog opens in the folder of the character generator file that is in use.
            OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(modUtility.myConfig.Chargen)
            OpenFileDialog1.Filter = "Font files (*.*)|*.*"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        aktFile = OpenFileDialog1.FileName
        If File.Exists(aktFile) Then
            ' The old path is kept so it can be restored if the new file cannot be used.
            Temp = modUtility.myConfig.Chargen          ' keep a copy
            modUtility.myConfig.Chargen = aktFile

            ' Timer1 stays off while MakeFonts rebuilds the fonts and is turned back on once they
            ' are final.
            Timer1.Enabled = False
            modUtility.MakeFonts()
            ' An empty Chargen after MakeFonts is taken as a failed load; the previous file is
            ' restored and the fonts are built again from it.
            If modUtility.myConfig.Chargen = "" Then
                modUtility.myConfig.Chargen = Temp
                modUtility.MakeFonts()
            End If
            ' ShowAll makes the editor redraw every character with the new font.
            modUtility.EditInfo.ShowAll = True
            Timer1.Enabled = True
        End If

    End Sub
    Private Sub ChangeASCIITokenizerToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ChangeASCIITokenizerToolStripMenuItem.Click

        Dim aktFile As String

        Try
            OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(modUtility.myConfig.PetCat)
            OpenFileDialog1.Filter = "ASCII tokenizer files (*.txt)|*.txt"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        aktFile = OpenFileDialog1.FileName
        If File.Exists(aktFile) Then
            LoadPetCat(aktFile)     ' load the ASCII tokenizer file
            ' The menu caption shows PetCatName as it stands after LoadPetCat has read the file.
            ChangeASCIITokenizerToolStripMenuItem.Text = "Change ASCII tokenizer (" + PetCatName + ")"
        End If

    End Sub
    Private Sub LoadASCIIToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles LoadASCIIToolStripMenuItem.Click

        Dim aktFile As String

        Try
            OpenFileDialog1.InitialDirectory = WorkDir
            OpenFileDialog1.Filter = "CBM-ASCII files (*.txt)|*.txt|all files (*.*)|*.*"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        aktFile = OpenFileDialog1.FileName
        ' A name that is not empty is enough here. The pick is loaded with both LoadAnyFile flags
        ' True, while Load PRG and Load PETSCII pass False as the third argument.
        If aktFile <> "" Then

            WorkDir = Path.GetDirectoryName(aktFile)
            LoadAnyFile(aktFile, True, True)

            ' The text did not come from the image, so F5 will save to a file instead of into the
            ' image.
            LastLoadFromImage = False

        End If

    End Sub

    Private Sub SaveASCIIToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles SaveASCIIToolStripMenuItem1.Click

        Dim aktFile As String = ""

        Try
            SaveFileDialog1.InitialDirectory = WorkDir
            SaveFileDialog1.Filter = "ASCII files|*.txt|all files|*.*"
            SaveFileDialog1.FilterIndex = 1
            ' The suggested name is the current file's base name with .txt. For example, FName
            ' "GAME.PRG" gives "GAME.txt", and an empty FName gives just ".txt".
            SaveFileDialog1.FileName = Path.GetFileNameWithoutExtension(modUtility.FileInfo.FName) + ".txt"
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then aktFile = SaveFileDialog1.FileName
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            ' After an exception nothing is saved and WorkDir is left as it was.
            aktFile = ""
        End Try

        If aktFile <> "" Then

            WorkDir = Path.GetDirectoryName(aktFile)
            modUtility.SaveASCIIFile(aktFile)

        End If

        ' The view is redrawn even when the save was cancelled.
        EditInfo.ShowAll = True

        LastLoadFromImage = False

    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SaveToolStripMenuItem.Click

        ' SaveFileFromDialog returns "" on cancel or on an error, and it has already moved WorkDir
        ' to the picked folder.
        Dim aktFile As String = SaveFileFromDialog("PRG files|*.prg|all files|*.*", ".prg")

        If aktFile <> "" Then
            ' The crunch option comes from the checked state of the Crunch lines menu item.
            SavePrgFile(aktFile, CrunchLinesToolStripMenuItem1.Checked)
            LastLoadFromImage = False
        End If

        EditInfo.ShowAll = True

    End Sub

    ''' <summary>
    ''' Save PRG and Save PETSCII: the file picked in SaveFileDialog1 (offered: the current file's
    ''' base name with Extension), or "" when the dialog is cancelled. WorkDir follows the pick.
    ''' </summary>
    Private Function SaveFileFromDialog(ByVal Filter As String, ByVal Extension As String) As String

        ' Stays "" unless the dialog returns OK, so callers can test for a pick with <> "".
        Dim aktFile As String = ""

        Try
            SaveFileDialog1.InitialDirectory = WorkDir
            SaveFileDialog1.Filter = Filter
            SaveFileDialog1.FilterIndex = 1
            ' For example, FName "DEMO.PRG" with Extension ".prg" offers "DEMO.prg".
            SaveFileDialog1.FileName = Path.GetFileNameWithoutExtension(modUtility.FileInfo.FName) + Extension
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then aktFile = SaveFileDialog1.FileName
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            aktFile = ""
        End Try

        ' WorkDir changes only when a file was actually picked.
        If aktFile <> "" Then WorkDir = Path.GetDirectoryName(aktFile)
        Return aktFile

    End Function

    Private Sub ProofreaderF8ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ProofreaderF8ToolStripMenuItem.Click

        ' The dialog sets ProofEnabled and ProofFunction; the text width is then laid out again so
        ' the checksum column does not overlap the text.
        dlgProofReader.ShowDialog()
        ' Calls the resize handler directly so the text width is computed again without a real
        ' resize.
        frmMain_Resize(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' F5: saves as F9 does and starts the emulator that BasEdit.ini names for the start address
    ''' (EMU-n for StartAdrInfo n, else EMU) with the program. A source loaded from the attached
    ''' image is saved back into the image and handed over as image:NAME.
    ''' </summary>
    Private Sub RunPrg()

        ' Emu and EmuParams are arrays indexed by StartAdrInfo. Index 0 is the general EMU entry,
        ' and the other indexes are the EMU-n entries.
        Dim Emu As String = myConfig.Emu(myConfig.StartAdrInfo)
        Dim EmuParams As String = myConfig.EmuParams(myConfig.StartAdrInfo)
        Dim Target As String

        ' For example, with StartAdrInfo 2 and no EMU-2 entry, Emu(2) is "", so Emu(0) and its
        ' parameters are used instead.
        If Emu = "" Then
            Emu = myConfig.Emu(0)
            EmuParams = myConfig.EmuParams(0)
        End If
        If Emu = "" Then
            MsgBox("No emulator configured (EMU in BasEdit.ini)!", MsgBoxStyle.Information)
            Exit Sub
        End If

        ' All three conditions must hold to run from the image: the source was last loaded from or
        ' saved to the image, an image is attached, and the program has a name.
        If LastLoadFromImage And DiskOpen And FileInfo.FName <> "" Then
            ' Tokenizing comes first because FileInfo.OrgFile is what SaveFile writes into the
            ' image.
            If Not TokenizeProg() Then
                MsgBox("Error tokenizing program!", MsgBoxStyle.Critical)
                Exit Sub
            End If
            ' A failed save into the image stops the run without starting the emulator.
            If Not DiskImage.SaveFile(FileInfo.FName, FileInfo.OrgFile, clsDirEntry.FileTypeEnum.PRG) Then Exit Sub
            ' The emulator receives the image path, a colon and the file name converted by
            ' CBMtoVICE.
            Target = ImageFile + ":" + CBMtoVICE(FileInfo.FName)
        Else
            SavePrg()
            ' An empty FName after SavePrg means there is no file on disk to start, so the run
            ' stops.
            If FileInfo.FName = "" Then Exit Sub
            Target = FileInfo.FName
        End If

        Try
            ' Parameters, a space and the quoted target are joined and then trimmed. For example,
            ' EmuParams "-warp" with target game.prg gives -warp "game.prg", and empty parameters
            ' leave just "game.prg" with no leading space.
            Process.Start(Emu, (EmuParams + " """ + Target + """").Trim)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub

    Private Sub ChangeBasicDialectTokensToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ChangeBasicDialectTokensToolStripMenuItem.Click

        Dim aktfile As String

        Try
            OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(modUtility.myConfig.TokenFile)
            OpenFileDialog1.Filter = "Basic token files|*.txt"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        aktfile = OpenFileDialog1.FileName
        If File.Exists(aktfile) Then

            Timer1.Enabled = False
            ' The token table is cleared, loaded and sorted before EditReParse reads the source
            ' against it.
            modUtility.ClearTokens()
            modUtility.LoadToken(aktfile)
            modUtility.SortTokens()
            ' A failed reparse is only reported; the new token set stays active and the menu
            ' caption still changes.
            If Not modUtility.EditReParse() Then
                MsgBox("Problems while reparsing!", MsgBoxStyle.Information)
            End If
            ChangeBasicDialectTokensToolStripMenuItem.Text = "Change BASIC version (" + modUtility.BasTokenName + ")"
            Timer1.Enabled = True

            EditInfo.ShowAll = True      ' tokens could change in length -> new line

        End If

    End Sub

    Private Sub SaveToDiskToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SaveToDiskToolStripMenuItem.Click

        ' If tokenizing fails, frmDisk is not shown and nothing is written to the image.
        If TokenizeProg() Then
            frmDisk.lblInfo.Text = "Return to save file, ESC to cancel"
            frmDisk.DirOnly = False
            frmDisk.ShowDialog()
            If DiskSelFile <> "" Then
                ' The name picked or typed in frmDisk becomes the PRG's directory name in the
                ' image.
                DiskImage.SaveFile(DiskSelFile, modUtility.FileInfo.OrgFile, clsDirEntry.FileTypeEnum.PRG)
                LastLoadFromImage = True
            End If
        End If

    End Sub
    Private Sub CreateEmptyDiskimageToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles CreateEmptyDiskimageToolStripMenuItem.Click

        Dim aktFile As String = ""

        Try
            ' InitialDirectory is not set here, so the dialog keeps whatever folder it last used.
            SaveFileDialog1.Filter = "Dxx files|*.d*|all files|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.FileName = "Empty.d64"
            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then aktFile = SaveFileDialog1.FileName
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
            aktFile = ""
        End Try

        If aktFile <> "" Then

            ' Any existing file at the path is deleted before CreateEmptyDisk writes the new
            ' image.
            If File.Exists(aktFile) Then File.Delete(aktFile)
            modDisk.CreateEmptyDisk(aktFile)

            ' Same attach sequence as the attach menu but without the loop. ESC leaves the new
            ' image file on disk, and the menu state and DiskOpen stay unchanged.
            If modDisk.OpenDisk(aktFile) Then    ' open
                DiskSelFile = "xx"
                frmDisk.lblInfo.Text = "Return to attach or ESC to cancel"
                frmDisk.DirOnly = True
                frmDisk.ShowDialog()
                If DiskSelFile <> "" Then
                    DetachDiskimageToolStripMenuItem.Enabled = True
                    DirectoryToolStripMenuItem.Enabled = True
                    LoadFromDiskToolStripMenuItem.Enabled = True
                    SaveToDiskToolStripMenuItem.Enabled = True
                    LoadPETSCIIFromDiskToolStripMenuItem.Enabled = True
                    SavePETSCIIToDiskToolStripMenuItem.Enabled = True
                    DiskSelFile = ""
                    DiskOpen = True
                End If
            End If

        End If

        EditInfo.ShowAll = True

    End Sub

    Private Sub SavePETSCIIToDiskToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SavePETSCIIToDiskToolStripMenuItem.Click

        LastLoadFromImage = True

        MsgBox("Not implemented yet...", MsgBoxStyle.Information)

    End Sub

    ''' <summary>
    ''' Hands any existing file to EditInsertBinary; the dialog starts in the folder it last used.
    ''' </summary>
    Private Sub ImportBinaryAsDATAToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ImportBinaryAsDATAToolStripMenuItem.Click

        Dim aktFile As String

        Try
            OpenFileDialog1.Filter = "Binary files|*.*"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        aktFile = OpenFileDialog1.FileName
        If File.Exists(aktFile) Then
            EditInsertBinary(aktFile)
        End If

    End Sub

    Private Sub NewProjectToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NewProjectToolStripMenuItem.Click

        ' Project is replaced before dlgProject opens, so an empty ProjectName afterwards means
        ' the dialog was cancelled.
        Project = New ProjectType
        dlgProject.ShowDialog()

        If Project.ProjectName <> "" Then

            ' The source is cleared and the editor is put in label mode before the project file is
            ' loaded.
            ClearSource(True)
            SetLabelMode()
            BackJump.Clear()

            SaveProjectToolStripMenuItem.Enabled = True
            CloseToolStripMenuItem.Enabled = True
            EditToolStripMenuItem1.Enabled = True
            ProjectToolStripMenuItem.Text = "Project (" + Project.ProjectName + ")"
            ' While a project is open, New and Open are disabled, so only Close leads back to the
            ' no-project state below.
            NewProjectToolStripMenuItem.Enabled = False
            OpenProjectToolStripMenuItem.Enabled = False

            ' LoadProject is given the ProjectFile that dlgProject set.
            LoadProject(Project.ProjectFile)

        Else

            SaveProjectToolStripMenuItem.Enabled = False
            CloseToolStripMenuItem.Enabled = False
            EditToolStripMenuItem1.Enabled = False
            ProjectToolStripMenuItem.Text = "Project"
            NewProjectToolStripMenuItem.Enabled = True
            OpenProjectToolStripMenuItem.Enabled = True

        End If

    End Sub

    Private Sub OpenProjectToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenProjectToolStripMenuItem.Click

        Dim aktFile As String

        Try
            OpenFileDialog1.InitialDirectory = WorkDir
            OpenFileDialog1.Filter = "Project files (*.cbe)|*.cbe|all files (*.*)|*.*"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        aktFile = OpenFileDialog1.FileName
        If File.Exists(aktFile) Then

            WorkDir = Path.GetDirectoryName(aktFile)
            ' Jump history is cleared because its stored lines belong to the previous source.
            BackJump.Clear()

            LoadProject(aktFile)

            SaveProjectToolStripMenuItem.Enabled = True
            CloseToolStripMenuItem.Enabled = True
            EditToolStripMenuItem1.Enabled = True
            ' The caption is built after LoadProject has run, so it uses the project name as it
            ' stands then.
            ProjectToolStripMenuItem.Text = "Project (" + Project.ProjectName + ")"
            NewProjectToolStripMenuItem.Enabled = False
            OpenProjectToolStripMenuItem.Enabled = False

        End If

    End Sub

    Private Sub SaveProjectToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveProjectToolStripMenuItem.Click

        ' Without a project name there is nothing to save, and WorkDir stays unchanged.
        If Project.ProjectName <> "" Then
            WorkDir = Path.GetDirectoryName(Project.ProjectFile)
            modUtility.SaveProject(Project.ProjectFile)
        End If

    End Sub

    Private Sub CloseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CloseToolStripMenuItem.Click

        ' Closing replaces Project with an empty one and clears the source, returning to the same
        ' menu state as a cancelled New project.
        Project = New ProjectType
        SaveProjectToolStripMenuItem.Enabled = False
        CloseToolStripMenuItem.Enabled = False
        EditToolStripMenuItem1.Enabled = False
        ProjectToolStripMenuItem.Text = "Project"
        NewProjectToolStripMenuItem.Enabled = True
        OpenProjectToolStripMenuItem.Enabled = True
        modUtility.ClearSource(True)
        EditInfo.ShowAll = True

    End Sub

    Private Sub EditToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles EditToolStripMenuItem1.Click

        dlgProject.ShowDialog()
        ' dlgProject may change the name, so the caption is built again even if the dialog was
        ' cancelled.
        ProjectToolStripMenuItem.Text = "Project (" + Project.ProjectName + ")"

    End Sub

    Private Sub CutToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CutToolStripMenuItem.Click

        ' True cuts the block; Copy below passes False.
        modUtility.EditCutOrCopyBlock(True)

    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyToolStripMenuItem.Click

        modUtility.EditCutOrCopyBlock(False)

    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PasteToolStripMenuItem.Click

        modUtility.EditInsertBlock()

    End Sub

    Private Sub LoadToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles LoadToolStripMenuItem.Click

        ' False loads the pick as a program; Load PETSCII passes True.
        LoadFileFromDialog("PRG files (*.prg)|*.prg|all files (*.*)|*.*", False)

    End Sub

    Private Sub LoadPETSCIIToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles LoadPETSCIIToolStripMenuItem.Click

        LoadFileFromDialog("PETSCII files (*.txt)|*.txt|all files (*.*)|*.*", True)

    End Sub

    ''' <summary>
    ''' Load PRG and Load PETSCII: the file picked in OpenFileDialog1 is loaded as a program or, with
    ''' isTxt, as PETSCII text.
    ''' </summary>
    Private Sub LoadFileFromDialog(ByVal Filter As String, ByVal isTxt As Boolean)

        Dim aktFile As String

        Try
            OpenFileDialog1.InitialDirectory = WorkDir
            OpenFileDialog1.Filter = Filter
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        aktFile = OpenFileDialog1.FileName
        ' Only an existing file is loaded; its folder becomes WorkDir.
        If File.Exists(aktFile) Then

            WorkDir = Path.GetDirectoryName(aktFile)
            ' The third argument is False, unlike Load ASCII, which passes True.
            LoadAnyFile(aktFile, isTxt, False)

            LastLoadFromImage = False

        End If

    End Sub

    Private Sub SavePETSCIIToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SavePETSCIIToolStripMenuItem.Click

        Dim aktFile As String = SaveFileFromDialog("PETSCII files|*.txt|all files|*.*", ".txt")

        If aktFile <> "" Then
            ' A file was picked; SaveFileFromDialog has already moved WorkDir to its folder.
            modUtility.SaveTxtFile(aktFile)
            LastLoadFromImage = False
        End If

        EditInfo.ShowAll = True

    End Sub

    Private Sub NewSourceToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles NewSourceToolStripMenuItem.Click

        ' A new source starts in line-number mode with an empty jump history.
        modUtility.ClearSource(True)
        BackJump.Clear()
        SetNumberMode()
        EditInfo.ShowAll = True

    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click

        Me.Close()

    End Sub

    Private Sub SearchF3ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SearchF3ToolStripMenuItem.Click

        EditSearchStart()

    End Sub

    Private Sub SearchAgainshiftF3ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SearchAgainshiftF3ToolStripMenuItem.Click

        ' Passes an empty text with True, whereas F3 goes through EditSearchStart.
        EditSearch("", True)

    End Sub

    Private Sub ReplaceF4ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ReplaceF4ToolStripMenuItem.Click

        EditReplaceStart()

    End Sub

    Private Sub SetLoadAddressToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles SetLoadAddressToolStripMenuItem1.Click

        ' The dialog sets myConfig.StartAdr, StartAdrInfo and FileInfo.StartPos itself.
        dlgStartAddress.ShowDialog()

    End Sub

    Private Sub SyntaxCheckshiftF5ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SyntaxCheckshiftF5ToolStripMenuItem.Click

        EditSyntaxCheck()

    End Sub

    Private Sub SaveRunF5ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SaveRunF5ToolStripMenuItem.Click

        RunPrg()

    End Sub

    Private Sub AutoNumberingToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles AutoNumberingToolStripMenuItem1.Click

        ' The dialog switches auto numbering on (OK) or off (Cancel) and sets the check mark.
        dlgAuto.ShowDialog()

    End Sub

    Private Sub SortToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles SortToolStripMenuItem1.Click

        EditSort()

    End Sub

    Private Sub RenumberToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles RenumberToolStripMenuItem1.Click

        ' The dialog checks its four fields before it returns OK.
        If dlgRenumber.ShowDialog() = DialogResult.OK Then
            ' The four fields are passed in the order from, to, start, step. For example, from 100
            ' to 500, start 1000, step 10.
            Renumber(CInt(dlgRenumber.txtFrom.Text), CInt(dlgRenumber.txtTo.Text), CInt(dlgRenumber.txtStart.Text), CInt(dlgRenumber.txtStep.Text), True)
            EditInfo.ShowAll = True
        End If

    End Sub

    Private Sub CompactSourceToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles CompactSourceToolStripMenuItem1.Click

        ' Through labels and back, with crunched lines. A failed generation puts the backup back.
        EditBackupSource()
        ' Converts the source to labels and then back to line numbers with crunching on, whatever
        ' the Crunch menu item shows.
        GenerateLabels()
        GenerateBasicSource(True)
        ' Rows stored in BackJump belong to the layout from before the regeneration, so they are
        ' dropped.
        BackJump.Clear()
        SetNumberMode()
        EditInfo.ShowAll = True

    End Sub

    Private Sub CrossReferenceListToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles CrossReferenceListToolStripMenuItem.Click

        DoXRef()

    End Sub

    Private Sub ConvertLineToLabelsToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles ConvertLineToLabelsToolStripMenuItem1.Click

        If EditInfo.IsLabel Then
            ' A failed generation puts the backup back and stays in label mode.
            EditBackupSource()
            ' Number mode is set only if the numbered source was generated; crunching follows the
            ' menu item.
            If GenerateBasicSource(CrunchLinesToolStripMenuItem1.Checked) Then SetNumberMode()
        Else
            GenerateLabels()
            SetLabelMode()
        End If
        ' In both directions the line layout changes, so the jump history is dropped.
        BackJump.Clear()
        EditInfo.ShowAll = True

    End Sub

    Private Sub InsertTextFromClipboardToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles InsertTextFromClipboardToolStripMenuItem.Click, InsertTextFromClipboardToolStripMenuItem1.Click

        ' The Convert to upper case menu item decides the second argument; both clipboard menu
        ' items share this handler.
        EditInsertClipBoard(True, ConvertToUpperCaseToolStripMenuItem1.Checked)

    End Sub

    Private Sub CopyBlockToClipboardToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles CopyBlockToClipboardToolStripMenuItem.Click, CopyBlockToClipboardToolStripMenuItem1.Click

        ' The block is first copied inside the editor, then EditBlockToClipboard puts it on the
        ' clipboard.
        modUtility.EditCutOrCopyBlock(False)
        EditBlockToClipboard()

    End Sub

    Private Sub HelpF1ToolStripMenuItem1_Click(sender As Object, e As System.EventArgs) Handles HelpF1ToolStripMenuItem1.Click

        ShowHelp()

    End Sub

    Private Sub ShowFontF2ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ShowFontF2ToolStripMenuItem.Click

        My.Forms.frmCharSet.Show()

    End Sub

    Private Sub SwitchFontsizeNUMLOCKToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles SwitchFontsizeNUMLOCKToolStripMenuItem.Click

        EditChangeFontsize()

    End Sub

    ''' <summary>
    ''' Keeps the character cell under the mouse, for the context menu's jump items.
    ''' </summary>
    Private Sub frmMain_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        ' Turns pixels into character cells. With FontSize 16, X 50 gives column 3. With MinY 20
        ' and Y 100, (100-20)/16 = 5 gives row 5.
        ContextX = Math.Truncate(e.Location.X / EditInfo.FontSize)
        ' Above MinY the difference is negative, so ContextY can become negative, for example -1
        ' for Y = MinY - 20 at FontSize 16.
        ContextY = Math.Truncate((e.Location.Y - MinY) / EditInfo.FontSize)

    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

        If EditInfo.IsLabel Then
            ' In label mode, Jump to is offered only when a label name is found at the cell.
            JumpToToolStripMenuItem.Enabled = GetJumpLabel(ContextX, ContextY) <> ""
        Else
            JumpToToolStripMenuItem.Enabled = ContextY >= 0 And ContextY + EditInfo.OffY <= MaxEditLine AndAlso GetJumpLineNo(ContextX, ContextY) >= 0
        End If
        BackToLastPositionToolStripMenuItem.Enabled = BackJump.Count > 0

    End Sub

    Private Sub JumpToToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles JumpToToolStripMenuItem.Click

        If EditInfo.IsLabel Then
            ' Uses the cell stored at the last mouse move, not the position where the menu was
            ' opened.
            JumpToLabel(ContextX, ContextY)
        Else
            JumpToLine(ContextX, ContextY)
        End If

    End Sub

    Private Sub BackToLastPositionToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles BackToLastPositionToolStripMenuItem.Click

        ' BackJump is a Collection, counted from 1: the last row pushed is the last item.
        If BackJump.Count > 0 Then
            ' The stored value minus OffY gives a row relative to the current scroll position. For
            ' example, stored 120 with OffY 100 gives Y 20.
            EditInfo.Y = CInt(BackJump(BackJump.Count)) - EditInfo.OffY
            BackJump.Remove(BackJump.Count)
            ' The cursor goes to column 0 of that line, and EditNormalize runs after the direct X
            ' and Y changes.
            EditInfo.X = 0
            EditNormalize()
            EditInfo.ShowAll = True
        End If

    End Sub

#End Region

End Class

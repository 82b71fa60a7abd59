' Sets up the main editor form and loads a file given on the command line or dropped onto the
' window. frmMain_Load reads settings, builds fonts, clears the source, sizes the edit area and
' starts the timer. It then treats the first argument as a D64 image path, optionally followed by
' a colon and a file name, or as a plain file for LoadAnyFile. DragDrop splits each dropped file
' the same way. Both loaders finish by clearing BackJump and calling SetLabelMode or SetNumberMode
' according to EditInfo.IsLabel as it stands after the load.
Imports System.IO
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' StartDir keeps the program folder, while WorkDir starts as the current directory and is
        ' replaced below when a file or image is opened.
        StartDir = My.Application.Info.DirectoryPath
        WorkDir = My.Computer.FileSystem.CurrentDirectory
        LoadIni()
        'Tokeninfo lesen
        LastLoadFromImage = False
        ChangeASCIITokenizerToolStripMenuItem.Text = "Change ASCII tokenizer (" + PetCatName + ")"
        ChangeBasicDialectTokensToolStripMenuItem.Text = "Change BASIC version (" + BasTokenName + ")"
        'Fonts erzeugen
        MakeFonts()
        InitAscii()
        ClearSource(True)
        FileInfo.StartPos = 0
        ' The edit area height leaves out the status strip, and MinY below keeps drawing beneath
        ' the menu strip.
        EditInfo.WinX = Me.ClientSize.Width
        EditInfo.WinY = Me.ClientSize.Height - StatusStrip1.Height
        MinY = MainMenuStrip.Height
        EditInfo.FontSize = 16
        EditInsChar = -1
        Cnt = 0
        BackJump = New Collection
        InitScan()
        ToolStripStatusLabel1.Text = "0 ms"
        ToolStripStatusLabel2.Text = ""
        ToolStripStatusLabel3.Text = "line# mode"
        inTimer = False
        ' The timer is enabled only after the editor state above is initialized, using the
        ' configured resolution.
        Timer1.Interval = myConfig.TimerResolution
        Timer1.Enabled = True
        Me.Text = "Commodore Basic Editor V" + Application.ProductVersion.Substring(0, Application.ProductVersion.Length - 2)
        AutoEnabled = False
        ProofEnabled = False
        AutoIntelli = False
        Me.AllowDrop = True
        If My.Application.CommandLineArgs.Count > 0 Then
            'Wurde ein Dateiname angegeben??
            Dim LoadOK As Boolean = True
            Dim FileExists As Boolean = True
            ' Only the first command-line argument is used, and surrounding spaces are trimmed.
            Dim cmd As String = My.Application.CommandLineArgs.First.Trim
            Dim D64Name As String
            Dim FilePetcat As Boolean
            Dim FileISTxt As Boolean
            ' The search for ":" starts at index 3 so that a drive colon such as "C:\" is skipped.
            ' "C:\d\game.d64:PROG" splits into the image path "C:\d\game.d64" and the file name
            ' "PROG". A shorter argument has no such colon.
            If cmd.Length > 3 AndAlso cmd.IndexOf(":", 3) > 0 Then
                D64Name = cmd.Substring(0, cmd.IndexOf(":", 3)).Trim
                cmd = cmd.Substring(cmd.IndexOf(":", 3) + 1).Trim
            Else
                ' A bare .D64 path with no colon opens the image with an empty file name, which
                ' leads to the disk manager dialog instead of a load.
                If System.IO.Path.GetExtension(cmd).ToUpper = ".D64" Then
                    D64Name = cmd
                    cmd = ""
                Else
                    D64Name = ""
                End If
            End If
            If D64Name <> "" Then
                'NAme einer Diskfile?
                If System.IO.File.Exists(D64Name) Then
                    ' WorkDir follows the image's folder even if OpenDisk then fails.
                    WorkDir = System.IO.Path.GetDirectoryName(D64Name)
                    If modDisk.OpenDisk(D64Name) Then
                        ' The disk menu entries are enabled only after OpenDisk succeeds.
                        DetachDiskimageToolStripMenuItem.Enabled = True
                        DirectoryToolStripMenuItem.Enabled = True
                        LoadFromDiskToolStripMenuItem.Enabled = True
                        SaveToDiskToolStripMenuItem.Enabled = True
                        LoadPETSCIIFromDiskToolStripMenuItem.Enabled = True
                        SavePETSCIIToDiskToolStripMenuItem.Enabled = True
                        DiskSelFile = VICEtoCBM(cmd)
                        ' PRG makes LoadAnyDiskFile read the entry as a program file.
                        DiskSelType = clsDirEntry.FileTypeEnum.PRG
                        ' With a file name, that entry is loaded and LastLoadFromImage is set.
                        ' With none, the disk manager is shown modally.
                        If cmd <> "" Then
                            LoadAnyDiskFile(DiskSelFile, False, False)
                            LastLoadFromImage = True
                        Else
                            'zeige Directory
                            My.Forms.frmDiskManager.AktDir = My.Computer.FileSystem.CurrentDirectory
                            My.Forms.frmDiskManager.ShowDialog()
                        End If
                    Else
                        LoadOK = False
                    End If
                Else
                    LoadOK = False
                End If
                ' A missing image and one that OpenDisk rejects give the same message.
                If Not LoadOK Then
                    MsgBox(D64Name + " not found or invalid!")
                ElseIf Not FileExists Then
                    MsgBox(cmd + " not found or invalid!")
                End If
            Else
                'Dateiname steht in cmd
                If System.IO.Path.GetExtension(cmd).ToUpper = ".TXT" Then
                    FileISTxt = True
                    If MsgBox("Open " + System.IO.Path.GetFileName(cmd) + " as ASCII?" + vbNewLine + "(Selecting NO means opening as PETSCII)", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                        FilePetcat = True
                    Else
                        FilePetcat = False
                    End If
                Else
                    FilePetcat = False
                    FileISTxt = False
                End If
                ' For a bare file name with no folder, GetDirectoryName returns an empty string,
                ' so WorkDir becomes empty.
                WorkDir = System.IO.Path.GetDirectoryName(cmd)
                LoadAnyFile(cmd, FileISTxt, FilePetcat)
            End If
        End If
    End Sub


    Private Sub frmMain_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Only file-list drops are accepted, shown with the copy cursor.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub frmMain_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim FilePetcat As Boolean
            Dim FileISTxt As Boolean
            Dim fileNames As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
            Dim cmd As String
            ' Dropped files are handled one after another. Each D64 image is opened and the disk
            ' manager is shown for it, and an image that is missing or fails to open is skipped
            ' without a message.
            For Each cmd In fileNames
                If System.IO.Path.GetExtension(cmd).ToUpper = ".D64" Then
                    'NAme einer Diskfile?
                    If System.IO.File.Exists(cmd) Then
                        WorkDir = System.IO.Path.GetDirectoryName(cmd)
                        If modDisk.OpenDisk(cmd) Then
                            DetachDiskimageToolStripMenuItem.Enabled = True
                            DirectoryToolStripMenuItem.Enabled = True
                            LoadFromDiskToolStripMenuItem.Enabled = True
                            SaveToDiskToolStripMenuItem.Enabled = True
                            LoadPETSCIIFromDiskToolStripMenuItem.Enabled = True
                            SavePETSCIIToDiskToolStripMenuItem.Enabled = True
                            'zeige Directory
                            My.Forms.frmDiskManager.AktDir = My.Computer.FileSystem.CurrentDirectory
                            My.Forms.frmDiskManager.ShowDialog()
                        End If
                    End If
                Else
                    If System.IO.Path.GetExtension(cmd).ToUpper = ".TXT" Then
                        FileISTxt = True
                        If MsgBox("Open " + System.IO.Path.GetFileName(cmd) + " as ASCII?" + vbNewLine + "(Selecting NO means opening as PETSCII)", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                            FilePetcat = True
                        Else
                            FilePetcat = False
                        End If
                    Else
                        FilePetcat = False
                        FileISTxt = False
                    End If
                    WorkDir = System.IO.Path.GetDirectoryName(cmd)
                    LoadAnyFile(cmd, FileISTxt, FilePetcat)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' SetNumberMode and SetLabelMode flip the same menu items to opposite states. The convert
    ''' caption always names the conversion back to the other mode, and EditInfo.IsLabel records the
    ''' mode.
    ''' </summary>
    Public Sub SetNumberMode()
        ConvertLineToLabelsToolStripMenuItem1.Text = "Convert line# to labels..."
        CrunchLinesToolStripMenuItem1.Enabled = False
        ToolStripStatusLabel3.Text = "line# mode"
        RenumberToolStripMenuItem1.Enabled = True
        CompactSourceToolStripMenuItem1.Enabled = True
        CrossReferenceListToolStripMenuItem.Enabled = True
        SortToolStripMenuItem1.Enabled = True
        SyntaxCheckshiftF5ToolStripMenuItem.Enabled = True
        AutoNumberingToolStripMenuItem1.Enabled = True
        EditInfo.IsLabel = False
    End Sub

    Public Sub SetLabelMode()
        ConvertLineToLabelsToolStripMenuItem1.Text = "Convert labels to line#..."
        CrunchLinesToolStripMenuItem1.Enabled = True
        ToolStripStatusLabel3.Text = "label mode"
        RenumberToolStripMenuItem1.Enabled = False
        CompactSourceToolStripMenuItem1.Enabled = False
        CrossReferenceListToolStripMenuItem.Enabled = False
        SortToolStripMenuItem1.Enabled = False
        SyntaxCheckshiftF5ToolStripMenuItem.Enabled = False
        AutoNumberingToolStripMenuItem1.Enabled = False
        EditInfo.IsLabel = True
    End Sub


    ''' <summary>
    ''' When no disk is open, nothing is loaded, but the mode menus and BackJump are still reset
    ''' below.
    ''' </summary>
    Private Sub LoadAnyDiskFile(ByVal FName As String, Optional ByVal isTxt As Boolean = False, Optional ByVal lPetCat As Boolean = False)
        If DiskOpen Then
            ' Type 0 returns before the mode menus are reset. PRG loads a program, and any
            ' other type loads text.
            If DiskSelType = 0 Then Exit Sub
            If DiskSelType = clsDirEntry.FileTypeEnum.PRG Then
                LoadDiskPrgFile(FName)
            Else
                LoadDiskTxtFile(FName)
            End If
        End If
        ' BackJump is cleared in both modes, so jump history from the previous source never
        ' carries over to the newly loaded one.
        If EditInfo.IsLabel Then
            BackJump.Clear()
            SetLabelMode()
        Else
            BackJump.Clear()
            SetNumberMode()
        End If
        ' ShowAll is set after every call, whether or not anything was loaded.
        EditInfo.ShowAll = True
    End Sub


    Private Sub LoadAnyFile(ByVal FName As String, Optional ByVal isTxt As Boolean = False, Optional ByVal lPetCat As Boolean = False)
        ' A missing file is skipped without a message, but the mode reset below still runs.
        If File.Exists(FName) Then
            ' isTxt forces text loading whatever the extension, and lPetCat then picks ASCII or
            ' PETSCII inside LoadTxtFile.
            If System.IO.Path.GetExtension(FName).ToUpper = ".TXT" Or isTxt Then
                LoadTxtFile(FName, lPetCat)
            Else
                LoadPrgFile(FName)
            End If
        End If
        If EditInfo.IsLabel Then
            BackJump.Clear()
            SetLabelMode()
        Else
            BackJump.Clear()
            SetNumberMode()
        End If
        EditInfo.ShowAll = True
    End Sub


    ''' <summary>
    ''' Returns False only when an "=" appears at or after Start and before the next colon, or
    ''' before the end of the line if there is no colon. For "A=1:B" from 0, the colon is at 3 and
    ''' the "=" at 1, so the result is False. For "LOOP: PRINT", no "=" is found and the result is
    ''' True. For "GO:A=1", the colon at 2 comes before the "=" at 4, so the result is True.
    ''' </summary>
    Private Function Check4Label(ByVal Zeile As String, ByVal Start As Integer) As Boolean
        Dim DPP As Integer
        Dim Equal As Integer
        DPP = Zeile.IndexOf(":", Start)
        If DPP = -1 Then DPP = Zeile.Length
        Equal = Zeile.IndexOf("=", Start)
        If Equal >= 0 And Equal < DPP Then
            Check4Label = False
        Else
            Check4Label = True
        End If
    End Function

End Class

Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InsertTextFromClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyBlockToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.JumpToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackToLastPositionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewSourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadPETSCIIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SavePETSCIIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadASCIIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveASCIIToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImportBinaryAsDATAToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DiskimageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AttachDiskimageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateEmptyDiskimageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetachDiskimageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.DirectoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadFromDiskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToDiskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.LoadPETSCIIFromDiskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SavePETSCIIToDiskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveProjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchF3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SearchAgainshiftF3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReplaceF4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetLoadAddressToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SyntaxCheckshiftF5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveRunF5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripSeparator()
        Me.AutoNumberingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenumberToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompactSourceToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CrossReferenceListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripSeparator()
        Me.ConvertLineToLabelsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CrunchLinesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConvertToUpperCaseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertTextFromClipboardToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyBlockToClipboardToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectConverterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpF1ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowFontF2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SwitchFontsizeNUMLOCKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChangeFontToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChangeBasicDialectTokensToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChangeASCIITokenizerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ProofreaderF8ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertTextFromClipboardToolStripMenuItem, Me.CopyBlockToClipboardToolStripMenuItem, Me.ToolStripMenuItem11, Me.JumpToToolStripMenuItem, Me.BackToLastPositionToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(208, 98)
        '
        'InsertTextFromClipboardToolStripMenuItem
        '
        Me.InsertTextFromClipboardToolStripMenuItem.Name = "InsertTextFromClipboardToolStripMenuItem"
        Me.InsertTextFromClipboardToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.InsertTextFromClipboardToolStripMenuItem.Text = "Insert text from clipboard"
        '
        'CopyBlockToClipboardToolStripMenuItem
        '
        Me.CopyBlockToClipboardToolStripMenuItem.Name = "CopyBlockToClipboardToolStripMenuItem"
        Me.CopyBlockToClipboardToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.CopyBlockToClipboardToolStripMenuItem.Text = "Copy block to clipboard"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(204, 6)
        '
        'JumpToToolStripMenuItem
        '
        Me.JumpToToolStripMenuItem.Name = "JumpToToolStripMenuItem"
        Me.JumpToToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.JumpToToolStripMenuItem.Text = "Jump to ..."
        '
        'BackToLastPositionToolStripMenuItem
        '
        Me.BackToLastPositionToolStripMenuItem.Enabled = False
        Me.BackToLastPositionToolStripMenuItem.Name = "BackToLastPositionToolStripMenuItem"
        Me.BackToLastPositionToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.BackToLastPositionToolStripMenuItem.Text = "Jump back"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2, Me.ToolStripStatusLabel3})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 614)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(914, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(121, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(657, 17)
        Me.ToolStripStatusLabel2.Spring = True
        Me.ToolStripStatusLabel2.Text = "ToolStripStatusLabel2"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(121, 17)
        Me.ToolStripStatusLabel3.Text = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        Me.OpenFileDialog1.Filter = "PRG Dateien|*.prg|Alle Dateien|*.*"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.Filter = "PRG Dateien|*.prg|Alle Dateien|*.*"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.DiskimageToolStripMenuItem, Me.ProjectToolStripMenuItem, Me.ClipboardToolStripMenuItem, Me.OptionsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(914, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewSourceToolStripMenuItem, Me.ToolStripMenuItem12, Me.LoadToolStripMenuItem, Me.SaveToolStripMenuItem, Me.ToolStripMenuItem13, Me.LoadPETSCIIToolStripMenuItem, Me.SavePETSCIIToolStripMenuItem, Me.ToolStripMenuItem14, Me.LoadASCIIToolStripMenuItem, Me.SaveASCIIToolStripMenuItem1, Me.ToolStripMenuItem15, Me.ImportBinaryAsDATAToolStripMenuItem, Me.ToolStripMenuItem5, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewSourceToolStripMenuItem
        '
        Me.NewSourceToolStripMenuItem.Name = "NewSourceToolStripMenuItem"
        Me.NewSourceToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.NewSourceToolStripMenuItem.Text = "New source..."
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(191, 6)
        '
        'LoadToolStripMenuItem
        '
        Me.LoadToolStripMenuItem.Name = "LoadToolStripMenuItem"
        Me.LoadToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.LoadToolStripMenuItem.Text = "Load PRG"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.SaveToolStripMenuItem.Text = "Save PRG (F9)"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripMenuItem13.Size = New System.Drawing.Size(191, 6)
        '
        'LoadPETSCIIToolStripMenuItem
        '
        Me.LoadPETSCIIToolStripMenuItem.Name = "LoadPETSCIIToolStripMenuItem"
        Me.LoadPETSCIIToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.LoadPETSCIIToolStripMenuItem.Text = "&Load PETSCII"
        '
        'SavePETSCIIToolStripMenuItem
        '
        Me.SavePETSCIIToolStripMenuItem.Name = "SavePETSCIIToolStripMenuItem"
        Me.SavePETSCIIToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.SavePETSCIIToolStripMenuItem.Text = "&Save PETSCII"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem14.Size = New System.Drawing.Size(191, 6)
        '
        'LoadASCIIToolStripMenuItem
        '
        Me.LoadASCIIToolStripMenuItem.Name = "LoadASCIIToolStripMenuItem"
        Me.LoadASCIIToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.LoadASCIIToolStripMenuItem.Text = "Load ASCII"
        '
        'SaveASCIIToolStripMenuItem1
        '
        Me.SaveASCIIToolStripMenuItem1.Name = "SaveASCIIToolStripMenuItem1"
        Me.SaveASCIIToolStripMenuItem1.Size = New System.Drawing.Size(194, 22)
        Me.SaveASCIIToolStripMenuItem1.Text = "Save ASCII"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem15.Size = New System.Drawing.Size(191, 6)
        '
        'ImportBinaryAsDATAToolStripMenuItem
        '
        Me.ImportBinaryAsDATAToolStripMenuItem.Name = "ImportBinaryAsDATAToolStripMenuItem"
        Me.ImportBinaryAsDATAToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.ImportBinaryAsDATAToolStripMenuItem.Text = "Import binary as DATA"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(191, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'DiskimageToolStripMenuItem
        '
        Me.DiskimageToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AttachDiskimageToolStripMenuItem, Me.CreateEmptyDiskimageToolStripMenuItem, Me.DetachDiskimageToolStripMenuItem, Me.ToolStripMenuItem2, Me.DirectoryToolStripMenuItem, Me.ToolStripMenuItem6, Me.LoadFromDiskToolStripMenuItem, Me.SaveToDiskToolStripMenuItem, Me.ToolStripMenuItem3, Me.LoadPETSCIIFromDiskToolStripMenuItem, Me.SavePETSCIIToDiskToolStripMenuItem})
        Me.DiskimageToolStripMenuItem.Name = "DiskimageToolStripMenuItem"
        Me.DiskimageToolStripMenuItem.Size = New System.Drawing.Size(74, 20)
        Me.DiskimageToolStripMenuItem.Text = "Diskimage"
        '
        'AttachDiskimageToolStripMenuItem
        '
        Me.AttachDiskimageToolStripMenuItem.Name = "AttachDiskimageToolStripMenuItem"
        Me.AttachDiskimageToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.AttachDiskimageToolStripMenuItem.Text = "Attach diskimage"
        '
        'CreateEmptyDiskimageToolStripMenuItem
        '
        Me.CreateEmptyDiskimageToolStripMenuItem.Name = "CreateEmptyDiskimageToolStripMenuItem"
        Me.CreateEmptyDiskimageToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.CreateEmptyDiskimageToolStripMenuItem.Text = "Create empty diskimage"
        '
        'DetachDiskimageToolStripMenuItem
        '
        Me.DetachDiskimageToolStripMenuItem.Enabled = False
        Me.DetachDiskimageToolStripMenuItem.Name = "DetachDiskimageToolStripMenuItem"
        Me.DetachDiskimageToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.DetachDiskimageToolStripMenuItem.Text = "Detach diskimage"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(199, 6)
        '
        'DirectoryToolStripMenuItem
        '
        Me.DirectoryToolStripMenuItem.Enabled = False
        Me.DirectoryToolStripMenuItem.Name = "DirectoryToolStripMenuItem"
        Me.DirectoryToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.DirectoryToolStripMenuItem.Text = "Disk manager"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(199, 6)
        '
        'LoadFromDiskToolStripMenuItem
        '
        Me.LoadFromDiskToolStripMenuItem.Enabled = False
        Me.LoadFromDiskToolStripMenuItem.Name = "LoadFromDiskToolStripMenuItem"
        Me.LoadFromDiskToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.LoadFromDiskToolStripMenuItem.Text = "Load PRG from disk"
        '
        'SaveToDiskToolStripMenuItem
        '
        Me.SaveToDiskToolStripMenuItem.Enabled = False
        Me.SaveToDiskToolStripMenuItem.Name = "SaveToDiskToolStripMenuItem"
        Me.SaveToDiskToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.SaveToDiskToolStripMenuItem.Text = "Save PRG to disk"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(199, 6)
        '
        'LoadPETSCIIFromDiskToolStripMenuItem
        '
        Me.LoadPETSCIIFromDiskToolStripMenuItem.Enabled = False
        Me.LoadPETSCIIFromDiskToolStripMenuItem.Name = "LoadPETSCIIFromDiskToolStripMenuItem"
        Me.LoadPETSCIIFromDiskToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.LoadPETSCIIFromDiskToolStripMenuItem.Text = "Load PETSCII from disk"
        '
        'SavePETSCIIToDiskToolStripMenuItem
        '
        Me.SavePETSCIIToDiskToolStripMenuItem.Enabled = False
        Me.SavePETSCIIToDiskToolStripMenuItem.Name = "SavePETSCIIToDiskToolStripMenuItem"
        Me.SavePETSCIIToDiskToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.SavePETSCIIToDiskToolStripMenuItem.Text = "Save PETSCII to disk"
        '
        'ProjectToolStripMenuItem
        '
        Me.ProjectToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewProjectToolStripMenuItem, Me.OpenProjectToolStripMenuItem, Me.EditToolStripMenuItem1, Me.CloseToolStripMenuItem, Me.ToolStripMenuItem7, Me.SaveProjectToolStripMenuItem})
        Me.ProjectToolStripMenuItem.Name = "ProjectToolStripMenuItem"
        Me.ProjectToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.ProjectToolStripMenuItem.Text = "Project"
        '
        'NewProjectToolStripMenuItem
        '
        Me.NewProjectToolStripMenuItem.Name = "NewProjectToolStripMenuItem"
        Me.NewProjectToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.NewProjectToolStripMenuItem.Text = "New"
        '
        'OpenProjectToolStripMenuItem
        '
        Me.OpenProjectToolStripMenuItem.Name = "OpenProjectToolStripMenuItem"
        Me.OpenProjectToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.OpenProjectToolStripMenuItem.Text = "Open"
        '
        'EditToolStripMenuItem1
        '
        Me.EditToolStripMenuItem1.Enabled = False
        Me.EditToolStripMenuItem1.Name = "EditToolStripMenuItem1"
        Me.EditToolStripMenuItem1.Size = New System.Drawing.Size(113, 22)
        Me.EditToolStripMenuItem1.Text = "Edit"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Enabled = False
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(110, 6)
        '
        'SaveProjectToolStripMenuItem
        '
        Me.SaveProjectToolStripMenuItem.Enabled = False
        Me.SaveProjectToolStripMenuItem.Name = "SaveProjectToolStripMenuItem"
        Me.SaveProjectToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.SaveProjectToolStripMenuItem.Text = "Save all"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ToolStripMenuItem8, Me.SearchF3ToolStripMenuItem, Me.SearchAgainshiftF3ToolStripMenuItem, Me.ReplaceF4ToolStripMenuItem, Me.ToolStripMenuItem17, Me.SetLoadAddressToolStripMenuItem1, Me.SyntaxCheckshiftF5ToolStripMenuItem, Me.SaveRunF5ToolStripMenuItem, Me.ToolStripMenuItem18, Me.AutoNumberingToolStripMenuItem1, Me.SortToolStripMenuItem1, Me.RenumberToolStripMenuItem1, Me.CompactSourceToolStripMenuItem1, Me.CrossReferenceListToolStripMenuItem, Me.ToolStripMenuItem20, Me.ConvertLineToLabelsToolStripMenuItem1, Me.CrunchLinesToolStripMenuItem1})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        '
        'SearchF3ToolStripMenuItem
        '
        Me.SearchF3ToolStripMenuItem.Name = "SearchF3ToolStripMenuItem"
        Me.SearchF3ToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.SearchF3ToolStripMenuItem.Text = "Search (F3)"
        '
        'SearchAgainshiftF3ToolStripMenuItem
        '
        Me.SearchAgainshiftF3ToolStripMenuItem.Name = "SearchAgainshiftF3ToolStripMenuItem"
        Me.SearchAgainshiftF3ToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.SearchAgainshiftF3ToolStripMenuItem.Text = "Search again (shift F3)"
        '
        'ReplaceF4ToolStripMenuItem
        '
        Me.ReplaceF4ToolStripMenuItem.Name = "ReplaceF4ToolStripMenuItem"
        Me.ReplaceF4ToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ReplaceF4ToolStripMenuItem.Text = "Replace (F4)"
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        Me.ToolStripMenuItem17.Size = New System.Drawing.Size(205, 6)
        '
        'SetLoadAddressToolStripMenuItem1
        '
        Me.SetLoadAddressToolStripMenuItem1.Name = "SetLoadAddressToolStripMenuItem1"
        Me.SetLoadAddressToolStripMenuItem1.Size = New System.Drawing.Size(208, 22)
        Me.SetLoadAddressToolStripMenuItem1.Text = "Set load address"
        '
        'SyntaxCheckshiftF5ToolStripMenuItem
        '
        Me.SyntaxCheckshiftF5ToolStripMenuItem.Name = "SyntaxCheckshiftF5ToolStripMenuItem"
        Me.SyntaxCheckshiftF5ToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.SyntaxCheckshiftF5ToolStripMenuItem.Text = "Syntax check (shift F5)"
        '
        'SaveRunF5ToolStripMenuItem
        '
        Me.SaveRunF5ToolStripMenuItem.Name = "SaveRunF5ToolStripMenuItem"
        Me.SaveRunF5ToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.SaveRunF5ToolStripMenuItem.Text = "Save && Run (F5)"
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        Me.ToolStripMenuItem18.Size = New System.Drawing.Size(205, 6)
        '
        'AutoNumberingToolStripMenuItem1
        '
        Me.AutoNumberingToolStripMenuItem1.Name = "AutoNumberingToolStripMenuItem1"
        Me.AutoNumberingToolStripMenuItem1.Size = New System.Drawing.Size(208, 22)
        Me.AutoNumberingToolStripMenuItem1.Text = "Auto numbering"
        '
        'SortToolStripMenuItem1
        '
        Me.SortToolStripMenuItem1.Name = "SortToolStripMenuItem1"
        Me.SortToolStripMenuItem1.Size = New System.Drawing.Size(208, 22)
        Me.SortToolStripMenuItem1.Text = "Sort"
        '
        'RenumberToolStripMenuItem1
        '
        Me.RenumberToolStripMenuItem1.Name = "RenumberToolStripMenuItem1"
        Me.RenumberToolStripMenuItem1.Size = New System.Drawing.Size(208, 22)
        Me.RenumberToolStripMenuItem1.Text = "Renumber"
        '
        'CompactSourceToolStripMenuItem1
        '
        Me.CompactSourceToolStripMenuItem1.Name = "CompactSourceToolStripMenuItem1"
        Me.CompactSourceToolStripMenuItem1.Size = New System.Drawing.Size(208, 22)
        Me.CompactSourceToolStripMenuItem1.Text = "Compact source"
        '
        'CrossReferenceListToolStripMenuItem
        '
        Me.CrossReferenceListToolStripMenuItem.Name = "CrossReferenceListToolStripMenuItem"
        Me.CrossReferenceListToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.CrossReferenceListToolStripMenuItem.Text = "Cross reference list"
        '
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        Me.ToolStripMenuItem20.Size = New System.Drawing.Size(205, 6)
        '
        'ConvertLineToLabelsToolStripMenuItem1
        '
        Me.ConvertLineToLabelsToolStripMenuItem1.Name = "ConvertLineToLabelsToolStripMenuItem1"
        Me.ConvertLineToLabelsToolStripMenuItem1.Size = New System.Drawing.Size(208, 22)
        Me.ConvertLineToLabelsToolStripMenuItem1.Text = "Convert line# to labels"
        '
        'CrunchLinesToolStripMenuItem1
        '
        Me.CrunchLinesToolStripMenuItem1.Checked = True
        Me.CrunchLinesToolStripMenuItem1.CheckOnClick = True
        Me.CrunchLinesToolStripMenuItem1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CrunchLinesToolStripMenuItem1.Name = "CrunchLinesToolStripMenuItem1"
        Me.CrunchLinesToolStripMenuItem1.Size = New System.Drawing.Size(208, 22)
        Me.CrunchLinesToolStripMenuItem1.Text = "Crunch lines"
        '
        'ClipboardToolStripMenuItem
        '
        Me.ClipboardToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConvertToUpperCaseToolStripMenuItem1, Me.InsertTextFromClipboardToolStripMenuItem1, Me.CopyBlockToClipboardToolStripMenuItem1, Me.ToolStripMenuItem19, Me.SelectConverterToolStripMenuItem})
        Me.ClipboardToolStripMenuItem.Name = "ClipboardToolStripMenuItem"
        Me.ClipboardToolStripMenuItem.Size = New System.Drawing.Size(71, 20)
        Me.ClipboardToolStripMenuItem.Text = "Clipboard"
        '
        'ConvertToUpperCaseToolStripMenuItem1
        '
        Me.ConvertToUpperCaseToolStripMenuItem1.CheckOnClick = True
        Me.ConvertToUpperCaseToolStripMenuItem1.Name = "ConvertToUpperCaseToolStripMenuItem1"
        Me.ConvertToUpperCaseToolStripMenuItem1.Size = New System.Drawing.Size(207, 22)
        Me.ConvertToUpperCaseToolStripMenuItem1.Text = "Convert to upper case"
        '
        'InsertTextFromClipboardToolStripMenuItem1
        '
        Me.InsertTextFromClipboardToolStripMenuItem1.Name = "InsertTextFromClipboardToolStripMenuItem1"
        Me.InsertTextFromClipboardToolStripMenuItem1.Size = New System.Drawing.Size(207, 22)
        Me.InsertTextFromClipboardToolStripMenuItem1.Text = "Insert text from clipboard"
        '
        'CopyBlockToClipboardToolStripMenuItem1
        '
        Me.CopyBlockToClipboardToolStripMenuItem1.Name = "CopyBlockToClipboardToolStripMenuItem1"
        Me.CopyBlockToClipboardToolStripMenuItem1.Size = New System.Drawing.Size(207, 22)
        Me.CopyBlockToClipboardToolStripMenuItem1.Text = "Copy block to clipboard"
        '
        'ToolStripMenuItem19
        '
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        Me.ToolStripMenuItem19.Size = New System.Drawing.Size(204, 6)
        '
        'SelectConverterToolStripMenuItem
        '
        Me.SelectConverterToolStripMenuItem.Name = "SelectConverterToolStripMenuItem"
        Me.SelectConverterToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.SelectConverterToolStripMenuItem.Text = "Select converter"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpF1ToolStripMenuItem1, Me.ToolStripMenuItem21, Me.ShowFontF2ToolStripMenuItem, Me.SwitchFontsizeNUMLOCKToolStripMenuItem, Me.ChangeFontToolStripMenuItem, Me.ToolStripMenuItem1, Me.ChangeBasicDialectTokensToolStripMenuItem, Me.ChangeASCIITokenizerToolStripMenuItem, Me.ToolStripMenuItem4, Me.ProofreaderF8ToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(61, 20)
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'HelpF1ToolStripMenuItem1
        '
        Me.HelpF1ToolStripMenuItem1.Name = "HelpF1ToolStripMenuItem1"
        Me.HelpF1ToolStripMenuItem1.Size = New System.Drawing.Size(229, 22)
        Me.HelpF1ToolStripMenuItem1.Text = "Help (F1)"
        '
        'ToolStripMenuItem21
        '
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        Me.ToolStripMenuItem21.Size = New System.Drawing.Size(226, 6)
        '
        'ShowFontF2ToolStripMenuItem
        '
        Me.ShowFontF2ToolStripMenuItem.Name = "ShowFontF2ToolStripMenuItem"
        Me.ShowFontF2ToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.ShowFontF2ToolStripMenuItem.Text = "Show font (F2)"
        '
        'SwitchFontsizeNUMLOCKToolStripMenuItem
        '
        Me.SwitchFontsizeNUMLOCKToolStripMenuItem.Name = "SwitchFontsizeNUMLOCKToolStripMenuItem"
        Me.SwitchFontsizeNUMLOCKToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.SwitchFontsizeNUMLOCKToolStripMenuItem.Text = "Switch fontsize (NUMLOCK)"
        '
        'ChangeFontToolStripMenuItem
        '
        Me.ChangeFontToolStripMenuItem.Name = "ChangeFontToolStripMenuItem"
        Me.ChangeFontToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.ChangeFontToolStripMenuItem.Text = "Change font"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(226, 6)
        '
        'ChangeBasicDialectTokensToolStripMenuItem
        '
        Me.ChangeBasicDialectTokensToolStripMenuItem.Name = "ChangeBasicDialectTokensToolStripMenuItem"
        Me.ChangeBasicDialectTokensToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.ChangeBasicDialectTokensToolStripMenuItem.Text = "Change Basic dialect / tokens"
        '
        'ChangeASCIITokenizerToolStripMenuItem
        '
        Me.ChangeASCIITokenizerToolStripMenuItem.Name = "ChangeASCIITokenizerToolStripMenuItem"
        Me.ChangeASCIITokenizerToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.ChangeASCIITokenizerToolStripMenuItem.Text = "Change ASCII tokenizer"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(226, 6)
        '
        'ProofreaderF8ToolStripMenuItem
        '
        Me.ProofreaderF8ToolStripMenuItem.Name = "ProofreaderF8ToolStripMenuItem"
        Me.ProofreaderF8ToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.ProofreaderF8ToolStripMenuItem.Text = "Proofreader (F8)"
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.CutToolStripMenuItem.Text = "Cu&t Block"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.CopyToolStripMenuItem.Text = "&Copy Block"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste Block"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(205, 6)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(914, 636)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Commodore Basic Editor"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

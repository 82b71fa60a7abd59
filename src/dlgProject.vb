' Edits the global Project's settings in a dialog. On load, the fields are filled from Project, or
' with defaults when Project.ProjectName is empty; that empty name also sets IsNew. Browse buttons
' fill the file fields through save/open dialogs, and the two token buttons also load the chosen
' token or tokenizer file straight away. OK copies every trimmed field back into Project and saves
' it, and IsNew decides how the project path is resolved. CurDir holds the working directory from
' load time so the token buttons can restore it.
Imports System.IO.Path

Public Class dlgProject

    ''' <summary>
    ''' Captured in the Load handler and written back to Environment.CurrentDirectory after a token
    ''' or tokenizer file is loaded successfully.
    ''' </summary>
    Dim CurDir As String

    ''' <summary>
    ''' True when the dialog opened with an empty ProjectName; it drives both the name-following in
    ''' txtProject_TextChanged and the save path chosen on OK.
    ''' </summary>
    Dim IsNew As Boolean
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Project.ProjectName = txtProject.Text.Trim
        Project.ProjectFile = txtProjectfile.Text.Trim
        Project.prgName = txtPrgFile.Text.Trim
        Project.txtName = txtTXTFile.Text.Trim
        Project.TokenFile = txtBasicTokens.Text.Trim
        Project.TokenizerFile = txtAsciiTokens.Text.Trim
        Project.DoShorten = chkShorten.Checked
        Project.UseExtended = chkExtended.Checked
        If IsNew Then
            ' A new project's file name is taken as relative to WorkDir, unless it is a full path.
            ' After saving, it is loaded again from the same path.
            SaveProject(NormalizeSeparator(Combine(WorkDir, Project.ProjectFile)))
            LoadProject(NormalizeSeparator(Combine(WorkDir, Project.ProjectFile)))
        Else
            ' An existing project's ProjectFile is used as stored, without combining with WorkDir,
            ' and is not reloaded after saving.
            SaveProject(NormalizeSeparator(Project.ProjectFile))
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim help As String

        Try
            SaveFileDialog1.InitialDirectory = WorkDir
            SaveFileDialog1.Filter = "PRG files|*.prg|all files|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.FileName = txtPrgFile.Text
            SaveFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        help = SaveFileDialog1.FileName
        ' A path inside WorkDir is stored relative to it, compared case-insensitively with WorkDir
        ' and its separator, which is dropped. For example, WorkDir "C:\Work" and
        ' "C:\work\a.prg" give "a.prg". Paths elsewhere stay absolute.
        If help.ToUpper.StartsWith(NormalizeSeparator(WorkDir & "\").ToUpper) Then
            help = help.Substring(WorkDir.Length + 1)
        End If
        txtPrgFile.Text = help
    End Sub

    ''' <summary>
    ''' Same as the PRG browse button, for the TXT field, with the same rule that a path inside
    ''' WorkDir is stored relative to it.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Dim help As String

        Try
            SaveFileDialog1.InitialDirectory = WorkDir
            SaveFileDialog1.Filter = "TXT files|*.txt|all files|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.FileName = txtTXTFile.Text
            SaveFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        help = SaveFileDialog1.FileName
        If help.ToUpper.StartsWith(NormalizeSeparator(WorkDir & "\").ToUpper) Then
            help = help.Substring(WorkDir.Length + 1)
        End If
        txtTXTFile.Text = help
    End Sub

    ''' <summary>
    ''' Only the bare file name of the pick is kept and looked up first in StartDir's Basic-Tokens
    ''' folder, then in WorkDir. So a same-named file in Basic-Tokens wins over the one actually
    ''' chosen, and a file from any other folder is rejected.
    ''' </summary>
    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Dim BasicDir As String = NormalizeSeparator(StartDir & "\Basic-Tokens")
        Dim help As String

        Try
            OpenFileDialog1.InitialDirectory = BasicDir
            OpenFileDialog1.Filter = "Basic token files|*.txt"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        help = OpenFileDialog1.FileName
        help = GetFileName(help)

        ' The main form's timer stays off while the token table is replaced; it is turned back on
        ' both on the rejection exit and after the reparse.
        With frmMain.Timer1
            .Enabled = False
        End With

        If System.IO.File.Exists(NormalizeSeparator(BasicDir & "\" & help)) Then
            ' The order is clear, load, SortTokens, then EditReParse, so the reparse runs only
            ' against the newly loaded and sorted set.
            ClearTokens()
            LoadToken(NormalizeSeparator(BasicDir & "\" & help))
        ElseIf System.IO.File.Exists(NormalizeSeparator(WorkDir & "\" & help)) Then
            ClearTokens()
            LoadToken(NormalizeSeparator(WorkDir & "\" & help))
        Else
            MsgBox("File must reside either in " & BasicDir & " or in " & WorkDir & "!", MsgBoxStyle.Information)
            frmMain.Timer1.Enabled = True
            Exit Sub
        End If
        SortTokens()
        ' A failed reparse only shows a message; the new tokens stay loaded and the field and menu
        ' caption are still updated.
        If EditReParse() = False Then
            MsgBox("Problems while reparsing!", MsgBoxStyle.Information)

        End If
        frmMain.ChangeBasicDialectTokensToolStripMenuItem.Text = "Change BASIC version (" & BasTokenName & ")"
        frmMain.Timer1.Enabled = True
        EditInfo.ShowAll = True

        ' Only the file name is stored, so the project does not record which of the two folders
        ' the file came from.
        txtBasicTokens.Text = help
        Environment.CurrentDirectory = CurDir
    End Sub

    ''' <summary>
    ''' Same lookup order as the BASIC token button, using the ASCII-Tokenizer folder, but with no
    ''' timer handling, token clearing or reparse; only LoadPetCat and the menu caption.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        Dim AsciiDir As String = NormalizeSeparator(StartDir & "\ASCII-Tokenizer")
        Dim help As String

        Try
            OpenFileDialog1.InitialDirectory = AsciiDir
            OpenFileDialog1.Filter = "ASCII tokenizer files|*.txt"
            OpenFileDialog1.FilterIndex = 1
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        help = OpenFileDialog1.FileName
        help = GetFileName(help)

        If System.IO.File.Exists(NormalizeSeparator(AsciiDir & "\" & help)) Then
            LoadPetCat(NormalizeSeparator(AsciiDir & "\" & help))
        ElseIf System.IO.File.Exists(NormalizeSeparator(WorkDir & "\" & help)) Then
            LoadPetCat(NormalizeSeparator(WorkDir & "\" & help))
        Else
            MsgBox("File must reside either in " & AsciiDir & " or in " & WorkDir & "!", MsgBoxStyle.Information)
            Exit Sub
        End If

        frmMain.ChangeASCIITokenizerToolStripMenuItem.Text = "Change ASCII tokenizer (" & PetCatName & ")"
        txtAsciiTokens.Text = help
        Environment.CurrentDirectory = CurDir
    End Sub

    ''' <summary>
    ''' CurDir is taken before anything else, so it reflects the directory in effect when the dialog
    ''' opened.
    ''' </summary>
    Private Sub dlgProject_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        CurDir = Environment.CurrentDirectory
        If Project.ProjectName = "" Then
            IsNew = True
            ' Because IsNew is already True, this assignment fires txtProject_TextChanged and sets
            ' the file fields to "New Project.cbe" and so on; the lines below then reset them to
            ' the New.* defaults.
            txtProject.Text = "New Project"
            txtProjectfile.Text = "New.cbe"
            ' Only the file names are taken from myConfig's configured paths, matching what the
            ' token buttons store.
            txtAsciiTokens.Text = GetFileName(myConfig.PetCat)
            txtBasicTokens.Text = GetFileName(myConfig.TokenFile)
            txtPrgFile.Text = "New.prg"
            txtTXTFile.Text = "New.txt"
            chkShorten.Checked = False
            chkExtended.Checked = False
        Else
            IsNew = False
            txtProject.Text = Project.ProjectName
            txtProjectfile.Text = Project.ProjectFile
            txtAsciiTokens.Text = Project.TokenizerFile
            txtBasicTokens.Text = Project.TokenFile
            txtPrgFile.Text = Project.prgName
            txtTXTFile.Text = Project.txtName
            chkShorten.Checked = Project.DoShorten
            chkExtended.Checked = Project.UseExtended
        End If

    End Sub

    ''' <summary>
    ''' Unlike the PRG and TXT buttons, the preset file name here is WorkDir combined with the
    ''' field, so a relative project file opens at its full location.
    ''' </summary>
    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        Dim help As String

        Try
            SaveFileDialog1.InitialDirectory = WorkDir
            SaveFileDialog1.Filter = "Project files|*.cbe|all files|*.*"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.FileName = NormalizeSeparator(WorkDir & "\" & txtProjectfile.Text)
            SaveFileDialog1.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Information)
        End Try

        help = SaveFileDialog1.FileName
        If help.ToUpper.StartsWith(NormalizeSeparator(WorkDir & "\").ToUpper) Then
            help = help.Substring(WorkDir.Length + 1)
        End If
        txtProjectfile.Text = help
    End Sub

    ''' <summary>
    ''' Only for a new project, the three file names follow the trimmed project name. For example,
    ''' typing "Demo" gives Demo.cbe, Demo.prg and Demo.txt, overwriting anything picked with the
    ''' browse buttons.
    ''' </summary>
    Private Sub txtProject_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtProject.TextChanged
        If IsNew Then
            Dim HelpString As String
            HelpString = txtProject.Text.Trim()
            txtProjectfile.Text = HelpString & ".cbe"
            txtPrgFile.Text = HelpString & ".prg"
            txtTXTFile.Text = HelpString & ".txt"
        End If
    End Sub
End Class

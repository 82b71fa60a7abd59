''' <summary>
''' Drives the main form's menu handlers through the Editor module and checks what they leave in the
''' listing or in the modUtility state. Each test loads a listing, calls a handler by name through
''' Click with a Nothing sender and empty event args, and answers any dialog it opens through a
''' Dialog delegate that fills in fields and presses OK or Cancel. Results are read after Run
''' returns, mostly through Editor.Text, which yields the trimmed, non-empty lines up to
''' MaxEditLine. Because the form and modUtility settings are shared by all tests, a test that
''' changes a setting such as Indent, the start address or auto numbering puts it back inside the
''' same Run.
''' </summary>
Public Class MenuTests

    Private Shared Sub Click(ByVal Handler As String)
        Editor.CallMain(Handler, Nothing, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub RenumberRenumbersLinesAndTheirJumpTargets()
        Editor.Run(Sub()
                       Editor.Listing("10 GOTO 30", "20 GOSUB 10", "30 END")
                       Editor.Dialog = Sub(f) CType(f, dlgRenumber).OK_Button.PerformClick()
                       Click("RenumberToolStripMenuItem1_Click")
                   End Sub)
        ' Accepting the renumber dialog's defaults gives 100, 110 and 120, and the jumps follow
        ' their lines: GOTO 30 becomes GOTO 120, and GOSUB 10 becomes GOSUB 100.
        Assert.Equal({"100 GOTO 120", "110 GOSUB 100", "120 END"}, Editor.Text())
    End Sub

    <Fact>
    Public Sub SortOrdersTheLinesByNumber()
        Editor.Run(Sub()
                       Editor.Listing("20 PRINT 2", "10 PRINT 1")
                       Click("SortToolStripMenuItem1_Click")
                   End Sub)
        Assert.Equal({"10 PRINT 1", "20 PRINT 2"}, Editor.Text())
    End Sub

    <Fact>
    Public Sub ConvertToLabelsAndBackKeepsTheJumps()
        Dim Labels() As String = Nothing
        Editor.Run(Sub()
                       Editor.Listing("10 GOTO 30", "20 END", "30 GOSUB 20")
                       Click("ConvertLineToLabelsToolStripMenuItem1_Click")
                       Labels = Editor.Text()
                       Assert.True(modUtility.EditInfo.IsLabel)
                       ' The same menu item converts back to numbers when the listing is already
                       ' in label mode.
                       Click("ConvertLineToLabelsToolStripMenuItem1_Click")
                   End Sub)
        Assert.Contains("LBL30:", Labels.Select(Function(l) l.Trim))
        Assert.False(modUtility.EditInfo.IsLabel)
        Dim Lines = Editor.Text()
        ' The number after GOTO in the first line must begin the line holding the GOSUB, so the
        ' jump still reaches that line after the round trip, whatever numbers were given.
        Dim Target As String = Lines(0).Substring(Lines(0).IndexOf("GOTO") + 4).Trim
        Assert.StartsWith(Target & " ", Lines.Last(Function(l) l.Contains("GOSUB")))
    End Sub

    <Fact>
    Public Sub ConvertToLabelsWithoutIndentKeepsAJumpAtTheLineStart()
        Editor.Run(Sub()
                       Dim Indent As Integer = modUtility.myConfig.Indent
                       ' Indent is set to 0 for the conversion and restored inside the Run. The
                       ' label and the jump must come out as two lines with no message shown.
                       modUtility.myConfig.Indent = 0
                       Editor.Listing("10 GOTO 10")
                       Click("ConvertLineToLabelsToolStripMenuItem1_Click")
                       modUtility.myConfig.Indent = Indent
                   End Sub)
        Assert.Empty(Editor.Messages)
        Assert.Equal({"LBL10:", "GOTO LBL10"}, Editor.Text())
    End Sub

    <Fact>
    Public Sub ImportBinaryAsDataTakesAHexAddressAbove8000()
        Dim Bin As String = Path.Combine(Path.GetTempPath(), "basedit-data.bin")
        File.WriteAllBytes(Bin, {1, 2, 3})
        Editor.Run(Sub()
                       Click("NewSourceToolStripMenuItem_Click")
                       Editor.Dialog = Sub(f)
                                           If TypeOf f Is dlgGetAddress Then
                                               ' The handler tells the address dialog from the file
                                               ' dialog by type. $C000 is 49152, so the three bytes
                                               ' of the file give the loop from 49152 to 49154.
                                               CType(f, dlgGetAddress).txtAddress2.Text = "$C000"
                                               CType(f, dlgGetAddress).OK_Button.PerformClick()
                                           Else
                                               Editor.Main.OpenFileDialog1.FileName = Bin
                                               f.DialogResult = DialogResult.OK
                                           End If
                                       End Sub
                       Click("ImportBinaryAsDATAToolStripMenuItem_Click")
                   End Sub)
        Assert.Equal("10 FORI=49152TO49154:READA:POKEI,A:NEXT", Editor.Text()(0))
    End Sub

    <Fact>
    Public Sub CompactSourceCrunchesTheLinesAndStaysInNumberMode()
        Editor.Run(Sub()
                       Editor.Listing("10 A=1", "20 B=2", "30 GOTO 10")
                       ' Compact Source must merge the three lines into one and leave the listing
                       ' in number mode.
                       Click("CompactSourceToolStripMenuItem1_Click")
                   End Sub)
        Assert.False(modUtility.EditInfo.IsLabel)
        Assert.Single(Editor.Text())
    End Sub

    <Fact>
    Public Sub CrossReferenceListsJumpsAndVariables()
        Editor.Run(Sub()
                       Editor.Listing("10 X=1:DIM BK(5):BK(1)=2", "20 BK=3:GOTO 10:PRINT X", "30 PRINT Y")
                       Click("CrossReferenceListToolStripMenuItem_Click")
                       Dim XRef As frmXRef = BasEdit.My.MyProject.Forms.frmXRef
                       ' Listed turns each top node of a tree into "name: child child" for
                       ' comparison.
                       Dim Listed = Function(Tree As TreeView) Tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text & ": " & String.Join(" ", n.Nodes.Cast(Of TreeNode).Select(Function(c) c.Text))).ToArray()
                       Assert.True(XRef.Visible)
                       Assert.Contains("10", XRef.tvJumps.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                       Assert.Equal({"BK: 20=", "X: 10= 20", "Y: 30"}, Listed(XRef.tvVars1))
                       Assert.Equal({"BK(): 10 10="}, Listed(XRef.tvVars4))
                       XRef.Close()
                   End Sub)
    End Sub

    <Fact>
    Public Sub NewSourceEmptiesTheListing()
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1")
                       Click("NewSourceToolStripMenuItem_Click")
                   End Sub)
        Assert.Empty(Editor.Text())
        ' New Source must also clear the file name, not only the listing.
        Assert.Equal("", modUtility.FileInfo.FName)
    End Sub

    <Fact>
    Public Sub PetsciiSavedIsLoadedBackUnchanged()
        Dim Name As String = Path.Combine(Path.GetTempPath(), "basedit-petscii.txt")
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT """ & Chr(&H93) & "HI""", "20 GOTO 10")
                       ' The listing, with a control character inside the quotes, is saved as
                       ' text, then cleared and loaded back, and both lines must come back
                       ' unchanged.
                       modUtility.SaveTxtFile(Name)
                       Click("NewSourceToolStripMenuItem_Click")
                       Editor.CallMain("LoadAnyFile", Name, True, False)
                   End Sub)
        Assert.Equal({"10 PRINT """ & Chr(&H93) & "HI""", "20 GOTO 10"}, Editor.Text())
    End Sub

    <Fact>
    Public Sub ClipboardCopyAndInsertUsePetCatNames()
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT """ & Chr(&H93) & """")
                       Click("CopyBlockToClipboardToolStripMenuItem_Click")
                       ' Copying writes PetCat-style text, lowercase with the control character as
                       ' a braced name, and inserting from the clipboard must turn it back into
                       ' the same line.
                       Assert.Equal("10 print ""{clr}""", Clipboard.GetText().Trim)
                       Click("NewSourceToolStripMenuItem_Click")
                       Click("InsertTextFromClipboardToolStripMenuItem_Click")
                   End Sub)
        Assert.Equal({"10 PRINT """ & Chr(&H93) & """"}, Editor.Text())
    End Sub

    <Fact>
    Public Sub ContextMenuOffersJumpOnlyOverATarget()
        Dim Menu As New System.ComponentModel.CancelEventArgs
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1", "20 GOTO 10")
                       Dim Size As Integer = modUtility.EditInfo.FontSize
                       ' Both mouse moves are on row 1, "20 GOTO 10". Column 4 is inside GOTO,
                       ' where Jump To must be disabled, and column 8 is on the target 10, where
                       ' it must be enabled and move the cursor to row 0.
                       Editor.Raise(Editor.Main, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 4 * Size + 1, Editor.Field("MinY") + Size + 1, 0))
                       Editor.CallMain("ContextMenuStrip1_Opening", Nothing, Menu)
                       Assert.False(Editor.Main.JumpToToolStripMenuItem.Enabled)
                       Editor.Raise(Editor.Main, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 8 * Size + 1, Editor.Field("MinY") + Size + 1, 0))
                       Editor.CallMain("ContextMenuStrip1_Opening", Nothing, Menu)
                       Assert.True(Editor.Main.JumpToToolStripMenuItem.Enabled)
                       Click("JumpToToolStripMenuItem_Click")
                       Assert.Equal(0, Editor.Row())
                       Editor.CallMain("ContextMenuStrip1_Opening", Nothing, Menu)
                       ' Once the jump has been made, the context menu must offer Back To Last
                       ' Position.
                       Assert.True(Editor.Main.BackToLastPositionToolStripMenuItem.Enabled)
                   End Sub)
    End Sub

    <Fact>
    Public Sub LoadAddressIsWrittenIntoThePrg()
        Dim Name As String = Path.Combine(Path.GetTempPath(), "basedit-address.prg")
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1")
                       Editor.Dialog = Sub(f)
                                           ' The first radio button's address must become the
                                           ' first two bytes of the saved program. The start
                                           ' address settings are then set back inside the Run for
                                           ' the tests that follow.
                                           CType(f, dlgStartAddress).RadioButton1.Checked = True
                                           CType(f, dlgStartAddress).OK_Button.PerformClick()
                                       End Sub
                       Click("SetLoadAddressToolStripMenuItem1_Click")
                       modUtility.FileInfo.FName = Name
                       Editor.Press(Keys.F9)
                       modUtility.myConfig.StartAdr = &H801
                       modUtility.myConfig.StartAdrInfo = 2
                   End Sub)
        Assert.Equal(New Byte() {1, 4}, File.ReadAllBytes(Name).Take(2))
    End Sub

    <Fact>
    Public Sub AutoNumberingNumbersTheNextLine()
        Editor.Run(Sub()
                       Click("NewSourceToolStripMenuItem_Click")
                       Editor.Dialog = Sub(f) CType(f, dlgAuto).OK_Button.PerformClick()
                       Click("AutoNumberingToolStripMenuItem1_Click")
                       ' With auto numbering on at its defaults, typing P and pressing Enter must
                       ' start the next line numbered 20. Cancel in the second dialog must leave
                       ' auto numbering off.
                       Editor.Press(Keys.P)
                       Editor.Press(Keys.Enter)
                       Editor.Dialog = Sub(f) CType(f, dlgAuto).Cancel_Button.PerformClick()
                       Click("AutoNumberingToolStripMenuItem1_Click")
                   End Sub)
        Assert.Equal({"10 P", "20"}, Editor.Text())
    End Sub

End Class

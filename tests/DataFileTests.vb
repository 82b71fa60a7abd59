''' <summary>
''' Drives the editor through the Editor helper, or calls modUtility directly, to check four things:
''' the syntax checker, loading a token file, converting control codes to and from their brace
''' names, and the drawn character glyphs. Most steps run inside Editor.Run. The token and
''' control-code tests load a temporary file, then load the configured file again before they end,
''' so the usual dialect and codes are back in place.
''' </summary>
Public Class DataFileTests

    Private Shared ReadOnly GoodProgram() As String = {
        "10 FOR I=1 TO 10 STEP 2",
        "20 PRINT ""I="";I;:NEXT I",
        "30 IF I>5 THEN 50",
        "40 IF A$="""" THEN PRINT ""X"":GOTO 60",
        "50 ON I GOSUB 70,80",
        "60 DIM A(10),B$(5):A(1)=LEN(""AB"")+ASC(""A""):B$(1)=LEFT$(""ABC"",2)+CHR$(65)",
        "70 INPUT ""NAME"";N$:GET K$:POKE 53280,0:SYS 64738",
        "80 DATA 1,2,""X"":READ X:RESTORE:RETURN",
        "90 DEF FN F(X)=X*2:PRINT FN F(3),TAB(5)SPC(2)MID$(""ABC"",2,1)",
        "100 OPEN 1,8,15,""I"":PRINT#1,""X"":CLOSE 1:END",
        "110 POKE 1,""A""=A$"}

    <Fact>
    Public Sub SyntaxCheckPassesBasicV2AndFlagsErrors()
        Editor.Run(Sub()
                       Editor.Listing(GoodProgram)
                       ' Shift+F5 starts the syntax check. Its verdict is read back from
                       ' Editor.Messages.
                       Editor.Press(Keys.F5 Or Keys.Shift)
                   End Sub)
        Assert.Equal({"Syntax check ok!"}, Editor.Messages)
        ' Each line breaks one rule: FOR without TO, LEFT$ with one argument, POKE with one
        ' argument, NEXT with a number, and an unclosed parenthesis. Single() also demands exactly
        ' one message per line.
        For Each Bad In {"10 FOR I=1", "10 PRINT LEFT$(1)", "10 POKE 1", "10 NEXT 1", "10 A=(1+2"}
            Editor.Run(Sub()
                           Editor.Listing(Bad)
                           Editor.Press(Keys.F5 Or Keys.Shift)
                       End Sub)
            Assert.StartsWith("Syntax error in line" & vbNewLine & Bad, Editor.Messages.Single())
        Next
        ' A repeated part that finally fails, with no commas between the repetitions, ends the check.
        Dim Check = GetType(modUtility).GetMethod("scCheckSyntax", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' scCheckSyntax runs by reflection on a worker task. The five-second wait turns a check
        ' that never returns into a failed assertion rather than a hung run.
        Dim Done = Threading.Tasks.Task.Run(Function() Check.Invoke(Nothing, {"(1)", 0, "(<num>...)"}))
        Assert.True(Done.Wait(5000))
    End Sub

    <Fact>
    Public Sub ChangeBasicVersionReadsTwoByteTokensAndDecimalNumbers()
        Dim Tokens As String = Path.Combine(Path.GetTempPath(), "basedit-tokens.txt")
        ' The file holds a description, print as hex $99, bar as decimal 204 with line type 2, and
        ' foo as the two-byte token $CE05, marked additional, with line type 1.
        File.WriteAllLines(Tokens, {"description = TEST", "print, $99", "bar, 204, linetype=2", "foo, $ce05, additional=1, linetype=1"})
        Dim Pick = Sub(Name As String)
                       ' The hook answers the open-file dialog with the given name and OK, so the
                       ' menu handler loads that file unattended.
                       Editor.Dialog = Sub(f)
                                           Editor.Main.OpenFileDialog1.FileName = Name
                                           f.DialogResult = DialogResult.OK
                                       End Sub
                       Editor.CallMain("ChangeBasicDialectTokensToolStripMenuItem_Click", Nothing, EventArgs.Empty)
                   End Sub
        Editor.Run(Sub()
                       Editor.Listing("10 PRINT 1")
                       Pick(Tokens)
                       Dim Indent As Integer = 0
                       Try
                           ' foo tokenizes to its two bytes, high byte first, followed by a 255
                           ' byte.
                           Assert.StartsWith(Chr(&HCE) & Chr(5) & Chr(255), modUtility.TokenizeLine("foo 10", False, Indent))
                           Assert.Equal({1, 204, 2}, {modUtility.GetLineType(modUtility.CheckToken("foo")), modUtility.CheckToken("bar"), modUtility.GetLineType(204)})
                       Finally
                           ' Runs even when an assertion fails, so the test dialect is never left
                           ' loaded.
                           Pick(modUtility.myConfig.TokenFile)
                       End Try
                   End Sub)
    End Sub

    <Fact>
    Public Sub ControlCodesConvertBothWays()
        Editor.Run(Sub()
                       ' {2 down} expands to two down codes, and the keyword outside the quotes
                       ' becomes upper case.
                       Assert.Equal("PRINT """ & Chr(&H93) & Chr(&H11) & Chr(&H11) & """", modUtility.EditReplacePetCat("print ""{clr}{2 down}"""))
                       ' A lone closing brace stays as text, lower-case letters in the quoted
                       ' string become upper case, and the line after the CR LF comes through
                       ' unchanged.
                       Assert.Equal("10 PRINT ""A}" & vbCrLf & "20 PRINT B", modUtility.EditReplacePetCat("10 print ""a}" & vbCrLf & "20 PRINT B"))
                       Dim Codes As String = Path.Combine(Path.GetTempPath(), "basedit-petcat.txt")
                       ' A {none} entry with no value must not stop {clr} from loading.
                       File.WriteAllLines(Codes, {"{clr} = $93", "{none} ="})
                       modUtility.LoadPetCat(Codes)
                       Assert.Equal(Chr(&H93), modUtility.EditReplacePetCat("{clr}"))
                       modUtility.LoadPetCat(modUtility.myConfig.PetCat)
                   End Sub)
        ' In the reverse direction the output has a lower-case keyword, and $12 becomes {rvs on}.
        Assert.Equal("print ""{clr}{rvs on}""", modUtility.EditConvertToPetCat("PRINT """ & Chr(&H93) & Chr(&H12) & """"))
    End Sub

    <Fact>
    Public Sub CharacterSetDrawsLettersAndReverseGlyphs()
        Editor.Run(Sub() modUtility.EditInfo.ShowAll = True)
        Dim Ink As Integer = modUtility.myConfig.shForeColors(0).ToArgb()
        Dim Paper As Integer = modUtility.myConfig.shBackColors(0).ToArgb()
        ' Reads the 8 by 8 image of a screen code row by row and returns its 64 ARGB values.
        Dim Pixels = Function(Code As Integer) Enumerable.Range(0, 64).Select(Function(p) modUtility.imgChars(Code, 0, 1, 0).GetPixel(p Mod 8, p \ 8).ToArgb()).ToArray()
        ' Screen code 160 must be all ink and 32 all paper.
        Assert.All(Pixels(160), Sub(p) Assert.Equal(Ink, p))
        Assert.All(Pixels(32), Sub(p) Assert.Equal(Paper, p))
        Dim Letter = Pixels(1)
        Assert.Contains(Ink, Letter)
        ' Code 129 is code 1 plus 128, and every pixel must be the opposite colour of code 1's, so
        ' adding 128 reverses a glyph.
        Assert.Equal(Letter.Select(Function(p) If(p = Ink, Paper, Ink)), Pixels(129))
    End Sub

End Class

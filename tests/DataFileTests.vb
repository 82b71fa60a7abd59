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
        "100 OPEN 1,8,15,""I"":PRINT#1,""X"":CLOSE 1:END"}

    <Fact>
    Public Sub SyntaxCheckPassesBasicV2AndFlagsErrors()
        Editor.Run(Sub()
                       Editor.Listing(GoodProgram)
                       Editor.Press(Keys.F5 Or Keys.Shift)
                   End Sub)
        Assert.Equal({"Syntax check ok!"}, Editor.Messages)
        For Each Bad In {"10 FOR I=1", "10 PRINT LEFT$(1)", "10 POKE 1", "10 NEXT 1"}
            Editor.Run(Sub()
                           Editor.Listing(Bad)
                           Editor.Press(Keys.F5 Or Keys.Shift)
                       End Sub)
            Assert.StartsWith("Syntax error in line" & vbNewLine & Bad, Editor.Messages.Single())
        Next
    End Sub

    <Fact>
    Public Sub ControlCodesConvertBothWays()
        Editor.Run(Sub() Assert.Equal("PRINT """ & Chr(&H93) & Chr(&H11) & Chr(&H11) & """", modUtility.EditReplacePetCat("print ""{clr}{2 down}""")))
        Assert.Equal("print ""{clr}{rvs on}""", modUtility.EditConvertToPetCat("PRINT """ & Chr(&H93) & Chr(&H12) & """"))
    End Sub

    <Fact>
    Public Sub CharacterSetDrawsLettersAndReverseGlyphs()
        Editor.Run(Sub() modUtility.EditInfo.ShowAll = True)
        Dim Ink As Integer = modUtility.myConfig.shForeColors(0).ToArgb()
        Dim Paper As Integer = modUtility.myConfig.shBackColors(0).ToArgb()
        Dim Pixels = Function(Code As Integer) Enumerable.Range(0, 64).Select(Function(p) modUtility.imgChars(Code, 0, 1, 0).GetPixel(p Mod 8, p \ 8).ToArgb()).ToArray()
        Assert.All(Pixels(160), Sub(p) Assert.Equal(Ink, p))
        Assert.All(Pixels(32), Sub(p) Assert.Equal(Paper, p))
        Dim Letter = Pixels(1)
        Assert.Contains(Ink, Letter)
        Assert.Equal(Letter.Select(Function(p) If(p = Ink, Paper, Ink)), Pixels(129))
    End Sub

End Class
